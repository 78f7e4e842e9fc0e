Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.ThingMagic.C1G2
Imports Xunit

''' <summary>
''' The forms that drive the reader through M5eControl, used through their own controls.
''' </summary>
Public Class ReaderFormTests

    ''' <summary>
    ''' EPC of the example reader's strongest tag, also used as tag A below.
    ''' </summary>
    Private Const OneEpc As String = "E2003412B802011520301A01"

    <Fact>
    Public Sub DuplicateReadsOneTagAndWritesItsEpc()
        ' Tag A is built from this EPC and a TID, at -50.
        Dim tagA As String = TagLine(OneEpc, "E2003412013CFF0012345601", -50)
        NoReader()
        Using form_ As frmDuplicate = Shown(Of frmDuplicate)()
            ' The reader is plugged in after a poll that found none.
            Dim plugged As DateTime = DateTime.Now.AddMilliseconds(1500)
            ' Waits 1.5 s so the form polls at least once without finding a reader.
            WaitFor(Function() DateTime.Now > plugged, "a poll without a reader")
            ' UseReader returns the file behind the reader, which is edited below to swap tags.
            Dim file_ As String = UseReader(tagA)
            ' The form connects on its own once the reader appears, which enables the scan button.
            WaitFor(Function() form_.BtnScanForTag.Enabled, "the reader to connect")
            form_.BtnScanForTag.PerformClick()
            WaitFor(Function() form_.BtnWriteTag.Enabled, "the tag to be read")
            Assert.Equal(OneEpc, form_.LblTagID.Text)

            ' Tag A leaves the field and tag B takes its place.
            IO.File.WriteAllText(file_, IO.File.ReadAllText(file_).Replace(tagA, TagLine("300833B2DDD9014000000007", "E284CEAECEA8A5AF93A2F021", -50)))
            ' The form writes the EPC it read from tag A onto whichever tag is now present, which
            ' is tag B. An empty LblStatus marks success.
            form_.BtnWriteTag.PerformClick()
            WaitFor(Function() form_.ReaderStatus.Text = "Idle", "the write to end")
            Assert.Equal("", form_.LblStatus.Text)
            form_.Close()
        End Using

        ' Checks the result directly: the one remaining tag has tag B's TID and tag A's EPC.
        Dim reader As MercuryComm = MercuryFactory.CreateModule
        reader.BaudRate = 115200
        Assert.True(reader.Connect("COM7"), reader.ReaderStatus)
        Dim count As Byte
        Dim tags As List(Of RFIDTag) = Nothing
        ' The buffer is cleared first so the cache holds only this read.
        reader.ClearTagBuffer()
        reader.ReadTagData(AntennaSelection.Antenna1, MemoryBank.TID, 0, 6, 500, count)
        reader.ReadTagCache(MetaDataFlags.ALL, tags)
        reader.Disconnect()
        Assert.Equal("E284CEAECEA8A5AF93A2F021", tags.Single().TID)
        Assert.Equal(OneEpc, tags.Single().EPCString)

        ' A reader with no tags, then the default four, gives the two refusal messages.
        UseReader("# no tags")
        ReadShows("No tag present")
        UseReader()
        ReadShows("More than 1 tag present")
    End Sub

    ''' <summary>
    ''' Scans and waits for the given message. Afterwards write must stay disabled and scan must be
    ''' usable again.
    ''' </summary>
    Private Shared Sub ReadShows(ByVal message As String)
        Using form_ As frmDuplicate = Shown(Of frmDuplicate)()
            WaitFor(Function() form_.BtnScanForTag.Enabled, "the reader to connect")
            form_.BtnScanForTag.PerformClick()
            WaitFor(Function() form_.LblStatus.Text = message, message)
            Assert.False(form_.BtnWriteTag.Enabled)
            Assert.True(form_.BtnScanForTag.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub MassClearGivesEveryTagANewEpcAndRecordsIt()
        UseReader()
        ' The tracking database runs alongside the form, and its rows are counted at the end.
        Using db As New TrackingDbServer(), form_ As frmMassTagClear = Shown(Of frmMassTagClear)()
            form_.PortComboBox.SelectedItem = "A1B2C3D4"
            form_.ConnectButton.PerformClick()
            Assert.Equal("Disconnect", form_.ConnectButton.Text)
            Assert.Equal("1.3.0.100", form_.FirmwareVersionLabel.Text)

            ' Two passes of four tags each, unique first. This is why the database ends with eight
            ' rows.
            For Each unique As Boolean In {True, False}
                form_.UniqueEpcCheckBox.Checked = unique
                form_.MassClearButton.PerformClick()
                ' The first click starts the clear, which runs until four tags are verified. The
                ' second click stops it.
                WaitFor(Function() form_.CountLabel.Text = "4", "four verified tags")
                form_.MassClearButton.PerformClick()
                WaitFor(Function() form_.MassClearButton.Text = "Start Mass Tag Clear", "the clear to stop")

                Dim rows As List(Of ListViewItem) = form_.TagListView.Items.Cast(Of ListViewItem)().ToList()
                Assert.Equal(4, rows.Count)
                Assert.All(rows, Sub(r) Assert.Equal("Verified", r.SubItems(3).Text))
                Dim epcs As List(Of String) = rows.Select(Function(r) r.SubItems(2).Text).OrderBy(Function(e) e).ToList()
                If unique Then
                    ' Unique mode numbers the EPCs 1 to 4 in the last digit. Shared mode gives
                    ' every tag the same EPC.
                    Assert.Equal({"0E2000020000000000000001", "0E2000020000000000000002", "0E2000020000000000000003", "0E2000020000000000000004"}, epcs)
                Else
                    Assert.All(epcs, Sub(e) Assert.Equal("0E2000020000000000000001", e))
                End If
            Next
            Assert.Equal(8, db.Rows().Length)
            ' The first four rows come from the unique pass. One of them carries this tag's TID.
            Assert.Contains("RFIDTID=E2003412013CFF0012345601", db.Rows()(0) & db.Rows()(1) & db.Rows()(2) & db.Rows()(3))
        End Using
    End Sub

    <Fact>
    Public Sub SearchListsTheTagsByRssi()
        UseReader()
        Using form_ As frmSearch = Shown(Of frmSearch)()
            WaitFor(Function() form_.TagListGrid.Rows.Count = 4, "a round of tags")
            Dim rssi As List(Of String) = form_.TagListGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value)).ToList()
            ' Rows are ordered by RSSI, strongest first, so the -48 tag heads the grid.
            Assert.Equal({"-48", "-55", "-61", "-67"}, rssi)
            Assert.Equal(OneEpc, form_.TagListGrid.Rows(0).Cells(0).Value)
            ' The power box shows 30, the same maximum M5eControl reports.
            Assert.Equal(30D, form_.TxPowerUpDown.Value)

            ' A double-clicked tag stays selected through the following rounds.
            Dim chosen As Object = form_.TagListGrid.Rows(1).Cells(0).Value
            ' OnCellDoubleClick is protected, so it is invoked through reflection with column 0,
            ' row 1, to simulate a double-click on the second row.
            GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form_.TagListGrid, New Object() {New DataGridViewCellEventArgs(0, 1)})
            Dim later As DateTime = DateTime.Now.AddMilliseconds(1000)
            WaitFor(Function() DateTime.Now > later, "several rounds")
            Assert.Equal({chosen}, form_.TagListGrid.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value))
            form_.Close()
        End Using

        ' Closing the form let go of the reader.
        Using manager As New M5eControl()
            ' A fresh connect succeeding on COM7 shows the port was released.
            manager.Connect("COM7")
            Assert.True(manager.IsConnected)
        End Using
    End Sub

    <Fact>
    Public Sub FlashWritesTheImageToOlderFirmware()
        UseReader()
        Using form_ As frmFlashFirmware = Shown(Of frmFlashFirmware)()
            ' The flash button is enabled only once older firmware has been found.
            WaitFor(Function() form_.FlashFirmwareButton.Enabled, "older firmware to be found")
            Dim texts As New List(Of String)
            ' Every status text is captured as it changes, but only the FlashingFW ones are
            ' compared.
            AddHandler form_.StatusLabel.TextChanged, Sub() texts.Add(form_.StatusLabel.Text)

            form_.FlashFirmwareButton.PerformClick()
            ' The button is disabled as soon as it is clicked and enabled again when the flash
            ' ends.
            Assert.False(form_.FlashFirmwareButton.Enabled)
            WaitFor(Function() form_.FlashFirmwareButton.Enabled, "the flash to end")
            ' The reader status label ends on the ReaderStopped resource text.
            Assert.Equal(MercuryAPITest.My.Resources.ReaderStopped, form_.ReaderStatusLabel.Text)
            Assert.Equal({"FlashingFW = Writing 25%", "FlashingFW = Writing 50%", "FlashingFW = Writing 75%", "FlashingFW = Writing 100%", "FlashingFW = Booted 100%"},
                         texts.Where(Function(t) t.StartsWith("FlashingFW")).ToArray())
            form_.Close()
        End Using
    End Sub

End Class
