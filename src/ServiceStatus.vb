''' <summary>
''' Holds a service name with its connection state and error text. SetState replaces both together,
''' and IsOpen is true only while Connected. The Object constructor converts the name with CStr and
''' starts in Unknown with no message.
''' </summary>
Public Class ServiceStatus

#Region "Consstructors"
  Public Sub New()

  End Sub
  Public Sub New(ByVal ServiceName As Object)
    Me.New(CStr(ServiceName), ServiceState.Unknown, Nothing)
  End Sub
  Public Sub New(ByVal ServiceName As String, ByVal State As ServiceState, ByVal ErrMsg As String)
    Me.ServiceName = ServiceName
    Me.State = State
    Me.ErrMsg = ErrMsg
  End Sub
#End Region
  Public ServiceName As String
  Public State As ServiceState
  Public ErrMsg As String
  Public Sub SetState(ByVal State As ServiceState, ByVal ErrMsg As String)
    Me.State = State
    Me.ErrMsg = ErrMsg
  End Sub
  Public Function IsOpen() As Boolean
    Return (Me.State = ServiceState.Connected)
  End Function
  Public Enum ServiceState
    Unknown
    Connected
    Disconnected
  End Enum
End Class
