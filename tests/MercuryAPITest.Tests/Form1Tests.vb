Imports Xunit

''' <summary>
''' Form1's buttons against the example reader, which sits at 115200 baud with four tags.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Shows a Form1, picks COM7 and clicks Connect. Every test calls UseReader first, because this
    ''' clicks Connect at once and the reader must already be set up. The caller owns the returned
    ''' form and disposes it with Using.
    ''' </summary>
    Private Shared Function Connected() As Form1
        Dim form_ As Form1 = Shown(Of Form1)()
        form_.cboPort.SelectedItem = "COM7"
        form_.btnConnect.PerformClick()
        Return form_
    End Function

    ''' <summary>
    ''' Takes the first-column text of each row, in list order. IndexOf on the result therefore
    ''' gives a row index that can also be used on lsvTags.Items.
    ''' </summary>
    Private Shared Function EPCs(ByVal form_ As Form1) As List(Of String)
        Return form_.lsvTags.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToList()
    End Function

    <Fact>
    Public Sub ConnectFindsTheBaudRateAndShowsTheReader()
        ' Sets up the example reader before any form exists, so the connect inside Connected has
        ' something to find.
        UseReader()
        Using form_ As Form1 = Connected()
            Assert.Equal("Connected to COM7", form_.tsslReaderStatus.Text)
            Assert.Equal("Disconnect", form_.btnConnect.Text)
            ' This is the firmware version the example reader reports, shown once the connect
            ' succeeds.
            Assert.Equal("1.3.0.100", form_.lblFWVersion.Text)
            Assert.True(form_.grpTagRead.Enabled)

            ' The same button toggles. A second click disconnects, puts the text back to "Connect"
            ' and disables the read group again.
            form_.btnConnect.PerformClick()
            Assert.Equal("Connect", form_.btnConnect.Text)
            Assert.False(form_.grpTagRead.Enabled)
            ' The reader was moved to 921600 baud, and the next connect finds it there.
            form_.btnConnect.PerformClick()
            ' Only the button text is checked after reconnecting. The status strip and firmware
            ' label are left alone here.
            Assert.Equal("Disconnect", form_.btnConnect.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ReadMultipleAsyncCountsTheTags()
        UseReader()
        Using form_ As Form1 = Connected()
            form_.btnReadMultiple.PerformClick()
            ' The count label holds text, so the expected value is the string "4", one per tag of
            ' the example reader.
            Assert.Equal("4", form_.lblNumTags.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ReadMultipleListsTheBufferedTags()
        UseReader()
        Using form_ As Form1 = Connected()
            form_.btnReadMultiple.PerformClick()
            ' Read Multiple alone does not fill the list. Get Tags pulls the reader's buffer into
            ' lsvTags, so both clicks are needed.
            form_.btnGetTags.PerformClick()
            Assert.Equal(4, form_.lsvTags.Items.Count)
            Assert.Contains("E2003412B802011520301A01", EPCs(form_))
            ' SubItems(2) is the third column. For this EPC it holds "-48", the same value the
            ' search form lists first by RSSI.
            Assert.Equal("-48", form_.lsvTags.Items(EPCs(form_).IndexOf("E2003412B802011520301A01")).SubItems(2).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClearTagBufferEmptiesTheList()
        UseReader()
        Using form_ As Form1 = Connected()
            form_.btnReadMultiple.PerformClick()
            ' Clearing between the read and Get Tags leaves the buffer empty, so the list ends
            ' with no rows instead of four.
            form_.btnClearTagBuffer.PerformClick()
            form_.btnGetTags.PerformClick()
            Assert.Empty(EPCs(form_))
        End Using
    End Sub

    <Fact>
    Public Sub ReadTidCountsTheTags()
        UseReader()
        Using form_ As Form1 = Connected()
            form_.btnReadTID.PerformClick()
            Assert.Equal("4", form_.lblNumTags.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ReadTagSingleShowsTheStrongestTag()
        UseReader()
        Using form_ As Form1 = Connected()
            form_.btnReadTagSingle.PerformClick()
            ' A single read yields one row, and it is the -48 tag, the strongest of the four. The
            ' array is compared element by element against the list.
            Assert.Equal({"E2003412B802011520301A01"}, EPCs(form_))
        End Using
    End Sub

    <Fact>
    Public Sub SetEpcWritesTheOneTagAndRefusesMany()
        ' This reader holds only the one tag built by TagLine, so the write has exactly one
        ' target.
        UseReader(TagLine("E2003412B802011520301A01", "E2003412013CFF0012345601", -50))
        Using form_ As Form1 = Connected()
            ' The input has spaces and only three bytes. The read-back shows the spaces dropped
            ' and the value padded with zeros to 24 hex digits: "AB CD 12" becomes "ABCD12"
            ' followed by eighteen zeros.
            form_.txtTagID.Text = "AB CD 12"
            form_.btnWriteID.PerformClick()
            Assert.Equal(Color.LightGreen, form_.txtTagID.BackColor)
            form_.btnReadTagSingle.PerformClick()
            Assert.Equal({"ABCD12000000000000000000"}, EPCs(form_))
        End Using

        ' With the default four-tag reader the same write is refused, and the box turns red
        ' instead of green.
        UseReader()
        Using form_ As Form1 = Connected()
            form_.txtTagID.Text = "AB CD 12"
            form_.btnWriteID.PerformClick()
            Assert.Equal(Color.Red, form_.txtTagID.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub KillTagRemovesTheTagWithTheKillPassword()
        UseReader()
        Using form_ As Form1 = Connected()
            form_.btnReadTagSingle.PerformClick()
            ' The kill menu item acts on the selected row, so the row read by the single read must
            ' be selected first.
            form_.lsvTags.Items(0).Selected = True
            form_.tsmiKillTag.PerformClick()

            form_.btnReadMultiple.PerformClick()
            ' A fresh read finds one tag fewer than the four it started with.
            Assert.Equal("3", form_.lblNumTags.Text)
        End Using
    End Sub

End Class
