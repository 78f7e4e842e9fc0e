''' <summary>
''' Records a location number and its state; the NestTagState argument is stored in a plain Integer,
''' so ToString prints the numeric state, not its name.
''' </summary>
Public Class NestTag
#Region "Constructors"
  Public Sub New(ByVal Location As Integer, ByVal State As NestTagState)
    Me.Location = Location
    Me.State = State
  End Sub
#End Region
  Public Enum NestTagState
    Empty
    Present
    InProcess
    Pass
    Fail
  End Enum
  Public Overrides Function ToString() As String
    Return String.Format("Location[{0}] State[{1}]", Me.Location, Me.State)
  End Function
  Public Location As Integer
  Public State As Integer
End Class
