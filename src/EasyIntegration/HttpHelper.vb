' Posts a string to a URL as UTF-8 and returns the reply body. Any failure, such as an unreachable
' host, comes back as errorText followed by the exception message instead of being thrown.
Imports System.Net
Imports System.Text

Namespace EasyIntegration
Public Class HttpHelper
    Public Shared Function GetHttpResponse(ByVal url As String, ByVal data As String, ByVal errorText As String) As String
        Try
            Using client As New WebClient()
                client.Encoding = Encoding.UTF8
                Return client.UploadString(url, data)
            End Using
        Catch ex As Exception
            Return errorText & ": " & ex.Message
        End Try
    End Function
End Class
End Namespace
