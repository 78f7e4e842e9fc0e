' Polls the attached USB serial devices on a timer until one with a supported product ID appears,
' connects to it through the reader manager, and lets the user flash a firmware image stored in
' the application resources. OnLoad logs the device list and starts the timer; each tick hands a
' matching serial number to FindReader. The manager reports back through events that may arrive on
' other threads, and each handler re-posts itself to the UI thread with BeginInvoke.
' ReaderInformationChange stores the hardware kind in selectedHardware and compares the firmware
' with a minimum for that hardware, and the flash button later uses the same field to pick the
' image.
Imports NorthernApex.FTDI
Imports NorthernApex.Logger
Imports NorthernApex.RFID.ThingMagic
Imports Logger = NorthernApex.Logger

Public Class frmFlashFirmware

    'Holds the PID used by Gemini Reader
    Public Const GEMINI_UHF_PID As UInteger = &H403A629UI
    ''' <summary>
    ''' Both IDs are matched against DeviceInfo.ID in CheckHW and FindReaderTimer_Tick; a device
    ''' with any other ID is only logged and never connected.
    ''' </summary>
    Public Const M6e_DevKit_PID As UInteger = &H403A62AUI

    'Holds the minimum FW version for rollback
    Private ReadOnly minUpgradeFWVersion9xx As New Version(1, 7, 0, 82) 'for 9xx this is 1.64_3
    Private ReadOnly minUpgradeFWVersionM6e_DevKit As New Version(1, 2, 0, 134)
    Private ReadOnly minUpgradeFWVersionM6e_Nano As New Version(1, 3, 0, 118)
    ''' <summary>
    ''' Written only by ReaderInformationChange and read by FlashFirmwareButton_Click, so the image
    ''' chosen on click follows the last reader information received.
    ''' </summary>
    Private selectedHardware As HardwareVersions

    'The Reader manager to handle command and reader info readin
    Private WithEvents m_objRdrMgr As New M5eControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private tagInfoevent As Boolean = True

    ''' <summary>
    ''' Logs the device count and every device's details, and returns the serial number of the last
    ''' device with a supported ID. It returns Nothing if the count call fails, if no devices are
    ''' attached or if none match. OnLoad ignores the result, so here it only produces diagnostic
    ''' log output.
    ''' </summary>
    Private Function CheckHW() As String

        Dim hwCountRet As FTDI.StatusCode = FTDI.StatusCode.SUCCESS
        Dim numDevs As UInt32 = 1
        Dim readerSerial As String = Nothing
        Dim ret As FTDI.StatusCode = FTDI.StatusCode.SUCCESS

        ' Call FTDI function
        If FTDI.GetNumberOfDevices(numDevs, hwCountRet) Then
            Log(LogLevel.Info, "Number of devices: " & numDevs.ToString())
            Log(LogLevel.Info, "")
        Else
            'show failure message
            Log(LogLevel.Info, My.Resources.FTDIGetDevices & hwCountRet.ToString() & My.Resources.ReturnCode)
            Return Nothing
        End If

        If numDevs = 0 Then
            'no reader hw connected
            Log(LogLevel.Info, My.Resources.FTDIGetDevices & hwCountRet.ToString() & My.Resources.ReturnCode)
            Return Nothing
        End If

        Dim listdevS As List(Of FTDI.DeviceInfo) = Nothing
        ' list the device(s)
        ret = FTDI.StatusCode.OTHER_ERROR
        ' AndAlso keeps Count from being read when the list call fails and the list is still
        ' Nothing.
        If FTDI.GetDeviceList(listdevS, ret) AndAlso listdevS.Count > 0 Then
            For Each Devinfo As FTDI.DeviceInfo In listdevS
                ' No Exit For, so with two matching devices the later one's serial number wins.
                If Devinfo.ID = GEMINI_UHF_PID OrElse Devinfo.ID = M6e_DevKit_PID Then
                    readerSerial = Devinfo.SerialNumber
                End If
                Log(LogLevel.Info, "Dev Flags=" & String.Format("{0}", Devinfo.Flags))
                Log(LogLevel.Info, "Dev Type=" & Devinfo.Type.ToString())
                Log(LogLevel.Info, "Dev ID=" & String.Format("{0}", Devinfo.ID))
                Log(LogLevel.Info, "Dev LocId=" & String.Format("{0}", Devinfo.LocId))
                Log(LogLevel.Info, "    SerialNumber=" & Devinfo.SerialNumber)
                Log(LogLevel.Info, "    Description=" & Devinfo.Description)
                Log(LogLevel.Info, "")
            Next
        End If

        Return readerSerial
    End Function

    ''' <summary>
    ''' The base OnLoad runs first, then the labels are set and the devices logged, and the polling
    ''' timer starts last.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        StatusLabel.Text = My.Resources.NoReaderConnected
        FirmwareStatusLabel.Text = My.Resources.FWHint

        ' Call function to check HW
        CheckHW()

        ' Set logger level and title 
        Logger.SetLogLevel(LogLevel.Trace)
        Logger.Log(LogLevel.Info, My.Resources.TestApplicationVersion & My.Application.Info.Version.ToString)

        'Start to find the reader
        FindReaderTimer.Start()
    End Sub

    ''' <summary>
    ''' Releases the reader manager when the form closes, after the base closing logic has run.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        If m_objRdrMgr IsNot Nothing Then
            m_objRdrMgr.Dispose()
        End If

    End Sub

    Private Sub FindReaderTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindReaderTimer.Tick

        ' The timer is turned off for the scan and turned back on only when no matching device was
        ' found, so polling stops once FindReader has been called.
        FindReaderTimer.Enabled = False
        Logger.Log(LogLevel.Info, My.Resources.Timer_Tick)
        Dim ConnectedHW As Boolean = False

        'List the current FTDI devices...
        Dim listDevs As List(Of FTDI.DeviceInfo) = Nothing

        Dim ret As FTDI.StatusCode = FTDI.StatusCode.SUCCESS
        If FTDI.GetDeviceList(listDevs, ret) Then

            ' Each matching device calls FindReader, so with two matches the second call sees the
            ' connection state left by the first.
            For Each Devinfo As FTDI.DeviceInfo In listDevs
                'compare the ID of the found device with the Gemini, thingmagic
                If Devinfo.ID = GEMINI_UHF_PID OrElse Devinfo.ID = M6e_DevKit_PID Then
                    'FTDI Name of the board
                    FindReader(Devinfo.SerialNumber)
                    ConnectedHW = True
                End If
            Next
        End If

        Logger.Log(LogLevel.Info, My.Resources.DeviceConnected, ConnectedHW.ToString())

        If Not (ConnectedHW) Then
            FindReaderTimer.Enabled = True
        End If

    End Sub

    Private Sub FindReader(ByVal ReaderName As String)
        Logger.Log(LogLevel.Info, "Find reader {0}", ReaderName)

        ' An already connected manager only needs configuring; otherwise connect on antenna Antenna1
        ' and start, and the result arrives later through the manager's events.
        If m_objRdrMgr.IsConnected Then

            'configure the reader manager
            Dim ret As Boolean = m_objRdrMgr.OpenReader(0)
            ' On success the flash button is enabled directly, without waiting for a firmware
            ' version check.
            If ret Then
                tagInfoevent = False
                EnableFlashing(True)
            Else
                ReaderStatusLabel.Text = My.Resources.NoTmReader
            End If

        Else

            'connect to the reader
            m_objRdrMgr.Connect(ReaderName)
            ' The antenna is set after Connect and before InitGen2Operations starts the
            ' operations.
            m_objRdrMgr.Antenna = Antennas.Antenna1
            'start
            m_objRdrMgr.InitGen2Operations()

        End If

    End Sub

    ''' <summary>
    ''' Disabling also clears the firmware status text; enabling leaves that text unchanged.
    ''' </summary>
    Private Sub EnableFlashing(ByVal enable As Boolean)
        If Not enable Then
            FirmwareStatusLabel.Text = ""
        End If
        FlashFirmwareButton.Enabled = enable
    End Sub

    ''' <summary>
    ''' Exceptions are logged as fatal and break into an attached debugger instead of going back to
    ''' the manager that raised the event.
    ''' </summary>
    Private Sub m_objRdrMgr_ConnectionStatusChange(ByVal isConnected As Boolean) Handles m_objRdrMgr.ConnectionStatusChanged
        Try
            'handle cross-thread invokes 
            If (InvokeRequired) Then
                Dim d As New M5eControl.ConnectionStatusChangedDelegate(AddressOf m_objRdrMgr_ConnectionStatusChange)
                ' Posts this same handler to the UI thread and returns at once; the posted call
                ' then takes the Else branch because InvokeRequired is False there.
                BeginInvoke(d, isConnected)
            Else
                If (isConnected) Then
                    ReaderStatusLabel.Text = My.Resources.ConnectedReader
                    tagInfoevent = True
                    Logger.Log(LogLevel.Info, "Connected to {0} ({1})", m_objRdrMgr.PCBKey, m_objRdrMgr.ReaderName)
                Else
                    Logger.Log(LogLevel.Info, "Reader connection lost")
                    ReaderStatusLabel.Text = My.Resources.LostReader
                End If
            End If
        Catch objException As Exception
            Logger.Log(LogLevel.LEVEL_FATAL, My.Resources.ConnectionStatusChangeException, objException.ToString)
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End Try
    End Sub

    Private Sub m_objRdrMgr_FlashingFWStatuse(ByVal percentComplete As Integer, ByVal ProgressValue As String) Handles m_objRdrMgr.FlashingFWStatuse
        If InvokeRequired Then
            Dim d As New M5eControl.FlashingFWStatuseDelegate(AddressOf m_objRdrMgr_FlashingFWStatuse)
            BeginInvoke(d, percentComplete, ProgressValue)
        Else
            ' Placeholder {1} is the text and {0} the percentage, so 42 with the text "Writing"
            ' shows "FlashingFW = Writing 42%".
            StatusLabel.Text = String.Format("FlashingFW = {1} {0}%", percentComplete, ProgressValue)
        End If
    End Sub

    Private Sub m_objRdrMgr_ReaderChipIDChange(ByVal sender As M5eControl, ByVal chipId As UInt32) Handles m_objRdrMgr.ReaderChipIdChange
    End Sub

    Private Sub m_objRdrMgr_ReaderInformationChange(ByVal sender As M5eControl, ByVal rdrInfo As ReaderInformation, _
                        ByVal validation As String) Handles m_objRdrMgr.ReaderInformationChange

        Try
            'handle cross-thread invokes 
            If (InvokeRequired) Then
                Dim d As New M5eControl.ReaderInformationChangeDelegate(AddressOf m_objRdrMgr_ReaderInformationChange)
                BeginInvoke(d, sender, rdrInfo, validation)
            Else
                Logger.Log(LogLevel.Info, My.Resources.TraceSendUpdatedReaderInfo, sender.PCBKey, rdrInfo.ToString())

                'Get the FW Ver
                Dim Fwver As Version = rdrInfo.FirmwareVersion
                FirmwareStatusLabel.Text = String.Format(My.Resources.StatusMsg, sender.PCBKey, Fwver.ToString())

                ' Hardware values not listed in the Select below leave the minimum at 0.0.0.0.
                selectedHardware = CType(rdrInfo.HardwareVersion, HardwareVersions)

                Dim minFWVersion As Version = New Version(0, 0, 0, 0)

                Select Case selectedHardware
                    ' 9xx and Gemini
                    Case HardwareVersions.NANO_DEV_KIT, HardwareVersions.GEMINI_UHF_READER
                        minFWVersion = minUpgradeFWVersion9xx
                        ' M6e DevKit
                    Case HardwareVersions.M6e_DEV_KIT
                        minFWVersion = minUpgradeFWVersionM6e_DevKit
                        ' M6e Nano
                    Case HardwareVersions.M6e_NANO
                        minFWVersion = minUpgradeFWVersionM6e_Nano
                End Select

                'Check the HW
                Dim fwComparison As Integer = 1
                Dim FwStatus As String = ""

                'compare HW & FW version
                fwComparison = Fwver.CompareTo(minFWVersion)

                Select Case fwComparison

                    Case -1
                        FwStatus = My.Resources.NewestFW
                        FlashFirmwareButton.Enabled = True

                    Case 0
                        FwStatus = My.Resources.NewFW

                    Case 1
                        FwStatus = My.Resources.OlderFW
                End Select

                'Show it in the status label
                StatusLabel.Text = FwStatus

                Logger.Log(LogLevel.Trace, FwStatus)
            End If
        Catch objException As Exception
            Logger.Log(LogLevel.LEVEL_FATAL, My.Resources.ReaderInfoChangeException, objException.ToString)
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End Try
    End Sub

    ''' <summary>
    ''' Only Stopped enables flashing; Idle and Faulted only update the label, and other states are
    ''' ignored.
    ''' </summary>
    Private Sub m_objRdrMgr_StatusChangeEvent(ByVal sender As M5eControl, ByVal newState As M5eControl.CtrlState) Handles m_objRdrMgr.StatusChange
        Try
            'handle cross-thread invokes 
            If (InvokeRequired) Then
                Dim d As New M5eControl.StatusChangeDelegate(AddressOf m_objRdrMgr_StatusChangeEvent)
                BeginInvoke(d, sender, newState)
            Else
                Select Case (newState)
                    Case M5eControl.CtrlState.Idle
                        ReaderStatusLabel.Text = My.Resources.ReaderIdle
                    Case M5eControl.CtrlState.Faulted
                        ReaderStatusLabel.Text = My.Resources.ReaderFaulted
                    Case M5eControl.CtrlState.Stopped
                        ReaderStatusLabel.Text = My.Resources.ReaderStopped
                        'Enable the flash button
                        EnableFlashing(True)
                End Select
            End If

        Catch objException As Exception
            Logger.Log(LogLevel.LEVEL_FATAL, My.Resources.StausChangeException, objException.ToString)
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()

        End Try

    End Sub

    ''' <summary>
    ''' Picks the bundled image that matches the hardware kind from the last reader information. For
    ''' unlisted hardware it returns before the button is disabled or any text changes.
    ''' </summary>
    Private Sub FlashFirmwareButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlashFirmwareButton.Click
        Dim stream As System.IO.MemoryStream
        Select Case selectedHardware
            Case HardwareVersions.NANO_DEV_KIT, HardwareVersions.GEMINI_UHF_READER
                stream = New System.IO.MemoryStream(My.Resources.Gemini_Hex)
            Case HardwareVersions.M6e_DEV_KIT
                stream = New System.IO.MemoryStream(My.Resources.M6e_Hex)
            Case HardwareVersions.M6e_NANO
                stream = New System.IO.MemoryStream(My.Resources.M6eNano_Hex)
            Case Else
                Return
        End Select

        Logger.Log(LogLevel.Trace, My.Resources.Flash_Firmware)
        'Change The Firmware
        StatusLabel.Text = My.Resources.defaultFW
        ' Disabling first blocks a second image until EnableFlashing(True) or a below-minimum
        ' version check turns the button back on.
        FlashFirmwareButton.Enabled = False
        ' The form keeps no reference to the stream after this assignment; progress is reported
        ' through the FlashingFWStatuse handler above.
        m_objRdrMgr.FwImage = stream
    End Sub

End Class
