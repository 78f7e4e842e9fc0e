' Stand-in for the maker's vendor library (NorthernApex): EPC encodings after the GS1 EPC Tag
' Data Standard (TDS). Written from what MercuryAPITest calls. Every encoding keeps the 16-bit
' words it was decoded from, so ToHex gives the original hex back. Bits are numbered from the most
' significant bit of the first word (bit 0), as in the TDS.

Imports NorthernApex.Banjo
Imports NorthernApex.Utility

Namespace NorthernApex.RFID.EPCglobal.TDS

  ''' <summary>Base of every EPC encoding: the raw words plus a bit length.</summary>
  Public Class EPCEncoding
    Private mWords As UInt16()
    Private ReadOnly mBitLength As Integer

    ''' <summary>Copies words; bitLength may not exceed words.Length * 16.</summary>
    Protected Sub New(bitLength As Integer, words As UInt16())
      If words Is Nothing Then Throw New ArgumentNullException("words")
      If bitLength < 0 OrElse bitLength > words.Length * 16 Then
        Throw New ArgumentOutOfRangeException("bitLength", bitLength,
          String.Format("{0} words hold at most {1} bits.", words.Length, words.Length * 16))
      End If
      mWords = CType(words.Clone(), UInt16())
      mBitLength = bitLength
    End Sub

    Friend ReadOnly Property RawWords As UInt16()
      Get
        Return mWords
      End Get
    End Property

    Friend ReadOnly Property RawBitLength As Integer
      Get
        Return mBitLength
      End Get
    End Property

    ''' <summary>Uppercase hex of all words, 4 digits per word.</summary>
    Friend Function HexText() As String
      Return ArrayEx.AsString(mWords, "", "")
    End Function

    ''' <summary>A copy of the same type with its own copy of the words.</summary>
    Public Overridable Function Clone() As EPCEncoding
      Dim c As EPCEncoding = CType(Me.MemberwiseClone(), EPCEncoding)
      c.mWords = CType(mWords.Clone(), UInt16())
      Return c
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("{0}[{1}]", Me.GetType().Name, HexText())
    End Function
  End Class

  ''' <summary>Plain EPC memory: words with no further meaning attached.</summary>
  Public Class EPCMemory
    Inherits EPCEncoding

    Public Sub New(bitLength As Integer, words As UInt16())
      MyBase.New(bitLength, words)
    End Sub

    ''' <summary>Hex text, 4 digits per word ("E2000001..."); FormatException otherwise.</summary>
    Public Sub New(hex As String)
      Me.New(CheckedHex(hex).Length * 4, ArrayUtility.FromUInt16(hex))
    End Sub

    Public Shared Narrowing Operator CType(hex As String) As EPCMemory
      If hex Is Nothing Then Return Nothing
      Return New EPCMemory(hex)
    End Operator

    Private Shared Function CheckedHex(hex As String) As String
      If hex Is Nothing Then Throw New ArgumentNullException("hex")
      If hex.Length = 0 Then Throw New FormatException("EPC hex text is empty.")
      Return hex
    End Function

    ''' <summary>Bit length.</summary>
    Public ReadOnly Property Length As Integer
      Get
        Return RawBitLength
      End Get
    End Property

    ''' <summary>A copy of the words.</summary>
    Public ReadOnly Property Words As UInt16()
      Get
        Return CType(RawWords.Clone(), UInt16())
      End Get
    End Property

    ''' <summary>All words as bytes, high byte first.</summary>
    Public Function ToBytes() As Byte()
      Dim w As UInt16() = RawWords
      Dim b(w.Length * 2 - 1) As Byte
      For i As Integer = 0 To w.Length - 1
        b(2 * i) = CByte(w(i) >> 8)
        b(2 * i + 1) = CByte(w(i) And &HFFUS)
      Next
      Return b
    End Function

    ''' <summary>Uppercase hex.</summary>
    Public Overrides Function ToString() As String
      Return HexText()
    End Function
  End Class

  ''' <summary>
  ''' GS1 Global Returnable Asset Identifier, 96 bits: header &amp;H33 (8), filter (3), partition (3),
  ''' company prefix + asset type (44, split by the partition table), serial (38).
  ''' A sibling of EPCMemory (VB allows no conversion operator between a base and a derived class),
  ''' reached with CType(someEPCMemory, GRAI96).
  ''' </summary>
  Public Class GRAI96
    Inherits EPCEncoding

    Friend Const Header As Integer = &H33

    ' GS1 partition table for GRAI-96 (also SGTIN-96): company prefix bits and digits, asset type bits.
    Friend Shared ReadOnly CompanyPrefixBits As Integer() = {40, 37, 34, 30, 27, 24, 20}
    Friend Shared ReadOnly CompanyPrefixDigits As Integer() = {12, 11, 10, 9, 8, 7, 6}
    Friend Shared ReadOnly AssetTypeBits As Integer() = {4, 7, 10, 14, 17, 20, 24}

    Private ReadOnly mFilter As Byte
    Private ReadOnly mPartition As Byte
    Private ReadOnly mCompanyPrefix As UInt64
    Private ReadOnly mAssetType As UInt64
    Private ReadOnly mSerial As UInt64

    Private Sub New(bitLength As Integer, words As UInt16())
      MyBase.New(bitLength, words)
      mFilter = CByte(EPCBits.GetBits(words, 8, 3))
      mPartition = CByte(EPCBits.GetBits(words, 11, 3))
      Dim cpBits As Integer = CompanyPrefixBits(mPartition)
      mCompanyPrefix = EPCBits.GetBits(words, 14, cpBits)
      mAssetType = EPCBits.GetBits(words, 14 + cpBits, AssetTypeBits(mPartition))
      mSerial = EPCBits.GetBits(words, 58, 38)
    End Sub

    ''' <summary>Decodes the GRAI-96 fields; InvalidCastException if there are too few bits or the partition is undefined.</summary>
    Public Shared Narrowing Operator CType(m As EPCMemory) As GRAI96
      If m Is Nothing Then Return Nothing
      Dim w As UInt16() = m.RawWords
      If w.Length < 6 Then
        Throw New InvalidCastException(String.Format("EPC {0} has {1} bits; GRAI-96 needs 96.", m, w.Length * 16))
      End If
      ' The header is not checked: the fields are read as GRAI-96 whatever the first byte says.
      If EPCBits.GetBits(w, 11, 3) > 6UL Then
        Throw New InvalidCastException(String.Format("EPC {0} has GRAI-96 partition 7, which is not defined.", m))
      End If
      Return New GRAI96(m.RawBitLength, w)
    End Operator

    Public ReadOnly Property Filter As Byte
      Get
        Return mFilter
      End Get
    End Property

    Public ReadOnly Property Partition As Byte
      Get
        Return mPartition
      End Get
    End Property

    Public ReadOnly Property CompanyPrefix As UInt64
      Get
        Return mCompanyPrefix
      End Get
    End Property

    ''' <summary>The asset type field (the TDS name is Asset Type).</summary>
    Public ReadOnly Property IndividualAssetReference As UInt64
      Get
        Return mAssetType
      End Get
    End Property

    Public ReadOnly Property SerialNumber As UInt64
      Get
        Return mSerial
      End Get
    End Property

    ''' <summary>
    ''' Encodes the fields into 96 bits under the GRAI-96 header &amp;H33. Throws
    ''' ArgumentOutOfRangeException for a field that does not fit.
    ''' </summary>
    Public Shared Function FromFields(filter As Byte, partition As Byte, companyPrefix As UInt64,
                                      individualAssetReference As UInt64, serial As UInt64) As EPCMemory
      If filter > 7 Then Throw New ArgumentOutOfRangeException("filter", filter, "Filter is 3 bits (0-7).")
      If partition > 6 Then Throw New ArgumentOutOfRangeException("partition", partition, "Partition is 0-6.")
      Dim cpBits As Integer = CompanyPrefixBits(partition)
      Dim arBits As Integer = AssetTypeBits(partition)
      If companyPrefix >= (1UL << cpBits) Then
        Throw New ArgumentOutOfRangeException("companyPrefix", companyPrefix, String.Format("Partition {0} allows {1} bits.", partition, cpBits))
      End If
      If individualAssetReference >= (1UL << arBits) Then
        Throw New ArgumentOutOfRangeException("individualAssetReference", individualAssetReference, String.Format("Partition {0} allows {1} bits.", partition, arBits))
      End If
      If serial >= (1UL << 38) Then
        Throw New ArgumentOutOfRangeException("serial", serial, "Serial is 38 bits.")
      End If
      Dim w(5) As UInt16
      EPCBits.SetBits(w, 0, 8, CULng(Header))
      EPCBits.SetBits(w, 8, 3, filter)
      EPCBits.SetBits(w, 11, 3, partition)
      EPCBits.SetBits(w, 14, cpBits, companyPrefix)
      EPCBits.SetBits(w, 14 + cpBits, arBits, individualAssetReference)
      EPCBits.SetBits(w, 58, 38, serial)
      Return New EPCMemory(96, w)
    End Function

    ''' <summary>Tag URI, e.g. urn:epc:tag:grai-96:1.0614141.12345.5678</summary>
    Public Overrides Function ToString() As String
      Dim cpDigits As Integer = CompanyPrefixDigits(mPartition)
      Dim assetDigits As Integer = 12 - cpDigits
      Dim asset As String = If(assetDigits = 0, "", mAssetType.ToString().PadLeft(assetDigits, "0"c))
      Return String.Format("urn:epc:tag:grai-96:{0}.{1}.{2}.{3}", mFilter,
                           mCompanyPrefix.ToString().PadLeft(cpDigits, "0"c), asset, mSerial)
    End Function
  End Class

  ''' <summary>Parsing and printing of EPC hex text.</summary>
  Public Module TagDataStandard

    ''' <summary>
    ''' Parses hex text (4 digits per word, either case) into the most specific encoding its header
    ''' names: GRAI96 (&amp;H33, 96 bits), EVXA96 (&amp;HE5, 96 bits), VALVE128 (&amp;HE6, 128 bits),
    ''' otherwise EPCMemory. Returns False, with tag Nothing, for anything else.
    ''' </summary>
    Public Function TryParseEPC(s As String, ByRef tag As EPCEncoding) As Boolean
      tag = Nothing
      If Not ByteArrayUtility.IsHex(s) OrElse s.Length Mod 4 <> 0 Then Return False
      Dim mem As New EPCMemory(s)
      Dim w As UInt16() = mem.RawWords
      Dim hdr As Integer = w(0) >> 8
      If hdr = GRAI96.Header AndAlso w.Length = 6 AndAlso EPCBits.GetBits(w, 11, 3) <= 6UL Then
        tag = CType(mem, GRAI96)
      ElseIf hdr = EVXA96.Header AndAlso w.Length = 6 Then
        tag = New EVXA96(w)
      ElseIf hdr = VALVE128.Header AndAlso w.Length = 8 Then
        tag = New VALVE128(w)
      Else
        tag = mem
      End If
      Return True
    End Function

    ''' <summary>Uppercase hex of the encoding's words; Nothing for Nothing.</summary>
    Public Function ToHex(tag As EPCEncoding) As String
      If tag Is Nothing Then Return Nothing
      Return tag.HexText()
    End Function

  End Module

  ''' <summary>Bit fields within big-endian words; bit 0 is the top bit of word 0.</summary>
  Friend Module EPCBits

    Friend Function GetBits(words As UInt16(), start As Integer, count As Integer) As UInt64
      Dim v As UInt64 = 0
      For i As Integer = start To start + count - 1
        Dim bit As Integer = (words(i \ 16) >> (15 - (i Mod 16))) And 1
        v = (v << 1) Or CULng(bit)
      Next
      Return v
    End Function

    Friend Sub SetBits(words As UInt16(), start As Integer, count As Integer, value As UInt64)
      For k As Integer = 0 To count - 1
        Dim i As Integer = start + count - 1 - k
        Dim mask As Integer = 1 << (15 - (i Mod 16))
        If ((value >> k) And 1UL) <> 0UL Then
          words(i \ 16) = CUShort(words(i \ 16) Or mask)
        Else
          words(i \ 16) = CUShort(words(i \ 16) And Not mask And &HFFFF)
        End If
      Next
    End Sub

  End Module

End Namespace
