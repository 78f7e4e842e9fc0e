Imports System.Text.RegularExpressions
Imports NorthernApex.FTDI
Imports NorthernApex.Logger
Imports NorthernApex.RFID.ThingMagic

Partial Public Class frmInitialize
    Inherits System.Windows.Forms.Form

#Region "Variable section"

#End Region

    ''' <summary>
    ''' Attempts to locate the serial number of the M5e currently connected 
    ''' </summary>
    Private Function FindDeviceSerialNumber() As String
        Dim iNum As UInteger
        Dim devList As List(Of FTDI.DeviceInfo)
        Dim stsRes As FTDI.StatusCode
        Dim sRtn As String = Nothing
        stsRes = FTDI.StatusCode.Success
        iNum = 0
        Dim stsRes2 As FTDI.StatusCode = FTDI.StatusCode.Success
        If FTDI.GetNumberOfDevices(iNum, stsRes) Then
            Console.WriteLine("Number of FTDI devices: " & iNum.ToString())
            Console.WriteLine("")
        Else
            Console.WriteLine("FTDI:FT_ListDevices failed: " & stsRes.ToString() & ".")
            Return Nothing
        End If
        ' No devices present means no serial number, so this returns Nothing without fetching the
        ' device list.
        If iNum = 0 Then
            Console.WriteLine("FTDI:FT_ListDevices failed: " & stsRes.ToString() & ".")
            Return Nothing
        End If
        devList = Nothing
        stsRes2 = FTDI.StatusCode.Success
        If FTDI.GetDeviceList(devList, stsRes2) Then
            ' An empty list also falls through to return Nothing.
            If Not devList.Count <= 0 Then
                For Each devInfo As FTDI.DeviceInfo In devList
                    ' When several devices match one of these IDs, the last one in list order
                    ' wins. Every device is still printed, whether or not it matches.
                    If devInfo.ID = &H4036001 OrElse devInfo.ID = &H4036015 Then
                        sRtn = devInfo.SerialNumber
                    End If
                    Console.WriteLine("Flags=" & String.Format("{0:X}", devInfo.Flags))
                    Console.WriteLine("Type=" & devInfo.Type.ToString())
                    Console.WriteLine("ID=" & String.Format("{0:X}", devInfo.ID))
                    Console.WriteLine("LocId=" & String.Format("{0:X}", devInfo.LocId))
                    Console.WriteLine("SerialNumber=" & devInfo.SerialNumber)
                    Console.WriteLine("Description=" & devInfo.Description)
                    Console.WriteLine("")
                Next
            End If
        End If
        Return sRtn
    End Function

    ''' <summary>
    ''' Initialize controls as well as load module configuration info.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        'Initialize search list to make finding m5e easier
        LoadDeviceList()
        'Initialize form controls
        AutoConnectCheckBox.Checked = ModuleConfiguration.AutoDetect
        ' LoadDeviceList must run first so the items exist. FindString matches by case-insensitive
        ' prefix and returns -1 when nothing matches; then the selection LoadDeviceList made stays.
        Dim lastIndex As Integer = PortComboBox.FindString(ModuleConfiguration.LastSerialNumber)
        If lastIndex <> -1 Then PortComboBox.SelectedIndex = lastIndex

        ' Read power is stored in hundredths, so 3000 shows as 30.00. NumericUpDown throws if the
        ' value falls outside its Minimum and Maximum.
        PowerUpDown.Value = CDec(ModuleConfiguration.AntennaPortReadPower / 100)
        DataMaskBox.Text = ModuleConfiguration.KillPassword
        EpcTextBox.Text = ModuleConfiguration.AccessPassword

    End Sub

    ''' <summary>
    ''' Save module configuration and shut down the reader.
    ''' </summary>
    Private Sub SaveSettingsOnClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ModuleConfiguration.AutoDetect = AutoConnectCheckBox.Checked

        ' This is the reverse of the load scaling, so 27.5 is stored as 2750.
        ModuleConfiguration.AntennaPortReadPower = CInt(PowerUpDown.Value * 100)
        ' Either a COM port name or a serial number is stored, and it is matched again by prefix
        ' on the next load.
        ModuleConfiguration.LastSerialNumber = PortComboBox.Text

        'Shutdown RfidReader
        If Reader IsNot Nothing Then
            Reader.Dispose()
        End If

    End Sub

    Private Sub LoadDeviceList()
        Dim portNames As String() = MercuryFactory.GetPortNames()
        PortComboBox.Items.Clear()
        ' Only the port IDs are sorted. Matching serial numbers are appended after them unsorted,
        ' and the last one appended stays selected.
        Array.Sort(Of String)(portNames)
        For Each portName As String In portNames
            PortComboBox.Items.Add(portName)
        Next

        Dim devList As List(Of FTDI.DeviceInfo)
        Dim stsRes2 As FTDI.StatusCode
        devList = Nothing
        stsRes2 = FTDI.StatusCode.Success
        If FTDI.GetDeviceList(devList, stsRes2) Then
            For Each devInfo As FTDI.DeviceInfo In devList
                If devInfo.ID = &H4036001 OrElse devInfo.ID = &H4036015 Then
                    ' Items.Add returns the index of the new item, so each matching serial number
                    ' becomes the selection.
                    PortComboBox.SelectedIndex = PortComboBox.Items.Add(devInfo.SerialNumber)
                End If
            Next
        End If

    End Sub

