' Runs LicenseServer.Answer on a local HttpListener and checks what TLLInterface sends and how it
' treats the UNKNOWN replies. A background task queues each request body, and tests Take them in
' order. Dispose stops the listener before the base class clears the registry keys.
Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks
Imports JalteVex.EasyIntegration
Imports Xunit

Public Class ServerTests
    Inherits RegistryTest

    Private ReadOnly listener As New HttpListener()
    ''' <summary>
    ''' Take blocks until the server has handled the next request, so no sleep is needed.
    ''' </summary>
    Private ReadOnly requests As New BlockingCollection(Of String)()

    ''' <summary>Starts the stand-in server on a free 127.0.0.1 port and returns its URL.</summary>
    Private Function StartServer() As String
        ' Port 0 lets the system pick a free port; the probe is stopped to release that port for
        ' HttpListener.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim url As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        listener.Prefixes.Add(url)
        listener.Start()
        ' The loop ends only when GetContext throws after Dispose stops the listener.
        Task.Run(Sub()
                     Do
                         requests.Add(LicenseServer.Answer(listener.GetContext()))
                     Loop
                 End Sub)
        Return url
    End Function

    Public Overrides Sub Dispose()
        If listener.IsListening Then listener.Stop()
        MyBase.Dispose()
    End Sub

    <Fact> Sub RefusedActivationRegistersNothingAndRevokes()
        Dim t As New TLLInterface(Chunk("Server", StartServer()))
        Assert.Equal("UNKNOWN", t.ActivateTrial("user@example.org"))
        ' The request begins with the command, then the hardware ID line, separated by CR LF.
        Assert.StartsWith("ACTIVATE TRIAL" & vbNewLine & "HARDWAREID: " & t.GetActualHardwareID(), requests.Take())
        Assert.Equal("UNKNOWN", t.ActivateSerial("KEY-1"))
        Assert.StartsWith("ACTIVATE KEY" & vbNewLine & "HARDWAREID: " & t.GetActualHardwareID(), requests.Take())
        Assert.False(t.IsLicenseValid())
        t.Register(Sign(New License()))
        ' The UNKNOWN reply makes the revocation check fail, and the registered licence stops
        ' counting as valid.
        Assert.False(t.OnlineRevocationCheck())
        Assert.False(t.IsLicenseValid())
    End Sub

    <Fact> Sub UnreachableServerKeepsLicence()
        Dim t As New TLLInterface(Chunk("Offline", "http://127.0.0.1:1/"))
        t.Register(Sign(New License()))
        ' A failed connection is not treated as revocation: the check passes and the licence stays
        ' valid.
        Assert.True(t.OnlineRevocationCheck())
        Assert.True(t.IsLicenseValid())
    End Sub
End Class
