' Stand-in for the maker's vendor library (NorthernApex): byte, word and hex helpers.
' Written from what MercuryAPITest calls; all multi-byte values are big-endian (network order).

Imports System.Collections.Generic
Imports System.Text

Namespace NorthernApex.Utility

  ''' <summary>Reads big-endian values from a byte array, front to back.</summary>
  Public Class ByteReader
    Private ReadOnly mData As Byte()
    Private mPosition As Integer

    Public Sub New(data As Byte())
      If data Is Nothing Then Throw New ArgumentNullException("data")
      mData = data
    End Sub

    ''' <summary>Reads count 16-bit words, each high byte first.</summary>
    Public Function ReadUInt16Array(count As Integer) As UInt16()
      If count < 0 Then Throw New ArgumentOutOfRangeException("count")
      If mPosition + count * 2 > mData.Length Then
        Throw New IO.EndOfStreamException(String.Format(
          "ByteReader: {0} words need {1} bytes, only {2} left.", count, count * 2, mData.Length - mPosition))
      End If
      Dim words(count - 1) As UInt16
      For i As Integer = 0 To count - 1
        words(i) = CUShort((CInt(mData(mPosition)) << 8) Or mData(mPosition + 1))
        mPosition += 2
      Next
      Return words
    End Function
  End Class

  ''' <summary>Collects big-endian values into a byte array.</summary>
  Public Class ByteWriter
    Private ReadOnly mData As New List(Of Byte)

    Public Sub New()
    End Sub

    Public Sub WriteUInt32(value As UInt32)
      For shift As Integer = 24 To 0 Step -8
        mData.Add(CByte((value >> shift) And &HFFUI))
      Next
    End Sub

    Public Sub WriteUInt64(value As UInt64)
      For shift As Integer = 56 To 0 Step -8
        mData.Add(CByte((value >> shift) And &HFFUL))
      Next
    End Sub

    Public Function ToArray() As Byte()
      Return mData.ToArray()
    End Function
  End Class

  Public NotInheritable Class ByteArrayUtility
    Private Sub New()
    End Sub

    ''' <summary>"0A1b" -> {&amp;H0A, &amp;H1B}. Throws FormatException for an odd length or a non-hex character.</summary>
    Public Shared Function FromHexString(hex As String) As Byte()
      If hex Is Nothing Then Throw New ArgumentNullException("hex")
      If hex.Length Mod 2 <> 0 Then
        Throw New FormatException("Hex text must have an even number of digits: """ & hex & """")
      End If
      Dim bytes(hex.Length \ 2 - 1) As Byte
      For i As Integer = 0 To bytes.Length - 1
        bytes(i) = CByte((HexDigit(hex, 2 * i) << 4) Or HexDigit(hex, 2 * i + 1))
      Next
      Return bytes
    End Function

    Private Shared Function HexDigit(hex As String, index As Integer) As Integer
      Dim c As Char = hex(index)
      Select Case c
        Case "0"c To "9"c : Return AscW(c) - AscW("0"c)
        Case "A"c To "F"c : Return AscW(c) - AscW("A"c) + 10
        Case "a"c To "f"c : Return AscW(c) - AscW("a"c) + 10
      End Select
      Throw New FormatException(String.Format("Not a hex digit at position {0}: ""{1}""", index, hex))
    End Function

    ''' <summary>True when the text is non-empty and made only of hex digits.</summary>
    Friend Shared Function IsHex(text As String) As Boolean
      If String.IsNullOrEmpty(text) Then Return False
      For Each c As Char In text
        If Not Uri.IsHexDigit(c) Then Return False
      Next
      Return True
    End Function
  End Class

  Public NotInheritable Class ArrayUtility
    Private Sub New()
    End Sub

    ''' <summary>Hex text to big-endian 16-bit words: "00000000" -> {0, 0}. The length must be a multiple of 4.</summary>
    Public Shared Function FromUInt16(hex As String) As UInt16()
      If hex Is Nothing Then Throw New ArgumentNullException("hex")
      If hex.Length Mod 4 <> 0 Then
        Throw New FormatException("Hex text must be a whole number of 16-bit words (4 digits each): """ & hex & """")
      End If
      Return New ByteReader(ByteArrayUtility.FromHexString(hex)).ReadUInt16Array(hex.Length \ 4)
    End Function
  End Class

  Public NotInheritable Class ArrayEx
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each word as 4 uppercase hex digits, preceded by prefix and joined by separator:
    ''' AsString({&amp;HE200, 1}, "", "") = "E2000001"; AsString({&amp;HE200, 1}, " ", "0x") = "0xE200 0x0001".
    ''' Nothing gives an empty string.
    ''' </summary>
    Public Shared Function AsString(values As UInt16(), separator As String, prefix As String) As String
      If values Is Nothing Then Return String.Empty
      Dim sb As New StringBuilder()
      For i As Integer = 0 To values.Length - 1
        If i > 0 Then sb.Append(separator)
        sb.Append(prefix).Append(values(i).ToString("X4"))
      Next
      Return sb.ToString()
    End Function
  End Class

End Namespace
