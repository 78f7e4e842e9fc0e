Imports System.Text.RegularExpressions
Imports System.Threading
Imports NorthernApex.FTDI
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.ThingMagic.C1G2
Imports NorthernApex.RFID.EPCglobal.TDS

''' <summary>
''' Manages one reader for the forms: connecting, reading, writing EPCs, the mass tag clear and
''' flashing firmware. Results arrive through events, which may be raised on a background thread;
''' long work runs on one background worker and the call that starts it returns at once.
''' </summary>
Public Class M5eControl
    Implements IDisposable

    Public Enum CtrlState
        Idle
        Faulted
        Stopped
        ReadingTag
        WritingTag
        Gen2AutoInventory
        Gen2WriteEPC
        MassTagClear
    End Enum

    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal isConnected As Boolean)
    Public Delegate Sub ReaderInformationChangeDelegate(ByVal sender As M5eControl, ByVal info As ReaderInformation, ByVal text As String)
    Public Delegate Sub RFIDTagsReadDelegate(ByVal sender As M5eControl, ByVal tags As List(Of RFIDTag))
    Public Delegate Sub StatusChangeDelegate(ByVal sender As M5eControl, ByVal state As CtrlState)
    Public Delegate Sub ReaderChipIdChangeDelegate(ByVal sender As M5eControl, ByVal chipId As UInt32)
    Public Delegate Sub WriteDataResponseDelegate(ByVal sender As M5eControl, ByVal success As Boolean, ByVal data As EPCMemory, ByVal status As String)
    Public Delegate Sub FlashingFWStatuseDelegate(ByVal percentComplete As Integer, ByVal progressText As String)
    Public Delegate Sub KillTagResponseDelegate(ByVal sender As Object, ByVal previousState() As UInt16, ByVal success As Boolean, ByVal errorMessage As String)
    Public Delegate Sub MassTagReadDelegate(ByVal sender As Object, ByVal tag As TagRecord)
    Public Delegate Sub MassTagVerifiedDelegate(ByVal sender As Object, ByVal tag As TagRecord)
    Public Delegate Sub MassTagWriteResultDelegate(ByVal sender As Object, ByVal tag As TagRecord, ByVal success As Boolean, ByVal message As String)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate
    Public Event RFIDTagsRead As RFIDTagsReadDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event ReaderChipIdChange As ReaderChipIdChangeDelegate
    Public Event WriteDataResponse As WriteDataResponseDelegate
    Public Event FlashingFWStatuse As FlashingFWStatuseDelegate
    Public Event MassTagRead As MassTagReadDelegate
    Public Event MassTagVerified As MassTagVerifiedDelegate
    Public Event MassTagWriteResult As MassTagWriteResultDelegate

    ''' <summary>
    ''' The link works only at the reader's current rate, so each is tried in turn.
    ''' </summary>
    Private Shared ReadOnly BaudRates As Integer() = {9600, 19200, 38400, 57600, 115200, 230400, 921600}
    Private Const ReadTimeout As Integer = 500
    Private Const RoundPause As Integer = 200
    Private Const TidWords As Integer = 6
    Private Const FlashChunk As Integer = 256

    Private ReadOnly mLock As New Object()
    Private mReader As MercuryComm
    Private mTarget As String
    Private mWorker As Thread
    Private mStopWork As Boolean
    Private mDisposed As Boolean
    Private mState As CtrlState = CtrlState.Stopped
    Private mRegion As RegionCodes = RegionCodes.NA
    Private mAntenna As Antennas = Antennas.AS_READ_ONLY
    Private mPower As Integer = 30

