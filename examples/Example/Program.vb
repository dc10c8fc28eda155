' A host program: sets JalteVex up and shows the registration dialog while the machine is unlicensed.
' Usage: mono Example.exe PUBLIC_KEY_FILE [API_URL]
Imports System.IO
Imports JalteVex.EasyIntegration

Module Program
    ''' <summary>
    ''' Needs the path of a file holding the RSA public key as XML; without it only the usage line
    ''' is printed.
    ''' </summary>
    Sub Main(ByVal args As String())
        If args.Length = 0 Then
            Console.WriteLine("Usage: Example.exe PUBLIC_KEY_FILE [API_URL]")
            Return
        End If
        ' The default URL matches LicenseServer's default prefix. The licence string is kept under
        ' HKEY_CURRENT_USER\Software\JalteVex\Example, in the value License.
        Dim chunk As New TLLInitChunk() With {
            .PublicKey = File.ReadAllText(args(0)),
            .APIURL = If(args.Length > 1, args(1), "http://127.0.0.1:8085/"),
            .RegistryScope = "HKEY_CURRENT_USER",
            .RegistryKey = "\Software\JalteVex\Example",
            .RegistryValueName = "License"}
        Dim licensing As New TLLInterface(chunk)
        Console.WriteLine("Hardware ID: " & licensing.GetActualHardwareID())
        Console.WriteLine("Licence: " & licensing.LastVerificationResult)
        If Not licensing.IsLicenseValid() Then
            Console.WriteLine("Dialog: " & licensing.ShowRegistrationForm(Nothing, "JalteVex Example").ToString())
            ' The result is dropped; the call runs again only so that LastVerificationResult
            ' reflects whatever the dialog registered.
            licensing.IsLicenseValid()
            Console.WriteLine("Licence: " & licensing.LastVerificationResult)
        End If
    End Sub
End Module
