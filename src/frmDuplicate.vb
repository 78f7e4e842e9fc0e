' A Windows Forms screen that finds a UHF reader over FTDI, reads a single tag, and writes that
' tag's own EPC back to it. OnLoad starts a one-second timer. Each tick looks for devices with
' either known ID and takes a connection one step further, until the reader is open. Events from
' mRdrMgr are moved onto the UI thread with BeginInvoke, then update the status labels and
' buttons. The fields mTagID and mC1G2Only carry state between the read, the write and the timer.
Option Strict On

Imports System

Imports NorthernApex.FTDI
Imports NorthernApex.RFID
Imports NorthernApex.RFID.EPCglobal.TDS
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.ThingMagic.C1G2
Imports Logger = NorthernApex.Logger

Public Class frmDuplicate

    ''' <summary>
    ''' A device counts as a reader when its DeviceInfo.ID equals either of these two constants;
    ''' both FindReader and the timer tick test for them.
    ''' </summary>
    Public Const GEMINI_UHF_PID As UInt32 = 67348009UI
    Public Const M6e_DevKit_PID As UInt32 = 67348010UI

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to its events; each handler that
    ''' touches controls first checks InvokeRequired.
    ''' </summary>
    Private WithEvents mRdrMgr As New M5eControl
    ''' <summary>
    ''' Set only when a read returns exactly one tag, cleared on each scan click, and read by the
    ''' write button to get the EPC to write back.
    ''' </summary>
    Private mTagID As C1G2.RFIDTag = Nothing
    ''' <summary>
    ''' Becomes True once OpenReader succeeds and False when the connection is reported up; it
    ''' decides whether the timer stops and whether the write button is re-enabled after a write.
    ''' </summary>
    Private mC1G2Only As Boolean = False

#Region "Scan For Tag Functions"

    ''' <summary>
    ''' Returns the SerialNumber of the last matching device in the list, or Nothing when counting
    ''' fails, no devices exist or none match; every listed device is also printed to the console.
    ''' </summary>
    Private Function FindReader() As String
        Dim numDevs As UInt32
        Dim devList As List(Of FTDI.DeviceInfo)
        Dim ftStatus As FTDI.StatusCode

        Dim comPort As String = Nothing

        ftStatus = FTDI.StatusCode.Success
        numDevs = 0
        Dim devInfo As FTDI.DeviceInfo
        Dim listStatus As FTDI.StatusCode = FTDI.StatusCode.Success
        If FTDI.GetNumberOfDevices(numDevs, ftStatus) Then
            Console.WriteLine("Number of devices: " & numDevs.ToString())
            Console.WriteLine("")
        Else
            Console.WriteLine("Error getting List (Status: " & ftStatus.ToString() & ")")
            Return Nothing
        End If

        ' A successful count of zero is treated like a failed count, so the device list is never
        ' requested when nothing is attached.
        If numDevs = 0 Then
            Console.WriteLine("Error getting List (Status: " & ftStatus.ToString() & ")")
            Return Nothing
        End If

        devList = Nothing
        listStatus = FTDI.StatusCode.OTHER_ERROR
        If FTDI.GetDeviceList(devList, listStatus) Then
            If devList.Count > 0 Then
                For Each devInfo In devList
                    ' A later match overwrites comPort, so with two matching devices the second
                    ' one's serial number is returned.
                    If devInfo.ID = M6e_DevKit_PID OrElse devInfo.ID = GEMINI_UHF_PID Then
                        comPort = devInfo.SerialNumber
                    End If
                    Console.WriteLine("(DescInfo) Device flags: " & String.Format("{0}", devInfo.Flags))
                    Console.WriteLine("(DescInfo) Device type: " & devInfo.Type.ToString())
                    Console.WriteLine("(DescInfo) Device ID: " & String.Format("{0}", devInfo.ID))
                    Console.WriteLine("(DescInfo) LocID: " & String.Format("{0}", devInfo.LocId))
                    Console.WriteLine("(DescInfo) SNum: " & devInfo.SerialNumber)
                    Console.WriteLine("(DescInfo) Description: " & devInfo.Description)
                    Console.WriteLine("")
                Next devInfo
            End If
        End If
        Return comPort
    End Function

