Option Strict On

''' <summary>
''' Carries an error code and message; a new instance starts at E_NOT_SET with an empty message
''' until a constructor or SetError assigns them.
''' </summary>
Public MustInherit Class CoreMessage
#Region "Constructors"
  Public Sub New()
  End Sub
  Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
    Me.New()
    Me.ErrCode = ErrCode
    Me.ErrMsg = ErrMsg
  End Sub
  ''' <summary>
  ''' Copies only the code and message from another message, so Msg must not be Nothing.
  ''' </summary>
  Public Sub New(ByVal Msg As CoreMessage)
    Me.ErrCode = Msg.ErrCode
    Me.ErrMsg = Msg.ErrMsg
  End Sub
#End Region

  Public Sub SetError(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
    Me.ErrCode = ErrCode
    Me.ErrMsg = ErrMsg
  End Sub
  Public Sub ClearError()
    Me.ErrCode = ErrorCode.E_NO_ERROR
    Me.ErrMsg = ""
  End Sub
  Public ReadOnly Property IsError() As Boolean
    Get
      Return (Me.ErrCode = ErrorCode.E_ERROR)
    End Get
  End Property
  ''' <summary>
  ''' True for any code declared below E_ERROR in the enumeration, so the result depends on how
  ''' ErrorCode orders its members.
  ''' </summary>
  Public ReadOnly Property IsTxError() As Boolean
    Get
      Return (Me.ErrCode < ErrorCode.E_ERROR)
    End Get
  End Property
  Public ErrCode As ErrorCode = ErrorCode.E_NOT_SET
  Public ErrMsg As String = ""
  Public Overrides Function ToString() As String
    Return String.Format("ErrCode[{0}] ErrMsg[{1}]", Me.ErrCode, Me.ErrMsg)
  End Function
End Class