#Region "Settings"
    ''' <summary>
    ''' PortName, SerialNumber and ConnectStr all name the reader that Connect opens: a COM name
    ''' is opened as a serial port, anything else as an FTDI serial number, and a blank one means
    ''' the first FTDI device found.
    ''' </summary>
    Public WriteOnly Property PortName As String
        Set(ByVal value As String)
            mTarget = value
        End Set
    End Property

    Public WriteOnly Property SerialNumber As String
        Set(ByVal value As String)
            mTarget = value
        End Set
    End Property

    Public WriteOnly Property ConnectStr As String
        Set(ByVal value As String)
            mTarget = value
        End Set
    End Property

    Public WriteOnly Property Region As RegionCodes
        Set(ByVal value As RegionCodes)
            mRegion = value
            InitGen2Operations()
        End Set
    End Property

    ''' <summary>
    ''' AS_READ_ONLY leaves the reader's own antenna list in place.
    ''' </summary>
    Public WriteOnly Property Antenna As Antennas
        Set(ByVal value As Antennas)
            mAntenna = value
            InitGen2Operations()
        End Set
    End Property

    ''' <summary>
    ''' In dBm. The value is kept as given and applied, clamped to the reader's limits, whenever a
    ''' reader is connected.
    ''' </summary>
    Public Property TransmitPower As Integer
        Get
            Return mPower
        End Get
        Set(ByVal value As Integer)
            mPower = value
            InitGen2Operations()
        End Set
    End Property
#End Region

#Region "Reader facts"
    Public ReadOnly Property IsConnected As Boolean
        Get
            Return mReader IsNot Nothing AndAlso mReader.IsConnected
        End Get
    End Property

    Public ReadOnly Property IsReading As Boolean
        Get
            Return mState = CtrlState.Gen2AutoInventory
        End Get
    End Property

    Public ReadOnly Property IsIdle As Boolean
        Get
            Return mState = CtrlState.Idle
        End Get
    End Property

    Public ReadOnly Property MinTransmitPower As Integer
        Get
            Return If(mReader Is Nothing, 0, mReader.MinTxPower \ 100)
        End Get
    End Property

    Public ReadOnly Property MaxTransmitPower As Integer
        Get
            Return If(mReader Is Nothing, 0, mReader.MaxTxPower \ 100)
        End Get
    End Property

    Public ReadOnly Property NumberOfPorts As Integer
        Get
            Return If(mReader Is Nothing, 0, mReader.AntennaPorts.Length)
        End Get
    End Property

    Public ReadOnly Property MinimumPort As Integer
        Get
            Return If(mReader Is Nothing OrElse mReader.AntennaPorts.Length = 0, 0, mReader.AntennaPorts.Min())
        End Get
    End Property

    Public ReadOnly Property PCBKey As String
        Get
            Return If(mReader Is Nothing, "", mReader.HardwareVersion)
        End Get
    End Property

    Public ReadOnly Property ReaderName As String
        Get
            Return If(mReader Is Nothing, "", mReader.SerialNumber)
        End Get
    End Property
#End Region

