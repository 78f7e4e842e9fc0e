Option Strict On

''' <summary>
''' Database reply that adds no state of its own; errors live in the inherited code and message.
''' </summary>
Public Class DBResponse
  Inherits CoreMessage

  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
    MyBase.New(ErrCode, ErrMsg)
  End Sub

  Public Overloads Overrides Function ToString() As String
    Return String.Format("ErrCode[{0}] ErrMsg[{1}]", Me.ErrCode, Me.ErrMsg)
  End Function
End Class
