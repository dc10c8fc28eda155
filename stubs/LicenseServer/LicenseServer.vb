' Stand-in for JalteVex's activation server, which is not to be had here.
' It always refuses: it prints the first line of each request it gets and answers "UNKNOWN".
' Start: mono LicenseServer.exe [prefix], prefix by default http://127.0.0.1:8085/
Imports System.IO
Imports System.Net
Imports System.Text

Public Module LicenseServer

    Sub Main(ByVal args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add(If(args.Length > 0, args(0), "http://127.0.0.1:8085/"))
        listener.Start()
        Console.WriteLine("Listening on " & listener.Prefixes.First())
        Do
            Console.WriteLine(Answer(listener.GetContext()).Split({vbCr, vbLf}, StringSplitOptions.None)(0))
        Loop
    End Sub

    Public Function Answer(ByVal context As HttpListenerContext) As String
        Dim request As String
        Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
            request = reader.ReadToEnd()
        End Using
        Dim body As Byte() = Encoding.UTF8.GetBytes("UNKNOWN")
        context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
        Return request
    End Function
End Module