#Region "Connection"
    Public Sub Connect(Optional ByVal target As String = Nothing)
        If IsConnected Then Return
        If Not String.IsNullOrEmpty(target) Then mTarget = target
        Dim name As String = mTarget
        If String.IsNullOrEmpty(name) Then
            Dim devices As List(Of FTDI.DeviceInfo) = Nothing
            Dim status As FTDI.StatusCode
            If FTDI.GetDeviceList(devices, status) AndAlso devices.Count > 0 Then name = devices(0).SerialNumber
        End If

        Dim reader As MercuryComm = MercuryFactory.CreateModule
        If String.IsNullOrEmpty(name) OrElse Not OpenLink(reader, name) Then
            NorthernApex.Logger.Log(NorthernApex.Logger.LogLevel.Warning, "No reader at '{0}'", name)
            RaiseEvent ConnectionStatusChanged(False)
            SetState(CtrlState.Faulted)
            Return
        End If

        mReader = reader
        InitGen2Operations()
        RaiseEvent ConnectionStatusChanged(True)
        RaiseEvent ReaderChipIdChange(Me, reader.ChipId)
        RaiseEvent ReaderInformationChange(Me, ReadInformation(), name)
        SetState(CtrlState.Idle)
    End Sub

    Private Shared Function OpenLink(ByVal reader As MercuryComm, ByVal name As String) As Boolean
        For Each baud As Integer In BaudRates
            If Regex.IsMatch(name, "^COM\d+$") Then
                reader.BaudRate = baud
                reader.Connect(name)
            Else
                reader.SetComm(New FTDIUSBConnection(name, baud, FTDI.Data_Bits.FTDI_DATA_BITS_8, FTDI.Parity.FTDI_PARITY_NONE, FTDI.Stop_Bits.FTDI_STOP_BITS_1))
            End If
            If reader.IsConnected Then Return reader.BootFirmware()
        Next
        Return False
    End Function

    ''' <summary>
    ''' Applies the region, antenna and power to the connected reader; without a reader the
    ''' settings are only kept for the next connect.
    ''' </summary>
    Public Sub InitGen2Operations()
        If Not IsConnected Then Return
        SyncLock mLock
            mReader.SetRegion(mRegion)
            If mAntenna <> Antennas.AS_READ_ONLY Then
                mReader.SetAntennaPortState(mAntenna, mAntenna)
                mReader.SetAntennaSearchList(mAntenna, mAntenna)
            End If
            Dim power As Integer = Math.Max(MinTransmitPower, Math.Min(MaxTransmitPower, mPower)) * 100
            mReader.SetReadTxPower(power)
            mReader.SetWriteTxPower(power)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Checks that the connected reader answers, allowing it the given number of seconds per
    ''' command. Safe to call at any time.
    ''' </summary>
    Public Function OpenReader(ByVal timeoutSeconds As Integer) As Boolean
        If Not IsConnected Then Return False
        SyncLock mLock
            Return mReader.SetTransportTimeout(timeoutSeconds * 1000)
        End SyncLock
    End Function

    Private Function ReadInformation() As ReaderInformation
        Dim firmware As Version = Nothing
        If Not Version.TryParse(mReader.FirmwareVersion, firmware) Then firmware = New Version(0, 0)
        Return New ReaderInformation(firmware, mReader.FirmwareVersion, mReader.Model, mReader.Model.ToString())
    End Function

    ''' <summary>
    ''' Stops any work, waiting up to wait milliseconds for it (0 waits until it ends), and
    ''' disconnects. Returns False when there was no reader to disconnect.
    ''' </summary>
    Public Function Disconnect(ByVal wait As Integer) As Boolean
        If mReader Is Nothing Then Return False
        StopWork(wait)
        SyncLock mLock
            mReader.Disconnect()
        End SyncLock
        mReader = Nothing
        RaiseEvent ConnectionStatusChanged(False)
        SetState(CtrlState.Stopped)
        Return True
    End Function

    ''' <summary>
    ''' Ends any work and closes the reader without raising further events.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mDisposed = True
        StopWork(0)
        If mReader IsNot Nothing Then mReader.Disconnect()
        mReader = Nothing
    End Sub
#End Region

