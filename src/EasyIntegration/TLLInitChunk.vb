' Holds the settings that TLLInterface loads, either passed in as an object or decrypted from
' bytes and parsed from JSON. These are the verification key and password, the registry location
' of the stored license, the web API address and the product ID.
Namespace EasyIntegration
<Serializable()> _
Public Class TLLInitChunk

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copied into DeveloperLicense.DeveloperLicenseContent during initialization.
    ''' </summary>
    Public Property TLLLicense As String = String.Empty
    Public Property PublicKey As String = String.Empty
    Public Property ObfuscationPass As String = String.Empty
    Public Property ObfuscationSalt As String = String.Empty
    Public Property ObfuscationIV As String = String.Empty
    Public Property ObfuscationIterations As Integer = 10000
    Public Property RegistryScope As String = String.Empty
    Public Property RegistryKey As String = String.Empty
    Public Property RegistryValueName As String = String.Empty
    Public Property APIURL As String = String.Empty
    Public Property ProductID As Integer = 1

    ''' <summary>
    ''' Plain concatenation adds no separator, so RegistryKey must start with a backslash. For
    ''' example, "HKEY_CURRENT_USER" + "\Software\X" gives a valid path.
    ''' </summary>
    Public ReadOnly Property LicenseRegistryFullPath As String
        Get
            Return RegistryScope + RegistryKey
        End Get
    End Property


End Class
End Namespace
