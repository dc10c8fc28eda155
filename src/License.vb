<Serializable()>
Public Class License
    Public Property IsDemo As Boolean = False
    ''' <summary>The machine it is tied to (HardwareID()(False)); empty for any machine.</summary>
    Public Property HardwareID As String = String.Empty
    ''' <summary>Date.MaxValue: never expires.</summary>
    Public Property ExpirationDate As Date = Date.MaxValue
End Class
