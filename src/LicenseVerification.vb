' Turns a licence string into a License and accepts it only if three checks pass: its XML
' signature verifies with the configured RSA public key, it is tied to this machine or to none,
' and it has not expired. VerifyLicenseString decodes and deserializes the string, then runs
' IsSignedByPublicKey on the same parsed document before the field checks. The public key must be
' set first, through the constructor or SetPublicKey.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>Checks a licence string: the signed licence XML, in Base64 or, with ObfuscationPassword, Rijndael cipher text.</summary>
Public Class LicenseVerification

    Private _publicKey As RSA = Nothing

    Public Property ObfuscationPassword As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal publicKey As String)
        SetPublicKey(publicKey)
    End Sub

    Public Sub SetPublicKey(ByVal publicKey As String)
        _publicKey = RSA.Create()
        ' FromXmlString expects the RSAKeyValue XML that RSA.ToXmlString writes; a malformed key
        ' throws here.
        _publicKey.FromXmlString(publicKey)
    End Sub

    Public Function VerifyLicenseString(ByVal strLicense As String, ByRef strErr As String, ByRef l As License) As Boolean
        l = Nothing
        ' Whitespace must stay as it was when signed, or the recomputed digest differs and a
        ' genuine licence fails the signature check.
        Dim doc As New XmlDocument() With {.PreserveWhitespace = True}
        Dim lic As License
        Try
            If String.IsNullOrEmpty(ObfuscationPassword) Then
                ' Without a password the string is Base64 of UTF-8 XML. Invalid Base64, bad XML or
                ' a wrong password all throw and end as the format error.
                doc.LoadXml(Encoding.UTF8.GetString(Convert.FromBase64String(strLicense)))
            Else
                doc.LoadXml(New Rijndael().DecryptString(strLicense, ObfuscationPassword))
            End If
            ' The fields checked below come from the same document whose signature is verified
            ' next.
            lic = CType(New XmlSerializer(GetType(License)).Deserialize(New XmlNodeReader(doc)), License)
        Catch ex As Exception
            strErr = "Неверный формат лицензии"
            Return False
        End Try

        ' Checks run in order and the first failure sets strErr; l stays Nothing unless every
        ' check passes.
        If Not IsSignedByPublicKey(doc) Then
            strErr = "Неверная подпись лицензии"
        ElseIf lic.HardwareID <> String.Empty AndAlso lic.HardwareID <> (New HardwareID())(False) Then
            strErr = "Лицензия выдана для другого компьютера"
        ElseIf lic.ExpirationDate < Date.Now Then
            strErr = "Срок действия лицензии истёк"
        Else
            l = lic
            Return True
        End If
        Return False
    End Function

    ''' <summary>One enveloped signature over the whole document, made by the public key's pair.</summary>
    Private Function IsSignedByPublicKey(ByVal doc As XmlDocument) As Boolean
        Try
            Dim signatures As XmlNodeList = doc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)
            ' Exactly one signature element is accepted; none or several give False.
            If signatures.Count <> 1 Then Return False
            Dim signed As New SignedXml(doc)
            signed.LoadXml(CType(signatures(0), XmlElement))
            ' A single reference with an empty Uri covers the whole document, so a signature over
            ' only part of it is refused.
            Return signed.SignedInfo.References.Count = 1 AndAlso
                CType(signed.SignedInfo.References(0), Reference).Uri = String.Empty AndAlso
                signed.CheckSignature(_publicKey)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
