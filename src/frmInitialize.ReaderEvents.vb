' Connects the reader's events to this form's labels, list and buttons, and turns button clicks
' into reader commands. Reader events may arrive on a thread other than the UI thread, so each
' handler first re-posts itself to the UI thread with BeginInvoke and returns, then updates
' controls on the second pass. Errors in the handlers are logged and flushed instead of being
' rethrown. The read button connects first and starts reading on the next click. The stop button
' stops reading first and disconnects on the next click.
Imports System.Text.RegularExpressions

Imports NorthernApex
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.EPCglobal.TDS
Imports ManagedCodeHelpers
Imports MercuryAPITest.M5eControl

Partial Public Class frmInitialize
    Inherits System.Windows.Forms.Form

#Region "Callbacks"
    ''' <summary>
    ''' Callback with no Handles clause, so it must be wired to the reader elsewhere; it shows
    ''' either a success message or the reader's error text in the header.
    ''' </summary>
    Private Sub HandleKillTagResponse(ByVal sender As Object, ByVal PreviousState() As UInt16, ByVal Success As Boolean, ByVal ErrorMessage As String)
        Try
            If Me.InvokeRequired Then
                ' BeginInvoke queues the call without waiting, so the reader thread is never
                ' blocked by the UI.
                BeginInvoke(New KillTagResponseDelegate(AddressOf HandleKillTagResponse), New Object() {sender, PreviousState, Success, ErrorMessage})
                Return
            End If
            If Success Then
                HeaderLabel.Text = "Tag killed"
            Else
                HeaderLabel.Text = ErrorMessage
            End If

        Catch ex As Exception
            Log(Logger.LogLevel.Error, "HandleKillTagResponse: {0}", New Object() {ex.ToString()})
            LogFlush()
        End Try
    End Sub

    Private Sub HandleReaderChipIdChange(ByVal sender As M5eControl, ByVal NewChipId As UInt32) Handles Reader.ReaderChipIdChange
        If Me.InvokeRequired Then
            BeginInvoke(New ReaderChipIdChangeDelegate(AddressOf HandleReaderChipIdChange), New Object() {sender, NewChipId})
            Return
        End If

        ' Shown as uppercase hex without padding, e.g. a chip id of 255 displays as "FF".
        ChipIdLabel.Text = NewChipId.ToString("X")

    End Sub


    Private Sub HandleReaderInformationChange(ByVal sender As M5eControl, ByVal ReaderInfo As ReaderInformation, ByVal DisplayString As String) Handles Reader.ReaderInformationChange
        Try
            If Me.InvokeRequired Then
                BeginInvoke(New ReaderInformationChangeDelegate(AddressOf HandleReaderInformationChange), New Object() {sender, ReaderInfo, DisplayString})
                Return
            End If
            DescriptionLabel.Text = ReaderInfo.ModelNumber
            VersionLabel.Text = DisplayString
            ' Maximum is assigned before Minimum on every information update, taking the bounds
            ' from the sender's port values.
            PowerUpDown.Maximum = New Decimal(sender.NumberOfPorts)
            PowerUpDown.Minimum = New Decimal(sender.MinimumPort)
        Catch ex As Exception
            Log(Logger.LogLevel.Error, "HandleReaderInformationChange: {0}", New Object() {ex.ToString()})
            LogFlush()
        End Try
    End Sub

    Private Sub HandleRfidTagsRead(ByVal sender As M5eControl, ByVal Tags As System.Collections.Generic.List(Of NorthernApex.RFID.ThingMagic.C1G2.RFIDTag)) Handles Reader.RFIDTagsRead
        Try
            If InvokeRequired Then
                BeginInvoke(New RFIDTagsReadDelegate(AddressOf HandleRfidTagsRead), New Object() {sender, Tags})
                Return
            End If

            ' The list is cleared on every batch, so it only ever shows the most recent read.
            TagListBox.Items.Clear()
            Dim i As Integer = 0
            ' The header shows the batch size, e.g. three tags give "3 Tags Grabbed".
            HeaderLabel.Text = String.Format("{0} Tags Grabbed", Tags.Count.ToString())
            For Each tag As C1G2.RFIDTag In Tags
                ' Indexes start at 0 and are right-aligned to width 3, e.g. "#  7". Tags whose
                ' data length is over 255 get an extra EPC field on their line.
                If tag.TagDataLength > 255 Then
                    TagListBox.Items.Add(String.Format("#{0,3}: {1}, Port: {2}, RSSI: {3}, EPC: {4}", i, tag.EPCString, CStr(tag.Port), tag.RSSI.ToString(), tag.EPCString))
                Else
                    TagListBox.Items.Add(String.Format("#{0,3}: {1}, Port: {2}, RSSI: {3}", i, tag.EPCString, CStr(tag.Port), tag.RSSI.ToString()))
                End If

                i = i + 1
            Next
        Catch ex As Exception
            Log(Logger.LogLevel.Error, "HandleRfidTagsRead: {0}", New Object() {ex.ToString()})
            LogFlush()
        End Try
    End Sub

    Private Sub HandleStatusChange(ByVal sender As M5eControl, ByVal State As M5eControl.CtrlState) Handles Reader.StatusChange
        Try
            If Me.InvokeRequired Then
                BeginInvoke(New StatusChangeDelegate(AddressOf HandleStatusChange), New Object() {sender, State})
                Return
            End If
            ' States not listed here leave the caption and buttons as they were.
            Select Case State
                Case M5eControl.CtrlState.Idle
                    CaptionLabel.Text = "Idle"

                    ReadButton.Text = "Start"

                    ' The EPC write button is enabled again only when the reader reports Idle.
                    WriteEpcButton.Enabled = True

                Case M5eControl.CtrlState.Faulted
                    CaptionLabel.Text = "Reader Faulted *$*"

                Case M5eControl.CtrlState.Stopped
                    CaptionLabel.Text = "Stopped"
                    ' Stopped is treated as a disconnect, so the form returns to its unconnected
                    ' layout.
                    SetConnectedState(False)

                Case M5eControl.CtrlState.ReadingTag
                    CaptionLabel.Text = "Reading Tags"

                Case M5eControl.CtrlState.WritingTag
                    CaptionLabel.Text = "Writing Tags"

                Case M5eControl.CtrlState.Gen2AutoInventory
                    CaptionLabel.Text = "Automatic Gen2 Inventory in progress"

                    ReadButton.Text = "Stop"

                Case M5eControl.CtrlState.Gen2WriteEPC
                    CaptionLabel.Text = "Writing Gen2 EPC to tag"
            End Select
        Catch ex As Exception
            Log(Logger.LogLevel.Error, "HandleStatusChange: {0}", New Object() {ex.ToString()})
            LogFlush()
        End Try
    End Sub