#End Region 'Scan For Tag Functions

    ''' <summary>
    ''' Labels are cleared and polling starts once a second; the scan button stays disabled until
    ''' SetUpReader runs.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.LblTagID.Text = Nothing
        Me.LblStatus.Text = Nothing
        Me.TsslFW.Text = "Init"
        Me.TmrFindReader.Interval = 1000
        Me.TmrFindReader.Enabled = True
    End Sub

    ''' <summary>
    ''' The base handler runs before the reader is released, and the reader is disposed even if
    ''' closing is cancelled.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If mRdrMgr IsNot Nothing Then
            mRdrMgr.Dispose()
        End If
    End Sub

    Private Sub tmrFindReader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TmrFindReader.Tick
        Me.TmrFindReader.Enabled = True

        ' Connect to first found Reader
        Dim devList As List(Of FTDI.DeviceInfo)
        Dim foundReader As Boolean = False
        devList = Nothing
        Dim devInfo As FTDI.DeviceInfo
        Dim ftStatus As FTDI.StatusCode = FTDI.StatusCode.OTHER_ERROR
        ' ConnectToReader runs once for each matching device, so two matching devices advance the
        ' connection twice in one tick.
        If FTDI.GetDeviceList(devList, ftStatus) Then
            For Each devInfo In devList
                If devInfo.ID = GEMINI_UHF_PID OrElse devInfo.ID = M6e_DevKit_PID Then
                    ConnectToReader(devInfo.SerialNumber)
                    foundReader = True
                End If
            Next
        End If
        ' Polling goes on until a matching reader has been opened, so a reader plugged in later is
        ' found, and an open reader is not opened again on every tick.
        If foundReader AndAlso Me.mC1G2Only Then
            Me.TmrFindReader.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Works in two passes: on the first tick the reader is not connected, so it connects by serial
    ''' number, selects Antenna1 and starts Gen2 operations; on a later tick, while connected, it
    ''' opens the reader and marks mC1G2Only. For example, tick 1 connects, tick 2 opens and then
    ''' stops the timer.
    ''' </summary>
    Private Sub ConnectToReader(ByVal comPort As String)
        If mRdrMgr.IsConnected() Then
            If mRdrMgr.OpenReader(30) Then
                mC1G2Only = True
                SetUpReader(False)
            Else
                ' A failed open leaves mC1G2Only False, so the timer keeps ticking and tries
                ' OpenReader again each second.
                Me.ReaderStatus.Text = "Con Fail"
            End If
        Else
            mRdrMgr.Connect(comPort)
            mRdrMgr.Antenna = ThingMagic.Antennas.Antenna1
            mRdrMgr.InitGen2Operations()
        End If
    End Sub

    ''' <summary>
    ''' The parameter, not the field of the same name, decides the branch; True leaves TsslFW as it
    ''' is, such as the software version set by ReaderInformationChange, while False shows OK.
    ''' </summary>
    Private Sub SetUpReader(ByVal mC1G2Only As Boolean)
        If Not mC1G2Only Then
            Me.TsslFW.Text = "OK"
        End If
        Me.BtnScanForTag.Enabled = True
    End Sub

    Private Sub mRdrMgr_ConnectionStatusChanged(ByVal isConnected As Boolean) Handles mRdrMgr.ConnectionStatusChanged
        Try
            If Me.InvokeRequired Then
                ' Re-queues this same handler on the UI thread with the same arguments, so the
                ' Else branch always runs there.
                Me.BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf mRdrMgr_ConnectionStatusChanged), _
                     New Object() {isConnected})
            Else 'invoke not needed
                If isConnected Then
                    Me.ReaderStatus.Text = "Connected"
                    ' A fresh connection clears the opened flag; if it arrives after a successful
                    ' open, the timer keeps running.
                    Me.mC1G2Only = False
                Else
                    Me.ReaderStatus.Text = "DIS Connected"
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged and flushed rather than rethrown, so a failing handler does
            ' not stop the form.
            Logger.Log(Logger.LogLevel.Error, "'ExceptionDetails': {0}", _
                   ex.ToString())
            Logger.LogFlush()
        End Try
    End Sub

    Private Sub mRdrMgr_ReaderChipIdChange(ByVal sender As M5eControl, ByVal chipId As UInteger) Handles mRdrMgr.ReaderChipIdChange
        'Not used at the moment
    End Sub

    Private Sub mRdrMgr_ReaderInformationChange(ByVal sender As M5eControl, ByVal rdrInfo As ReaderInformation, ByVal modelName As String) Handles mRdrMgr.ReaderInformationChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.ReaderInformationChangeDelegate(AddressOf mRdrMgr_ReaderInformationChange), _
                     New Object() {sender, rdrInfo, modelName})
            Else 'invoke not needed
                Me.TsslFW.Text = rdrInfo.SWVersion
                SetUpReader(True)
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "'ExceptionDetails': {0}", _
                   ex.ToString())
            Logger.LogFlush()
        End Try
    End Sub

    Private Sub mRdrMgr_RFIDTagsRead(ByVal sender As M5eControl, ByVal tagsRead As List(Of C1G2.RFIDTag)) Handles mRdrMgr.RFIDTagsRead
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.RFIDTagsReadDelegate(AddressOf mRdrMgr_RFIDTagsRead), _
                     New Object() {sender, tagsRead})
            Else 'invoke not needed
                ' Only a read with exactly one tag stores it and enables writing; with zero or
                ' several tags, mTagID stays Nothing from the scan click.
                If tagsRead.Count > 1 Then
                    Me.LblStatus.Text = "More than 1 tag present"
                ElseIf tagsRead.Count = 0 Then
                    Me.LblStatus.Text = "No tag present"
                Else
                    mTagID = tagsRead(0)
                    Me.LblTagID.Text = mTagID.EPCString
                    Me.BtnWriteTag.Enabled = True
                End If
                ' Runs in every branch, so another scan is always possible after any read result.
                Me.BtnScanForTag.Enabled = True
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "'ExceptionDetails': {0}", _
                   ex.ToString())
            Logger.LogFlush()
        End Try
    End Sub

    Private Sub mRdrMgr_StatusChange(ByVal sender As M5eControl, ByVal status As M5eControl.CtrlState) Handles mRdrMgr.StatusChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.StatusChangeDelegate(AddressOf mRdrMgr_StatusChange), _
                     New Object() {sender, status})
            Else 'invoke not needed
                Select Case status
                    Case M5eControl.CtrlState.Idle
                        ReaderStatus.Text = "Idle"
                    Case M5eControl.CtrlState.Faulted
                        ReaderStatus.Text = "Faulted"
                    Case M5eControl.CtrlState.Stopped
                        ReaderStatus.Text = "Stopped"
                        ' Stopped enables scanning again through SetUpReader without changing
                        ' TsslFW.
                        SetUpReader(True)
                    Case M5eControl.CtrlState.ReadingTag
                        ReaderStatus.Text = "ReadingTag"
                    Case M5eControl.CtrlState.WritingTag
                        ReaderStatus.Text = "WritingTag"
                    Case M5eControl.CtrlState.Gen2AutoInventory
                        ReaderStatus.Text = "Gen2AutoInventory"
                    Case M5eControl.CtrlState.Gen2WriteEPC
                        ReaderStatus.Text = "Gen2WriteEPC"
                End Select
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "'ExceptionDetails': {0}", _
                   ex.ToString())
            Logger.LogFlush()
        End Try
    End Sub

    Private Sub btnScanForTag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnScanForTag.Click
        ' Clears the previous result and disables writing before reading, so a stale tag can't be
        ' written while the read is pending.
        Me.LblStatus.Text = ""
        mTagID = Nothing
        Me.LblTagID.Text = Nothing
        Me.BtnWriteTag.Enabled = False

        ' With no connection no read starts and the scan button stays enabled.
        If mRdrMgr.IsConnected Then
            Me.BtnScanForTag.Enabled = False
            mRdrMgr.PerformRFIDTagReads(1)
        Else
            Me.LblStatus.Text = "No Reader"
        End If
    End Sub

    Private Sub btnWriteTag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnWriteTag.Click
        If mRdrMgr IsNot Nothing Then
            ' Writes the EPC just read back to the tag, using the string form stored in mTagID;
            ' the write button is only enabled after a read that left mTagID set.
            mRdrMgr.Gen2WriteEPC(0, New EPCMemory(mTagID.EPCString))
        End If
    End Sub

    Private Sub mRdrMgr_WriteDataResponse(ByVal sender As M5eControl, ByVal writeSuccess As Boolean, ByVal writeData As EPCMemory, ByVal status As String) Handles mRdrMgr.WriteDataResponse
        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.WriteDataResponseDelegate(AddressOf mRdrMgr_WriteDataResponse), _
                 New Object() {sender, writeSuccess, writeData, status})
        Else
            ' The write button is re-enabled only while the reader is marked open; a failed write
            ' shows the reader's status text and a successful one clears the label.
            If Me.mC1G2Only Then
                Me.BtnWriteTag.Enabled = True
            End If
            If writeSuccess Then
                Me.LblStatus.Text = ""
            Else
                Me.LblStatus.Text = status
            End If
        End If
    End Sub

    Private Sub Label1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub LblTagID_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub nudTXPower_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NudTXPower.ValueChanged
        ' The designer range is -500 to 300. CInt rounds half to even, so the designer's start
        ' value of 0.50 is sent as 0, and 2.5 would be sent as 2. Each step of the control sets
        ' TransmitPower.
        mRdrMgr.TransmitPower = CInt(Me.NudTXPower.Value)
    End Sub


End Class
