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

  ''' <summary>
  ''' The fields both vendor layouts share (see the file header), decoded from the words. The
  ''' IsValid flags are 1 when that summary is valid, else 0.
  ''' </summary>
  Public MustInherit Class BanjoEncoding
    Inherits EPCEncoding

    Public ReadOnly Property TagUSER As UShort
    Public ReadOnly Property TagTID As UShort
    Public ReadOnly Property TagRES As UShort
    ''' <summary>The EPC part in uppercase hex: 8 digits for EVXA96, 16 for VALVE128.</summary>
    Public ReadOnly Property TagEPC As String
    Public ReadOnly Property IsValidUSER As UShort
    Public ReadOnly Property IsValidTID As UShort
    Public ReadOnly Property IsValidRES As UShort
    Public ReadOnly Property IsValidEPC As UShort

    Friend Sub New(bitLength As Integer, words As UInt16())
      MyBase.New(bitLength, words)
      IsValidUSER = CUShort(EPCBits.GetBits(words, 8, 1))
      IsValidTID = CUShort(EPCBits.GetBits(words, 9, 1))
      IsValidRES = CUShort(EPCBits.GetBits(words, 10, 1))
      IsValidEPC = CUShort(EPCBits.GetBits(words, 11, 1))
      TagUSER = words(1)
      TagTID = words(2)
      TagRES = words(3)
      Dim epcPart(words.Length - 5) As UInt16
      Array.Copy(words, 4, epcPart, 0, epcPart.Length)
      TagEPC = ArrayEx.AsString(epcPart, "", "")
    End Sub

    Public Overrides Function ToString() As String
      Return String.Format("{0}[{1}] USER={2:X4}{3} TID={4:X4}{5} RES={6:X4}{7} EPC={8}{9}",
                           Me.GetType().Name, HexText(), TagUSER, Mark(IsValidUSER), TagTID, Mark(IsValidTID),
                           TagRES, Mark(IsValidRES), TagEPC, Mark(IsValidEPC))
    End Function

    Private Shared Function Mark(valid As UShort) As String
      Return If(valid <> 0, "", "(invalid)")
    End Function
  End Class

  ''' <summary>The maker's 96-bit tag layout, header &amp;HE5 (see the file header).</summary>
  Public Class EVXA96
    Inherits BanjoEncoding

    Friend Const Header As Integer = &HE5

    ''' <summary>words: 6 words whose header byte is &amp;HE5 (TDS.TryParseEPC checks this).</summary>
    Friend Sub New(words As UInt16())
      MyBase.New(96, words)
    End Sub
  End Class

  ''' <summary>The maker's 128-bit valve tag layout, header &amp;HE6 (see the file header).</summary>
  Public Class VALVE128
    Inherits BanjoEncoding

    Friend Const Header As Integer = &HE6

    ''' <summary>words: 8 words whose header byte is &amp;HE6 (TDS.TryParseEPC checks this).</summary>
    Friend Sub New(words As UInt16())
      MyBase.New(128, words)
    End Sub
  End Class

End Namespace
