' Test helpers for the issuing side. They sign License objects with an enveloped XML signature,
' wrap them as Base64 or encrypt them, and build init chunks that point each test at its own
' registry key. RegistryTest deletes all those keys when xUnit disposes each test instance.
' Parallel runs are off because the tests share these registry keys.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports JalteVex.EasyIntegration
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The issuer's side: own RSA keys, signing and encrypting.
Public Module Issuer
    ''' <summary>
    ''' New 1024-bit key pairs are made each run. Chunks carry Key's public half, and OtherKey signs
    ''' licences that must be refused.
    ''' </summary>
    Public ReadOnly Key As New RSACryptoServiceProvider(1024)
    Public ReadOnly OtherKey As New RSACryptoServiceProvider(1024)

    Public Function SignedXml(ByVal l As License, Optional ByVal k As RSA = Nothing) As String
        Dim doc As New XmlDocument()
        ' Serializing through the document's navigator writes the License XML straight into doc.
        Using w As XmlWriter = doc.CreateNavigator().AppendChild()
            Call New XmlSerializer(GetType(License)).Serialize(w, l)
        End Using
        Dim s As New SignedXml(doc) With {.SigningKey = If(k, Key)}
        Dim r As New Reference("")
        ' The empty Uri with the enveloped transform signs the whole document except the signature
        ' itself, the only shape IsSignedByPublicKey accepts.
        r.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        s.AddReference(r)
        s.ComputeSignature()
        ' The signature goes inside the root element, where the enveloped transform expects it.
        doc.DocumentElement.AppendChild(doc.ImportNode(s.GetXml(), True))
        Return doc.OuterXml
    End Function

    Public Function Base64(ByVal xml As String) As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(xml))
    End Function

    Public Function Sign(ByVal l As License, Optional ByVal k As RSA = Nothing) As String
        Return Base64(SignedXml(l, k))
    End Function

    ' The counterpart of Rijndael.DecryptString, with its salt.
    Public Function Encrypt(ByVal text As String, ByVal password As String) As String
        Dim data As Byte() = Encoding.UTF8.GetBytes(text)
        ' Uses the same salt, iteration count and key-then-IV order as Rijndael.DecryptString, so
        ' DecryptString reverses this output.
        Using derived As New Rfc2898DeriveBytes(password, Encoding.UTF8.GetBytes("JalteVex-Rijndael-Salt"), 10000), cipher As New RijndaelManaged()
            Return Convert.ToBase64String(cipher.CreateEncryptor(derived.GetBytes(32), derived.GetBytes(16)).TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    ''' <summary>
    ''' Loopback port 1 normally has no listener, so online calls made with the default URL fail to
    ''' connect.
    ''' </summary>
    Public Function Chunk(ByVal name As String, Optional ByVal url As String = "http://127.0.0.1:1/") As TLLInitChunk
        Return New TLLInitChunk() With {.PublicKey = Key.ToXmlString(False), .APIURL = url, .RegistryScope = "HKEY_CURRENT_USER",
            .RegistryKey = "\Software\JalteVex.Tests\" & name, .RegistryValueName = "License"}
    End Function
End Module

' Removes the tests' registry keys after each test.
Public MustInherit Class RegistryTest
    Implements IDisposable

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' Passing False makes a missing key no error, for tests that stored nothing.
        Registry.CurrentUser.DeleteSubKeyTree("Software\JalteVex.Tests", False)
    End Sub
End Class
