' Stands in for the reader device itself (the UHF RFID reader hardware and the Gen2 tags in
' its field). It is a small simulation, not a driver: the text file named by the environment
' variable READER_STANDIN describes the attached reader(s) and tags; the format is documented
' at the top of stubs/reader-standin.txt. The file is read lazily, once per path, and all state
' (EPC writes, kills, baud rate, tag buffer, loaded firmware) lives in memory for the process;
' when the file changes, the next operation takes the readers' tag lines from it again.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports NorthernApex.RFID.EPCglobal.TDS
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.Utility

Namespace NorthernApex.StandIn

    ''' <summary>Everything one reader file describes, with its state for the life of the process.</summary>
    Friend NotInheritable Class StandInField

        Public Const EnvironmentVariable As String = "READER_STANDIN"

        Private Shared ReadOnly sLock As New Object()
        Private Shared ReadOnly sLoaded As New Dictionary(Of String, StandInField)(StringComparer.Ordinal)
        Private Shared ReadOnly sReported As New HashSet(Of String)(StringComparer.Ordinal)

        Public ReadOnly FilePath As String
        Public ReadOnly Readers As New List(Of StandInReader)()
        ''' <summary>Nothing when the file loaded; otherwise why nothing is attached.</summary>
        Public LoadError As String
        ''' <summary>The file's content the tag lines were last taken from.</summary>
        Private mText As String

        Private Sub New(path As String)
            FilePath = path
        End Sub

        ''' <summary>
        ''' The field READER_STANDIN names now, or Nothing when it is unset or empty. A file that
        ''' fails to load gives a field with no readers and a LoadError; it is not kept, so a
        ''' corrected file is picked up on the next call.
        ''' </summary>
        Public Shared Function Current() As StandInField
            Dim raw As String = Environment.GetEnvironmentVariable(EnvironmentVariable)
            If raw Is Nothing OrElse raw.Trim().Length = 0 Then Return Nothing
            SyncLock sLock
                Dim full As String
                Try
                    full = Path.GetFullPath(raw.Trim())
                Catch ex As Exception
                    Dim bad As New StandInField(raw.Trim())
                    bad.LoadError = "READER_STANDIN is not a usable path (" & ex.Message & ")"
                    ReportOnce(bad)
                    Return bad
                End Try
                Dim f As StandInField = Nothing
                If sLoaded.TryGetValue(full, f) Then f.Refresh() : Return f
                f = Load(full)
                If f.LoadError Is Nothing Then
                    sLoaded(full) = f
                Else
                    ReportOnce(f)
                End If
                Return f
            End SyncLock
        End Function

        ''' <summary>
        ''' When the file changed, each reader (matched by serial number or port) takes its tag
        ''' lines from it; a file that no longer loads leaves the field as it was.
        ''' </summary>
        Public Sub Refresh()
            SyncLock sLock
                Dim text As String = Nothing
                Try
                    text = File.ReadAllText(FilePath)
                Catch
                End Try
                If text = mText Then Return
                Dim fresh As StandInField = Load(FilePath)
                If fresh.LoadError IsNot Nothing Then ReportOnce(fresh) : Return
                mText = fresh.mText
                For Each r As StandInReader In Readers
                    Dim match As StandInReader = If(fresh.FindBySerial(r.Serial), fresh.FindByPort(r.Port))
                    r.TakeTags(If(match Is Nothing, New List(Of StandInTag)(), match.Tags))
                Next
            End SyncLock
        End Sub

        Private Shared Sub ReportOnce(f As StandInField)
            If sReported.Add(f.FilePath & ChrW(0) & f.LoadError) Then
                Try
                    Console.Error.WriteLine("reader stand-in: " & f.LoadError)
                Catch
                End Try
            End If
        End Sub

        ''' <summary>Readers reachable through FTDI (those with a serial number), in file order.</summary>
        Public Function FtdiReaders() As List(Of StandInReader)
            Dim l As New List(Of StandInReader)()
            For Each r As StandInReader In Readers
                If r.Serial IsNot Nothing Then l.Add(r)
            Next
            Return l
        End Function

        Public Function FindBySerial(serial As String) As StandInReader
            If serial Is Nothing Then Return Nothing
            For Each r As StandInReader In Readers
                If r.Serial IsNot Nothing AndAlso String.Equals(r.Serial, serial.Trim(), StringComparison.OrdinalIgnoreCase) Then Return r
            Next
            Return Nothing
        End Function

        Public Function FindByPort(port As String) As StandInReader
            If port Is Nothing Then Return Nothing
            For Each r As StandInReader In Readers
                If r.Port IsNot Nothing AndAlso String.Equals(r.Port, port.Trim(), StringComparison.OrdinalIgnoreCase) Then Return r
            Next
            Return Nothing
        End Function

        ' ------------------------------------------------------------------ file parsing

        Private Shared ReadOnly ReaderKeys As String() = {"serial", "id", "description", "port", "baud", "model", "firmware", "bootloader", "hardware", "builddate", "protocols", "chipid", "ports", "minpower", "maxpower", "flags", "type", "locid"}
        Private Shared ReadOnly TagKeys As String() = {"epc", "tid", "rssi", "antenna", "killpassword", "accesspassword"}

        Private Shared Function Load(path As String) As StandInField
            Dim f As New StandInField(path)
            Dim lines As String()
            Try
                f.mText = File.ReadAllText(path)
                lines = f.mText.Split({ControlChars.CrLf, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.None)
            Catch ex As Exception
                f.LoadError = path & ": cannot read the reader file (" & ex.Message & ")"
                Return f
            End Try
            Dim current As StandInReader = Nothing
            For i As Integer = 0 To lines.Length - 1
                Dim kind As String = Nothing
                Dim fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim err As String = Nothing
                If Not Tokenize(lines(i), kind, fields, err) Then
                    f.LoadError = String.Format("{0}:{1}: {2}", path, i + 1, err)
                    Exit For
                End If
                If kind Is Nothing Then Continue For
                Select Case kind.ToLowerInvariant()
                    Case "reader"
                        current = ParseReader(fields, f, err)
                        If current IsNot Nothing Then f.Readers.Add(current) : current.Field = f
                    Case "tag"
                        If current Is Nothing Then
                            err = "a tag line must follow the reader line it belongs to"
                        Else
                            Dim t As StandInTag = ParseTag(fields, current, err)
                            If t IsNot Nothing Then current.Tags.Add(t)
                        End If
                    Case Else
                        err = "unknown line kind '" & kind & "' (expected reader or tag)"
                End Select
                If err IsNot Nothing Then
                    f.LoadError = String.Format("{0}:{1}: {2}", path, i + 1, err)
                    Exit For
                End If
            Next
            If f.LoadError IsNot Nothing Then f.Readers.Clear()
            Return f
        End Function

        ''' <summary>Splits "kind key=value key=&quot;quoted value&quot; # comment". A blank or comment line gives kind Nothing.</summary>
        Private Shared Function Tokenize(line As String, ByRef kind As String, fields As Dictionary(Of String, String), ByRef err As String) As Boolean
            Dim tokens As New List(Of String)()
            Dim sb As New StringBuilder()
            Dim inQuotes As Boolean = False
            Dim inToken As Boolean = False
            For Each c As Char In line
                If inQuotes Then
                    If c = """"c Then inQuotes = False Else sb.Append(c)
                ElseIf c = "#"c Then
                    Exit For
                ElseIf c = """"c Then
                    inQuotes = True : inToken = True
                ElseIf Char.IsWhiteSpace(c) Then
                    If inToken Then tokens.Add(sb.ToString()) : sb.Clear() : inToken = False
                Else
                    sb.Append(c) : inToken = True
                End If
            Next
            If inQuotes Then err = "unterminated quoted value" : Return False
            If inToken Then tokens.Add(sb.ToString())
            If tokens.Count = 0 Then kind = Nothing : Return True
            kind = tokens(0)
            If kind.Contains("=") Then err = "a line starts with its kind (reader or tag), not with '" & kind & "'" : Return False
            For k As Integer = 1 To tokens.Count - 1
                Dim eq As Integer = tokens(k).IndexOf("="c)
                If eq <= 0 Then err = "expected key=value, found '" & tokens(k) & "'" : Return False
                Dim key As String = tokens(k).Substring(0, eq)
                If fields.ContainsKey(key) Then err = "key '" & key & "' given twice" : Return False
                fields(key) = tokens(k).Substring(eq + 1)
            Next
            Return True
        End Function

        Private Shared Function CheckKeys(fields As Dictionary(Of String, String), allowed As String(), ByRef err As String) As Boolean
            For Each key As String In fields.Keys
                If Array.IndexOf(allowed, key.ToLowerInvariant()) < 0 Then
                    err = "unknown key '" & key & "' (allowed: " & String.Join(", ", allowed) & ")"
                    Return False
                End If
            Next
            Return True
        End Function

        Private Shared Function ParseReader(fields As Dictionary(Of String, String), f As StandInField, ByRef err As String) As StandInReader
            If Not CheckKeys(fields, ReaderKeys, err) Then Return Nothing
            Dim r As New StandInReader()
            Dim s As String = Nothing

            If fields.TryGetValue("serial", s) AndAlso s.Length > 0 Then r.Serial = s
            If fields.TryGetValue("port", s) AndAlso s.Length > 0 Then r.Port = s
            If r.Serial Is Nothing AndAlso r.Port Is Nothing Then err = "a reader needs serial= (FTDI) and/or port= (COM name)" : Return Nothing
            If r.Serial IsNot Nothing AndAlso f.FindBySerial(r.Serial) IsNot Nothing Then err = "serial " & r.Serial & " is used by an earlier reader" : Return Nothing
            If r.Port IsNot Nothing AndAlso f.FindByPort(r.Port) IsNot Nothing Then err = "port " & r.Port & " is used by an earlier reader" : Return Nothing

            If fields.TryGetValue("id", s) Then
                If Not TryHex32(s, r.DeviceId) Then err = "id must be hex (e.g. 0403A629), got '" & s & "'" : Return Nothing
            ElseIf r.Serial IsNot Nothing Then
                err = "a reader with serial= (an FTDI device) needs id= (hex)" : Return Nothing
            End If
            If fields.TryGetValue("flags", s) AndAlso Not TryHex32(s, r.Flags) Then err = "flags must be hex" : Return Nothing
            If fields.TryGetValue("type", s) AndAlso Not TryHex32(s, r.DeviceType) Then err = "type must be hex" : Return Nothing
            If fields.TryGetValue("locid", s) AndAlso Not TryHex32(s, r.LocId) Then err = "locid must be hex" : Return Nothing
            If fields.TryGetValue("chipid", s) AndAlso Not TryHex32(s, r.ChipId) Then err = "chipid must be hex" : Return Nothing

            r.CurrentBaud = StandInReader.FactoryBaud
            If fields.TryGetValue("baud", s) Then
                If Not Integer.TryParse(s, NumberStyles.None, CultureInfo.InvariantCulture, r.CurrentBaud) OrElse Array.IndexOf(StandInReader.SupportedBauds, r.CurrentBaud) < 0 Then
                    err = "baud must be one of " & String.Join(",", StandInReader.SupportedBauds) & ", got '" & s & "'" : Return Nothing
                End If
            End If

            If Not fields.TryGetValue("model", s) Then err = "a reader needs model= (a HardwareVersions name, e.g. M6e_NANO)" : Return Nothing
            Dim model As HardwareVersions
            If Not [Enum].TryParse(s, True, model) OrElse Not [Enum].IsDefined(GetType(HardwareVersions), model) OrElse Char.IsDigit(s(0)) Then
                err = "model must be one of " & String.Join(", ", [Enum].GetNames(GetType(HardwareVersions))) & ", got '" & s & "'" : Return Nothing
            End If
            r.Model = model

            If Not fields.TryGetValue("firmware", s) Then err = "a reader needs firmware= (a version such as 1.3.0.100)" : Return Nothing
            Dim v As Version = Nothing
            If Not Version.TryParse(s, v) Then err = "firmware must be a version such as 1.3.0.100, got '" & s & "'" : Return Nothing
            r.Firmware = s

            If fields.TryGetValue("description", s) Then r.Description = s
            If fields.TryGetValue("bootloader", s) Then r.Bootloader = s
            If fields.TryGetValue("hardware", s) Then r.Hardware = s
            If fields.TryGetValue("builddate", s) Then r.BuildDate = s
            If fields.TryGetValue("protocols", s) Then r.Protocols = s

            If Not fields.TryGetValue("ports", s) Then err = "a reader needs ports= (antenna port numbers, e.g. 1,2)" : Return Nothing
            For Each part As String In s.Split(","c)
                Dim p As Integer
                If Not Integer.TryParse(part.Trim(), NumberStyles.None, CultureInfo.InvariantCulture, p) OrElse p < 1 OrElse r.Ports.Contains(p) Then
                    err = "ports must be distinct port numbers from 1 up, comma separated, got '" & s & "'" : Return Nothing
                End If
                r.Ports.Add(p)
            Next

            If Not fields.TryGetValue("minpower", s) OrElse Not Integer.TryParse(s, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, r.MinPower) Then
                err = "a reader needs minpower= (centi-dBm, an integer)" : Return Nothing
            End If
            If Not fields.TryGetValue("maxpower", s) OrElse Not Integer.TryParse(s, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, r.MaxPower) Then
                err = "a reader needs maxpower= (centi-dBm, an integer)" : Return Nothing
            End If
            If r.MinPower > r.MaxPower Then err = "minpower is above maxpower" : Return Nothing

            r.EnabledPorts.AddRange(r.Ports)
            r.ReadPower = r.MaxPower
            r.WritePower = r.MaxPower
            Return r
        End Function

        Private Shared Function ParseTag(fields As Dictionary(Of String, String), r As StandInReader, ByRef err As String) As StandInTag
            If Not CheckKeys(fields, TagKeys, err) Then Return Nothing
            Dim t As New StandInTag()
            Dim s As String = Nothing

            If Not fields.TryGetValue("epc", s) Then err = "a tag needs epc= (hex)" : Return Nothing
            Dim epc As Byte() = Nothing
            If Not TryHexBytes(s, epc) OrElse epc.Length = 0 OrElse epc.Length Mod 2 <> 0 OrElse epc.Length \ 2 > StandInTag.EpcCapacityWords Then
                err = "epc must be hex in whole 16-bit words (4 hex digits each), 1 to " & StandInTag.EpcCapacityWords & " words, got '" & s & "'" : Return Nothing
            End If
            t.SetEpc(epc)

            t.Tid = New Byte() {}
            If fields.TryGetValue("tid", s) Then
                If Not TryHexBytes(s, t.Tid) OrElse t.Tid.Length Mod 2 <> 0 Then err = "tid must be hex in whole 16-bit words, got '" & s & "'" : Return Nothing
            End If

            If Not fields.TryGetValue("rssi", s) OrElse Not Integer.TryParse(s, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, t.Rssi) Then
                err = "a tag needs rssi= (dBm, an integer such as -52)" : Return Nothing
            End If
            If Not fields.TryGetValue("antenna", s) OrElse Not Integer.TryParse(s, NumberStyles.None, CultureInfo.InvariantCulture, t.Antenna) Then
                err = "a tag needs antenna= (the port it is in front of)" : Return Nothing
            End If
            If Not r.Ports.Contains(t.Antenna) Then err = "antenna " & t.Antenna & " is not one of the reader's ports" : Return Nothing
            If fields.TryGetValue("killpassword", s) AndAlso Not TryHex32(s, t.KillPassword) Then err = "killpassword must be 8 hex digits" : Return Nothing
            If fields.TryGetValue("accesspassword", s) AndAlso Not TryHex32(s, t.AccessPassword) Then err = "accesspassword must be 8 hex digits" : Return Nothing
            Return t
        End Function

        Private Shared Function StripHexPrefix(s As String) As String
            s = s.Trim()
            If s.StartsWith("0x", StringComparison.OrdinalIgnoreCase) OrElse s.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then s = s.Substring(2)
            Return s
        End Function

        Friend Shared Function TryHex32(s As String, ByRef value As UInteger) As Boolean
            s = StripHexPrefix(s)
            If s.Length = 0 OrElse s.Length > 8 Then Return False
            Return UInteger.TryParse(s, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, value)
        End Function

        Friend Shared Function TryHexBytes(s As String, ByRef value As Byte()) As Boolean
            s = StripHexPrefix(s)
            If s.Length Mod 2 <> 0 Then Return False
            Dim b(s.Length \ 2 - 1) As Byte
            For i As Integer = 0 To b.Length - 1
                If Not Byte.TryParse(s.Substring(2 * i, 2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, b(i)) Then Return False
            Next
            value = b
            Return True
        End Function

        Friend Shared Function ToHex(b As Byte()) As String
            If b Is Nothing Then Return Nothing
            Dim sb As New StringBuilder(b.Length * 2)
            For Each x As Byte In b
                sb.Append(x.ToString("X2", CultureInfo.InvariantCulture))
            Next
            Return sb.ToString()
        End Function

    End Class

    ''' <summary>One simulated reader: what the file says plus its state in this process.</summary>
    Friend NotInheritable Class StandInReader

        Public Const FactoryBaud As Integer = 9600
        Public Shared ReadOnly SupportedBauds As Integer() = {9600, 19200, 38400, 57600, 115200, 230400, 460800, 921600}

        ' From the file.
        Public Serial As String
        Public Port As String
        Public DeviceId As UInteger
        Public Flags As UInteger
        Public DeviceType As UInteger
        Public LocId As UInteger
        Public Description As String = ""
        Public Model As HardwareVersions
        Public Firmware As String = ""
        Public Bootloader As String = ""
        Public Hardware As String = ""
        Public BuildDate As String = ""
        Public Protocols As String = ""
        Public ChipId As UInteger
        Public ReadOnly Ports As New List(Of Integer)()
        Public MinPower As Integer
        Public MaxPower As Integer
        ''' <summary>The tags the file lists, in file order. Killed tags stay out of the field.</summary>
        Public ReadOnly Tags As New List(Of StandInTag)()
        ''' <summary>Every tag with a TID that has been listed, by TID, as it was last left.</summary>
        Private ReadOnly mSeen As New Dictionary(Of String, StandInTag)(StringComparer.Ordinal)
        Public Field As StandInField

        ' State changed by operations (guarded by SyncLock on the reader).
        Public CurrentBaud As Integer
        ''' <summary>The link that has the reader open, or Nothing: one link at a time, like a serial port.</summary>
        Public Owner As Object
        Public ReadOnly EnabledPorts As New List(Of Integer)()
        ''' <summary>Empty means no search list was set: every enabled port is searched.</summary>
        Public ReadOnly SearchPorts As New List(Of Integer)()
        Public Region As RegionCodes
        Public RegionSet As Boolean
        Public ReadPower As Integer
        Public WritePower As Integer
        Public UniqueByAntenna As Boolean
        Public RecordHighestRssi As Boolean
        Public ReadOnly Buffer As New List(Of BufferEntry)()
        Public ReadOnly FirmwareImage As New List(Of Byte)()
        Public ImageLoadedSinceBoot As Boolean
        Public ApplicationRunning As Boolean

        Public ReadOnly Property Name As String
            Get
                If Port IsNot Nothing AndAlso Serial IsNot Nothing Then Return Port & " (" & Serial & ")"
                If Port IsNot Nothing Then Return Port
                Return Serial
            End Get
        End Property

        Public Function PortList() As String
            Return String.Join(",", Ports)
        End Function

        ''' <summary>The ports an inventory covers: the search list within the enabled ports.</summary>
        Public Function SearchedPorts() As List(Of Integer)
            Dim l As New List(Of Integer)()
            Dim source As List(Of Integer) = If(SearchPorts.Count = 0, EnabledPorts, SearchPorts)
            For Each p As Integer In source
                If EnabledPorts.Contains(p) AndAlso Not l.Contains(p) Then l.Add(p)
            Next
            Return l
        End Function

        Public Function TagsOn(ports As List(Of Integer)) As List(Of StandInTag)
            Dim l As New List(Of StandInTag)()
            For Each t As StandInTag In Tags
                If ports.Contains(t.Antenna) AndAlso Not t.Killed Then l.Add(t)
            Next
            Return l
        End Function

        ''' <summary>Lists the file's tags now: a tag seen before (same TID) comes back as it was left, at its new place.</summary>
        Public Sub TakeTags(listed As List(Of StandInTag))
            SyncLock Me
                For Each t As StandInTag In Tags
                    If t.Tid.Length > 0 Then mSeen(StandInField.ToHex(t.Tid)) = t
                Next
                Tags.Clear()
                For Each t As StandInTag In listed
                    Dim before As StandInTag = Nothing
                    If mSeen.TryGetValue(StandInField.ToHex(t.Tid), before) Then before.Antenna = t.Antenna : before.Rssi = t.Rssi : t = before
                    Tags.Add(t)
                Next
            End SyncLock
        End Sub

        ''' <summary>Records one sighting of a tag in the tag buffer (tid: words read from the TID bank, or Nothing).</summary>
        Public Sub Record(t As StandInTag, port As Integer, tid As UInt16())
            Dim epc As Byte() = t.EpcBytes()
            Dim key As String = StandInField.ToHex(epc)
            ' Tags read together with their TID stay apart even when they share an EPC.
            If tid IsNot Nothing Then key &= "/" & ArrayEx.AsString(tid, "", "")
            If UniqueByAntenna Then key &= "@" & port.ToString(CultureInfo.InvariantCulture)
            Dim e As BufferEntry = Nothing
            For Each x As BufferEntry In Buffer
                If x.Key = key Then e = x : Exit For
            Next
            If e Is Nothing Then
                e = New BufferEntry() With {.Key = key, .Epc = epc, .Rssi = t.Rssi, .Port = port}
                Buffer.Add(e)
            ElseIf RecordHighestRssi Then
                If t.Rssi > e.Rssi Then e.Rssi = t.Rssi : e.Port = port
            Else
                e.Rssi = t.Rssi : e.Port = port
            End If
            e.ReadCount += 1
            If tid IsNot Nothing Then e.Tid = tid
        End Sub

    End Class

    ''' <summary>One entry of a reader's tag buffer.</summary>
    Friend NotInheritable Class BufferEntry
        Public Key As String
        Public Epc As Byte()
        Public Tid As UInt16()
        Public Rssi As Integer
        Public Port As Integer
        Public ReadCount As Integer
    End Class

    ''' <summary>
    ''' One simulated Gen2 tag. Memory banks: Reserved = kill password (words 0-1) and access
    ''' password (words 2-3); EPC = StoredCRC (word 0, computed), PC (word 1, whose top five bits
    ''' give the EPC length in words) and the EPC from word 2 on; TID = the file's tid, read-only;
    ''' User = none.
    ''' </summary>
    Friend NotInheritable Class StandInTag

        ''' <summary>The PC word's length field is five bits, so an EPC holds at most 31 words.</summary>
        Public Const EpcCapacityWords As Integer = 31

        Public Pc As UInt16
        Public ReadOnly EpcMemory(EpcCapacityWords - 1) As UInt16
        Public Tid As Byte()
        Public Rssi As Integer
        Public Antenna As Integer
        Public KillPassword As UInteger
        Public AccessPassword As UInteger
        Public Killed As Boolean

        Public ReadOnly Property EpcWords As Integer
            Get
                Return Pc >> 11
            End Get
        End Property

        Public Sub SetEpc(epc As Byte())
            Dim n As Integer = epc.Length \ 2
            For i As Integer = 0 To n - 1
                EpcMemory(i) = CUShort((CInt(epc(2 * i)) << 8) Or epc(2 * i + 1))
            Next
            Pc = CUShort(n << 11)
        End Sub

        Public Function EpcBytes() As Byte()
            Dim w(EpcWords - 1) As UInt16
            Array.Copy(EpcMemory, w, w.Length)
            Return New EPCMemory(w.Length * 16, w).ToBytes()
        End Function

        ''' <summary>Reads words from a bank; fails (with err) past the end of the bank's memory.</summary>
        Public Function ReadWords(bank As MemoryBank, wordAddr As Integer, wordCount As Integer, ByRef words As UInt16(), ByRef err As String) As Boolean
            Dim memory As UInt16()
            Select Case bank
                Case MemoryBank.TID
                    ReDim memory(Tid.Length \ 2 - 1)
                    For i As Integer = 0 To memory.Length - 1
                        memory(i) = CUShort((CInt(Tid(2 * i)) << 8) Or Tid(2 * i + 1))
                    Next
                ' Reads of the Reserved, EPC and User banks fail here with an error, whereas a
                ' Gen2 tag also returns its EPC bank to a Read command.
                Case Else
                    err = "this stand-in returns TID bank data only"
                    Return False
            End Select
            ' A wordCount of 0 is refused here as an overrun, whereas a Gen2 tag given WordCount 0
            ' returns the bank from wordAddr to its end.
            If wordAddr < 0 OrElse wordCount < 1 OrElse wordAddr + wordCount > memory.Length Then
                err = String.Format(CultureInfo.InvariantCulture, "memory overrun: words {0}..{1} asked, the TID bank has {2} words", wordAddr, wordAddr + wordCount - 1, memory.Length)
                Return False
            End If
            ReDim words(wordCount - 1)
            Array.Copy(memory, wordAddr, words, 0, wordCount)
            Return True
        End Function

        ''' <summary>Writes words into a bank; the tag is unchanged when the write fails.</summary>
        Public Function WriteWords(bank As MemoryBank, wordAddr As Integer, data As UInt16(), ByRef err As String) As Boolean
            Dim last As Integer = wordAddr + data.Length - 1
            Select Case bank
                Case MemoryBank.Reserved
                    If wordAddr < 0 OrElse last > 3 Then err = "memory overrun: the Reserved bank has words 0-3" : Return False
                    Dim mem As UInt16() = {CUShort(KillPassword >> 16), CUShort(KillPassword And &HFFFFUI), CUShort(AccessPassword >> 16), CUShort(AccessPassword And &HFFFFUI)}
                    Array.Copy(data, 0, mem, wordAddr, data.Length)
                    KillPassword = (CUInt(mem(0)) << 16) Or mem(1)
                    AccessPassword = (CUInt(mem(2)) << 16) Or mem(3)
                    Return True
                Case MemoryBank.EPC
                    If wordAddr < 1 Then err = "EPC bank word 0 is the StoredCRC, which the tag computes; it cannot be written" : Return False
                    If last > EpcCapacityWords + 1 Then err = String.Format(CultureInfo.InvariantCulture, "memory overrun: the EPC bank ends at word {0}", EpcCapacityWords + 1) : Return False
                    Dim newPc As UInt16 = Pc
                    Dim pcWritten As Boolean = False
                    For i As Integer = 0 To data.Length - 1
                        Dim a As Integer = wordAddr + i
                        If a = 1 Then
                            newPc = data(i) : pcWritten = True
                        Else
                            EpcMemory(a - 2) = data(i)
                        End If
                    Next
                    ' Writing past the EPC's end lengthens it, unless the write set the PC itself.
                    If Not pcWritten AndAlso last - 1 > (newPc >> 11) Then
                        newPc = CUShort((newPc And &H7FFUS) Or ((last - 1) << 11))
                    End If
                    Pc = newPc
                    Return True
                Case MemoryBank.TID
                    err = "the TID bank is read-only" : Return False
                Case Else
                    err = "the tag has no User memory" : Return False
            End Select
        End Function

    End Class

End Namespace
