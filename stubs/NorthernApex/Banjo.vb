' Stand-in for the maker's vendor library (NorthernApex): the Banjo application layer and the
' maker's two own tag encodings. Written from what MercuryAPITest calls; the layouts below are
' this stand-in's own design, not a published format.
'
' Both layouts share word 0 (bits numbered from the top bit of word 0):
'   bits 0-7    header: &HE5 = EVXA96, &HE6 = VALVE128 (values GS1 leaves unassigned)
'   bit  8      USER summary valid      bit 10  RES summary valid
'   bit  9      TID summary valid       bit 11  EPC part valid
'   bits 12-15  reserved (kept, not interpreted)
' then
'   word 1      TagUSER summary (16 bits)
'   word 2      TagTID  summary (16 bits)
'   word 3      TagRES  summary (16 bits)
'   EVXA96   (96 bits,  6 words): words 4-5 EPC part, 32 bits -> TagEPC  8 hex digits
'   VALVE128 (128 bits, 8 words): words 4-7 EPC part, 64 bits -> TagEPC 16 hex digits
' Example: E5D0 1234 5678 0000 DEADBEEF is an EVXA96 with USER=&H1234, TID=&H5678, RES=0,
' TagEPC "DEADBEEF", and every summary valid except RES (flag nibble D = 1101).

Imports NorthernApex.RFID.EPCglobal.TDS
Imports NorthernApex.Utility

Namespace NorthernApex.Banjo

  ''' <summary>Application start-up hook.</summary>
  Public NotInheritable Class ApplicationBanjo
    Private Shared sInitialized As Boolean
    Private Shared ReadOnly sLock As New Object()

    Private Sub New()
    End Sub

    ''' <summary>Marks the Banjo layer ready; later calls do nothing. Nothing else needs setting up.</summary>
    Public Shared Sub Initialize()
      SyncLock sLock
        If sInitialized Then Return
        sInitialized = True
      End SyncLock
      Logger.Log(Logger.LogLevel.Debug, "Banjo: application initialized")
    End Sub
  End Class

  ''' <summary>The fields both vendor layouts share (see the file header).</summary>
  Friend Structure BanjoFields
    Friend TagUSER As UShort
    Friend TagTID As UShort
    Friend TagRES As UShort
    Friend TagEPC As String
    Friend ValidUSER As UShort
    Friend ValidTID As UShort
    Friend ValidRES As UShort
    Friend ValidEPC As UShort

    Friend Shared Function Decode(words As UInt16()) As BanjoFields
      Dim f As New BanjoFields()
      f.ValidUSER = CUShort(EPCBits.GetBits(words, 8, 1))
      f.ValidTID = CUShort(EPCBits.GetBits(words, 9, 1))
      f.ValidRES = CUShort(EPCBits.GetBits(words, 10, 1))
      f.ValidEPC = CUShort(EPCBits.GetBits(words, 11, 1))
      f.TagUSER = words(1)
      f.TagTID = words(2)
      f.TagRES = words(3)
      Dim epcPart(words.Length - 5) As UInt16
      Array.Copy(words, 4, epcPart, 0, epcPart.Length)
      f.TagEPC = ArrayEx.AsString(epcPart, "", "")
      Return f
    End Function

    Friend Function Describe(name As String, hex As String) As String
      Return String.Format("{0}[{1}] USER={2:X4}{3} TID={4:X4}{5} RES={6:X4}{7} EPC={8}{9}",
                           name, hex, TagUSER, Mark(ValidUSER), TagTID, Mark(ValidTID),
                           TagRES, Mark(ValidRES), TagEPC, Mark(ValidEPC))
    End Function

    Private Shared Function Mark(valid As UShort) As String
      Return If(valid <> 0, "", "(invalid)")
    End Function
  End Structure

  ''' <summary>The maker's 96-bit tag layout, header &amp;HE5 (see the file header).</summary>
  Public Class EVXA96
    Inherits EPCEncoding

    Friend Const Header As Integer = &HE5
    Private ReadOnly mF As BanjoFields

    ''' <summary>words: 6 words whose header byte is &amp;HE5 (TDS.TryParseEPC checks this).</summary>
    Friend Sub New(words As UInt16())
      MyBase.New(96, words)
      mF = BanjoFields.Decode(words)
    End Sub

    Public ReadOnly Property TagUSER As UShort
      Get
        Return mF.TagUSER
      End Get
    End Property
    Public ReadOnly Property TagTID As UShort
      Get
        Return mF.TagTID
      End Get
    End Property
    Public ReadOnly Property TagRES As UShort
      Get
        Return mF.TagRES
      End Get
    End Property
    ''' <summary>The EPC part as 8 uppercase hex digits.</summary>
    Public ReadOnly Property TagEPC As String
      Get
        Return mF.TagEPC
      End Get
    End Property
    ''' <summary>1 when the USER summary is valid, else 0.</summary>
    Public ReadOnly Property IsValidUSER As UShort
      Get
        Return mF.ValidUSER
      End Get
    End Property
    Public ReadOnly Property IsValidTID As UShort
      Get
        Return mF.ValidTID
      End Get
    End Property
    Public ReadOnly Property IsValidRES As UShort
      Get
        Return mF.ValidRES
      End Get
    End Property
    Public ReadOnly Property IsValidEPC As UShort
      Get
        Return mF.ValidEPC
      End Get
    End Property

    Public Overrides Function ToString() As String
      Return mF.Describe("EVXA96", HexText())
    End Function
  End Class

  ''' <summary>The maker's 128-bit valve tag layout, header &amp;HE6 (see the file header).</summary>
  Public Class VALVE128
    Inherits EPCEncoding

    Friend Const Header As Integer = &HE6
    Private ReadOnly mF As BanjoFields

    ''' <summary>words: 8 words whose header byte is &amp;HE6 (TDS.TryParseEPC checks this).</summary>
    Friend Sub New(words As UInt16())
      MyBase.New(128, words)
      mF = BanjoFields.Decode(words)
    End Sub

    Public ReadOnly Property TagUSER As UShort
      Get
        Return mF.TagUSER
      End Get
    End Property
    Public ReadOnly Property TagTID As UShort
      Get
        Return mF.TagTID
      End Get
    End Property
    Public ReadOnly Property TagRES As UShort
      Get
        Return mF.TagRES
      End Get
    End Property
    ''' <summary>The EPC part as 16 uppercase hex digits.</summary>
    Public ReadOnly Property TagEPC As String
      Get
        Return mF.TagEPC
      End Get
    End Property
    ''' <summary>1 when the USER summary is valid, else 0.</summary>
    Public ReadOnly Property IsValidUSER As UShort
      Get
        Return mF.ValidUSER
      End Get
    End Property
    Public ReadOnly Property IsValidTID As UShort
      Get
        Return mF.ValidTID
      End Get
    End Property
    Public ReadOnly Property IsValidRES As UShort
      Get
        Return mF.ValidRES
      End Get
    End Property
    Public ReadOnly Property IsValidEPC As UShort
      Get
        Return mF.ValidEPC
      End Get
    End Property

    Public Overrides Function ToString() As String
      Return mF.Describe("VALVE128", HexText())
    End Function
  End Class

End Namespace
