Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' Runs the tracking-database stand-in on a free local port and points the settings at it.
''' </summary>
Public NotInheritable Class TrackingDbServer
    Implements IDisposable

    Private ReadOnly mProcess As Process
    Public ReadOnly RowsFile As String = Path.GetTempFileName()
    Public ReadOnly Port As Integer = FreePort()

    Public Sub New()
        Dim exe As String = Path.Combine(RepoRoot, "stubs", "TrackingDb", "bin", "Debug", "net48", "TrackingDb.exe")
        Dim schema As String = Path.Combine(RepoRoot, "src", "Sql", "banjo_TagObservations.sql")
        mProcess = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" ""{3}""", exe, Port, schema, RowsFile)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        WaitFor(AddressOf Listening, "the tracking DB stand-in to listen")
        PointSettingsAt(Port)
    End Sub

    Public Shared Sub PointSettingsAt(ByVal port As Integer)
        MercuryAPITest.My.Settings.TrackingDbServer = "127.0.0.1," & port
        MercuryAPITest.My.Settings.TrackingDbUser = "tracker"
        MercuryAPITest.My.Settings.TrackingDbPassword = "secret"
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the OS choose a free loopback port, which is read back and released;
    ''' NoServerGivesNotConnected relies on nothing listening there afterwards.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' A connect that throws SocketException returns False, so WaitFor keeps polling instead of
    ''' failing at once.
    ''' </summary>
    Private Function Listening() As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Function Rows() As String()
        Return File.ReadAllLines(RowsFile)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mProcess.Kill()
        mProcess.WaitForExit()
    End Sub
End Class

''' <summary>
''' Banjo_DBManager.LogTagObservation against the stand-in tracking database.
''' </summary>
Public Class TrackingDbTests

    ''' <summary>
    ''' Only the EPC varies, so each test row differs only in the values taken from the EPC.
    ''' </summary>
    Private Shared Function Observation(ByVal epc As String) As TagObservation
        Return New TagObservation(New DateTime(2026, 12, 15, 9, 8, 7), epc, "E2003412013CFF0012345601", "Line 1",
                                  TagObservation.ObservationType.TagVerified, 0) With {.Antenna = 2}
    End Function

    ''' <summary>
    ''' Runs the work from an unknown service state and returns the state changes it raised.
    ''' </summary>
    Private Shared Function StatesDuring(ByVal work As Action) As List(Of ServiceStatus.ServiceState)
        Dim states As New List(Of ServiceStatus.ServiceState)
        Dim handler As ServiceStateChangedDelegate = Sub(status) states.Add(status.State)
        ' Resetting to Unknown means the first connection attempt raises a change whatever an
        ' earlier test left behind.
        Banjo_DBManager._serviceStatus.State = ServiceStatus.ServiceState.Unknown
        AddHandler Banjo_DBManager.DBConnectionStateChange, handler
        Try
            work()
        Finally
            RemoveHandler Banjo_DBManager.DBConnectionStateChange, handler
        End Try
        Return states
    End Function

    <Fact>
    Public Sub EachKindOfObservationIsStoredWithItsValues()
        Dim states As List(Of ServiceStatus.ServiceState) = StatesDuring(
            Sub()
                Using server As New TrackingDbServer()
                    ' A Nothing response means the observation was stored.
                    Assert.Null(Banjo_DBManager.LogTagObservation(Observation("E5D0123456780000DEADBEEF")))
                    Assert.Null(Banjo_DBManager.LogTagObservation(Observation("E6F0ABCD000100020123456789ABCDEF")))
                    Assert.Null(Banjo_DBManager.LogTagObservation(Observation("3334257BF40C0E400000162E")))

                    Dim rows As String() = server.Rows()
                    ' One row per call, in call order, so rows(0) through rows(2) match the three
                    ' EPCs above.
                    Assert.Equal(3, rows.Length)
                    Assert.Equal("banjo_TagObservations ObservationDate=2026-12-15T09:08:07.0000000 RFIDTID=E2003412013CFF0012345601 Valid=1 " &
                                 "UserBank=4660 TIDBank=22136 ReservedBank=0 EPCBank=DEADBEEF UserBankValid=1 TIDBankValid=1 ReservedBankValid=0 EPCBankValid=1 " &
                                 "Antenna=2 AntennaValid=1 ErrorCode=0", rows(0))
                    Assert.Contains("UserBank=43981 TIDBank=1 ReservedBank=2 EPCBank=0123456789ABCDEF UserBankValid=1 TIDBankValid=1 ReservedBankValid=1 EPCBankValid=1", rows(1))
                    Assert.Contains("Valid=1 UserBank=NULL TIDBank=NULL ReservedBank=NULL EPCBank=NULL UserBankValid=NULL", rows(2))
                    Assert.True(Banjo_DBManager.IsServiceConnected(Banjo_DBManager.GalaxyTrackDB_ServiceName))
                End Using
            End Sub)
        ' Three successful logs must raise exactly one Connected change, not one per call.
        Assert.Equal(ServiceStatus.ServiceState.Connected, Assert.Single(states))
    End Sub

    <Fact>
    Public Sub NoServerGivesNotConnected()
        Dim states As List(Of ServiceStatus.ServiceState) = StatesDuring(
            Sub()
                ' Nothing listens on the freshly freed port, so the connection attempt fails.
                TrackingDbServer.PointSettingsAt(TrackingDbServer.FreePort())
                Dim response As DBResponse = Banjo_DBManager.LogTagObservation(Observation("3334257BF40C0E400000162E"))
                Assert.Equal(ErrorCode.DatabaseNotConnected, response.ErrCode)
                Assert.False(Banjo_DBManager.IsServiceConnected(Banjo_DBManager.GalaxyTrackDB_ServiceName))
            End Sub)
        ' The failed attempt must raise exactly one change, to Disconnected.
        Assert.Equal(ServiceStatus.ServiceState.Disconnected, Assert.Single(states))
    End Sub

End Class
