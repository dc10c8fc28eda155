' Builds a machine fingerprint from the machine name, processor count and one MAC address. The
' default property returns either that text or a short digest of it; the digest is the form
' licences carry in HardwareID and the form LicenseVerification compares against.
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Text

''' <summary>This machine's ID: HWID(False) the compact hex form, HWID(True) the facts it is made of.</summary>
Public Class HardwareID

    Default Public ReadOnly Property Item(ByVal readable As Boolean) As String
        Get
            Dim facts As String = "Machine: " & Environment.MachineName & "; Processors: " & Environment.ProcessorCount & "; MAC: " & FirstMacAddress()
            If readable Then Return facts
            Using sha As SHA256 = SHA256.Create()
                ' Keeps only the first 8 of SHA-256's 32 bytes. BitConverter gives "AB-12-…", and
                ' removing the dashes leaves 16 uppercase hex digits.
                Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(facts)), 0, 8).Replace("-", "")
            End Using
        End Get
    End Property

    Private Shared Function FirstMacAddress() As String
        ' Picks the lowest non-loopback, non-empty address, so the choice does not depend on the
        ' order interfaces are listed; with none it returns Nothing and the MAC part is empty.
        Return NetworkInterface.GetAllNetworkInterfaces().
            Where(Function(n) n.NetworkInterfaceType <> NetworkInterfaceType.Loopback).
            Select(Function(n) n.GetPhysicalAddress().ToString()).
            Where(Function(mac) mac <> String.Empty).
            OrderBy(Function(mac) mac).FirstOrDefault()
    End Function
End Class
