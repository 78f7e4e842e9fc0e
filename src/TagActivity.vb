Option Strict On

Imports NorthernApex
Imports NorthernApex.RFID.EPCglobal.TDS
Imports NorthernApex.Banjo

''' <summary>
''' Snapshot of one tag read: the encoding, antenna, signal strength, tag count, time and optional
''' serialized TID words.
''' </summary>
Public Class TagActivity

#Region "Constructors"
  ''' <summary>
  ''' The TID list is copied into a new list, so later changes to either list leave the other
  ''' intact; TagAct.EPCTag must not be Nothing because Clone is called on it, and the Tag field is
  ''' not carried over.
  ''' </summary>
  Public Sub New(ByVal TagAct As TagActivity)
    Me.TimeStamp = TagAct.TimeStamp
    Me.EPCTag = TagAct.EPCTag.Clone
    Me.Antenna = TagAct.Antenna
    Me.RSSI = TagAct.RSSI
    Me.TagCount = TagAct.TagCount
    If (TagAct.SerializedTID IsNot Nothing) Then
      Me.SerializedTID = New List(Of UInt16)
      Me.SerializedTID.AddRange(TagAct.SerializedTID)
    End If
  End Sub
  Public Sub New(ByVal Tag As EPCEncoding, ByVal Ant As Integer, ByVal RSSI As SByte)
    ' The timestamp comes from the local clock at construction, not from the read itself.
    Me.TimeStamp = DateTime.Now()
    Me.EPCTag = Tag.Clone
    Me.Antenna = Ant
    Me.RSSI = RSSI
  End Sub
  Public Sub New(ByVal Tag As EPCMemory, ByVal Ant As Integer, ByVal RSSI As SByte)
    Me.New(Tag.Clone, Ant, RSSI)
  End Sub
  Public Sub New(ByVal Tag As EPCMemory, ByVal Ant As Integer, ByVal RSSI As SByte, ByVal SerializedTID As List(Of UInt16))
    Me.New(Tag, Ant, RSSI)
    If (SerializedTID IsNot Nothing) Then
      Me.SerializedTID = New List(Of UInt16)
      Me.SerializedTID.AddRange(SerializedTID)
    End If
  End Sub
  Public Sub New(ByVal Tag As EPCMemory, ByVal Ant As Integer, ByVal RSSI As SByte, ByVal SerializedTID As List(Of UInt16), ByVal TagCount As UInt16)
    Me.New(Tag, Ant, RSSI, SerializedTID)
    Me.TagCount = TagCount
  End Sub
  Public Sub New(ByVal Tag As EPCEncoding, ByVal SerializedTID As List(Of UInt16))
    ' Records antenna 0 and RSSI 0; the CType cast throws if Tag is not an EPCMemory.
    Me.New(CType(Tag, EPCMemory), 0, 0, SerializedTID)
  End Sub
#End Region

  Public ReadOnly Property SerializedTIDString() As String
    Get
      ' Returns Nothing for both a missing and an empty list, so callers can't tell the two apart.
      If (Me.SerializedTID Is Nothing OrElse Me.SerializedTID.Count = 0) Then Return Nothing
      Return Utility.ArrayEx.AsString(Me.SerializedTID.ToArray(), "", "")
    End Get
  End Property
  Public Function IsEVXA96() As Boolean
    Return TypeOf Me.EPCTag Is EVXA96
  End Function
  Public Function IsVALVE128() As Boolean
    Return TypeOf Me.EPCTag Is VALVE128
  End Function
  Public ReadOnly Property EVXA96Tag() As EVXA96
    Get
      ' Returns Nothing instead of throwing when the encoding is another type, so callers either
      ' check IsEVXA96 first or test the result.
      If (TypeOf Me.EPCTag Is EVXA96) Then Return CType(Me.EPCTag, EVXA96)
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property VALVE128Tag() As VALVE128
    Get
      If (TypeOf Me.EPCTag Is VALVE128) Then Return CType(Me.EPCTag, VALVE128)
      Return Nothing
    End Get
  End Property
  Public Overloads Overrides Function ToString() As String
    Dim Result As String = ""
    ' Any exception while formatting yields the same EPC[null] text as a missing encoding.
    Try
      If (Me.EPCTag IsNot Nothing) Then
        Result = String.Format("EPC[{0}] Antenna[{1}] RSSI[{2}] TagCount[{3}]", Me.EPCTag, Me.Antenna, Me.RSSI, Me.TagCount)
        If (Me.SerializedTID IsNot Nothing) Then
          Result &= " " & Utility.ArrayEx.AsString(Me.SerializedTID.ToArray(), "", "") & ""
        End If
      Else
        Result = "EPC[null]"
      End If
    Catch ex As Exception
      Result = "EPC[null]"
    End Try
    Return Result
  End Function
  Public TimeStamp As DateTime
  Public EPCTag As EPCEncoding
  Public Antenna As Integer
  Public RSSI As SByte
  Public TagCount As UInt16
  Public SerializedTID As List(Of UInt16)

  ''' <summary>
  ''' No constructor sets this; it stays Nothing until assigned from outside.
  ''' </summary>
  Public Tag As NestTag
End Class
