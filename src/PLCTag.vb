Imports NorthernApex
Imports NorthernApex.Logger

''' <summary>
''' Holds a named tag value and keeps the prior value whenever SetTagValue accepts a change.
''' </summary>
Public Class PLCTag
#Region "Constructors"
  Public Sub New(ByVal TagName As String)
    Me.TagName = TagName
    Me.mTagValue = Nothing
  End Sub
#End Region

  ''' <summary>
  ''' Returns True and stores Value only when it differs from the current one; the first assignment
  ''' always counts as a change, while a held value of any type other than Boolean or Integer array
  ''' never does.
  ''' </summary>
  Public Function SetTagValue(ByVal Value As Object) As Boolean
    Dim Result As Boolean = False
    If (Me.mTagValue IsNot Nothing) Then
      Dim tType As Type = Me.TagValue.GetType
      If (tType = GetType(Boolean)) Then
        Result = CBool(Not (Me.mTagValue = Value))
      ElseIf (tType = GetType(Integer())) Then
        ' Compares indexes 0 through 4, so both arrays need at least five elements or the index
        ' access throws.
        For I As Integer = 0 To 4  'byte swapped size, not 2, INT array is 2 words of data
          If (Me.mTagValue(I) <> Value(I)) Then Result = True
        Next I
      End If
    Else
      Result = True
    End If
    If (Result = True) Then
      Dim Level As LogLevel = LogLevel.Debug
      Log(Level, "Tag[{0}] is changing the value...", Me)
      ' The old value is kept before overwriting, so exactly one prior reading remains available.
      Me.mPreviousValue = Me.mTagValue
      Me.mTagValue = Value
      Log(Level, "Tag[{0}] is set", Me)
    End If
    Return Result
  End Function
  Public ReadOnly Property TagValue() As Object
    Get
      Return Me.mTagValue
    End Get
  End Property
  Public Overrides Function ToString() As String
    Dim Result As String = String.Format("TagName[{0}] ", Me.TagName)
    If (Me.TagValue Is Nothing) Then
      Result &= "Value[Not Set]"
    ElseIf (Me.TagValue.GetType Is GetType(Integer())) Then
      Result &= "Value["
      For I As Integer = 0 To CType(Me.TagValue, Integer()).Length - 1
        Result &= "," & Me.TagValue(I)
      Next I
      Result &= "] " 'trailing space
    Else
      Result &= (String.Format("Value[{0}] ", Me.TagValue))
    End If
    Return Result
  End Function
  Private mTagValue As Object
  Private mPreviousValue As Object
  Public TagName As String
End Class
