' Turns JSON text into an object of the requested type with JavaScriptSerializer.
Imports System.Web.Script.Serialization

Namespace EasyIntegration
Public Class JsonHelper
    Public Shared Function JsonDeserialize(Of T)(ByVal json As String) As T
        Return New JavaScriptSerializer().Deserialize(Of T)(json)
    End Function
End Class
End Namespace
