' Stands in for the reader part of the maker's vendor library (NorthernApex.RFID.ThingMagic and
' .C1G2): the reader connection and its commands, reader information, tag records and the
' enums the callers use. Every answer comes from the simulated reader of the READER_STANDIN
' file (ReaderStandIn.vb) and the operations done on it; nothing here talks to real hardware.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports NorthernApex.RFID.ThingMagic.C1G2
Imports NorthernApex.StandIn
Imports NorthernApex.Utility

Namespace NorthernApex.RFID.ThingMagic

    Public Enum HardwareVersions
        NANO_DEV_KIT = 1
        GEMINI_UHF_READER = 2
        M6e_DEV_KIT = 3
        M6e_NANO = 4
    End Enum

    ''' <summary>Antenna ports. AS_READ_ONLY selects no port (the reader keeps its own list).</summary>
    Public Enum Antennas
        AS_READ_ONLY = 0
        Antenna1 = 1
        Antenna2 = 2
        Antenna3 = 3
    End Enum

    ''' <summary>The antenna port a tag data read uses.</summary>
    Public Enum AntennaSelection
        Antenna1 = 1
    End Enum

    Public Enum RegionCodes
        NA = 1
        EU = 2
    End Enum

    Public Enum ReaderConfigCode
        ''' <summary>1: the tag buffer keeps one entry per tag and antenna; 0: one entry per tag.</summary>
        UniqueByAntenna = 0
        ''' <summary>1: a buffer entry keeps the highest RSSI seen; 0: the latest.</summary>
        RecordHighestRSSI = 1
    End Enum

    ''' <summary>Gen2 memory banks, numbered as in Gen2.</summary>
    Public Enum MemoryBank
        Reserved = 0
        EPC = 1
        TID = 2
        User = 3
    End Enum

    ''' <summary>Which tag metadata (read count, RSSI, port) a read returns.</summary>
    <Flags>
    Public Enum MetaDataFlags
        ALL = &HFFFF
    End Enum

    ''' <summary>The memory a SelectFilter compares: DESELECTED (the default) and EPC use the EPC.</summary>
    Public Enum SelectContents
        DESELECTED = 0
        EPC = 1
        TID = 2
    End Enum

    ''' <summary>Chooses the tags an operation acts on by comparing bits of their EPC or TID with a mask.</summary>
    Public Class SelectFilter

        Private ReadOnly mContents As SelectContents
        Private ReadOnly mInvert As Boolean
        Private ReadOnly mTruncate As Boolean
        Private ReadOnly mAddress As UInt32
        Private ReadOnly mBitLength As UInt16
        Private ReadOnly mMask As Byte()

        ''' <param name="contents">The memory compared: TID, or the EPC (EPC and DESELECTED).</param>
        ''' <param name="invert">True selects the tags that do not match.</param>
        ''' <param name="truncate">Gen2 truncated replies; the stand-in refuses filters that ask for them.</param>
        ''' <param name="address">First bit compared, counted from the start of the EPC (or TID); UInt32.MaxValue means 0.</param>
        ''' <param name="bitLength">Number of bits compared; 0 compares the whole mask.</param>
        ''' <param name="mask">The bits compared with, most significant bit of byte 0 first.</param>
        Public Sub New(contents As SelectContents, invert As Boolean, truncate As Boolean, address As UInt32, bitLength As UInt16, mask As Byte())
            mContents = contents
            mInvert = invert
            mTruncate = truncate
            mAddress = address
            mBitLength = bitLength
            If mask Is Nothing Then mMask = New Byte() {} Else mMask = CType(mask.Clone(), Byte())
        End Sub

        Public ReadOnly Property Contents As SelectContents
            Get
                Return mContents
            End Get
        End Property

        Public ReadOnly Property Invert As Boolean
            Get
                Return mInvert
            End Get
        End Property

        Public ReadOnly Property Truncate As Boolean
            Get
                Return mTruncate
            End Get
        End Property

        Public ReadOnly Property Address As UInt32
            Get
                Return mAddress
            End Get
        End Property

        Public ReadOnly Property BitLength As UInt16
            Get
                Return mBitLength
            End Get
        End Property

        Public ReadOnly Property Mask As Byte()
            Get
                Return CType(mMask.Clone(), Byte())
            End Get
        End Property

        ''' <summary>Why the reader would refuse this filter, or Nothing when it is usable.</summary>
        Friend Function Problem() As String
            If mTruncate Then Return "the stand-in does not support truncated replies"
            If mBitLength > mMask.Length * 8 Then Return String.Format(CultureInfo.InvariantCulture, "the filter compares {0} bits but its mask holds only {1}", mBitLength, mMask.Length * 8)
            Return Nothing
        End Function

        Friend Function Matches(t As StandInTag) As Boolean
            Dim memory As Byte() = If(mContents = SelectContents.TID, t.Tid, t.EpcBytes())
            Dim start As Long = If(mAddress = UInt32.MaxValue, 0L, CLng(mAddress))
            Dim bits As Integer = If(mBitLength = 0, mMask.Length * 8, CInt(mBitLength))
            Dim same As Boolean = True
            If start + bits > memory.Length * 8L Then
                same = False
            Else
                For i As Integer = 0 To bits - 1
                    If Bit(mMask, i) <> Bit(memory, CInt(start + i)) Then same = False : Exit For
                Next
            End If
            Return same Xor mInvert
        End Function

        Private Shared Function Bit(b As Byte(), index As Integer) As Integer
            Return (b(index \ 8) >> (7 - index Mod 8)) And 1
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "{0}{1} bits {2}+{3} = {4}", If(mInvert, "not ", ""), mContents, If(mAddress = UInt32.MaxValue, 0UI, mAddress), mBitLength, StandInField.ToHex(mMask))
        End Function

    End Class

    ''' <summary>Facts about a reader, as a connection reports them.</summary>
    Public Class ReaderInformation

        Private ReadOnly mFirmwareVersion As Version
        Private ReadOnly mSWVersion As String
        Private ReadOnly mHardwareVersion As HardwareVersions
        Private ReadOnly mModelNumber As String

        Public Sub New(firmwareVersion As Version, swVersion As String, hardwareVersion As HardwareVersions, modelNumber As String)
            mFirmwareVersion = firmwareVersion
            mSWVersion = swVersion
            mHardwareVersion = hardwareVersion
            mModelNumber = modelNumber
        End Sub

        Public ReadOnly Property FirmwareVersion As Version
            Get
                Return mFirmwareVersion
            End Get
        End Property

        Public ReadOnly Property SWVersion As String
            Get
                Return mSWVersion
            End Get
        End Property

        Public ReadOnly Property HardwareVersion As HardwareVersions
            Get
                Return mHardwareVersion
            End Get
        End Property

        Public ReadOnly Property ModelNumber As String
            Get
                Return mModelNumber
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Format("Model {0}, hardware {1}, firmware {2}, software {3}", mModelNumber, mHardwareVersion, mFirmwareVersion, mSWVersion)
        End Function

    End Class

    ''' <summary>Creates reader connections and lists the readers' port names.</summary>
    Public NotInheritable Class MercuryFactory

        Private Sub New()
        End Sub

        ''' <summary>A new, unconnected reader connection each time.</summary>
        Public Shared ReadOnly Property CreateModule As MercuryComm
            Get
                Return New MercuryComm()
            End Get
        End Property

        ''' <summary>The COM names of the attached readers (empty when nothing is attached).</summary>
        Public Shared Function GetPortNames() As String()
            Dim l As New List(Of String)()
            Dim field As StandInField = StandInField.Current()
            If field IsNot Nothing Then
                For Each r As StandInReader In field.Readers
                    If r.Port IsNot Nothing Then l.Add(r.Port)
                Next
            End If
            Return l.ToArray()
        End Function

    End Class

    ''' <summary>
    ''' A connection to one reader. Operations return True on success; device errors never throw.
    ''' ReaderStatus ("OK" or what went wrong) and LastReaderResponse (the operation and its
    ''' outcome) describe the last operation.
    ''' </summary>
    Public Class MercuryComm

        Private mDevice As StandInReader
        Private mBaudRate As Integer = StandInReader.FactoryBaud
        Private mTransportTimeout As Integer = 0
        Private mReaderStatus As String = "Not connected"
        Private mLastResponse As String = ""

        Friend Sub New()
        End Sub

        ' ------------------------------------------------------------------ outcome reporting

        Public ReadOnly Property ReaderStatus As String
            Get
                Return mReaderStatus
            End Get
        End Property

        Public ReadOnly Property LastReaderResponse As String
            Get
                Return mLastResponse
            End Get
        End Property

        Private Function Ok(op As String, detail As String) As Boolean
            mReaderStatus = "OK"
            mLastResponse = op & ": " & detail
            Return True
        End Function

        Private Function Fail(op As String, why As String) As Boolean
            mReaderStatus = why
            mLastResponse = op & " failed: " & why
            Return False
        End Function

        ''' <summary>The open reader, or Nothing after recording that the link is closed.</summary>
        Private Function Device(op As String) As StandInReader
            If mDevice Is Nothing Then Fail(op, "not connected") Else mDevice.Field.Refresh()
            Return mDevice
        End Function

        ' ------------------------------------------------------------------ link

        ''' <summary>The rate Connect opens the COM port at.</summary>
        Public Property BaudRate As Integer
            Get
                Return mBaudRate
            End Get
            Set(value As Integer)
                mBaudRate = value
            End Set
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return mDevice IsNot Nothing
            End Get
        End Property

        ''' <summary>Opens the reader with this COM name at BaudRate.</summary>
        Public Function Connect(port As String) As Boolean
            Const op As String = "Connect"
            If mDevice IsNot Nothing Then Disconnect()
            Dim field As StandInField = Nothing
            If Not Attached(op, field) Then Return False
            Dim r As StandInReader = field.FindByPort(port)
            If r Is Nothing Then Return Fail(op, "no reader on port '" & port & "'")
            Return Open(op, r, mBaudRate, "port " & r.Port)
        End Function

        ''' <summary>Opens the reader with the connection's FTDI serial number at the connection's baud rate.</summary>
        Public Function SetComm(c As NorthernApex.FTDI.FTDIConnection) As Boolean
            Const op As String = "SetComm"
            If mDevice IsNot Nothing Then Disconnect()
            If c Is Nothing Then Return Fail(op, "no connection given")
            mBaudRate = c.BaudRate
            Dim field As StandInField = Nothing
            If Not Attached(op, field) Then Return False
            Dim r As StandInReader = field.FindBySerial(c.SerialNumber)
            If r Is Nothing Then Return Fail(op, "no FTDI device with serial number '" & c.SerialNumber & "'")
            If c.DataBits <> NorthernApex.FTDI.FTDI.Data_Bits.FTDI_DATA_BITS_8 OrElse c.Parity <> NorthernApex.FTDI.FTDI.Parity.FTDI_PARITY_NONE OrElse c.StopBits <> NorthernApex.FTDI.FTDI.Stop_Bits.FTDI_STOP_BITS_1 Then
                Return Fail(op, "no valid response from " & r.Serial & ": the reader talks 8 data bits, no parity, 1 stop bit")
            End If
            Return Open(op, r, c.BaudRate, "FTDI device " & r.Serial)
        End Function

        Private Function Attached(op As String, ByRef field As StandInField) As Boolean
            field = StandInField.Current()
            If field Is Nothing Then Return Fail(op, "no reader attached (" & StandInField.EnvironmentVariable & " is not set)")
            If field.LoadError IsNot Nothing Then Return Fail(op, "no reader attached: " & field.LoadError)
            Return True
        End Function

        Private Function Open(op As String, r As StandInReader, baud As Integer, what As String) As Boolean
            SyncLock r
                If r.Owner IsNot Nothing AndAlso r.Owner IsNot Me Then Return Fail(op, what & " is in use by another connection")
                If baud <> r.CurrentBaud Then
                    Return Fail(op, String.Format(CultureInfo.InvariantCulture, "no response from {0} at {1} baud", what, baud))
                End If
                r.Owner = Me
                mDevice = r
            End SyncLock
            Return Ok(op, String.Format(CultureInfo.InvariantCulture, "connected to {0} at {1} baud", what, baud))
        End Function

        Public Sub Disconnect()
            Dim r As StandInReader = mDevice
            If r Is Nothing Then
                mReaderStatus = "Not connected"
                mLastResponse = "Disconnect: was not connected"
                Return
            End If
            SyncLock r
                If r.Owner Is Me Then r.Owner = Nothing
                mDevice = Nothing
            End SyncLock
            Ok("Disconnect", "disconnected from " & r.Name)
            mReaderStatus = "Not connected"
        End Sub

        ''' <summary>Stops continuous reading. The stand-in never reads continuously, so this only needs a connection.</summary>
        Public Function StopReading() As Boolean
            Const op As String = "StopReading"
            If Device(op) Is Nothing Then Return False
            Return Ok(op, "not reading")
        End Function

        ''' <summary>Changes the reader's baud rate. This link stays usable until Disconnect; reconnect at the new rate.</summary>
        Public Function SetBaudRate(baud As Integer) As Boolean
            Const op As String = "SetBaudRate"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If Array.IndexOf(StandInReader.SupportedBauds, baud) < 0 Then
                Return Fail(op, String.Format(CultureInfo.InvariantCulture, "{0} baud is not supported (supported: {1})", baud, String.Join(",", StandInReader.SupportedBauds)))
            End If
            SyncLock r
                r.CurrentBaud = baud
            End SyncLock
            Return Ok(op, String.Format(CultureInfo.InvariantCulture, "reader now at {0} baud", baud))
        End Function

        Public Function SetTransportTimeout(ms As Integer) As Boolean
            Const op As String = "SetTransportTimeout"
            If ms <= 0 Then Return Fail(op, "the timeout must be positive, got " & ms.ToString(CultureInfo.InvariantCulture))
            mTransportTimeout = ms
            Return Ok(op, ms.ToString(CultureInfo.InvariantCulture) & " ms")
        End Function

        ' ------------------------------------------------------------------ firmware

        ''' <summary>Starts the reader's application firmware (the loaded image, if one was loaded).</summary>
        Public Function BootFirmware() As Boolean
            Const op As String = "BootFirmware"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            Dim detail As String
            SyncLock r
                If r.ImageLoadedSinceBoot Then
                    detail = String.Format(CultureInfo.InvariantCulture, "booted the {0}-byte image loaded; it carries no version the stand-in can read, so the reader still reports firmware {1}", r.FirmwareImage.Count, r.Firmware)
                    r.ImageLoadedSinceBoot = False
                ElseIf r.ApplicationRunning Then
                    detail = "application firmware " & r.Firmware & " already running"
                Else
                    detail = "application firmware " & r.Firmware & " running"
                End If
                r.ApplicationRunning = True
            End SyncLock
            Return Ok(op, detail)
        End Function

        ''' <summary>
        ''' Stores a chunk of a firmware image at offset. Offset 0 starts a new image; other chunks
        ''' must start within or right after what was loaded. BootFirmware then boots it.
        ''' </summary>
        Public Function LoadFirmware(chunk As Byte(), offset As Integer, ByRef written As Integer) As Boolean
            Const op As String = "LoadFirmware"
            written = 0
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If chunk Is Nothing Then Return Fail(op, "no data given")
            SyncLock r
                If offset = 0 Then r.FirmwareImage.Clear()
                If offset < 0 OrElse offset > r.FirmwareImage.Count Then
                    Return Fail(op, String.Format(CultureInfo.InvariantCulture, "offset {0} is outside the image loaded so far ({1} bytes)", offset, r.FirmwareImage.Count))
                End If
                For i As Integer = 0 To chunk.Length - 1
                    If offset + i < r.FirmwareImage.Count Then r.FirmwareImage(offset + i) = chunk(i) Else r.FirmwareImage.Add(chunk(i))
                Next
                r.ImageLoadedSinceBoot = True
                r.ApplicationRunning = False
                written = chunk.Length
                Return Ok(op, String.Format(CultureInfo.InvariantCulture, "{0} bytes written at offset {1}; image is {2} bytes", written, offset, r.FirmwareImage.Count))
            End SyncLock
        End Function

        ' ------------------------------------------------------------------ settings

        Public Function SetRegion(region As RegionCodes) As Boolean
            Const op As String = "SetRegion"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If Not [Enum].IsDefined(GetType(RegionCodes), region) Then Return Fail(op, "unknown region " & CInt(region).ToString(CultureInfo.InvariantCulture))
            SyncLock r
                r.Region = region
                r.RegionSet = True
            End SyncLock
            Return Ok(op, region.ToString())
        End Function

        Public Function SetReadTxPower(centiDbm As Integer) As Boolean
            Return SetPower("SetReadTxPower", centiDbm, True)
        End Function

        Public Function SetWriteTxPower(centiDbm As Integer) As Boolean
            Return SetPower("SetWriteTxPower", centiDbm, False)
        End Function

        Private Function SetPower(op As String, centiDbm As Integer, read As Boolean) As Boolean
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If centiDbm < r.MinPower OrElse centiDbm > r.MaxPower Then
                Return Fail(op, String.Format(CultureInfo.InvariantCulture, "{0} centi-dBm is outside the reader's range {1}..{2}", centiDbm, r.MinPower, r.MaxPower))
            End If
            SyncLock r
                If read Then r.ReadPower = centiDbm Else r.WritePower = centiDbm
            End SyncLock
            Return Ok(op, centiDbm.ToString(CultureInfo.InvariantCulture) & " centi-dBm")
        End Function

        ''' <summary>Enables ports a and b (AS_READ_ONLY = no port); both AS_READ_ONLY enables every port again.</summary>
        Public Function SetAntennaPortState(a As Antennas, b As Antennas) As Boolean
            Const op As String = "SetAntennaPortState"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            Dim ports As List(Of Integer) = Nothing
            If Not PortPair(op, r, a, b, ports) Then Return False
            SyncLock r
                r.EnabledPorts.Clear()
                r.EnabledPorts.AddRange(If(ports.Count = 0, r.Ports, ports))
            End SyncLock
            Return Ok(op, "enabled ports " & String.Join(",", r.EnabledPorts))
        End Function

        ''' <summary>Reads then search only ports a and b (AS_READ_ONLY = no port); both AS_READ_ONLY searches every enabled port again.</summary>
        Public Function SetAntennaSearchList(a As Antennas, b As Antennas) As Boolean
            Const op As String = "SetAntennaSearchList"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            Dim ports As List(Of Integer) = Nothing
            If Not PortPair(op, r, a, b, ports) Then Return False
            SyncLock r
                r.SearchPorts.Clear()
                r.SearchPorts.AddRange(ports)
            End SyncLock
            Return Ok(op, If(ports.Count = 0, "searching every enabled port", "searching ports " & String.Join(",", ports)))
        End Function

        Private Function PortPair(op As String, r As StandInReader, a As Antennas, b As Antennas, ByRef ports As List(Of Integer)) As Boolean
            ports = New List(Of Integer)()
            For Each x As Antennas In New Antennas() {a, b}
                Dim p As Integer = CInt(x)
                If p = 0 Then Continue For
                If Not r.Ports.Contains(p) Then
                    Return Fail(op, String.Format(CultureInfo.InvariantCulture, "port {0} does not exist on this reader (ports {1})", p, r.PortList()))
                End If
                If Not ports.Contains(p) Then ports.Add(p)
            Next
            Return True
        End Function

        Public Function SetReaderConfiguration(code As ReaderConfigCode, value As Integer) As Boolean
            Const op As String = "SetReaderConfiguration"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If value <> 0 AndAlso value <> 1 Then Return Fail(op, code.ToString() & " takes 0 or 1, got " & value.ToString(CultureInfo.InvariantCulture))
            SyncLock r
                Select Case code
                    Case ReaderConfigCode.UniqueByAntenna
                        r.UniqueByAntenna = (value = 1)
                    Case ReaderConfigCode.RecordHighestRSSI
                        r.RecordHighestRssi = (value = 1)
                    Case Else
                        Return Fail(op, "unknown configuration code " & CInt(code).ToString(CultureInfo.InvariantCulture))
                End Select
            End SyncLock
            Return Ok(op, code.ToString() & " = " & value.ToString(CultureInfo.InvariantCulture))
        End Function

        ' ------------------------------------------------------------------ reader facts

        Public ReadOnly Property SupportedProtocols As String
            Get
                Return If(mDevice Is Nothing, "", mDevice.Protocols)
            End Get
        End Property

        Public ReadOnly Property HardwareVersion As String
            Get
                Return If(mDevice Is Nothing, "", mDevice.Hardware)
            End Get
        End Property

        Public ReadOnly Property FirmwareBuildDate As String
            Get
                Return If(mDevice Is Nothing, "", mDevice.BuildDate)
            End Get
        End Property

        Public ReadOnly Property FirmwareVersion As String
            Get
                Return If(mDevice Is Nothing, "", mDevice.Firmware)
            End Get
        End Property

        Public ReadOnly Property BootloaderVersion As String
            Get
                Return If(mDevice Is Nothing, "", mDevice.Bootloader)
            End Get
        End Property

        ''' <summary>The reader's chip id (0 when not connected).</summary>
        Public ReadOnly Property ChipId As UInt32
            Get
                Return If(mDevice Is Nothing, 0UI, mDevice.ChipId)
            End Get
        End Property

        ''' <summary>The reader's model (0, no named value, when not connected).</summary>
        Public ReadOnly Property Model As HardwareVersions
            Get
                Return If(mDevice Is Nothing, CType(0, HardwareVersions), mDevice.Model)
            End Get
        End Property

        ''' <summary>Lowest transmit power, centi-dBm (0 when not connected).</summary>
        Public ReadOnly Property MinTxPower As Integer
            Get
                Return If(mDevice Is Nothing, 0, mDevice.MinPower)
            End Get
        End Property

        ''' <summary>Highest transmit power, centi-dBm (0 when not connected).</summary>
        Public ReadOnly Property MaxTxPower As Integer
            Get
                Return If(mDevice Is Nothing, 0, mDevice.MaxPower)
            End Get
        End Property

        ''' <summary>The reader's antenna port numbers (empty when not connected).</summary>
        Public ReadOnly Property AntennaPorts As Integer()
            Get
                Return If(mDevice Is Nothing, New Integer() {}, mDevice.Ports.ToArray())
            End Get
        End Property

        ''' <summary>The reader's FTDI serial number (Nothing when not connected or when it has none).</summary>
        Public ReadOnly Property SerialNumber As String
            Get
                Return If(mDevice Is Nothing, Nothing, mDevice.Serial)
            End Get
        End Property

        ' ------------------------------------------------------------------ tags

        ''' <summary>Copies of the reader's tag buffer (an empty list on failure).</summary>
        Public Function ReadTagCache(flags As MetaDataFlags, ByRef tags As List(Of RFIDTag)) As Boolean
            Const op As String = "ReadTagCache"
            tags = New List(Of RFIDTag)()
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            Dim meta As Boolean = (flags And MetaDataFlags.ALL) = MetaDataFlags.ALL
            SyncLock r
                For Each e As BufferEntry In r.Buffer
                    tags.Add(New RFIDTag(e.Epc, e.Tid, If(meta, e.Rssi, 0), If(meta, e.Port, 0), If(meta, e.ReadCount, 0)))
                Next
            End SyncLock
            Return Ok(op, tags.Count.ToString(CultureInfo.InvariantCulture) & " tag(s) in the buffer")
        End Function

        Public Function ClearTagBuffer() As Boolean
            Const op As String = "ClearTagBuffer"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            Dim n As Integer
            SyncLock r
                n = r.Buffer.Count
                r.Buffer.Clear()
            End SyncLock
            Return Ok(op, n.ToString(CultureInfo.InvariantCulture) & " entries removed")
        End Function

        ''' <summary>Inventories the tags on the searched ports into the tag buffer; count = tags found (0 is a success).</summary>
        Public Function ReadTagMultiple(timeoutMs As Integer, ByRef count As Byte) As Boolean
            Const op As String = "ReadTagMultiple"
            count = 0
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If timeoutMs < 0 Then Return Fail(op, "negative timeout")
            Dim n As Integer
            Dim ports As List(Of Integer)
            SyncLock r
                ports = r.SearchedPorts()
                Dim found As List(Of StandInTag) = r.TagsOn(ports)
                For Each t As StandInTag In found
                    r.Record(t, t.Antenna, Nothing)
                Next
                n = found.Count
            End SyncLock
            count = CByte(Math.Min(n, 255))
            Return Ok(op, String.Format(CultureInfo.InvariantCulture, "{0} tag(s) found on port(s) {1}", n, PortText(ports)))
        End Function

        ''' <summary>
        ''' Reads words of a bank from each tag on the selected port into the tag buffer (the
        ''' stand-in returns the TID bank only). count = tags read. Fails when tags were there but
        ''' none could be read; no tags at all is a success with count 0.
        ''' </summary>
        Public Function ReadTagData(antenna As AntennaSelection, bank As MemoryBank, wordAddr As Integer, wordCount As Integer, timeoutMs As Integer, ByRef count As Byte) As Boolean
            Const op As String = "ReadTagData"
            count = 0
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If timeoutMs < 0 Then Return Fail(op, "negative timeout")
            If bank <> MemoryBank.TID Then Return Fail(op, "this stand-in returns TID bank data only, not " & bank.ToString())
            If wordAddr < 0 OrElse wordCount < 1 Then Return Fail(op, "bad word range")
            Dim port As Integer = CInt(antenna)
            Dim n As Integer = 0, present As Integer = 0
            Dim lastErr As String = Nothing
            SyncLock r
                If Not r.Ports.Contains(port) OrElse Not r.EnabledPorts.Contains(port) Then
                    Return Fail(op, String.Format(CultureInfo.InvariantCulture, "port {0} is not an enabled port of this reader", port))
                End If
                Dim found As List(Of StandInTag) = r.TagsOn(New List(Of Integer)({port}))
                present = found.Count
                For Each t As StandInTag In found
                    Dim words As UInt16() = Nothing
                    Dim err As String = Nothing
                    If t.ReadWords(bank, wordAddr, wordCount, words, err) Then
                        r.Record(t, port, words)
                        n += 1
                    Else
                        lastErr = err
                    End If
                Next
            End SyncLock
            count = CByte(Math.Min(n, 255))
            If present > 0 AndAlso n = 0 Then Return Fail(op, String.Format(CultureInfo.InvariantCulture, "none of the {0} tag(s) could be read: {1}", present, lastErr))
            Dim detail As String = String.Format(CultureInfo.InvariantCulture, "{0} {1} word(s) from word {2} read from {3} of {4} tag(s) on port {5}", bank, wordCount, wordAddr, n, present, port)
            If lastErr IsNot Nothing Then detail &= "; others: " & lastErr
            Return Ok(op, detail)
        End Function

        ''' <summary>Reads one tag: the strongest on the searched ports (the first in the field on a tie). Leaves the buffer alone.</summary>
        Public Function Read(ByRef tag As RFIDTag, flags As MetaDataFlags, timeoutMs As Integer) As Boolean
            Const op As String = "Read"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If timeoutMs < 0 Then Return Fail(op, "negative timeout")
            Dim meta As Boolean = (flags And MetaDataFlags.ALL) = MetaDataFlags.ALL
            Dim best As StandInTag = Nothing
            Dim ports As List(Of Integer)
            Dim epc As Byte() = Nothing
            SyncLock r
                ports = r.SearchedPorts()
                For Each t As StandInTag In r.TagsOn(ports)
                    If best Is Nothing OrElse t.Rssi > best.Rssi Then best = t
                Next
                If best IsNot Nothing Then epc = best.EpcBytes()
            End SyncLock
            If best Is Nothing Then Return Fail(op, "no tag found on port(s) " & PortText(ports))
            tag = New RFIDTag(epc, Nothing, If(meta, best.Rssi, 0), If(meta, best.Antenna, 0), If(meta, 1, 0))
            Return Ok(op, "read " & tag.EPCString)
        End Function

        ''' <summary>Writes words into a bank of the one tag in the field (ant 0: the searched ports, else that port). Fails with no tag or several.</summary>
        Public Function WriteTag(ant As Integer, bank As MemoryBank, wordAddr As Integer, data As UInt16()) As Boolean
            Const op As String = "WriteTag"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If data Is Nothing OrElse data.Length = 0 Then Return Fail(op, "no data given")
            SyncLock r
                Dim ports As List(Of Integer) = Nothing
                If Not PortsFor(op, r, ant, ports) Then Return False
                Dim found As List(Of StandInTag) = r.TagsOn(ports)
                If found.Count = 0 Then Return Fail(op, "no tag in the field on port(s) " & PortText(ports))
                If found.Count > 1 Then Return Fail(op, String.Format(CultureInfo.InvariantCulture, "{0} tags in the field on port(s) {1}; a write without a filter needs exactly one", found.Count, PortText(ports)))
                Dim before As String = StandInField.ToHex(found(0).EpcBytes())
                Dim err As String = Nothing
                If Not found(0).WriteWords(bank, wordAddr, data, err) Then Return Fail(op, err)
                Return Ok(op, String.Format(CultureInfo.InvariantCulture, "{0} word(s) written to {1} at word {2} of tag {3}; EPC now {4}", data.Length, bank, wordAddr, before, StandInField.ToHex(found(0).EpcBytes())))
            End SyncLock
        End Function

        ''' <summary>Writes words into a bank of every tag the filter matches (ant as above). Fails when none matches or any write fails.</summary>
        Public Function WriteTag(ant As Integer, bank As MemoryBank, wordAddr As Integer, filter As SelectFilter, data As UInt16(), timeoutMs As Integer) As Boolean
            Const op As String = "WriteTag"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If data Is Nothing OrElse data.Length = 0 Then Return Fail(op, "no data given")
            If filter Is Nothing Then Return Fail(op, "no filter given")
            If filter.Problem() IsNot Nothing Then Return Fail(op, filter.Problem())
            If timeoutMs < 0 Then Return Fail(op, "negative timeout")
            SyncLock r
                Dim ports As List(Of Integer) = Nothing
                If Not PortsFor(op, r, ant, ports) Then Return False
                Dim matched As New List(Of StandInTag)()
                For Each t As StandInTag In r.TagsOn(ports)
                    If filter.Matches(t) Then matched.Add(t)
                Next
                If matched.Count = 0 Then Return Fail(op, "no tag on port(s) " & PortText(ports) & " matched the filter " & filter.ToString())
                Dim written As Integer = 0
                Dim lastErr As String = Nothing
                For Each t As StandInTag In matched
                    Dim err As String = Nothing
                    If t.WriteWords(bank, wordAddr, data, err) Then written += 1 Else lastErr = err
                Next
                Dim detail As String = String.Format(CultureInfo.InvariantCulture, "{0} of {1} matched tag(s) written ({2} word(s) to {3} at word {4})", written, matched.Count, data.Length, bank, wordAddr)
                If written < matched.Count Then Return Fail(op, detail & ": " & lastErr)
                Return Ok(op, detail)
            End SyncLock
        End Function

        ''' <summary>
        ''' Kills each tag the filter matches on the searched ports whose kill password is pwd (a
        ''' zero kill password never kills, as in Gen2). Killed tags leave the field. A Nothing
        ''' filter acts on the one tag in the field. Fails when no tag was killed.
        ''' </summary>
        Public Function KillTag(pwd As UInt32, filter As SelectFilter) As Boolean
            Const op As String = "KillTag"
            Dim r As StandInReader = Device(op)
            If r Is Nothing Then Return False
            If filter IsNot Nothing AndAlso filter.Problem() IsNot Nothing Then Return Fail(op, filter.Problem())
            SyncLock r
                Dim ports As List(Of Integer) = r.SearchedPorts()
                Dim matched As New List(Of StandInTag)()
                For Each t As StandInTag In r.TagsOn(ports)
                    If filter Is Nothing OrElse filter.Matches(t) Then matched.Add(t)
                Next
                If matched.Count = 0 Then Return Fail(op, "no tag on port(s) " & PortText(ports) & If(filter Is Nothing, "", " matched the filter " & filter.ToString()))
                If filter Is Nothing AndAlso matched.Count > 1 Then Return Fail(op, String.Format(CultureInfo.InvariantCulture, "{0} tags in the field; a kill without a filter needs exactly one", matched.Count))
                Dim killed As New List(Of String)()
                Dim refused As Integer = 0
                For Each t As StandInTag In matched
                    If pwd <> 0UI AndAlso t.KillPassword = pwd Then
                        killed.Add(StandInField.ToHex(t.EpcBytes()))
                        t.Killed = True
                    Else
                        refused += 1
                    End If
                Next
                If killed.Count = 0 Then
                    Return Fail(op, String.Format(CultureInfo.InvariantCulture, "none of the {0} matched tag(s) accepted the kill password{1}", matched.Count, If(pwd = 0UI, " (a zero password never kills)", "")))
                End If
                Return Ok(op, String.Format(CultureInfo.InvariantCulture, "killed {0} of {1} matched tag(s): {2}", killed.Count, matched.Count, String.Join(", ", killed)))
            End SyncLock
        End Function

        ''' <summary>The ports an operation with an antenna number uses: 0 = the searched ports, else that port.</summary>
        Private Function PortsFor(op As String, r As StandInReader, ant As Integer, ByRef ports As List(Of Integer)) As Boolean
            If ant = 0 Then
                ports = r.SearchedPorts()
                Return True
            End If
            If Not r.Ports.Contains(ant) OrElse Not r.EnabledPorts.Contains(ant) Then
                Return Fail(op, String.Format(CultureInfo.InvariantCulture, "port {0} is not an enabled port of this reader", ant))
            End If
            ports = New List(Of Integer)({ant})
            Return True
        End Function

        Private Shared Function PortText(ports As List(Of Integer)) As String
            If ports Is Nothing OrElse ports.Count = 0 Then Return "(none)"
            Return String.Join(",", ports)
        End Function

        Public Overrides Function ToString() As String
            Return If(mDevice Is Nothing, "MercuryComm (not connected)", "MercuryComm (" & mDevice.Name & ")")
        End Function

    End Class

End Namespace

Namespace NorthernApex.RFID.ThingMagic.C1G2

    ''' <summary>A tag as the reader reported it (a copy; later reads do not change it).</summary>
    Public Class RFIDTag

        Private ReadOnly mEpc As Byte()
        Private ReadOnly mTid As String
        Private ReadOnly mTidBits As Integer
        Private ReadOnly mRssi As Integer
        Private ReadOnly mPort As Integer
        Private ReadOnly mReadCount As Integer

        ''' <summary>A tag known only by its EPC, not (yet) read by a reader.</summary>
        Public Sub New(epc As Byte())
            Me.New(epc, Nothing, 0, 0, 0)
        End Sub

        Friend Sub New(epc As Byte(), tid As UInt16(), rssi As Integer, port As Integer, readCount As Integer)
            mEpc = CType(epc.Clone(), Byte())
            If tid IsNot Nothing Then
                mTid = ArrayEx.AsString(tid, "", "")
                mTidBits = tid.Length * 16
            End If
            mRssi = rssi
            mPort = port
            mReadCount = readCount
        End Sub

        ''' <summary>The EPC bytes.</summary>
        Public ReadOnly Property EPC As Byte()
            Get
                Return CType(mEpc.Clone(), Byte())
            End Get
        End Property

        ''' <summary>The EPC as uppercase hex.</summary>
        Public ReadOnly Property EPCString As String
            Get
                Return StandInField.ToHex(mEpc)
            End Get
        End Property

        ''' <summary>The TID words read, as uppercase hex; Nothing until the TID bank was read.</summary>
        Public ReadOnly Property TID As String
            Get
                Return mTid
            End Get
        End Property

        ''' <summary>Times the tag was read since the tag buffer was last cleared.</summary>
        Public ReadOnly Property ReadCount As Integer
            Get
                Return mReadCount
            End Get
        End Property

        ''' <summary>Signal strength, dBm.</summary>
        Public ReadOnly Property RSSI As Integer
            Get
                Return mRssi
            End Get
        End Property

        ''' <summary>The antenna port the tag was read on.</summary>
        Public ReadOnly Property Port As Integer
            Get
                Return mPort
            End Get
        End Property

        ''' <summary>Bits of tag data the reader returned: the EPC plus the TID words read, if any.</summary>
        Public ReadOnly Property TagDataLength As Integer
            Get
                Return mEpc.Length * 8 + mTidBits
            End Get
        End Property

        ''' <summary>The tag as it is listed: its EPC in hex.</summary>
        Public Overrides Function ToString() As String
            Return EPCString
        End Function

    End Class

End Namespace
