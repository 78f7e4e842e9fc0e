' Records RFID tag observations in the tracking database and keeps a shared record of whether that
' database is reachable. LogTagObservation builds a connection string from settings and opens it
' through TryOpenConnection. It then hands the open connection to InsertConnectedCardData, which
' writes one parameterised row. Each TryOpenConnection call against the tracking server feeds
' SendConnectionStateEvent, which updates the shared _serviceStatus and raises
' DBConnectionStateChange only when the state flips. IsServiceConnected reads that shared status,
' so its answer reflects the latest open attempt, whichever caller made it.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports NorthernApex.Logger
Imports NorthernApex.Banjo

Public Class Banjo_DBManager
    Public Const GalaxyTrackDB_ServiceName = "GlxyTrk DB"

    ''' <summary>
    ''' Raised when a change in connection state occours with the galaxy track database
    ''' </summary>
    Public Shared Event DBConnectionStateChange As ServiceStateChangedDelegate

    ''' <summary>
    ''' Returns Nothing on success and a DBResponse with an error code otherwise. The logged elapsed
    ''' time covers opening the connection as well as the insert.
    ''' </summary>
    Public Shared Function LogTagObservation(ByVal TagObs As TagObservation) As DBResponse
        Dim sw = Stopwatch.StartNew()
        ' Every branch below overwrites this placeholder, so it only survives if an exception
        ' leaves the method before Return.
        Dim ret = New DBResponse(ErrorCode.Unknown, "not yet implemented")
        Using SqlConn_ As New SqlConnection(BuildConnectionString())
            Dim ConnErrMsg = ""
            If TryOpenConnection(SqlConn_, ConnErrMsg) Then
                If InsertConnectedCardData(SqlConn_, TagObs) Then
                    ' A null response is the success signal, so callers must treat Nothing as
                    ' "stored".
                    ret = Nothing
                Else
                    ret = New DBResponse(ErrorCode.DatabaseNotUpdated, "Tag insertion failed")
                End If
            Else
                ' A failed open has already updated the shared service status inside
                ' TryOpenConnection before this response is built.
                ret = New DBResponse(ErrorCode.DatabaseNotConnected, "Could not find the DB")
            End If
        End Using
        sw.Stop()
        LOG(LogLevel.Debug, "DB: LogTagObservation {0}({1})", TagObs, sw.ElapsedMilliseconds.ToString())
        Return ret
    End Function

    ''' <summary>
    ''' Returns True only when exactly one row was affected. Any exception, such as a failed
    ''' conversion or a SQL error, is logged and turned into False, so nothing escapes to
    ''' LogTagObservation.
    ''' </summary>
    Private Shared Function InsertConnectedCardData(ByVal SQLConn_ As SqlConnection, ByVal CardData As TagObservation) As Boolean
        Dim Ret = False
        Try
            Using SQLCmd_ = SQLConn_.CreateCommand
                SQLCmd_.CommandText = "INSERT INTO banjo_TagObservations " &
                                      "(ObservationDate, RFIDTID, Valid, UserBank, TIDBank, ReservedBank, EPCBank, UserBankValid, TIDBankValid, ReservedBankValid, EPCBankValid, Antenna, AntennaValid, ErrorCode) " &
                                      "VALUES " &
                                      "(@Observation_Date, @RFIDTID, @Valid, @UserBank, @TIDBank, @ReservedBank, @EPCBank, @UserBankValid, @TIDBankValid, @ReservedBankValid, @EPCBankValid, @Antenna, @AntennaValid, @ErrorCode)"

                ' DateTime2 is set explicitly so the parameter is not left to type inference from
                ' the value.
                SQLCmd_.Parameters.Add(New SqlParameter("@Observation_Date", CardData.ObservationDate) With {.DbType = DbType.DateTime2, .IsNullable = False})
                SQLCmd_.Parameters.Add(New SqlParameter("@RFIDTID", CardData.RFIDTID))

                ' EVXTag wins when both tags are present. When neither is set, all eight bank
                ' columns get DBNull, so the INSERT still finds every parameter it names.
                Dim Tag96 = CardData.EVXTag
                Dim VALVE128_ = CardData.ValveTag
                If Tag96 IsNot Nothing Then
                    ' A failed conversion to Integer throws, and the Catch below turns it into a
                    ' False result.
                    SQLCmd_.Parameters.Add(New SqlParameter("@UserBank", CType(Tag96.TagUSER, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@TIDBank", CType(Tag96.TagTID, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@ReservedBank", CType(Tag96.TagRES, Integer)))
                    ' Size 16 bounds the length sent for the EPC value, so a longer value is
                    ' truncated when sent.
                    SQLCmd_.Parameters.Add(New SqlParameter("@EPCBank", Tag96.TagEPC) With {.Size = 16, .IsNullable = True})
                    SQLCmd_.Parameters.Add(New SqlParameter("@UserBankValid", CType(Tag96.IsValidUSER, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@TIDBankValid", CType(Tag96.IsValidTID, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@ReservedBankValid", CType(Tag96.IsValidRES, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@EPCBankValid", CType(Tag96.IsValidEPC, Integer)))

                ElseIf VALVE128_ IsNot Nothing Then
                    SQLCmd_.Parameters.Add(New SqlParameter("@UserBank", CType(VALVE128_.TagUSER, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@TIDBank", CType(VALVE128_.TagTID, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@ReservedBank", CType(VALVE128_.TagRES, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@EPCBank", VALVE128_.TagEPC) With {.Size = 16, .IsNullable = True})
                    SQLCmd_.Parameters.Add(New SqlParameter("@UserBankValid", CType(VALVE128_.IsValidUSER, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@TIDBankValid", CType(VALVE128_.IsValidTID, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@ReservedBankValid", CType(VALVE128_.IsValidRES, Integer)))
                    SQLCmd_.Parameters.Add(New SqlParameter("@EPCBankValid", CType(VALVE128_.IsValidEPC, Integer)))
                Else
                    SQLCmd_.Parameters.AddWithValue("@UserBank", DBNull.Value)
                    SQLCmd_.Parameters.AddWithValue("@TIDBank", DBNull.Value)
                    SQLCmd_.Parameters.AddWithValue("@ReservedBank", DBNull.Value)
                    SQLCmd_.Parameters.AddWithValue("@EPCBank", DBNull.Value)
                    SQLCmd_.Parameters.AddWithValue("@UserBankValid", DBNull.Value)
                    SQLCmd_.Parameters.AddWithValue("@TIDBankValid", DBNull.Value)
                    SQLCmd_.Parameters.AddWithValue("@ReservedBankValid", DBNull.Value)
                    SQLCmd_.Parameters.AddWithValue("@EPCBankValid", DBNull.Value)
                End If

                SQLCmd_.Parameters.Add(New SqlParameter("@Antenna", CardData.Antenna))
                ' Derived rather than read: antenna 2 gives 1, while antenna 0 or any negative
                ' number gives 0.
                SQLCmd_.Parameters.Add(New SqlParameter("@AntennaValid", If(CardData.Antenna > 0, 1, 0)))
                SQLCmd_.Parameters.Add(New SqlParameter("@Valid", CardData.IsValid))
                SQLCmd_.Parameters.Add(New SqlParameter("@ErrorCode", CInt(CardData.ErrorCode)))
                Dim NumRowsAffected = SQLCmd_.ExecuteNonQuery()
                ' ExecuteNonQuery reports the rows affected, so a single-row INSERT that succeeds
                ' yields 1.
                Ret = (NumRowsAffected = 1)
            End Using
        Catch ex As Exception
            Ret = False
            LOG(LogLevel.Debug, "DB: Error while adding tag observation {0}:{1}", CardData, ex.Message)
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' The connection is disposed as soon as the open attempt finishes. A state event is raised
    ''' only if the data source is the tracking DB server.
    ''' </summary>
    Friend Shared Function TestConnection(ByVal ConnStr_ As String) As Boolean
        ' No message variable is passed, but TryOpenConnection still fills its own copy, so the
        ' state event still carries the exception text.
        Dim Ret = False
        Using SQLConn_ = New SqlConnection(ConnStr_)
            Ret = TryOpenConnection(SQLConn_)
        End Using
        Return Ret
    End Function

    ''' <summary>
    ''' The message is always stored, even when the state does not change, so repeated failures
    ''' refresh ErrMsg without raising an event.
    ''' </summary>
    Private Shared Sub SendConnectionStateEvent(ByVal Status_ As ServiceStatus, ByVal Connected_ As Boolean, ByVal Message_ As String)
        Dim NewState As ServiceStatus.ServiceState = ServiceStatus.ServiceState.Disconnected
        Status_.ErrMsg = Message_
        If Connected_ = True Then
            NewState = ServiceStatus.ServiceState.Connected
        Else
            NewState = ServiceStatus.ServiceState.Disconnected
        End If

        ' The event fires only on a transition. For example, Connected followed by another
        ' successful open raises nothing, while Connected followed by a failed open raises it
        ' once.
        If NewState <> Status_.State Then
            Status_.State = NewState
            RaiseEvent DBConnectionStateChange(Status_)
        End If
    End Sub

    ''' <summary>
    ''' Exceptions from Open are caught here. The result is True only if the connection actually
    ''' reports Open afterwards.
    ''' </summary>
    Friend Shared Function TryOpenConnection(ByVal SQLConn_ As SqlConnection, Optional ByRef ErrMsg_ As String = "") As Boolean
        Dim Ret_ = False
        Try
            SQLConn_.Open()
            ' Comparing against ConnectionState.Open, rather than assuming success, keeps the
            ' result tied to the connection's reported state.
            Ret_ = (SQLConn_.State = ConnectionState.Open)
        Catch ex As Exception
            Ret_ = False
            ErrMsg_ = ex.Message
            LOG(LogLevel.Debug, ex)
        End Try
        ' Only connections to the tracking DB server update the shared status. BuildConnectionString
        ' uses that server, so its connections always qualify.
        If SQLConn_.DataSource = My.Settings.TrackingDbServer Then
            SendConnectionStateEvent(_serviceStatus, Ret_, ErrMsg_)
        End If
        Return Ret_
    End Function

    ''' <summary>
    ''' One status object is shared by all callers. Its State holds the outcome of the last
    ''' qualifying open attempt, and its ErrMsg holds that attempt's message.
    ''' </summary>
    Friend Shared _serviceStatus As New ServiceStatus(GalaxyTrackDB_ServiceName)

    ''' <summary>
    ''' Only GalaxyTrackDB_ServiceName is recognised. Any other name, including an empty one,
    ''' reports False rather than raising an error.
    ''' </summary>
    Friend Shared Function IsServiceConnected(ByVal state_ As String) As Boolean
        Select Case state_
            Case GalaxyTrackDB_ServiceName
                Return _serviceStatus.State = ServiceStatus.ServiceState.Connected
            Case Else : Return False
        End Select
    End Function


    Friend Shared Function BuildConnectionString() As String

        ' The server and login are settings: a blank user name means integrated security.
        Return ConnString("AF", My.Settings.TrackingDbServer, My.Settings.TrackingDbUser = "", My.Settings.TrackingDbUser, My.Settings.TrackingDbPassword)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Private Shared Function ConnString(ByVal Catalogue_ As String, ByVal svr_ As String, ByVal IntegratredSecurity_ As Boolean, Optional ByVal Username_ As String = Nothing, Optional Password_ As String = Nothing) As String
        ' Combines a fixed catalogue with the server and login from settings into a SqlClient
        ' connection string.
        Dim connstr As New SqlConnectionStringBuilder
        ' The product name is sent as the application name, which lets the server identify these
        ' sessions.
        connstr.ApplicationName = My.Application.Info.ProductName
        ' A 5-second timeout, shorter than the SqlClient default of 15, makes an unreachable
        ' server fail Open quickly. The shared status then switches to Disconnected without a long
        ' wait.
        connstr.ConnectTimeout = 5
        connstr.InitialCatalog = Catalogue_
        connstr.DataSource = svr_
        ' Under integrated security the user name and password are not written into the string at
        ' all.
        If (IntegratredSecurity_) Then
            connstr.IntegratedSecurity = True
        Else
            connstr.IntegratedSecurity = False
            connstr.UserID = Username_
            connstr.Password = Password_
        End If
        Return connstr.ConnectionString
    End Function

End Class