#Region "Reading and writing"
    ''' <summary>
    ''' Reads the field the given number of times, then reports every tag seen once and Stopped.
    ''' </summary>
    Public Sub PerformRFIDTagReads(ByVal rounds As Integer)
        If Not IsConnected Then Return
        SetState(CtrlState.ReadingTag)
        RaiseEvent RFIDTagsRead(Me, ReadField(rounds))
        SetState(CtrlState.Stopped)
    End Sub

    ''' <summary>
    ''' Reads continuously on the worker, reporting each round's tags, until StopReading. The
    ''' forms pass antenna 0: the reads use the antennas set through Antenna.
    ''' </summary>
    Public Sub StartReading(ByVal antenna As Integer)
        If Not IsConnected Then Return
        StartWork(CtrlState.Gen2AutoInventory, AddressOf ReadRound)
    End Sub

    Public Sub StopReading(Optional ByVal wait As Integer = 0)
        StopWork(wait)
    End Sub

    Private Sub ReadRound()
        RaiseEvent RFIDTagsRead(Me, ReadField(1))
    End Sub

    ''' <summary>
    ''' Empties the tag buffer, reads the field the given number of times and returns every tag
    ''' seen, once each.
    ''' </summary>
    Private Function ReadField(ByVal rounds As Integer) As List(Of RFIDTag)
        Dim tags As List(Of RFIDTag) = Nothing
        SyncLock mLock
            Dim count As Byte
            mReader.ClearTagBuffer()
            For i As Integer = 1 To rounds
                mReader.ReadTagMultiple(ReadTimeout, count)
            Next
            If Not mReader.ReadTagCache(MetaDataFlags.ALL, tags) Then tags = New List(Of RFIDTag)
        End SyncLock
        Return tags
    End Function

    ''' <summary>
    ''' Writes the EPC to the one tag in the field and reports the outcome.
    ''' </summary>
    Public Sub Gen2WriteEPC(ByVal antenna As Integer, ByVal epc As EPCMemory)
        If Not IsConnected Then Return
        SetState(CtrlState.Gen2WriteEPC)
        Dim ok As Boolean
        Dim status As String
        SyncLock mLock
            ok = mReader.WriteTag(antenna, MemoryBank.EPC, 2, epc.Words)
            status = String.Format("{0}", mReader.LastReaderResponse)
        End SyncLock
        RaiseEvent WriteDataResponse(Me, ok, epc, status)
        SetState(CtrlState.Idle)
    End Sub
#End Region

