Imports NorthernApex.RFID.ThingMagic

Public Class frmSearch
    Private thisReader As M5eControl

    Private mstrConnectionString As String = ""
    Private mstrTagFilter As String = Nothing

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        'see if reader is connected and check for if connected

        SetReaderStatus(False)
        CheckReaderTimer.Enabled = True
        CheckReaderTimer.Start()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If (thisReader IsNot Nothing) Then thisReader.StopReading()
        DisconnectReader()
    End Sub

    Private Sub ConnectReader()
        'Whatever we do, if we already have a reader, shut it down.
        If (thisReader IsNot Nothing) Then DisconnectReader()

        'Connects to M5e reader
        thisReader = New M5eControl()

        'Set transmit power
        thisReader.TransmitPower = CInt(TxPowerUpDown.Value)
        ' Only the timer calls this, and only when mstrConnectionString is blank or Nothing, so
        ' that is what ConnectStr gets.
        thisReader.ConnectStr = mstrConnectionString

        ' Handlers go on before Connect so the first status callback is not missed.
        AddHandler thisReader.ConnectionStatusChanged, AddressOf Reader_ConnectionStatusChanged
        AddHandler thisReader.RFIDTagsRead, AddressOf Reader_TagsRead

        thisReader.Connect()

    End Sub

    Private Sub DisconnectReader()
        If (thisReader Is Nothing) Then Return

        ' Handlers come off before the async disconnect so later events from this reader do not
        ' reach the form.
        RemoveHandler thisReader.RFIDTagsRead, AddressOf Reader_TagsRead
        RemoveHandler thisReader.ConnectionStatusChanged, AddressOf Reader_ConnectionStatusChanged

        thisReader.Disconnect(0)

        thisReader = Nothing

    End Sub

    Private Sub Reader_ConnectionStatusChanged(ByVal blnConnected As Boolean)
        'The reason we need this is that we might be on a thread here.
        If (Me.InvokeRequired()) Then
            ' Re-enters this method on the UI thread with the same argument.
            Me.BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf Reader_ConnectionStatusChanged), blnConnected)
        Else
            'We are on the main UI thread.
            SetReaderStatus(blnConnected)

            If (blnConnected) Then
                'Load stuff.
                TxPowerUpDown.Minimum = CDec(thisReader.MinTransmitPower)
                ' Changing the range can clamp Value, which raises ValueChanged and pushes that
                ' power to the reader.
                TxPowerUpDown.Maximum = CDec(thisReader.MaxTransmitPower)

                'Start read
                thisReader.StartReading(0)
            End If
        End If
    End Sub

    Private Sub Reader_TagsRead(ByVal reader As M5eControl, ByVal tags As List(Of C1G2.RFIDTag))
        Dim blnIsTagView As Boolean
        Dim intNewIndex As Integer
        If (Me.InvokeRequired()) Then
            Me.BeginInvoke(New M5eControl.RFIDTagsReadDelegate(AddressOf Reader_TagsRead), reader, tags)
        Else
            ' The grid shows only the latest batch of tags.
            TagListGrid.Rows.Clear()
            blnIsTagView = False
            For Each thisTag As C1G2.RFIDTag In tags
                intNewIndex = TagListGrid.Rows.Add(New String() {thisTag.EPCString, thisTag.RSSI.ToString()})

                'Keep the filtered tag selected.
                If (thisTag.EPCString = mstrTagFilter) Then
                    ' VB compares a Nothing filter as "", so with no filter set only an empty
                    ' EPC reaches here.
                    TagListGrid.Rows(intNewIndex).Selected = True
                    blnIsTagView = True
                Else
                    TagListGrid.Rows(intNewIndex).Selected = False
                End If

            Next

            'Attempt to maintain the sort order, whatever it is.
            TagListGrid.Sort(New RssiRowComparer(System.Windows.Forms.SortOrder.Descending))

            ' Unless the filtered tag was found, no row stays selected.
            If (Not blnIsTagView) Then TagListGrid.ClearSelection()

        End If

    End Sub

    Private Sub CheckReaderTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckReaderTimer.Tick
        'Attempt to connect to the reader if not yet connected.

        CheckReaderTimer.Enabled = False

        ' Only a blank connection string connects; otherwise it is cleared and the timer re-armed,
        ' so the next tick, 1000 ms later, connects.
        If String.IsNullOrWhiteSpace(mstrConnectionString) Then
            ConnectReader()
        Else
            mstrConnectionString = Nothing
            CheckReaderTimer.Enabled = True
        End If

    End Sub

    Private Sub SetReaderStatus(ByVal blnConnected As Boolean)
        Dim strText As String = Nothing
        If String.IsNullOrWhiteSpace(mstrConnectionString) Then
            strText = If(blnConnected, "Reader Connected", "Connecting Reader")
        Else
            strText = mstrConnectionString & If(blnConnected, "Reader Connected", "Reader not Connected")
        End If
        ReaderStatusLabel.Text = strText
        ReaderStatusLabel.ForeColor = If(blnConnected, Color.White, Color.Black)
        ReaderStatusLabel.BackColor = If(blnConnected, Color.Green, Color.Firebrick)
    End Sub

    Private Sub TagListGrid_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TagListGrid.CellDoubleClick
        'We are filtering by this tag id.
        If (e.ColumnIndex = 0) AndAlso (e.RowIndex >= 0) Then
            ' RowIndex -1 is the header row.
            mstrTagFilter = TagListGrid.Rows(e.RowIndex).Cells(0).Value.ToString
        End If
    End Sub

    Private Sub TxPowerUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxPowerUpDown.ValueChanged
        If (thisReader IsNot Nothing) Then thisReader.TransmitPower = CInt(TxPowerUpDown.Value)
    End Sub

    ''' <summary>
    ''' Only a click clears the filter, not the selection changes made in code, such as those in
    ''' Reader_TagsRead. A double-click clicks first, then sets the filter again.
    ''' </summary>
    Private Sub TagListGrid_CellClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TagListGrid.CellClick
        'If they click something, they want to see it.
        mstrTagFilter = Nothing
    End Sub

    ''' <summary>
    ''' Compares column 1 (RSSI) as Integer; an order other than Ascending or Descending keeps
    ''' ascending.
    ''' </summary>
    Private NotInheritable Class RssiRowComparer
        Implements System.Collections.IComparer
        Private sortModifier As Integer = 1

        Public Sub New(ByVal order As SortOrder)

            If (order = Windows.Forms.SortOrder.Ascending) Then
                sortModifier = 1
            ElseIf (order = Windows.Forms.SortOrder.Descending) Then
                sortModifier = -1
            End If
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) _
           As Integer Implements System.Collections.IComparer.Compare
            Dim c1 As DataGridViewRow = CType(x, DataGridViewRow)
            Dim c2 As DataGridViewRow = CType(y, DataGridViewRow)

            ' Both cells hold RSSI.ToString() text, so CInt parses it, e.g. "-45" vs "-60" gives
            ' 1, then -1 after the Descending modifier, putting -45 first.
            Dim c1Value As Integer = CInt(c1.Cells(1).Value)
            Dim c2Value As Integer = CInt(c2.Cells(1).Value)

            Dim intResult As Integer = 0

            If (c1Value = c2Value) Then
                intResult = 0

            ElseIf (c1Value > c2Value) Then
                intResult = 1

            ElseIf (c1Value < c2Value) Then
                intResult = -1

            End If

            Return intResult * sortModifier
        End Function 'IComparer.Compare

    End Class
End Class
