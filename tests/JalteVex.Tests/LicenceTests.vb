Imports System.IO
Imports System.Text.RegularExpressions
Imports JalteVex.EasyIntegration
Imports Xunit

Public Class LicenceTests
    Inherits RegistryTest

    <Fact> Sub RegistersLicenceStringUntilDeleted()
        Dim t As New TLLInterface(Chunk("String"))
        ' A fresh registry key holds no licence yet.
        Assert.Equal("Нет лицензии", t.LastVerificationResult)
        Assert.Equal("Зарегистрировано", t.Register(Sign(New License() With {.IsDemo = True, .HardwareID = t.GetActualHardwareID(), .ExpirationDate = Date.Now.AddDays(1)})))
        ' A second instance reads the stored licence when constructed, as a restarted host would.
        Dim restarted As New TLLInterface(Chunk("String"))
        Assert.Equal("Зарегистрировано", restarted.LastVerificationResult)
        Assert.True(restarted.MyLicense.IsDemo)
        Assert.True(restarted.DeleteLicenseInRegistry())
        ' After deletion the check fails and the status returns to the no-licence text.
        Assert.False(restarted.IsLicenseValid())
        Assert.Equal("Нет лицензии", restarted.LastVerificationResult)
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Sub RegistersLicenceFile(ByVal asBase64 As Boolean)
        Dim t As New TLLInterface(Chunk("File"))
        Dim licenceFile As String = Path.GetTempFileName()
        ' Register is given the file's path and reads both Base64 and plain XML content.
        File.WriteAllText(licenceFile, If(asBase64, Sign(New License()), SignedXml(New License())))
        Assert.Equal("Зарегистрировано", t.Register(licenceFile))
        Assert.True(t.IsLicenseValid())
        File.Delete(licenceFile)
    End Sub

    <Fact> Sub RefusesBadLicencesAndStoresNothing()
        Dim t As New TLLInterface(Chunk("Refused"))
        Dim xml As String = SignedXml(New License())
        ' "???" is not valid Base64, so decoding throws before any signature check.
        Assert.Equal("Неверный формат лицензии", t.Register("???"))
        ' Changing a signed field breaks the digest.
        Assert.Equal("Неверная подпись лицензии", t.Register(Base64(xml.Replace("<IsDemo>false</IsDemo>", "<IsDemo>true</IsDemo>"))))
        ' With no Signature element, the one-signature check fails.
        Assert.Equal("Неверная подпись лицензии", t.Register(Base64(Regex.Replace(xml, "<Signature .*</Signature>", ""))))
        Assert.Equal("Неверная подпись лицензии", t.Register(Sign(New License(), OtherKey)))
        ' The signature passes, but 16 zeros do not match this machine's digest.
        Assert.Equal("Лицензия выдана для другого компьютера", t.Register(Sign(New License() With {.HardwareID = "0000000000000000"})))
        Assert.Equal("Срок действия лицензии истёк", t.Register(Sign(New License() With {.ExpirationDate = Date.Now.AddDays(-1)})))
        ' None of the refused licences was stored.
        Assert.False(t.IsLicenseValid())
        Assert.Equal("Нет лицензии", t.LastVerificationResult)
    End Sub

    <Fact> Sub ReadsObfuscatedLicenceWithItsPassword()
        Dim c As TLLInitChunk = Chunk("Obfuscated")
        c.ObfuscationPass = "secret"
        Dim t As New TLLInterface(c)
        ' With a different password, decryption fails and is reported as a format error, not a
        ' signature error.
        Assert.Equal("Неверный формат лицензии", t.Register(Encrypt(SignedXml(New License()), "other")))
        Assert.Equal("Зарегистрировано", t.Register(Encrypt(SignedXml(New License()), "secret")))
        Assert.True(t.IsLicenseValid())
    End Sub

    <Theory, InlineData("???", "Неверный формат лицензии"), InlineData(Nothing, "Неверная подпись лицензии")>
    Sub DeveloperLicenseRefusesAllButItsAuthorsKey(ByVal content As String, ByVal expected As String)
        Dim c As TLLInitChunk = Chunk("Developer")
        ' Nothing selects a well-formed licence signed by Key. It still fails the signature check,
        ' so DeveloperLicense verifies against a key other than the tests' own.
        c.TLLLicense = If(content, Sign(New License()))
        Dim t As New TLLInterface(c)
        Assert.False(DeveloperLicense.ValidateDeveloperLicense())
        Assert.Equal(expected, DeveloperLicense.ValidationError)
    End Sub
End Class
