' A Windows Forms test harness for a serial or USB RFID reader. On load it sets up logging and
' fills the port list. Connect then opens the chosen port, sets up the reader and enables the tag
' controls. All handlers share the one reader object in mReader, and most tag handlers use it
' without checking it for Nothing. Connecting runs ConnectToPort, which tries baud rates through
' ConnectToPortBaudRate and then applies settings in a chain where each step runs only if the one
' before it returned True. Tag reads fill the list view, each item's Tag holding the raw EPC
' bytes, and the kill command works from the selected row's text.
Imports System.Text.RegularExpressions
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.ThingMagic.C1G2
Imports NorthernApex.Utility


Public Class Form1

    ''' <summary>
    ''' Created on the first ConnectToPort call and kept after a disconnect, so later connects reuse
    ''' the same object.
    ''' </summary>
    Dim mReader As MercuryComm
    ''' <summary>
    ''' Holds the last hex text written by btnWriteID_Click, padded to 24 hex digits.
    ''' </summary>
    Dim mEPC As String = ""

    ''' <summary>
    ''' Logging must be set up before SetupPortList so that messages from the port scan have a
    ''' provider.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        NorthernApex.Banjo.ApplicationBanjo.Initialize()
        NorthernApex.Logger.AddLogProvider(New NorthernApex.Logger.LogProvider(NorthernApex.Logger.LogLevel.Trace))

        Me.Text = "MercuryAPI Test v" & My.Application.Info.Version.ToString()
        SetupPortList()

    End Sub

    ''' <summary>
    ''' Stops and disconnects the reader after the base handler has raised FormClosing.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        ShutDownReader()

    End Sub

    ''' <summary>
    ''' StopReading runs before Disconnect. Every exception is swallowed, so this method never
    ''' throws, even when the device is already gone.
    ''' </summary>
    Private Sub ShutDownReader()
        Try
            If mReader IsNot Nothing Then
                mReader.StopReading()
                mReader.Disconnect()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the reader ends up connected and every setting in the chain succeeds.
    ''' On an exception it logs the message and returns whatever bResult held when the exception was
    ''' thrown.
    ''' </summary>
    Private Function ConnectToPort(ByVal portName As String) As Boolean

        Dim bResult As Boolean = False
        Dim conns As List(Of Integer)
        Dim baudRate As Integer

        Try

            If mReader Is Nothing Then mReader = MercuryFactory.CreateModule

            ' Rates are tried in ascending order, and the first one that connects decides what
            ' follows.
            conns = New List(Of Integer)(New Integer() {9600, 19200, 38400, 57600, 115200, 230400, 921600})

            For Each baudRate In conns
                If ConnectToPortBaudRate(portName, baudRate) Then

                    ' Example: a reader answering at 115200 is switched to 921600, disconnected
                    ' and reconnected at 921600. A reader answering at 9600 stays at 9600.
                    If baudRate = 9600 Then Exit For '- Don't set the baud rate if we're running along the factory default: 921600 is not a default value.
                    mReader.SetBaudRate(921600)
                    ShutDownReader()
                    ' The result of this reconnect is not checked here; the IsConnected test below
                    ' decides.
                    ConnectToPortBaudRate(portName, 921600)
                    Exit For

                End If
            Next

            'Setup Comm to use 921600
            'MUST CONNECT AT THE DEFAULT BAUD-RATE... Then Shift to the appropriate Value.

            bResult = mReader.IsConnected
            ' StopReading's result is overwritten, so only BootFirmware's result decides whether
            ' setup continues.
            If bResult Then
                bResult = mReader.StopReading()
                bResult = mReader.BootFirmware()
            End If

            ' The first failing setting skips all later ones and leaves bResult False.
            If bResult Then bResult = mReader.SetTransportTimeout(10000)
            If bResult Then bResult = mReader.SetRegion(NorthernApex.RFID.ThingMagic.RegionCodes.NA)
            If bResult Then bResult = mReader.SetReadTxPower(3000)
            If bResult Then bResult = mReader.SetWriteTxPower(3000)
            If bResult Then bResult = mReader.SetAntennaPortState(Antennas.Antenna1, Antennas.Antenna2)
            If bResult Then bResult = mReader.SetAntennaSearchList(NorthernApex.RFID.ThingMagic.Antennas.Antenna1, Antennas.Antenna3)
            If bResult Then bResult = mReader.SetReaderConfiguration(NorthernApex.RFID.ThingMagic.ReaderConfigCode.UniqueByAntenna, 1)
            If bResult Then bResult = mReader.SetReaderConfiguration(NorthernApex.RFID.ThingMagic.ReaderConfigCode.RecordHighestRSSI, 1)


        Catch ex As Exception
            NorthernApex.Logger.Log(NorthernApex.Logger.LogLevel.Error, "Failed to connect to reader: {0}", ex.Message)
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' Picks the transport from the combo box text. Text matching COM plus digits, such as COM3,
    ''' gets a serial connect with BaudRate set first. The match is case-sensitive, so com3 fails
    ''' it. Any other text is treated as a USB device serial number and opened as an 8-N-1
    ''' connection.
    ''' </summary>
    Private Function ConnectToPortBaudRate(ByVal portName As String, ByVal baudRate As Integer) As Boolean

        If Regex.IsMatch(cboPort.Text, "^COM\d+$") Then
            mReader.BaudRate = baudRate
            mReader.Connect(cboPort.Text)
        Else
            Dim lConnection As NorthernApex.FTDI.FTDIUSBConnection = New NorthernApex.FTDI.FTDIUSBConnection(cboPort.Text, baudRate, NorthernApex.FTDI.FTDI.Data_Bits.FTDI_DATA_BITS_8, NorthernApex.FTDI.FTDI.Parity.FTDI_PARITY_NONE, NorthernApex.FTDI.FTDI.Stop_Bits.FTDI_STOP_BITS_1)
            mReader.SetComm(lConnection)
        End If

        Return mReader.IsConnected


    End Function

    ''' <summary>
    ''' Lists sorted port names first, then appends the serial number of each USB device with the
    ''' matching ID and selects it. If there are several, the last one stays selected; if there are
    ''' none, nothing is selected.
    ''' </summary>
    Private Sub SetupPortList()

        Dim lPortNames As String() = NorthernApex.RFID.ThingMagic.MercuryFactory.GetPortNames

        cboPort.Items.Clear()

        ' Ordinal order puts COM10 before COM2.
        Array.Sort(lPortNames, StringComparer.OrdinalIgnoreCase)

        Dim sStr As String
        For Each sStr In lPortNames
            cboPort.Items.Add(sStr)
        Next

        'Find the first entry

        Dim lPorts As List(Of NorthernApex.FTDI.FTDI.DeviceInfo) = Nothing
        Dim lStatus As NorthernApex.FTDI.FTDI.StatusCode = NorthernApex.FTDI.FTDI.StatusCode.Success

        If NorthernApex.FTDI.FTDI.GetDeviceList(lPorts, lStatus) Then
            For Each lDevice As NorthernApex.FTDI.FTDI.DeviceInfo In lPorts
                If lDevice.ID = NorthernApex.FTDI.FTDI.DeviceIDs.DeviceID_FT2232C Then
                    cboPort.SelectedIndex = cboPort.Items.Add(lDevice.SerialNumber)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Toggles the connection. If the reader is connected, it disconnects and resets the controls;
    ''' otherwise it connects. A failed connect leaves the controls unchanged.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click


        If mReader IsNot Nothing Then
            If mReader.IsConnected Then
                grpTagRead.Enabled = False
                ShutDownReader()
                btnConnect.Text = "Connect"
                DisplayReaderAttributes()
                cboPort.Enabled = True
                btnWriteID.Enabled = False
                Return
            End If
        End If

        If ConnectToPort(cboPort.Text) Then
            grpTagRead.Enabled = True
            tsslReaderStatus.Text = "Connected to " & cboPort.Text
            btnConnect.Text = "Disconnect"
            DisplayReaderAttributes()
            cboPort.Enabled = False
            btnWriteID.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Copies the reader's properties onto labels. It is also called right after a disconnect, so
    ''' it reads from a disconnected reader.
    ''' </summary>
    Private Sub DisplayReaderAttributes()

        lblSupportedProtocols.Text = mReader.SupportedProtocols
        lblHWVersion.Text = mReader.HardwareVersion
        lblApplicationFWDate.Text = mReader.FirmwareBuildDate
        lblFWVersion.Text = mReader.FirmwareVersion
        lblBLVersion.Text = mReader.BootloaderVersion

    End Sub

    ''' <summary>
    ''' Each row shows the EPC text, read count and RSSI. If ReadTagCache fails, the list stays
    ''' empty.
    ''' </summary>
    Private Sub btnGetTags_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetTags.Click
        Dim tl As List(Of RFIDTag) = Nothing
        Me.lsvTags.Items.Clear()
        Dim lvi As ListViewItem
        Dim t As RFIDTag

        If mReader.ReadTagCache(MetaDataFlags.ALL, tl) Then

            For Each t In tl

                Dim sstr As String() = New String() {t.EPCString, t.ReadCount.ToString(), t.RSSI.ToString()}
                lvi = New ListViewItem(sstr)

                lvi.Tag = t.EPC

                Me.lsvTags.Items.Add(lvi)

            Next

        End If

    End Sub

    ''' <summary>
    ''' The label is reset to 0 first, so a failed read shows 0. The count is a Byte.
    ''' </summary>
    Private Sub btnReadMultiple_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadMultiple.Click
        Dim lTagCount As Byte = 0
        lblNumTags.Text = "0"
        If mReader.ReadTagMultiple(500, lTagCount) Then
            lblNumTags.Text = lTagCount.ToString()
        End If

    End Sub

    Private Sub btnClearTagBuffer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearTagBuffer.Click
        mReader.ClearTagBuffer()

    End Sub

    ''' <summary>
    ''' Example: "30 08 33" becomes 300833 followed by 18 zeros, which is 12 bytes read as 6 words.
    ''' Longer input is not cut by PadRight; only its first 6 words are read.
    ''' </summary>
    Private Sub btnWriteID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteID.Click

        mEPC = txtTagID.Text.Replace(" ", "").PadRight(24, "0"c)
        Dim lEPCReader As New ByteReader(ByteArrayUtility.FromHexString(mEPC))
        Dim lEPCWords As UInt16() = lEPCReader.ReadUInt16Array(6)

        If mReader IsNot Nothing Then
            ' Writes to the EPC bank starting at word 2, past the CRC and PC words that Gen2
            ' places at words 0 and 1. The colour shows the result.
            If mReader.WriteTag(0, MemoryBank.EPC, 2, lEPCWords) Then
                txtTagID.BackColor = Color.LightGreen
                txtTagID.ForeColor = Color.Black
            Else
                txtTagID.BackColor = Color.Red
                txtTagID.ForeColor = Color.Black
            End If
        End If

    End Sub

    Private Sub btnReadTID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadTID.Click
        Dim lCount As Byte = 0
        lblNumTags.Text = "0"
        ' Reads 4 words of the TID bank from address 0 on antenna 1; only the tag count is shown.
        If mReader.ReadTagData(AntennaSelection.Antenna1, MemoryBank.TID, 0, 4, 500, lCount) Then
            lblNumTags.Text = lCount.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Only the EPC column is filled; the item's Tag keeps the raw EPC bytes as in
    ''' btnGetTags_Click.
    ''' </summary>
    Private Sub btnReadTagSingle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadTagSingle.Click
        Dim t As NorthernApex.RFID.ThingMagic.C1G2.RFIDTag = Nothing
        Me.lsvTags.Items.Clear()
        If mReader.Read(t, MetaDataFlags.ALL, 500) Then
            Dim i As ListViewItem = New ListViewItem(t.EPCString)
            i.Tag = t.EPC
            Me.lsvTags.Items.Add(i)
        End If

    End Sub


    Private Sub tsmiKillTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiKillTag.Click

        ' Runs only with exactly one row selected, because that row's EPC text builds the filter.
        If Me.lsvTags.SelectedItems.Count <> 1 Then Return

        Dim lNewEPC As UInt16()
        Dim lEPCText As String = Me.lsvTags.SelectedItems(0).Text
        Dim lEPC As Byte() = ByteArrayUtility.FromHexString(lEPCText)
        ' This first filter matches the tag's current EPC, the one that is to be overwritten.
        Dim f As SelectFilter = New SelectFilter(SelectContents.DESELECTED, False, False, UInt32.MaxValue, UInt16.MinValue, lEPC)
        lNewEPC = ArrayUtility.FromUInt16("00000000")

        ' The kill is attempted only after the EPC write succeeds. The write zeroes the EPC's first
        ' words, so the kill's filter is built from the EPC as written. Results are only logged.
        If mReader.WriteTag(0, MemoryBank.EPC, 2, f, lNewEPC, 500) Then

            Array.Clear(lEPC, 0, lNewEPC.Length * 2)
            If mReader.KillTag(KillPass, New SelectFilter(SelectContents.DESELECTED, False, False, UInt32.MaxValue, UInt16.MinValue, lEPC)) Then

                NorthernApex.Logger.Log(NorthernApex.Logger.LogLevel.Info, "Tag was killed")
            Else
                NorthernApex.Logger.Log(NorthernApex.Logger.LogLevel.Info, "Failed to kill tag: {0} {1}", mReader.ReaderStatus, mReader.LastReaderResponse)

            End If
        Else
            NorthernApex.Logger.Log(NorthernApex.Logger.LogLevel.Info, "Failed to write kill tag EPC: {0} {1}", mReader.ReaderStatus, mReader.LastReaderResponse)

        End If

    End Sub

    ''' <summary>
    ''' The kill password that tsmiKillTag_Click passes to KillTag; it is fixed at compile time.
    ''' </summary>
    Protected Const KillPass As UInt32 = &HDEADC0DEUI

End Class
