' Checks that a TLLInterface set up from an encrypted, JSON-serialized TLLInitChunk gets the same
' settings, registers licences, and refuses any second initialization.
Imports System.Web.Script.Serialization
Imports JalteVex.EasyIntegration
Imports Xunit

Public Class InitChunkTests
    Inherits RegistryTest

    <Fact> Sub SetsUpFromEncryptedChunkOnce()
        Dim c As TLLInitChunk = Chunk("Bytes")
        ' The chunk is serialized with JavaScriptSerializer, encrypted as Issuer.Encrypt does, and
        ' passed on as raw bytes.
        Dim bytes As Byte() = Convert.FromBase64String(Encrypt(New JavaScriptSerializer().Serialize(c), "chunk key"))
        Dim t As New TLLInterface(bytes, "chunk key")
        Assert.Equal(c.PublicKey, t.InitChunk.PublicKey)
        Assert.Equal(c.LicenseRegistryFullPath, t.InitChunk.LicenseRegistryFullPath)
        Assert.Equal("Зарегистрировано", t.Register(Sign(New License())))
        Assert.True(t.IsLicenseValid())
        ' Once set up, both initialization calls throw the same message, whether given bytes or an
        ' object.
        Assert.Equal("ComInitialization: Already initialized", Assert.Throws(Of Exception)(Sub() t.ComInitializeBytes(bytes, "chunk key")).Message)
        Assert.Equal("ComInitialization: Already initialized", Assert.Throws(Of Exception)(Sub() t.ComInitializeObj(c)).Message)
        ' With the wrong password the constructor throws.
        Assert.ThrowsAny(Of Exception)(Function() New TLLInterface(bytes, "wrong key"))
    End Sub
End Class
