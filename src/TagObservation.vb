Option Strict On

Imports NorthernApex.RFID
Imports NorthernApex.Banjo
Imports NorthernApex.RFID.EPCglobal
Imports NorthernApex.RFID.EPCglobal.TDS
Imports System.Xml
Imports System.Xml.Serialization


''' <summary>
''' One tag reading at a station. EPCData and TagId are two views of the same code, and each setter
''' keeps the other in step.
''' </summary>
<Serializable()> _
<DebuggerDisplay("{ToString(),nq}")> _
<CLSCompliant(False)> _
Public Class TagObservation
	''' <summary>
	''' This field holds the SQL Server identity key for database views.
	''' </summary>
	<XmlIgnore()> _
	Public IdentKey As Long

	Protected mEPCData As String
	Protected mTagId As EPCEncoding
	Public ObservationDate As DateTime = Now()
	Public RFIDTID As String
	Public Antenna As Integer
	Public StationName As String
	Public ObsType As ObservationType

	<Serializable()> _
	Public Enum ObservationType As Integer
		''' <summary>
		''' Unknown observation type.
		''' </summary>
		Unknown = 0
		''' <summary>
		''' Tag initialized in SimplePasser.
		''' </summary>
		Initialize = 1
		''' <summary>
		''' Intial screw turned correct torque.
		''' </summary>
		''' <remarks>
		''' Valve tags should no longer rely on this value, instead
		''' use the VALVE128.DeviceState property.
		''' </remarks>
		ScrewTorquePass = 2
		''' <summary>
		''' Intial screw failed to reach desired torque.
		''' </summary>
		ScrewTorqueFail = 3
		''' <summary>
		''' Failed to write/kill tag.
		''' </summary>
		FailedTag = 4
		Visibility = 5
		Kill = 6
		''' <summary>
		''' Tag cleared and verified by the mass tag clear.
		''' </summary>
		TagVerified = 7
	End Enum
	''' <summary>
	''' Error code returned by SimplePasser when tag fails to write.
	''' </summary>
	Public ErrorCode As Integer

	''' <summary>
	''' XmlSerializer needs this constructor. ObservationDate then holds the local time at creation.
	''' </summary>
	Public Sub New()
	End Sub

	Public Sub New(ObservationTime As DateTime, EPCData As String, TagTID As String, _
	 StationName As String, ObsType As ObservationType, ErrorCode As Integer)
		Me.New(ObservationTime, TagTID, StationName, ObsType, ErrorCode)
		Me.EPCData = EPCData
	End Sub

	Public Sub New(ObservationTime As DateTime, TagId As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding, _
	  TagTID As String, StationName As String, ObsType As ObservationType, ErrorCode As Integer)
		Me.New(ObservationTime, TagTID, StationName, ObsType, ErrorCode)
		Me.TagId = TagId
	End Sub

	''' <summary>
	''' Shared by both public constructors, which then set the tag. Antenna is not set here and
	''' stays 0.
	''' </summary>
	Private Sub New(ObservationTime As DateTime, TID As String, StationName As String, _
	 ObsType As ObservationType, ErrorCode As Integer)
		Me.ObservationDate = ObservationTime
		Me.RFIDTID = TID
		Me.StationName = StationName
		Me.ObsType = ObsType
		Me.ErrorCode = ErrorCode
	End Sub

	Public Property EPCData() As String
		Get
			Return mEPCData
		End Get
		Set(ByVal value As String)
			' Clearing TagId first also clears mEPCData. If the parse fails, only the raw string
			' is kept and TagId stays Nothing.
			If value IsNot Nothing Then
				Me.TagId = Nothing
				If TryParseEPC(value, Me.TagId) = False Then
					mEPCData = value
				End If
			Else
				' If EPCData is set to nothing then also set mTagId to nothing.
				mEPCData = Nothing
				mTagId = Nothing
			End If
		End Set
	End Property

	<XmlIgnore()> _
	Public Property TagId() As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding
		Get
			Return mTagId
		End Get
		Set(ByVal value As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding)
			If value IsNot Nothing Then
				mTagId = value
				' The hex form is stored so that EPCData and the serialized value always match the
				' decoded tag.
				mEPCData = ToHex(mTagId)
			Else
				mTagId = Nothing
				mEPCData = Nothing
			End If
		End Set
	End Property

	<XmlIgnore()> _
	Public ReadOnly Property ValveTag() As VALVE128
		Get
			' Nothing when the code did not parse or decodes to another tag type.
			Return TryCast(TagId, VALVE128)
		End Get
	End Property

	<XmlIgnore()> _
	Public ReadOnly Property EVXTag() As EVXA96
		Get
			Return TryCast(TagId, EVXA96)
		End Get
	End Property

	<XmlElement("TagId")> _
	Protected Property XmlTagId() As String
		Get
			Return ToHex(mTagId)
		End Get
		Set(ByVal value As String)
			' Reset first so an unparseable value leaves no earlier tag behind.
			mTagId = Nothing
			TryParseEPC(value, mTagId)
		End Set
	End Property

	''' <summary>
	''' True when the EPC decoded to a tag type, i.e. TagId is set.
	''' </summary>
	Public ReadOnly Property IsValid() As Boolean
		Get
			Return mTagId IsNot Nothing
		End Get
	End Property

	Public ReadOnly Property TagAsString() As String
		Get
			' Falls back to the raw code, which is Nothing when no tag was ever set.
			If mTagId IsNot Nothing Then
				Return mTagId.ToString
			Else
				Return Me.mEPCData
			End If
		End Get
	End Property

	''' <summary>
	''' Converts the ObservationType to the equivalent string.
	''' </summary>
	''' <param name="ObsType">The ObservationType to convert.</param>
	''' <returns>String.</returns>
	Public Shared Function ObservationTypeToString(ByVal ObsType As ObservationType) As String
		' These strings must stay in step with SetObsType so that text converts back to the same
		' value.
		Select Case ObsType
			Case ObservationType.Initialize : Return "Initialize"
			Case ObservationType.ScrewTorquePass : Return "Pass"
			Case ObservationType.ScrewTorqueFail : Return "Fail"
			Case ObservationType.FailedTag : Return "Error"
			Case ObservationType.Visibility : Return "Visibility"
			Case ObservationType.Kill : Return "Kill"
			Case ObservationType.TagVerified : Return "Verified"
			Case Else : Return "Unknown"
		End Select
	End Function


	Public ReadOnly Property ObsTypeAsString() As String
		Get
			Return TagObservation.ObservationTypeToString(Me.ObsType)
		End Get
	End Property

	''' <summary>
	''' Converts the string to the equivelant ObservationType.
	''' </summary>
	''' <param name="value">The string to convert.</param>
	Public Sub SetObsType(ByVal value As String)
		Select Case value
			Case "Initialize" : Me.ObsType = ObservationType.Initialize
			Case "Pass" : Me.ObsType = ObservationType.ScrewTorquePass
			Case "Fail" : Me.ObsType = ObservationType.ScrewTorqueFail
			Case "Error" : Me.ObsType = ObservationType.FailedTag
			Case "Visibility" : Me.ObsType = ObservationType.Visibility
			Case "Kill" : Me.ObsType = ObservationType.Kill
			Case "Verified" : Me.ObsType = ObservationType.TagVerified
			' Any unrecognised text, including Nothing, becomes Unknown.
			Case Else : Me.ObsType = ObservationType.Unknown
		End Select
	End Sub

	''' <summary>
	''' Make a copy of this TagObservation.
	''' </summary>
	Public Function Clone() As TagObservation
		Dim ret As New TagObservation

		ret.IdentKey = Me.IdentKey
		ret.ObservationDate = Me.ObservationDate
		ret.mEPCData = Me.mEPCData
		ret.mTagId = Me.mTagId
		ret.RFIDTID = Me.RFIDTID
		ret.Antenna = Me.Antenna
		ret.StationName = Me.StationName
		ret.ObsType = Me.ObsType
		ret.ErrorCode = Me.ErrorCode
		Return ret
	End Function

	Public Overrides Function ToString() As String
		' ObsType is shown by its enum name, such as ScrewTorquePass, not the short text from
		' ObsTypeAsString.
		Return String.Format("{0} {1} {2} {3} {4}", Me.ObservationDate, Me.TagAsString, Me.RFIDTID, Me.StationName, Me.ObsType)
	End Function

End Class
