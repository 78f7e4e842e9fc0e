' Runs a form that connects a reader through M5eControl and runs mass tag clear/verify passes. It
' shows each tag record in a list keyed by TID and logs verified tags as observations. The reader
' can be chosen by COM port name or by the serial number of a matching FTDI device. Reader events
' may come in off the UI thread; each handler re-posts itself with BeginInvoke before touching
' controls. The last port and transmit power are saved in settings when the form closes and
' restored when it loads.
Imports System.IO.Ports
Imports System.Text.RegularExpressions
Imports NorthernApex
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.ThingMagic.Utilities
Imports NorthernApex.RFID.ThingMagic.SerialReader

Imports NorthernApex.FTDI.FTDI

Public Class frmMassTagClear


    ''' <summary>
    ''' Device IDs that mark a supported reader; both FTDIGetSerial and RescanComPorts compare
    ''' DeviceInfo.ID against them.
    ''' </summary>
    Public Const GEMINI_UHF_PID As UInt32 = 67348009
    Public Const M6e_DevKit_PID As UInt32 = 67348010

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below bind to the manager's events.
    ''' </summary>
    Private WithEvents mRdrMgr As M5eControl = New M5eControl
    Dim bTagListUnique As Boolean = False
    ''' <summary>
    ''' Counts records that arrive with Verified status since the last start; btnMassClear_Click
    ''' resets it.
    ''' </summary>
    Dim intMassTagVerifiedCount As Integer = 0

    ''' <summary>
    ''' Returns the serial number of a matching FTDI device and logs every device's details. It
    ''' returns Nothing if the count query fails or finds no devices.
    ''' </summary>
    Private Function FTDIGetSerial() As String

        Dim numDevices As UInt32
        Dim deviceList As List(Of DeviceInfo)
        Dim tmpStatusCode As StatusCode
        Dim rVal As String = Nothing

        tmpStatusCode = Nothing
        numDevices = 0

        If (GetNumberOfDevices(numDevices, tmpStatusCode)) Then
            Log(LogLevel.Info, "OSMgr: Device count = " & numDevices.ToString)
            Log(LogLevel.Info, "")
        Else
            Log(LogLevel.Info, "OSMgr: (NumDevices)Error getting the device count  - " & tmpStatusCode.ToString & " !")
            Return Nothing
        End If

        If (numDevices = 0) Then
            Log(LogLevel.Info, "OSMgr: (NumDevices)Error getting the device count  - " & tmpStatusCode.ToString & " !")
            Return Nothing
        End If

        deviceList = Nothing

        If (GetDeviceList(deviceList, tmpStatusCode)) Then
            If (deviceList.Count > 0) Then
                For Each device As DeviceInfo In deviceList
                    If (device.ID = GEMINI_UHF_PID) OrElse (device.ID = M6e_DevKit_PID) Then
                        ' Later matches overwrite earlier ones, so with two matching devices the
                        ' last one listed is returned.
                        rVal = device.SerialNumber
                    End If
                    Log(LogLevel.Info, "FTDI: Flags=" & String.Format("{0:X}", device.Flags))
                    Log(LogLevel.Info, "FTDI: Type=" & device.Type.ToString)
                    Log(LogLevel.Info, "FTDI: ID=" & String.Format("{0:X}", device.ID))
                    Log(LogLevel.Info, "FTDI: LocId=" & String.Format("{0:X}", device.LocId))
                    Log(LogLevel.Info, "FTDI: Serial=" & device.SerialNumber)
                    Log(LogLevel.Info, "FTDI: Desc=" & device.Description)
                    Log(LogLevel.Info, "")
                Next
            End If
        End If
        Return rVal

    End Function


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e) 'must come first

        RescanComPorts()
        ' FindStringExact gives -1 when the saved entry is not in the list, which clears the
        ' selection RescanComPorts may have made.
        PortComboBox.SelectedIndex = PortComboBox.FindStringExact(My.Settings.massTagClearDefaultPort)

        ' Power is saved multiplied by 100, and integer division undoes it; a stored 2300 shows as
        ' 23.
        TxPowerUpDown.Value = My.Settings.massTagClearDefaultPower \ 100
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)

        ' Scales the control value up by 100 to match the load step above, e.g. 23 is stored as
        ' 2300.
        My.Settings.massTagClearDefaultPower = TxPowerUpDown.Value * 100
        My.Settings.massTagClearDefaultPort = PortComboBox.Text

        If (Not (mRdrMgr Is Nothing)) Then
            mRdrMgr.Dispose()
        End If
    End Sub

    Private Sub RescanComPorts()
        ' Fills the port list with sorted COM port names, then appends the serial numbers of
        ' matching FTDI devices. Each appended device is selected as it is added, so the last one
        ' ends up selected.
        Dim ports() As String = SerialPort.GetPortNames()

        PortComboBox.Items.Clear()

        Array.Sort(ports)

        For Each Port As String In ports
            PortComboBox.Items.Add(Port)
        Next


        Dim deviceList As List(Of DeviceInfo) = Nothing

        If (GetDeviceList(deviceList, Nothing)) Then
            For Each device As DeviceInfo In deviceList
                If (device.ID = GEMINI_UHF_PID) OrElse (device.ID = M6e_DevKit_PID) Then
                    ' Items.Add returns the new item's index, which selects that entry.
                    PortComboBox.SelectedIndex = PortComboBox.Items.Add(device.SerialNumber)
                End If

            Next
        End If
    End Sub
    ''' <summary>
    ''' Toggles the connection. The UI only changes to a connected state later, when
    ''' ConnectionStatusChanged fires.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ConnectButton.Click
        If (mRdrMgr.IsConnected) Then
            If (mRdrMgr.Disconnect(0)) Then
                bTagListUnique = True
                ConnectButton.Text = "Connect"
                DisplayVerifyState(False)
            Else
                ReaderStatusLabel.Text = "Disconnect Failed"
            End If
        Else
            ' With no selection there is nothing to connect to, so the user is told and nothing
            ' else happens.
            If (PortComboBox.SelectedIndex = -1) Then
                MessageBox.Show("This application does not work with Gemini HW.  Use Tx/RxDemo instead.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Entries starting with "COM" are treated as port names; anything else is taken as an
            ' FTDI serial number added by RescanComPorts.
            If Regex.IsMatch(PortComboBox.Text, "^COM") Then
                mRdrMgr.PortName = PortComboBox.Text
            Else
                mRdrMgr.SerialNumber = PortComboBox.Text
            End If
            'Call the connect - identical to the other sample programs and no option here for the user but they may
            'want to connect to M6e modules or other thingmagic readers
            mRdrMgr.Antenna = Antennas.AS_READ_ONLY
            mRdrMgr.Connect()
        End If
    End Sub

    ''' <summary>
    ''' Starts a pass only when the manager is idle; otherwise it asks it to stop. The button
    ''' returns to "Start Mass Tag Clear" only when StatusChanged reports Idle.
    ''' </summary>
    Private Sub btnMassClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MassClearButton.Click
        If (mRdrMgr.IsIdle) Then
            TagListView.Items.Clear()
            CountLabel.Text = "0"
            intMassTagVerifiedCount = 0
            mRdrMgr.StartMassTagVerify(UniqueEpcCheckBox.Checked)
            MassClearButton.Text = "Stop Mass Tag Clear"
        Else
            mRdrMgr.StopMassTagVerify(0)
            MassClearButton.Text = "Stopping..."
        End If
    End Sub


    ''' <summary>
    ''' True enables mass clear and locks the port choice while connected; False reverses that and
    ''' also resets the Connect caption and firmware label.
    ''' </summary>
    Private Sub DisplayVerifyState(ByVal bVerifing As Boolean)

        If (bVerifing = False) Then
            ConnectButton.Text = "Connect"
            FirmwareVersionLabel.Text = ""
        End If

        MassClearButton.Enabled = bVerifing
        PortComboBox.Enabled = (bVerifing = False)
        RescanPortsButton.Enabled = (bVerifing = False)

    End Sub

    'Show the connection status of an M6e Serial device connected to the com port
    Private Sub M6eConnectDisconnected(ByVal bConnected As Boolean) Handles mRdrMgr.ConnectionStatusChanged
        Try
            ' Re-posts the same call with the same argument onto the UI thread and returns, so the
            ' code below always runs on the UI thread.
            If (InvokeRequired) Then
                BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf M6eConnectDisconnected), New Object() {bConnected})
                Return
            End If
            If (bConnected) Then
                ReaderStatusLabel.Text = "Connected"
                bTagListUnique = True
                ConnectButton.Text = "Disconnect"
                DisplayVerifyState(True)
            Else
                ' Only the label changes here; button and control states are reset by
                ' btnConnect_Click or by a Stopped status.
                ReaderStatusLabel.Text = "Disconnected"
            End If
        Catch ex As Exception
            Log(Logger.LogLevel.Trace, "Exception M6eConnectDisconnected : {0}", ex.Message)
            Logger.LogFlush()
        End Try
    End Sub

    ''' <summary>
    ''' MassTagRead, MassTagVerified and MassTagWriteResult all funnel into AddTagTIDToList after
    ''' the same thread hop. Exceptions only flush the logger.
    ''' </summary>
    Private Sub MassTagReadUnique(ByVal sender As Object, ByVal e As TagRecord) Handles mRdrMgr.MassTagRead
        Try
            If (InvokeRequired = True) Then
                BeginInvoke(New M5eControl.MassTagReadDelegate(AddressOf MassTagReadUnique), New Object() {sender, e})
                Return
            End If

            AddTagTIDToList(e)
        Catch ex As Exception
            Logger.LogFlush()
        End Try
    End Sub

    Private Sub AddTagTIDToList(ByVal tr As TagRecord)
        ' IndexOfKey matches the item Name set below to the TID, so each TID gets one row and
        ' later records update it.
        Dim row As Integer = TagListView.Items.IndexOfKey(tr.TagTID)
        ' Row numbers are 1-based: with 3 rows present, the next new row shows "4".
        Dim nNewIndex As Integer = TagListView.Items.Count + 1


        If (row = -1) Then
            Dim lvi As ListViewItem = New ListViewItem(New String() {CStr(nNewIndex), tr.TagTID, tr.NewTag.ToString, tr.Status.ToString})
            lvi.Name = tr.TagTID
            TagListView.Items.Add(lvi)
            ' Scrolls so the newest row is visible at the top.
            TagListView.TopItem = lvi
        Else
            ' Column 3 is the status column, so a repeated TID only has its status refreshed.
            TagListView.Items(row).SubItems(3).Text = tr.Status.ToString
        End If

        ' The counter grows for every Verified record received, not for each distinct TID.
        If (tr.Status = TagRecord.TagStatus.Verified) Then
            intMassTagVerifiedCount = intMassTagVerifiedCount + 1
            Dim observation As TagObservation = New TagObservation
            With observation
                ' No antenna is taken from the record; 0 is always logged.
                .Antenna = 0
                .ObservationDate = tr.LastSeen
                .ObsType = TagObservation.ObservationType.TagVerified
                .RFIDTID = tr.TagTID
                .EPCData = tr.NewTag.EPCString
            End With
            ' Each verified record becomes one stored observation with its TID, EPC and last-seen
            ' time.
            Banjo_DBManager.LogTagObservation(observation)
        End If
        CountLabel.Text = intMassTagVerifiedCount.ToString


    End Sub

    Private Sub MassTagVerified(ByVal sender As Object, ByVal tr As TagRecord) Handles mRdrMgr.MassTagVerified

        Try
            If (InvokeRequired = True) Then
                BeginInvoke(New M5eControl.MassTagVerifiedDelegate(AddressOf MassTagVerified), New Object() {sender, tr})
                Return
            End If

            AddTagTIDToList(tr)
        Catch ex As Exception
            Logger.LogFlush()
        End Try
    End Sub

    Private Sub MassTagWriteResult(ByVal Sender As Object, ByVal tr As TagRecord, ByVal bSuccess As Boolean, ByVal message As String) Handles mRdrMgr.MassTagWriteResult
        Try
            If (InvokeRequired = True) Then
                BeginInvoke(New M5eControl.MassTagWriteResultDelegate(AddressOf MassTagWriteResult), New Object() {Sender, tr, bSuccess, message})
                Return
            End If

            AddTagTIDToList(tr)
        Catch ex As Exception
            Logger.LogFlush()
        End Try
    End Sub

    Private Sub ReaderChipIdChanged(ByVal sender As M5eControl, ByVal ChipId As UInt32) Handles mRdrMgr.ReaderChipIdChange
        If (InvokeRequired = True) Then
            ' No Return is needed here because the UI update sits in the Else branch.
            BeginInvoke(New M5eControl.ReaderChipIdChangeDelegate(AddressOf ReaderChipIdChanged), New Object() {sender, ChipId})

        Else
            ' Shows the chip ID as 8 uppercase hex digits, e.g. 255 becomes 000000FF.
            ChipIdLabel.Text = ChipId.ToString("X8")
        End If


    End Sub

    Private Sub ReaderInformationChanged(ByVal sender As M5eControl, ByVal Info As ReaderInformation, ByVal Port As String) Handles mRdrMgr.ReaderInformationChange
        Try
            If (InvokeRequired = True) Then
                BeginInvoke(New M5eControl.ReaderInformationChangeDelegate(AddressOf ReaderInformationChanged), New Object() {sender, Info, Port})
                Return
            End If

            ' The Port argument, not the combo box text, is shown as the reader serial.
            FirmwareVersionLabel.Text = Info.SWVersion
            ReaderSerialLabel.Text = Port
            ' Narrowing the range clamps the current value, which can raise ValueChanged and push
            ' a new power to the reader.
            TxPowerUpDown.Minimum = sender.MinTransmitPower
            TxPowerUpDown.Maximum = sender.MaxTransmitPower
        Catch ex As Exception
            Log(Logger.LogLevel.Trace, "Exception ReaderInformationChanged : {0}", ex.Message)
            Logger.LogFlush()
        End Try

    End Sub

    Private Sub StatusChanged(ByVal sender As M5eControl, ByVal status As M5eControl.CtrlState) Handles mRdrMgr.StatusChange
        Try
            If (InvokeRequired = True) Then
                BeginInvoke(New M5eControl.StatusChangeDelegate(AddressOf StatusChanged), New Object() {sender, status})
                Return
            End If

            ' Idle re-enables starting a pass, and Stopped returns the form to its disconnected
            ' layout. Gen2AutoInventory leaves the label as it was.
            Select Case status
                Case M5eControl.CtrlState.Idle
                    ReaderStatusLabel.Text = "Idle"
                    MassClearButton.Text = "Start Mass Tag Clear"
                    MassClearButton.Enabled = True
                Case M5eControl.CtrlState.Faulted
                    ReaderStatusLabel.Text = "Faulted"
                Case M5eControl.CtrlState.Stopped
                    ReaderStatusLabel.Text = "Stopped"
                    DisplayVerifyState(False)
                Case M5eControl.CtrlState.ReadingTag
                    ReaderStatusLabel.Text = "Reading Tag"
                Case M5eControl.CtrlState.WritingTag
                    ReaderStatusLabel.Text = "Writing Tag"
                Case M5eControl.CtrlState.Gen2AutoInventory
                Case M5eControl.CtrlState.MassTagClear
                    ReaderStatusLabel.Text = "Mass Tag Clear"
                    MassClearButton.Text = "Mass Tag Clear Running"
                Case M5eControl.CtrlState.Gen2WriteEPC
                    ReaderStatusLabel.Text = "Gen2 Write EPC"
            End Select

        Catch ex As Exception
            Log(Logger.LogLevel.Trace, "Exception StatusChanged : {0}", ex.Message)
            Logger.LogFlush()
        End Try
    End Sub

    Private Sub btnRescanCOMPorts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RescanPortsButton.Click
        RescanComPorts()
    End Sub

    Private Sub nudTXPower_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxPowerUpDown.ValueChanged
        ' Every change is sent to the reader at once, in the control's units rather than the x100
        ' units kept in settings.
        mRdrMgr.TransmitPower = TxPowerUpDown.Value
    End Sub


    Private Sub cboPort_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub ChipIdLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChipIdLabel.Click
        ' Clicking a label copies its text so the chip ID can be pasted elsewhere.
        Clipboard.Clear()
        Clipboard.SetText(ChipIdLabel.Text)
    End Sub

    Private Sub ReaderSerialLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReaderSerialLabel.Click
        Clipboard.Clear()
        Clipboard.SetText(ReaderSerialLabel.Text)
    End Sub
End Class