#End Region

    Private Sub OnReadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReadButton.Click
        ' The same button connects when the reader is offline and starts reading once it is
        ' connected.
        If Reader.IsConnected Then
            Reader.StartReading(0)
        Else
            Reader.Connect()
        End If
    End Sub

    Private Sub OnStopButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StopButton.Click
        ' While reading, a click only stops the reading, and a further click is needed to
        ' disconnect.
        If Reader.IsReading Then
            Reader.StopReading(0)
        Else
            Reader.Disconnect(0)
        End If
    End Sub

    Private Sub OnWriteEpcClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WriteEpcButton.Click
        Dim address As EPCMemory
        ' The length is in units that each take two hex digits: 2 pads the EPC to 4 digits, and 4
        ' pads it to 8.
        Dim dataLength As Integer = 2
        Dim mask As String

        ' Only uppercase hex digits, X and the brackets of the [X] placeholder survive, so
        ' lowercase letters and separators are removed from the mask.
        mask = Regex.Replace(DataMaskBox.Text, "[^0-9A-FX\[\]]", "")
        If EnableCheckBox.Checked Then
            dataLength = 4
        End If

        ' Lowercase input is dropped rather than converted, e.g. "1a2B" becomes "12B" and then
        ' "012B". Input longer than the pad width is not truncated.
        _epcValue = Regex.Replace(EpcTextBox.Text, "[^0-9A-FX]", "").PadLeft(dataLength * 2, "0"c)

        ' The EPC is spliced into the mask at "[X]", e.g. mask "30[X]00" with "012B" gives
        ' "30012B00". A mask without "[X]" discards the typed EPC. The result stays in _epcValue
        ' after the click.
        _epcValue = mask.Replace("[X]", _epcValue)

        address = CType(_epcValue, EPCMemory)

        ' The write is sent only when a reader object exists, and the composed value is kept
        ' either way.
        If Not Reader Is Nothing Then
            Reader.Gen2WriteEPC(0, address)
        End If
    End Sub

End Class