#Region "Mass tag clear"
    Private mMassTags As MassTagWriteManager

    ''' <summary>
    ''' Gives every tag that comes into the field a new EPC: one shared value, or a serial of its
    ''' own when unique. Each tag is reported as read, then written, then verified once a later
    ''' read shows the new EPC. Runs until StopMassTagVerify.
    ''' </summary>
    Public Sub StartMassTagVerify(ByVal unique As Boolean)
        If Not IsConnected Then Return
        mMassTags = New MassTagWriteManager(unique)
        StartWork(CtrlState.MassTagClear, AddressOf MassTagRound)
    End Sub

    Public Sub StopMassTagVerify(ByVal wait As Integer)
        StopWork(wait)
    End Sub

    Private Sub MassTagRound()
        Dim tags As List(Of RFIDTag) = Nothing
        SyncLock mLock
            Dim count As Byte
            mReader.ClearTagBuffer()
            mReader.ReadTagData(AntennaSelection.Antenna1, MemoryBank.TID, 0, TidWords, ReadTimeout, count)
            If Not mReader.ReadTagCache(MetaDataFlags.ALL, tags) Then Return
        End SyncLock

        For Each tag As RFIDTag In tags
            If mStopWork Then Return
            If String.IsNullOrEmpty(tag.TID) Then Continue For
            If Not mMassTags.ContainsKey(tag.TID) Then
                Dim newEpc As New EPCMemory(96, mMassTags.GetNextTagId())
                mMassTags.UpsertTagRecord(New TagRecord(tag, New RFIDTag(newEpc.ToBytes())))
                RaiseEvent MassTagRead(Me, Snapshot(mMassTags(tag.TID)))
            End If

            Dim record As TagRecord = mMassTags(tag.TID)
            Select Case record.Status
                Case TagRecord.TagStatus.Read, TagRecord.TagStatus.WriteError
                    Dim ok As Boolean
                    Dim message As String
                    SyncLock mLock
                        Dim tid As Byte() = NorthernApex.Utility.ByteArrayUtility.FromHexString(tag.TID)
                        Dim filter As New SelectFilter(SelectContents.TID, False, False, 0, CUShort(tid.Length * 8), tid)
                        Dim words As UInt16() = New EPCMemory(record.NewTag.EPCString).Words
                        ok = mReader.WriteTag(0, MemoryBank.EPC, 2, filter, words, ReadTimeout)
                        message = String.Format("{0}", mReader.LastReaderResponse)
                    End SyncLock
                    record.Update(If(ok, TagRecord.TagStatus.WriteSuccess, TagRecord.TagStatus.WriteError))
                    record.LastError = If(ok, Nothing, message)
                    RaiseEvent MassTagWriteResult(Me, Snapshot(record), ok, message)
                Case TagRecord.TagStatus.WriteSuccess
                    If tag.EPCString = record.NewTag.EPCString Then
                        record.Update(TagRecord.TagStatus.Verified)
                        RaiseEvent MassTagVerified(Me, Snapshot(record))
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Events are handled later on the UI thread, so each carries a copy of the record as it is
    ''' now rather than the record that goes on changing.
    ''' </summary>
    Private Shared Function Snapshot(ByVal record As TagRecord) As TagRecord
        Dim copy As New TagRecord(record.RFIDTag, record.NewTag)
        copy.Status = record.Status
        copy.LastSeen = record.LastSeen
        Return copy
    End Function
#End Region

#Region "Firmware"
    ''' <summary>
    ''' Setting an image flashes it through the reader on the worker, reporting progress, boots
    ''' the new firmware and reports what the reader then says of itself, then Stopped.
    ''' </summary>
    Public WriteOnly Property FwImage As IO.Stream
        Set(ByVal value As IO.Stream)
            Dim image As New IO.MemoryStream()
            value.CopyTo(image)
            Dim bytes As Byte() = image.ToArray()
            RunOnWorker(Sub() Flash(bytes), CtrlState.Stopped)
        End Set
    End Property

    Private Sub Flash(ByVal image As Byte())
        Dim offset As Integer = 0
        While offset < image.Length
            Dim chunk As Byte() = image.Skip(offset).Take(FlashChunk).ToArray()
            Dim written As Integer
            Dim ok As Boolean
            SyncLock mLock
                ok = mReader IsNot Nothing AndAlso mReader.LoadFirmware(chunk, offset, written)
            End SyncLock
            If Not ok OrElse written = 0 Then
                RaiseEvent FlashingFWStatuse(offset * 100 \ image.Length, "Failed")
                SetState(CtrlState.Faulted)
                Return
            End If
            offset += written
            RaiseEvent FlashingFWStatuse(offset * 100 \ image.Length, "Writing")
        End While
        SyncLock mLock
            mReader.BootFirmware()
        End SyncLock
        RaiseEvent FlashingFWStatuse(100, "Booted")
        RaiseEvent ReaderInformationChange(Me, ReadInformation(), mReader.SerialNumber)
    End Sub
#End Region

#Region "Worker"
    Private Sub SetState(ByVal state As CtrlState)
        mState = state
        If Not mDisposed Then RaiseEvent StatusChange(Me, state)
    End Sub

    ''' <summary>
    ''' Runs round after round on the worker until asked to stop, then reports Idle.
    ''' </summary>
    Private Sub StartWork(ByVal state As CtrlState, ByVal round As Action)
        StopWork(0)
        SetState(state)
        RunOnWorker(Sub()
                        While Not mStopWork
                            round()
                            Thread.Sleep(RoundPause)
                        End While
                    End Sub, CtrlState.Idle)
    End Sub

    ''' <summary>
    ''' Runs the work on a new worker, once any earlier work has ended, and reports finalState
    ''' when it is done (Faulted first if it failed).
    ''' </summary>
    Private Sub RunOnWorker(ByVal work As Action, ByVal finalState As CtrlState)
        StopWork(0)
        mStopWork = False
        mWorker = New Thread(Sub()
                                 Try
                                     work()
                                 Catch ex As Exception
                                     NorthernApex.Logger.Log(NorthernApex.Logger.LogLevel.Error, ex)
                                     SetState(CtrlState.Faulted)
                                 End Try
                                 SetState(finalState)
                             End Sub)
        mWorker.IsBackground = True
        mWorker.Start()
    End Sub

    Private Sub StopWork(ByVal wait As Integer)
        Dim worker As Thread = mWorker
        If worker Is Nothing Then Return
        mStopWork = True
        If worker IsNot Thread.CurrentThread Then worker.Join(If(wait > 0, wait, Timeout.Infinite))
        mWorker = Nothing
    End Sub
#End Region

End Class
