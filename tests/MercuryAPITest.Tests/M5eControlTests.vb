Imports System.Threading
Imports NorthernApex.RFID.EPCglobal.TDS
Imports Xunit

''' <summary>
''' The rules the forms rest on: what a failed connect, a failed write and a stop report.
''' </summary>
Public Class M5eControlTests

    ''' <summary>
    ''' Records every event of one manager, in order, as text.
    ''' </summary>
    Private Shared Function Recorded(ByVal manager As M5eControl) As List(Of String)
        ' Handlers may be raised off the test thread, so every Add goes through the SyncLock on
        ' the list itself.
        Dim events As New List(Of String)
        Dim add As Action(Of String) = Sub(text)
                                           SyncLock events
                                               events.Add(text)
                                           End SyncLock
                                       End Sub
        ' Each event kind gets its own prefix so assertions can tell them apart. StatusChange
        ' records only the state name, such as "Faulted" or "Idle".
        AddHandler manager.ConnectionStatusChanged, Sub(connected) add("Connected " & connected)
        AddHandler manager.StatusChange, Sub(sender, state) add(state.ToString())
        AddHandler manager.RFIDTagsRead, Sub(sender, tags) add("Tags " & tags.Count)
        ' ok prints as True or False, so a failed write always starts with "Write False ",
        ' followed by the status.
        AddHandler manager.WriteDataResponse, Sub(sender, ok, epc, status) add(String.Format("Write {0} {1}", ok, status))
        Return events
    End Function

    <Fact>
    Public Sub ConnectWithoutAReaderReportsFaulted()
        ' With no reader present, a port-less Connect still raises the disconnected status and
        ' then Faulted, in that order.
        NoReader()
        Using manager As New M5eControl()
            Dim events As List(Of String) = Recorded(manager)
            manager.Connect()
            Assert.False(manager.IsConnected)
            Assert.Equal({"Connected False", "Faulted"}, events)
            ' Disconnect returns False when nothing was connected.
            Assert.False(manager.Disconnect(0))
        End Using

        UseReader()
        Using manager As New M5eControl()
            Dim events As List(Of String) = Recorded(manager)
            ' An unknown port name ends exactly like having no reader at all.
            manager.Connect("NOSUCHREADER")
            Assert.Equal({"Connected False", "Faulted"}, events)
        End Using
    End Sub

    <Fact>
    Public Sub WriteWithSeveralTagsFails()
        UseReader()
        Using manager As New M5eControl()
            manager.Connect("COM7")
            ' Recording starts after Connect, so the connect's own events are not counted.
            Dim events As List(Of String) = Recorded(manager)
            ' The default reader has four tags. The write produces three events: a state named
            ' after the write, a failed write response, then Idle.
            manager.Gen2WriteEPC(0, New EPCMemory("0E2000020000000000000001"))
            Assert.Equal(3, events.Count)
            Assert.Equal("Gen2WriteEPC", events(0))
            Assert.StartsWith("Write False ", events(1))
            Assert.Equal("Idle", events(2))
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsReadingAndDisconnectStopsTheReader()
        UseReader()
        Using manager As New M5eControl()
            manager.TransmitPower = 99
            manager.Connect("A1B2C3D4")
            ' TransmitPower was set to 99 before connecting, yet the maximum reported once
            ' connected is 30.
            Assert.Equal(30, manager.MaxTransmitPower)
            Dim events As List(Of String) = Recorded(manager)

            manager.StartReading(0)
            Assert.True(manager.IsReading)
            ' Waits until a read round reporting all four tags has arrived.
            WaitFor(Function() events.Contains("Tags 4"), "a round of tags")
            manager.StopReading()
            Assert.False(manager.IsReading)
            Assert.True(manager.IsIdle)
            Assert.Equal("Idle", events.Last())
            ' Takes a snapshot of the event count and sleeps 300 ms. An unchanged count shows
            ' nothing more was raised after StopReading returned.
            Dim count As Integer = events.Count
            Thread.Sleep(300)
            Assert.Equal(count, events.Count)

            manager.StartReading(0)
            ' Disconnecting while reading returns True within 1000 ms. The last three events show
            ' reading dropped to Idle before the disconnected status and the Stopped state.
            Assert.True(manager.Disconnect(1000))
            Assert.False(manager.IsConnected)
            Assert.Equal({"Idle", "Connected False", "Stopped"}, events.Skip(events.Count - 3).ToArray())
        End Using
    End Sub

End Class