#Region "Connect Handlers"


    ''' <summary>
    ''' Enables form controls when a connection is active and vice versa.
    ''' </summary>
    Private Sub SetConnectedState(ByVal bConnected As Boolean)

        If Not bConnected Then
            ConnectButton.Text = "Connect"
            DescriptionLabel.Text = ""
        End If
        ReadButton.Enabled = bConnected
        WriteEpcButton.Enabled = bConnected
        TenthButton.Enabled = bConnected
        ' The port and this button stay locked while connected, so the target cannot change during
        ' a session.
        PortComboBox.Enabled = (bConnected = False)
        SecondaryButton.Enabled = (bConnected = False)

    End Sub

    ''' <summary>
    ''' Try to connect to ThingMagic using values from form controls.
    ''' </summary>
    Private Sub HandleConnectClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectButton.Click

        If Reader.IsConnected Then
            ' If the disconnect fails, the controls are left in their connected state.
            If Reader.Disconnect(1000) Then
                _featureEnabled = False
                ConnectButton.Text = "Connect"
                SetConnectedState(False)
            Else
                CaptionLabel.Text = "Disconnect failed"
            End If
        Else
            ' The user must pick a list entry before connecting.
            If PortComboBox.SelectedIndex = -1 Then
                MessageBox.Show("Please select a reader port or serial number.", "Connect", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' Only an exact, case-sensitive "COM" followed by digits is treated as a port name, so
            ' "com3" is sent as a serial number.
            If Regex.IsMatch(PortComboBox.Text, "^COM\d+$") Then
                Reader.PortName = PortComboBox.Text
            Else
                Reader.SerialNumber = PortComboBox.Text
            End If
            If RegionCheckBox.Checked Then
                Reader.Region = RegionCodes.EU
            Else
                Reader.Region = RegionCodes.NA
            End If
            Reader.Antenna = Antennas.Antenna1
            ' The UI is updated here only through the ConnectionStatusChanged handler.
            Reader.Connect()
        End If
    End Sub

#End Region

#Region "Connection Status"

    ''' <summary>
    ''' Enable / disable form controls depending on connection status.
    ''' </summary>
    Private Sub HandleConnectionStatusChanged(ByVal bConnected As Boolean) Handles Reader.ConnectionStatusChanged

        Try
            ' The event may be raised off the UI thread. Invoke blocks until this method runs
            ' again on the UI thread.
            If Me.InvokeRequired Then
                'Run our UI-update method on the UI thread via Invoke
                Me.Invoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf HandleConnectionStatusChanged), New Object() {bConnected})
            Else
                'Our UI update routine is called from the main UI thread.
                'It is SAFE to change the UI directly from here

                If bConnected Then

                    CaptionLabel.Text = "Connected"
                    _featureEnabled = False

                    ConnectButton.Text = "Disconnect"

                    SetConnectedState(True)

                Else

                    ' A link that drops on its own resets the controls as a disconnect click does.
                    CaptionLabel.Text = "Disconnected"
                    SetConnectedState(False)

                End If
            End If

        Catch ex As Exception
            ' Exceptions are logged and swallowed, so a failed update leaves the form as it was.
            Log(LogLevel.Debug, "Connection status update failed: {0}", ex.Message)
        End Try

    End Sub

#End Region

End Class
