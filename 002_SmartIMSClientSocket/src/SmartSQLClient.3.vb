Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' SmartSQLClient keeps one shared instance that owns a long-lived SqlConnection. Three groups of
''' members work around it. Query helpers either use that connection directly or copy its connection
''' string into a fresh connection for each call. Readers pull POS and system settings into
''' SmartUpdaterInfo through SmartSQLClientCommand and SmartCommand. Schema scripts either drop and
''' recreate staging tables or create permanent tables only when they are missing. A caller normally
''' runs ReInitInstance once and then calls Instance for every later use.
''' </summary>
Public Class SmartSQLClient
    ''' <summary>
    ''' This field holds the one shared instance. Instance creates it without a connection when it
    ''' is Nothing, and both ReInitInstance overloads replace it with a connected object. Whichever
    ''' of these ran last decides what Instance returns from then on.
    ''' </summary>
    Private Shared FInstance As SmartSQLClient

    ''' <summary>
    ''' This holds the string the constructor used to build the connection. The query helpers take
    ''' their connection string from the SqlConnection object, not from this field.
    ''' </summary>
    Private FSmartSQLClientConnectionString As String
    ''' <summary>
    ''' Setting this only stores the string. The SqlConnection is not rebuilt, so the query helpers
    ''' keep using the old connection.
    ''' </summary>
    Public Property SmartSQLClientConnectionString As String
        Get
            Return FSmartSQLClientConnectionString
        End Get
        Set(ByVal value As String)
            FSmartSQLClientConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' The shared connection is Nothing after the parameterless constructor and open after a
    ''' successful TestConnection. It stays open between calls unless something closes it.
    ''' TestConnection closes it only to reopen it, and leaves it closed only when that reopen
    ''' fails.
    ''' </summary>
    Private FSmartSQLClientConnection As SqlConnection
    ''' <summary>
    ''' The per-call helpers copy this connection's ConnectionString. ExecuteNonQuery(cmd) and
    ''' ExecuteDataTable use the object itself, so replacing it redirects both groups.
    ''' </summary>
    Public Property SmartSQLClientConnection As SqlConnection
        Get
            Return FSmartSQLClientConnection
        End Get
        Set(ByVal value As SqlConnection)
            FSmartSQLClientConnection = value
        End Set
    End Property

    Private FSmartSQLClientCommand As SqlCommand
    Private FSmartSQLClientTransaction As SqlTransaction = Nothing
    Private FSmartSQLClientDataAdapter As SqlDataAdapter

    ''' <summary>
    ''' Instance() builds objects through this constructor, and it leaves the connection as Nothing.
    ''' Until ReInitInstance has run, every member that reads SmartSQLClientConnection throws a
    ''' NullReferenceException.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' TestConnection opens the shared connection here and swallows any failure. Construction
    ''' therefore succeeds even when the server cannot be reached, and the first use reports the
    ''' error instead.
    ''' </summary>
    Private Sub New(ByVal strConnectionString As String)
        ' The string is stored first because the next line reads it back through
        ' SmartSQLClientConnectionString to build the connection.
        FSmartSQLClientConnectionString = strConnectionString
        ' A malformed connection string makes the SqlConnection constructor throw here, before
        ' TestConnection runs. That failure therefore reaches the caller of ReInitInstance instead
        ' of being swallowed, unlike an unreachable server, which TestConnection absorbs.
        FSmartSQLClientConnection = New SqlConnection(SmartSQLClientConnectionString)
        ' On success the connection is left open. ExecuteNonQuery(SqlCommand) depends on that,
        ' because it never opens the shared connection itself. The Boolean result is discarded, so
        ' a failed open is only noticed on first use.
        TestConnection()
    End Sub

    ''' <summary>
    ''' The instance is created lazily with no connection. Callers must run ReInitInstance once
    ''' before using the connection-based members. No lock is taken, so the first calls must not
    ''' race.
    ''' </summary>
    Public Shared Function Instance() As SmartSQLClient
        ' Once ReInitInstance has stored a connected instance, this test is False and that
        ' instance is returned unchanged. A bare, connectionless instance is made only when no
        ' instance exists yet.
        If FInstance Is Nothing Then
            FInstance = New SmartSQLClient()
        End If
        Return FInstance
    End Function

    ''' <summary>
    ''' A new instance is built and opened immediately. The old instance is only dereferenced and
    ''' its connection is not closed here. Callers that kept the earlier reference go on using that
    ''' object.
    ''' </summary>
    Public Shared Sub ReInitInstance(ByVal strConnectionString As String)
        If FInstance IsNot Nothing Then
            ' Clearing the field before construction matters when the constructor throws, for
            ' example on a malformed connection string. The field then stays Nothing, and the next
            ' Instance call builds a bare instance with no connection instead of returning the
            ' earlier working one.
            FInstance = Nothing
        End If
        ' The constructor opens the new connection through TestConnection. This call can therefore
        ' block for the connect timeout when the server cannot be reached, and it still returns
        ' normally afterwards.
        FInstance = New SmartSQLClient(strConnectionString)
    End Sub

    ''' <summary>
    ''' This uses the embedded database's POS connection string. The overload above can point the
    ''' instance at any other connection string.
    ''' </summary>
    Public Shared Sub ReInitInstance()
        If FInstance IsNot Nothing Then
            FInstance = Nothing
        End If
        ' The embedded database's connection string is read once, here. A later change to
        ' POSDatabaseConnectionString does not reach this instance until ReInitInstance runs
        ' again. CheckConnectionIsOpen, by contrast, reads the current value on every call.
        FInstance = New SmartSQLClient(SmartClientEmbeddedDB.Instance.POSDatabaseConnectionString)
    End Sub

    ''' <summary>
    ''' This returns False instead of throwing, and it leaves the shared connection closed when the
    ''' open fails.
    ''' </summary>
    Public Function TestConnection() As Boolean
        TestConnection = False
        Try
            ' Close comes first because Open throws when the connection is already open. Calling
            ' Close on a connection that is already closed does nothing.
            SmartSQLClientConnection.Close()
            ' When the server cannot be reached, Open waits for the connect timeout named in the
            ' connection string, or 15 seconds if none is given, before control reaches the Catch.
            SmartSQLClientConnection.Open()
            ' True is set only after Open returns. The connection is then left open for the
            ' helpers that use it directly.
            TestConnection = True
        Catch ex As Exception
            ' If SmartSQLClientConnection is Nothing, because only Instance has run, the
            ' NullReferenceException from Close also lands here. On a bare instance this therefore
            ' returns False instead of throwing. The exception itself is not kept anywhere, so the
            ' reason for a failure is lost.
            TestConnection = False
        End Try
    End Function

    ''' <summary>
    ''' This opens and closes a separate connection built from the embedded POS connection string,
    ''' not the shared one. After ReInitInstance(strConnectionString) with a different string, it
    ''' can succeed while the shared connection is down, or fail while it is up.
    ''' </summary>
    Public Function CheckConnectionIsOpen() As Boolean
        CheckConnectionIsOpen = False
        Try
            ' A new SqlConnection is created for each call, so the shared connection is neither
            ' read nor changed. With the default connection pooling, the Open below may hand back
            ' an existing pooled connection instead of connecting to the server again.
            Using SQLConnection As New SqlConnection(SmartClientEmbeddedDB.Instance.POSDatabaseConnectionString)
                SQLConnection.Open()
                ' Close returns the physical connection to the pool when pooling is on. The Using
                ' disposes the object in every case, including when Open throws and control jumps
                ' to the Catch.
                SQLConnection.Close()
            End Using
            ' True is set only after the Using block ends without an exception, so a failure in
            ' either Open or Close gives False.
            CheckConnectionIsOpen = True
        Catch ex As Exception
            CheckConnectionIsOpen = False
        End Try
    End Function

#Region "Basic SQLClient Execute NonQuery"
    ''' <summary>
    ''' Every exception is caught and returned as an entry in the list, so nothing is thrown to the
    ''' caller. An empty list means the statement ran. A fresh connection is opened and disposed for
    ''' each call.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal SQL As String) As SmartAccErrMsgList
        ' The list starts empty and gains at most one entry, because the first exception ends the
        ' Try. Callers test Count greater than zero for failure.
        ExecuteNonQuery = New SmartAccErrMsgList
        Try

            ' Create the DbConnection wrapping the physical database connection
            Using SQLConnection As New SqlConnection(SmartSQLClientConnection.ConnectionString)

                ' Create a DbCommand that represents the SQL command to execute against the database
                Using SQLCommand As New SqlCommand

                    ' Initialize the DbCommand to use the DbConnection, and SQL, as passed into this function
                    SQLCommand.CommandType = CommandType.Text
                    ' The text runs exactly as given, with no parameters. Any value the caller
                    ' placed inside it must already be quoted and escaped as SQL. A batch of
                    ' several statements separated by semicolons or line breaks runs in one round
                    ' trip.
                    SQLCommand.CommandText = SQL
                    ' The command uses a fresh connection built from the shared connection's
                    ' ConnectionString, so this overload works even when the shared connection
                    ' itself is closed. SmartSQLClientConnection must still be non-Nothing.
                    ' Otherwise the NullReferenceException raised at the Using line comes back as
                    ' the only list entry.
                    SQLCommand.Connection = SQLConnection
                    ' 900 seconds is a 15-minute limit, compared with the 30-second default of
                    ' SqlCommand. Long DDL or bulk statements need that time.
                    SQLCommand.CommandTimeout = 900
                    ' Opening comes after the command is fully configured. A failed open, such as
                    ' an unreachable server, becomes a list entry, and the Using blocks still
                    ' dispose both the command and the connection.
                    SQLConnection.Open()
                    ' The rows-affected count is discarded, so an UPDATE that matches zero rows
                    ' also gives an empty list. Callers that need the count must use ExecuteAsync.
                    SQLCommand.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' ex.ToString includes the stack trace, so each entry can span many lines.
            ExecuteNonQuery.Add(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' This uses the shared long-lived connection and does not open it. If that connection was
    ''' closed or broken, the call fails, and the error comes back in the list. The caller keeps
    ''' ownership of cmd. Its Connection and CommandTimeout are overwritten, and it is not disposed
    ''' here.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal cmd As SqlCommand) As SmartAccErrMsgList
        ExecuteNonQuery = New SmartAccErrMsgList
        Try
            ' Binding to the shared connection means that every call through this overload runs in
            ' the same session. Session state made by an earlier command, such as SET options or
            ' temporary tables, stays visible to later ones.
            cmd.Connection = SmartSQLClientConnection
            cmd.CommandTimeout = 900
            ' The shared SqlConnection cannot run two commands at once, so this overload and
            ' ExecuteDataTable must not be called from two threads at the same time. A clash
            ' surfaces as an exception text in the list, not as a thrown error.
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' ex.ToString carries the exception type, message and stack trace, so entries from
            ' this overload look the same to callers as those from the String overload.
            ExecuteNonQuery.Add(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' The caller's command is bound to a connection that is disposed before this returns. The
    ''' caller still owns and disposes cmd, and must set a new connection before using it again.
    ''' Errors come back in the list instead of being thrown.
    ''' </summary>
    Public Async Function ExecuteNonQueryAsync(ByVal cmd As SqlCommand) As Task(Of SmartAccErrMsgList)
        ' A local list is built and returned at the end. The Try around both awaits means
        ' exceptions from OpenAsync and ExecuteNonQueryAsync are caught here after the await
        ' resumes, so the returned task completes normally instead of faulting.
        Dim result As New SmartAccErrMsgList
        Try
            Using SQLConnection As New SqlConnection(SmartSQLClientConnection.ConnectionString)
                cmd.Connection = SQLConnection
                cmd.CommandTimeout = 900
                ' With ConfigureAwait(False), the rest of this method does not return to the
                ' Windows Forms thread. A caller that blocks on the task from the UI thread does
                ' not deadlock here.
                Await SQLConnection.OpenAsync().ConfigureAwait(False)
                ' No CancellationToken is passed. Once started, the statement can only stop by
                ' finishing, by failing, or by reaching the 900-second command timeout.
                Await cmd.ExecuteNonQueryAsync().ConfigureAwait(False)
            End Using
        Catch ex As Exception
            ' The entry is added after the Using has already disposed the connection, because the
            ' Catch sits outside the Using block.
            result.Add(ex.ToString)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' This behaves like the synchronous ExecuteNonQuery(String) but awaits the open and the
    ''' execution. Every step, including the read of SmartSQLClientConnection, sits inside the Try.
    ''' A missing shared connection therefore also comes back as a list entry instead of a faulted
    ''' task.
    ''' </summary>
    Public Async Function ExecuteNonQueryAsync(strSQL As String) As Task(Of SmartAccErrMsgList)
        Dim result As New SmartAccErrMsgList
        Try
            Using SQLConnection As New SqlConnection(SmartSQLClientConnection.ConnectionString)
                ' The SqlCommand constructor binds the text and the connection in one step. The
                ' inner Using disposes the command before the outer one disposes the connection,
                ' which reverses the order of creation.
                Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                    SQLCommand.CommandType = CommandType.Text
                    ' As in the other NonQuery helpers, 900 seconds replaces the 30-second
                    ' SqlCommand default. It covers execution only, because opening is governed by
                    ' the connect timeout in the connection string.
                    SQLCommand.CommandTimeout = 900
                    Await SQLConnection.OpenAsync().ConfigureAwait(False)
                    ' The rows-affected count is dropped here as well, so callers see only success
                    ' or error text.
                    Await SQLCommand.ExecuteNonQueryAsync().ConfigureAwait(False)
                End Using
            End Using
        Catch ex As Exception
            result.Add(ex.ToString)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' No Try block is used, so unlike the NonQuery helpers, errors come out of the task as
    ''' exceptions. Only the open is asynchronous. Fill runs synchronously on the thread that
    ''' resumes after the await.
    ''' </summary>
    Public Async Function ExecuteDataTableAsync(strSQL As String) As Task(Of DataTable)
        ' In an Async Function, even an exception thrown before the first await is stored on the
        ' returned task, for example the NullReferenceException when SmartSQLClientConnection is
        ' Nothing. The caller sees it only when awaiting the task, not at the call itself.
        Using SQLConnection As New SqlConnection(SmartSQLClientConnection.ConnectionString)
            Using SQLDA As New SqlDataAdapter(strSQL, SQLConnection)
                SQLDA.SelectCommand.CommandType = CommandType.Text
                ' The 900-second limit applies to the query itself. The open awaited below is
                ' governed by the connection string's connect timeout instead.
                SQLDA.SelectCommand.CommandTimeout = 900
                Await SQLConnection.OpenAsync().ConfigureAwait(False)
                ' The DataSet is never disposed. When the SQL returns several result sets, Fill
                ' adds one table for each, and only the first reaches the caller. The returned
                ' table keeps its DataSet reachable through its DataSet property.
                Dim dataSet As New DataSet()
                ' The adapter finds the connection already open and leaves it open. The Using
                ' block closes it.
                SQLDA.Fill(dataSet)
                ' Tables(0) throws when the SQL returns no result set, for example a plain UPDATE.
                Return dataSet.Tables(0)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' This takes its own connection string and ignores the shared connection. It keeps the default
    ''' 30-second timeout, and Fill opens and closes the connection itself. A SqlParameter can
    ''' belong to only one command's collection, so the same parameter objects must not be passed to
    ''' a second call.
    ''' </summary>
    Public Function GetDataSetAsync(ByVal sConnectionString As String, sSQL As String, ByVal ParamArray parameters() As SqlParameter) As Task(Of DataSet)
        ' Task.Run moves the synchronous Fill onto a thread-pool thread, so the calling thread is
        ' not blocked while it waits. Any exception inside the lambda faults the returned task and
        ' surfaces when the task is awaited, for example a bad connection string or an SQL error.
        Return Task.Run(Function()
                            Using connection As New SqlConnection(sConnectionString)
                                Using sda As New SqlDataAdapter(sSQL, connection)
                                    sda.SelectCommand.CommandType = CommandType.Text
                                    ' ParamArray gives an empty array when no parameters are
                                    ' passed. Nothing appears only when a caller passes Nothing
                                    ' explicitly.
                                    If parameters IsNot Nothing Then
                                        sda.SelectCommand.Parameters.AddRange(parameters)
                                    End If
                                    Dim result As New DataSet()
                                    ' Each result set becomes its own table, named Table, Table1,
                                    ' Table2 and so on, in the order the server returns them. A
                                    ' batch of two SELECT statements therefore gives a DataSet
                                    ' with two tables.
                                    sda.Fill(result)
                                    ' The DataSet is returned from inside both Using blocks.
                                    ' Disposing the adapter and the connection afterwards does not
                                    ' clear the rows already loaded into it.
                                    Return result
                                End Using
                            End Using
                        End Function)
    End Function

    ''' <summary>
    ''' This returns the rows-affected count. The count is -1 for DDL and for batches run with SET
    ''' NOCOUNT ON, so 0 or -1 does not by itself mean failure. It keeps the default 30-second
    ''' timeout, and exceptions come out of the task.
    ''' </summary>
    Public Async Function ExecuteAsync(ByVal sConnectionString As String, ByVal sSQL As String, ByVal ParamArray parameters() As SqlParameter) As Task(Of Integer)
        ' Unlike ExecuteNonQueryAsync, nothing is caught here. SQL errors and connection failures
        ' fault the returned task, and whoever awaits it must handle them.
        Using Connection As New SqlConnection(sConnectionString)
            Using Command As New SqlCommand(sSQL, Connection)
                Command.CommandType = CommandType.Text
                If parameters IsNot Nothing Then
                    Command.Parameters.AddRange(parameters)
                End If
                Await Connection.OpenAsync().ConfigureAwait(False)
                ' For a batch, the count is the total over all statements, so two UPDATEs touching
                ' 2 and 3 rows return 5. Output and return-value parameters passed in the array
                ' receive their values when this call completes. The caller can read them from its
                ' own SqlParameter objects after awaiting.
                Dim result As Integer = Await Command.ExecuteNonQueryAsync().ConfigureAwait(False)
                Return result
            End Using
        End Using
    End Function
 
#End Region

#Region "Data Retrieval"
    ''' <summary>
    ''' This uses the shared connection. The adapter opens it if it is closed and closes it again
    ''' afterwards, or leaves it open if it was already open. Exceptions are thrown, and Tables(0)
    ''' fails when the SQL returns no result set.
    ''' </summary>
    Public Function ExecuteDataTable(ByVal strSQL As String) As DataTable
        ' Disposing the DataSet at End Using does not empty its tables. The DataTable assigned as
        ' the result stays usable after the block ends.
        Using DS As New DataSet()
            ' The command is created outside its Using and then handed to it, so it is disposed
            ' after the fill. Disposing a command does not close the shared connection it was
            ' given.
            Dim SQLCmd As New SqlCommand()
            SQLCmd.Connection = SmartSQLClientConnection
            ' The limit here is also 900 seconds, but the connection is shared. A long query holds
            ' that connection, and every other member that uses SmartSQLClientConnection must wait
            ' until it finishes.
            SQLCmd.CommandTimeout = 900
            Using SQLCommand As SqlCommand = SQLCmd
                SQLCommand.CommandText = strSQL
                Using SQLDA As New SqlDataAdapter(SQLCommand)
                    ' If the shared connection was open, Fill runs on it and leaves it open. If it
                    ' was closed, Fill opens it and closes it again. An
                    ' ExecuteNonQuery(SqlCommand) call made afterwards then finds it closed and
                    ' reports the error in its list.
                    SQLDA.Fill(DS)
                End Using
            End Using
            ExecuteDataTable = DS.Tables(0)
        End Using
    End Function

    ''' <summary>
    ''' Only the first row of SysSetting is read. A missing row gives "", and so does a database
    ''' NULL, because DBNull.ToString is "". The caller cannot tell these two cases apart. strErr is
    ''' filled but never checked here.
    ''' </summary>
    Public Function GetPOSCounterDownload() As String
        Dim strErr As New SmartAccErrMsgList
        ' The counter comes from SysSetting through SmartSQLClientCommand. If SysSetting holds
        ' several rows, there is no ORDER BY, so the server decides which row comes first.
        Dim Command As New SmartSQLClientCommand("Select DownCounter From SysSetting")
        Dim DT As DataTable = Command.ExecuteDataTable(strErr)
        Dim strBuf As String
        If DT.Rows.Count > 0 Then
            ' Item(0) is the only column selected. A numeric DownCounter of 42 comes back as the
            ' string "42".
            strBuf = DT.Rows(0).Item(0).ToString
        Else
            Return ""
        End If
        Return strBuf
    End Function

    ''' <summary>
    ''' Same rule as GetPOSCounterDownload, but using the overload with no error list.
    ''' </summary>
    Public Function GetPOSCounterUpload() As String
        ' GetPOSCounterCompanyUpload calls this method to obtain its lookup key, so a change to
        ' this query changes that method's result as well.
        Dim Command As New SmartSQLClientCommand("Select UpCounter From SysSetting")
        Dim DT As DataTable = Command.ExecuteDataTable
        Dim strBuf As String
        If DT.Rows.Count > 0 Then
            strBuf = DT.Rows(0).Item(0).ToString
        Else
            Return ""
        End If
        Return strBuf
    End Function

    ''' <summary>
    ''' The upload counter value is used as the AcLocationID key. When no location matches,
    ''' including when the counter is "", Rows(0) throws IndexOutOfRangeException.
    ''' </summary>
    Public Function GetPOSCounterCompanyUpload() As String
        Dim strErr As New SmartAccErrMsgList
        ' This runs through SmartCommand, not the SmartSQLClientCommand used for the SysSetting
        ' reads above.
        Dim Command As New SmartCommand("Select AcCompanyID From AcLocation WHERE AcLocationID = @AcLocationID#s")
        ' GetPOSCounterUpload runs its own query first, so this method makes two round trips. The
        ' second query uses whatever text the first returned as the location key. If UpCounter
        ' reads "L001", for example, the lookup is for AcLocationID "L001".
        Command.SetParameter("AcLocationID", GetPOSCounterUpload)
        Dim DT As DataTable = Command.ExecuteDataTable(strErr)
        ' Only the first matching location's company is returned. The value passes through
        ' ToString, so a NULL AcCompanyID gives "".
        Return DT.Rows(0).Item(0).ToString
    End Function

    ''' <summary>
    ''' This throws IndexOutOfRangeException when no AcClientSocket row has the given ID. Only the
    ''' first row is used if several match.
    ''' </summary>
    Public Function GetAcLocationByClientSocketID(ByVal strAcClientSocketID As String) As String
        Dim strErr As New SmartAccErrMsgList
        Dim Command As New SmartCommand("Select AcLocationID From AcClientSocket WHERE AcClientSocketID = @AcClientSocketID#s")
        Command.SetParameter("AcClientSocketID", strAcClientSocketID)
        Dim DT As DataTable = Command.ExecuteDataTable(strErr)
        ' ToString turns a NULL AcLocationID into "", and callers cannot tell that from a location
        ' whose ID is the empty string.
        Return DT.Rows(0).Item(0).ToString
    End Function

    ''' <summary>
    ''' On False, the ByRef arguments keep whatever the caller passed in. Check the result before
    ''' reading them. Only the first matching row is copied.
    ''' </summary>
    Public Function GetCompanyLocationTerminalByClientSocketID(ByVal paramAcClientSocketID As String, ByRef paramAcCompanyID As String, ByRef paramAcLocationID As String, ByRef paramAcTerminalID As String) As Boolean
        GetCompanyLocationTerminalByClientSocketID = False
        Dim strErr As New SmartAccErrMsgList
        ' The three columns are read by name below. Renaming any of them in this SELECT makes
        ' those reads throw an ArgumentException from the DataRow indexer.
        Dim Command As New SmartCommand("Select AcCompanyID, AcLocationID, TerminalID From AcClientSocket WHERE AcClientSocketID = @AcClientSocketID#s")
        Command.SetParameter("AcClientSocketID", paramAcClientSocketID)
        Dim DT As DataTable = Command.ExecuteDataTable(strErr)
        ' strErr is not read, so the caller gets the same False whether DT came back as Nothing or
        ' as an empty table.
        If Not (DT Is Nothing) Then
            If DT.Rows.Count > 0 Then
                ' True is set before the three copies. If the third copy throws, for example
                ' because TerminalID is missing from the result, the exception leaves the method.
                ' A caller that passed variables by reference will still find the company and
                ' location IDs already overwritten.
                GetCompanyLocationTerminalByClientSocketID = True
                ' A NULL column becomes "" through ToString, so a True result can still hand back
                ' empty IDs.
                paramAcCompanyID = DT.Rows(0)("AcCompanyID").ToString
                paramAcLocationID = DT.Rows(0)("AcLocationID").ToString
                paramAcTerminalID = DT.Rows(0)("TerminalID").ToString
            Else
                GetCompanyLocationTerminalByClientSocketID = False
            End If
        Else
            GetCompanyLocationTerminalByClientSocketID = False
        End If
    End Function

    ''' <summary>
    ''' The flag is True only for the exact string "Y". Any other value, a lower-case "y", or a
    ''' database NULL gives False. paramDtResult is set whenever a table comes back, even an empty
    ''' one. It is left untouched only when the table is Nothing.
    ''' </summary>
    Public Function GetPOSDataIsBackupEnabled(ByVal paramAcClientSocketID As String, ByVal paramAcCompanyID As String, ByVal paramAcLocationID As String, ByVal paramAcTerminalID As String, ByRef paramDtResult As DataTable) As Boolean
        GetPOSDataIsBackupEnabled = False
        Dim strErr As New SmartAccErrMsgList
        ' The procedure runs through EXEC, and its first result set becomes DT. The
        ' IsBackupEnabled column read below must be part of that set, or the indexer throws.
        Dim Command As New SmartCommand("EXEC pfAcClientSocketBackupPOSAddNewUpdateExists @AcClientSocketID#s, @AcLocationID#s, @AcTerminalID#s")
        Command.SetParameter("AcClientSocketID", paramAcClientSocketID)
        Command.SetParameter("AcLocationID", paramAcLocationID)
        Command.SetParameter("AcTerminalID", paramAcTerminalID)
        Dim DT As DataTable = Command.ExecuteDataTable(strErr)
        If Not (DT Is Nothing) Then
            If DT.Rows.Count > 0 Then
                ' String Equals is ordinal and case-sensitive here, so "Y" gives True and "Y "
                ' with a trailing space gives False.
                GetPOSDataIsBackupEnabled = DT.Rows(0)("IsBackupEnabled").ToString.Equals("Y")
            Else
                GetPOSDataIsBackupEnabled = False
            End If
            ' The caller receives the same DataTable object, so it can read any other columns the
            ' procedure returned from paramDtResult without a second call.
            paramDtResult = DT
        Else
            GetPOSDataIsBackupEnabled = False
        End If
    End Function

    ''' <summary>
    ''' paramERscMaster must not be Nothing, because both its Count and its Text are read.
    ''' </summary>
    Public Sub DoSetAcClientSocketBackupPOSSetProcessEnd(ByVal paramAcClientSocketID As String, ByVal paramAcCompanyID As String, ByVal paramAcLocationID As String, ByVal paramAcTerminalID As String, ByVal paramERscMaster As SmartAccErrMsgList)
        Dim strErr As New SmartAccErrMsgList
        Dim Command As New SmartCommand("EXEC pfAcClientSocketBackupPOSSetProcessEnd @AcClientSocketID#s, @AcLocationID#s, @AcTerminalID#s, @BackupIsError#s, @BackupLog#s")
        Command.SetParameter("AcClientSocketID", paramAcClientSocketID)
        Command.SetParameter("AcLocationID", paramAcLocationID)
        Command.SetParameter("AcTerminalID", paramAcTerminalID)
        ' Any message in the list marks the backup as an error. An empty list sends "N".
        If paramERscMaster.Count > 0 Then
            Command.SetParameter("BackupIsError", "Y")
        Else
            Command.SetParameter("BackupIsError", "N")
        End If
        ' The log is taken from paramERscMaster before the procedure runs, so it holds only the
        ' messages that were already in the list when this method started.
        Command.SetParameter("BackupLog", paramERscMaster.Text)
        ' Errors from recording the result are added to paramERscMaster, so a failed update is
        ' visible to the caller.
        Command.ExecuteNonQueryCommand(strErr)
        ' strErr holds only the errors from this update. A non-empty count means the attempt to
        ' record the result reported an error.
        If strErr.Count > 0 Then
            ' The appended text arrives after BackupLog was sent, so the stored log never includes
            ' this failure. Only the caller's list shows it.
            paramERscMaster.Add(strErr.Text)
        End If
    End Sub

    ''' <summary>
    ''' Any failure sets both version strings to "", the same as an empty SysParam table. Callers
    ''' cannot tell a read error from missing data.
    ''' </summary>
    Public Sub GetPOSSysParam()
        Try
            Dim strErr As New SmartAccErrMsgList
            ' Whether a failed query gives an empty table, Nothing or an exception, both version
            ' strings end up as "". The Else branch covers an empty table, and the Catch covers
            ' the other two cases.
            Dim Command As New SmartSQLClientCommand("Select ParamValue, ClientSocketCompatibleVersion From SysParam")
            Dim DT As DataTable = Command.ExecuteDataTable(strErr)

            ' With several SysParam rows and no ORDER BY, the row treated as first is whichever
            ' one the server returns first.
            If DT.Rows.Count > 0 Then
                ' Item returns Object and is assigned without ToString, so the conversion to the
                ' property's type happens on assignment. If the conversion fails for the second
                ' column, the Catch also blanks POSVersion, even though it was already set.
                SmartUpdaterInfo.Instance().POSVersion = DT.Rows(0).Item("ParamValue")
                SmartUpdaterInfo.Instance().POSSocketCompatibleVersion = DT.Rows(0).Item("ClientSocketCompatibleVersion")
            Else
                SmartUpdaterInfo.Instance().POSVersion = ""
                SmartUpdaterInfo.Instance().POSSocketCompatibleVersion = ""
            End If
        Catch ex As Exception
            ' The Catch also covers a DT of Nothing, because reading Rows on it throws.
            SmartUpdaterInfo.Instance().POSVersion = ""
            SmartUpdaterInfo.Instance().POSSocketCompatibleVersion = ""
        End Try
    End Sub

    ''' <summary>
    ''' This has no Try block, so unlike GetPOSSysParam, errors are thrown to the caller.
    ''' </summary>
    Public Sub GetiCenterAcSystem()
        ' With the default SQL Server setting, a NULL in SystemVersion or SystemBuildNumber makes
        ' the whole concatenation NULL. With '5.03' and '013', iCenterVersion is '5.03 Build 013'.
        Dim Command As New SmartCommand("Select SystemVersion + ' Build ' + SystemBuildNumber AS iCenterVersion, SystemHotfixNumber, ClientSocketCompatibleVersion From AcSystem")
        Dim strErr As New SmartAccErrMsgList
        ' strErr is filled but not read. Errors matter here only when ExecuteDataTable throws or
        ' returns Nothing, and in either case the exception reaches the caller.
        Dim DT As DataTable = Command.ExecuteDataTable(strErr)

        ' Reading Rows on a DT of Nothing throws NullReferenceException. The four SmartUpdaterInfo
        ' properties then keep whatever values they held before.
        If DT.Rows.Count > 0 Then
            ' ToString makes a NULL concatenation come out as "".
            SmartUpdaterInfo.Instance().iCenterVersion = DT.Rows(0).Item("iCenterVersion").ToString
            ' This value is assigned without ToString, so its conversion depends on the property's
            ' type. This differs from the two version strings, which are set through ToString.
            SmartUpdaterInfo.Instance().iCenterSocketCompatibleVersion = DT.Rows(0).Item("ClientSocketCompatibleVersion")
            ' DynaModVersion receives the same text as iCenterVersion. The hotfix line below
            ' builds on it, so it must be set first.
            SmartUpdaterInfo.Instance().DynaModVersion = DT.Rows(0).Item("iCenterVersion").ToString
            ' With hotfix '2', this gives '5.03 Build 013 Hotfix 2'. A NULL hotfix turns into "",
            ' which leaves the text ending in 'Hotfix '.
            SmartUpdaterInfo.Instance().DynaModVersionWithHotfix = String.Format("{0} Hotfix {1}", SmartUpdaterInfo.Instance().DynaModVersion, DT.Rows(0).Item("SystemHotfixNumber").ToString)
        Else
            ' An empty AcSystem clears all four values, so stale text from an earlier successful
            ' call does not survive.
            SmartUpdaterInfo.Instance().iCenterVersion = ""
            SmartUpdaterInfo.Instance().iCenterSocketCompatibleVersion = ""
            SmartUpdaterInfo.Instance().DynaModVersion = ""
            SmartUpdaterInfo.Instance().DynaModVersionWithHotfix = ""
        End If
    End Sub
#End Region

#Region "Create Table"

    ''' <summary>
    ''' Each call empties the staging table by dropping and recreating it, so all loaded rows are
    ''' lost. Both steps swallow every exception, so the caller cannot tell which column set the
    ''' table now has. If the DROP fails, the CREATE then fails on the table that is still there,
    ''' and the old layout and rows stay.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll()
        ' One StringBuilder serves both statements, and it is cleared between them so that the
        ' DROP text is not sent again with the CREATE.
        Dim SQL As New StringBuilder
        Try
            ' sysobjects type 'U' matches user tables only. If a view or other object already has
            ' this name, nothing is dropped, and the CREATE below fails without a report.
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            ' The IF, BEGIN, DROP and END lines form one batch. The existence test and the drop
            ' therefore run together in a single round trip.
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            SQL.AppendLine("END")
            ' The batch goes through SmartSQLClientCommand rather than the helpers above. The
            ' empty Catch discards any exception that escapes it.
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        ' The builder is cleared so that the CREATE is sent as its own command. Without this the
        ' DROP text would be sent again ahead of it.
        SQL.Length = 0

        Try
            ' No primary key, unique constraint or index is declared, so the table accepts
            ' duplicate rows, such as the same AcStockID and AcStockUOMID pair twice.
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            ' AcStockID allows 40 characters and AcStockUOMID allows 20. The server rejects a
            ' longer value with a truncation error instead of cutting it short.
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            ' numeric(18, 4) keeps four decimals and up to 14 digits before the point, so 1.23456
            ' is stored as 1.2346.
            SQL.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            ' The price columns keep two decimals and up to 16 digits before the point, so 9.995
            ' is stored as 10.00.
            SQL.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            ' The nvarchar(1) flag columns hold a single character. "Y" fits, and "Yes" is
            ' rejected with a truncation error.
            SQL.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            ' nvarchar(max) lets StockNotes hold long text, up to about 2 GB.
            SQL.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            SQL.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            ' Active is NOT NULL with no default, like the flags above it, so every loaded row
            ' must give it a value.
            SQL.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            ' The audit columns are nullable here, so rows can be loaded without them.
            ' DropAndCreateTableAcRFIDAntzStockCompany is stricter about these columns.
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            SQL.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            ' From NextModifierGroup onward, every column in this list is nullable, so a loader
            ' can leave any of them out.
            SQL.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            SQL.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            SQL.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            SQL.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")

            ' ON [PRIMARY] places the table on the database's primary filegroup.
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            ' Errors from the CREATE are discarded. After this method returns, the table may be
            ' missing, or it may still have the layout and rows it had before.
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This and the other DropAndCreateTableAcStkAll methods all write to the same DynaModAcStkAll
    ''' table. Whichever ran last decides the columns, so code that fills the table must match that
    ''' method's column list. This variant has every column of _v05 plus EInvoiceIsNotApplicable and
    ''' OpticalLensType.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v06()
        ' This variant builds the widest stock layout here. Code that inserts rows after running
        ' it can rely on every column created by the other AcStkAll variants being present as
        ' well.
        Dim SQL As New StringBuilder
        Try
            ' The existence test and the drop match those of the unsuffixed method exactly, so any
            ' variant can follow any other without leftovers.
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            SQL.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            SQL.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            SQL.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            SQL.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            SQL.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            SQL.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            SQL.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            ' The two alert-level flags and the two flags after them are nullable single
            ' characters, so a loader that leaves them out still inserts successfully.
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            ' The three e-invoice ID columns take up to 20 characters each and may be NULL.
            SQL.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL,")
            ' NOT NULL with no default, unlike the nullable columns added around it. Every insert
            ' or bulk copy into this layout must supply a value, or the row is rejected.
            SQL.AppendLine("[StockTakeAwayCharge] numeric(18,2) NOT NULL,")
            ' StockIsBatchControl is a nullable single character, and AcStockBatchSellMethodID
            ' takes up to 20 characters.
            SQL.AppendLine("[StockIsBatchControl] nvarchar(1) NULL,")
            SQL.AppendLine("[AcStockBatchSellMethodID] nvarchar(20) NULL,")
            ' EInvoiceIsNotApplicable is nvarchar(20) here but nvarchar(1) with DEFAULT 'N' in the
            ' DynaModAcCardByPage variants. A value that fits this table may not fit that one.
            SQL.AppendLine("[EInvoiceIsNotApplicable] nvarchar(20) NULL, ")
            ' OpticalLensType is the last column, so its line has no trailing comma before the
            ' closing parenthesis.
            SQL.AppendLine("[OpticalLensType] nvarchar(20) NULL ")

            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            ' This runs once per call. A failure leaves the table in whatever state the DROP step
            ' left it: either gone or still in its earlier layout.
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The columns are those of _v04 plus StockIsBatchControl and AcStockBatchSellMethodID.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v05()
        ' This method and every other DropAndCreateTableAcStkAll variant target DynaModAcStkAll.
        ' Calling two of them in a row leaves only the second layout.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            SQL.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            SQL.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            SQL.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            SQL.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            SQL.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            SQL.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            SQL.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            SQL.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL,")
            ' NOT NULL with no default, so every loaded row needs a value here.
            SQL.AppendLine("[StockTakeAwayCharge] numeric(18,2) NOT NULL,")
            SQL.AppendLine("[StockIsBatchControl] nvarchar(1) NULL,")
            ' AcStockBatchSellMethodID ends this variant's list and carries no trailing comma.
            SQL.AppendLine("[AcStockBatchSellMethodID] nvarchar(20) NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The columns are those of _v03 plus StockTakeAwayCharge.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v04()
        ' Like the other variants, this empties DynaModAcStkAll on every call, so it must run
        ' before the staging rows are loaded, not after.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            SQL.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            SQL.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            SQL.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            SQL.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            SQL.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            SQL.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            SQL.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            SQL.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            ' IsStockForceEInvoice is nullable, while StockTakeAwayCharge after it is not.
            SQL.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL,")
            ' NOT NULL with no default, so rows loaded into this layout must carry a take-away
            ' charge.
            SQL.AppendLine("[StockTakeAwayCharge] numeric(18,2) NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The columns are those of _v02 plus the three AcEInvoiceItem ID columns and
    ''' IsStockForceEInvoice.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v03()
        ' The drop step is identical to that of every other AcStkAll variant, so this layout fully
        ' replaces whichever one existed.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            SQL.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            SQL.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            SQL.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            SQL.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            SQL.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            SQL.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            SQL.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            ' The e-invoice classification, tax type and origin country ID columns first appear in
            ' this variant, and all three are nullable.
            SQL.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            SQL.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This list stops at IsStockBindToSalesmanCustomer. The unsuffixed DropAndCreateTableAcStkAll
    ''' stops earlier, at AcTaxIdSupplySST.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v02()
        ' As in every AcStkAll variant, errors from both the drop step and the create step are
        ' swallowed.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            SQL.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            SQL.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            SQL.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            SQL.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            SQL.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            SQL.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            SQL.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            SQL.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            SQL.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            ' The four flags from here to the end are the columns this variant adds over the
            ' unsuffixed method. All of them are nullable single characters.
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            SQL.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Unlike most staging tables here, CreateDate, EditBy and EditDate are NOT NULL, so loaded
    ''' rows must fill all three.
    ''' </summary>
    Public Sub DropAndCreateTableAcRFIDAntzStockCompany()
        ' This rebuilds DynaModAcRFIDAntzStockCompany on every call, so staged RFID rows are lost
        ' each time it runs.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcRFIDAntzStockCompany]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcRFIDAntzStockCompany]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcRFIDAntzStockCompany](")
            ' AcRFIDAntzStockCompanyID is 40 characters and NOT NULL, but nothing here makes it
            ' unique.
            SQL.AppendLine("[AcRFIDAntzStockCompanyID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            ' RFIDSerialNumber allows 60 characters, which is more than the 40 used for stock IDs.
            SQL.AppendLine("[RFIDSerialNumber] [nvarchar](60) NOT NULL,")
            SQL.AppendLine("[RFIDStatus] [nvarchar](40) NOT NULL,")
            ' RFIDQuantityBalance is an int, so it holds whole numbers only.
            SQL.AppendLine("[RFIDQuantityBalance] [int] NOT NULL,")
            SQL.AppendLine("[IsPosSellable] [nvarchar](1)  NOT NULL,")
            ' CreateBy is the only nullable audit column in this table.
            SQL.AppendLine("[CreateBy] [nvarchar](20)  NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NOT NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[EditDate] [datetime] NOT NULL,")
            ' Stamp is NOT NULL with no default, as in the other staging tables that carry it.
            SQL.AppendLine("[Stamp] [int] NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' The column names StockID, Uom and Barcode differ from the AcStockID-style names in the other
    ''' stock tables, so loaders must map them explicitly.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkMultiBarcode()
        Dim SQL As New StringBuilder
        Try
            ' The drop targets iCenterAcStkMultiBarcode, which is separate from DynaModAcStkAll,
            ' so rebuilding one leaves the other untouched.
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcStkMultiBarcode]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcStkMultiBarcode]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcStkMultiBarcode](")
            SQL.AppendLine("[StockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[Uom] [nvarchar](20) NOT NULL,")
            ' All three columns are NOT NULL and there is no key, so one barcode can appear on
            ' several rows, for several stock items or UOMs.
            SQL.AppendLine("[Barcode] [nvarchar](40) NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' This rebuilds the DynaModAcSalesmanCustomerStockAsAll staging table and empties it each
    ''' time. It follows the same drop-then-create pattern as the stock tables and swallows every
    ''' error.
    ''' </summary>
    Public Sub DropAndCreateTableAcSalesmanCustomerStockAsAll()
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcSalesmanCustomerStockAsAll]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcSalesmanCustomerStockAsAll]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcSalesmanCustomerStockAsAll](")
            ' Each row ties one salesman and one customer to one stock item and UOM. The row ID
            ' and all four keys are NOT NULL.
            SQL.AppendLine("[AcSalesmanCustomerStockAsID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Each ADD fails if the column already exists, and the error is swallowed here. Every
    ''' DropAndCreateTableAcStkAll variant already creates both columns, so this only changes a
    ''' table built from a shorter column list.
    ''' </summary>
    Public Sub AlterTableAcStkAll()
        ' Unlike the DropAndCreate methods, this keeps the table and its rows and only tries to
        ' add columns.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            ' Neither ADD states NULL, NOT NULL or a default, so the nullability of each new
            ' column follows the session setting.
            SQL.AppendLine("ALTER TABLE [dbo].[DynaModAcStkAll] ADD NextModifierGroup nvarchar(50)")
            SQL.AppendLine("ALTER TABLE [dbo].[DynaModAcStkAll] ADD PrinterGroup nvarchar(10)")
            ' END closes the IF block. On a database without DynaModAcStkAll, neither ALTER runs
            ' and nothing is reported.
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' This table is separate from DynaModAcCardByPage. That table widens BillingAddress1 and
    ''' BillingAddress2 to 300 characters, while this one keeps them at 100.
    ''' </summary>
    Public Sub DropAndCreateTableAcCard()
        ' DynaModAcCard is dropped and recreated on each call, so all staged customer rows are
        ' lost.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCard]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcCard]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCard](")
            ' AcCustomerID is NOT NULL and 20 characters long. There is no key, so duplicate
            ' customer rows are accepted.
            SQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[BillingAddress1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingAddress2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            ' BillingPostalCode allows only 10 characters, against 100 for the other billing
            ' fields.
            SQL.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            SQL.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            ' IsActive is NOT NULL with no default, so every staged customer row must carry it.
            SQL.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Notes] [nvarchar](max) NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default, so loaders must send it.
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            SQL.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            SQL.AppendLine("[DateOfBirth] [datetime] NULL,")
            ' IsMember and Gender are NOT NULL single characters, so every staged customer needs
            ' both values, including customers who are not members.
            SQL.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MemberJoinDate] [datetime] NULL,")
            SQL.AppendLine("[MemberExpireDate] [datetime] NULL,")
            SQL.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            SQL.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            ' MemberPointBalance keeps two decimals and MemberPointAccumulated keeps four. 12.345
            ' points stay exact only in the accumulated column, and the balance stores them as
            ' 12.35.
            SQL.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            ' PriceCode is a single character and NOT NULL.
            SQL.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            SQL.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            ' A column DEFAULT applies only when an insert leaves the column out. An explicit NULL
            ' is stored as NULL.
            SQL.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            SQL.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            ' AcStockPriceBookMID uses 20 characters. That matches the column CreatePriceBook adds
            ' to AcCard and the key of AcStockPriceBookM.
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' All DropAndCreateTableAcCardByPage methods rebuild the same DynaModAcCardByPage table, and
    ''' the last one run decides the column set. This one has no e-receipt or e-invoice columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage()
        ' The unsuffixed ByPage layout matches DynaModAcCard column for column, except for the two
        ' wider billing address fields.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            SQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            SQL.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            SQL.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Notes] [nvarchar](max) NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            SQL.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            SQL.AppendLine("[DateOfBirth] [datetime] NULL,")
            SQL.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MemberJoinDate] [datetime] NULL,")
            SQL.AppendLine("[MemberExpireDate] [datetime] NULL,")
            SQL.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            SQL.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            SQL.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            ' The 'N' default applies only when the insert leaves IsAllowCreditSalesForPOS out, as
            ' in DynaModAcCard.
            SQL.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            SQL.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            ' AcStockPriceBookMID is the last column in this variant.
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The columns are those of _v04 plus INCardRemarks.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage_v05()
        ' This is the widest ByPage layout. It holds every column created by the other ByPage
        ' variants, so loaders written for any of them can insert into it, provided they supply
        ' the NOT NULL opt-in flags.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            SQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            SQL.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            SQL.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Notes] [nvarchar](max) NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            SQL.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            SQL.AppendLine("[DateOfBirth] [datetime] NULL,")
            SQL.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MemberJoinDate] [datetime] NULL,")
            SQL.AppendLine("[MemberExpireDate] [datetime] NULL,")
            SQL.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            SQL.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            SQL.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            SQL.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            ' The three opt-in flags are NOT NULL with no default.
            SQL.AppendLine("[IsOptInEReceipt] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsOptInPOSEReceiptByEmail] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsOptInPOSEReceiptByWhatsApp] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[WhatsAppID] [nvarchar](20) NULL,")

            ' The e-invoice block starts here, and every column in it is nullable.
            SQL.AppendLine("[EInvoiceRegName] [nvarchar](300) NULL,")
            SQL.AppendLine("[EInvoiceRegTIN] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber] [nvarchar](40) NULL,")
            ' Like the 'NRIC' and '17' defaults below, this fills the column only when an insert
            ' leaves it out.
            SQL.AppendLine("[EInvoiceIsMalaysian] [nvarchar](1) NULL DEFAULT 'Y',")
            SQL.AppendLine("[EInvoiceRegType] [nvarchar](20) NULL DEFAULT 'NRIC',")
            SQL.AppendLine("[EInvoiceRegNumber_NRIC] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_PASSPORT] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_BRN] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_ARMY] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegSSTNumber] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegTourismTaxRegNumber] [nvarchar](40) NULL,")
            ' EInvoiceRegEmail allows 320 characters, compared with 100 for BillingEmail.
            SQL.AppendLine("[EInvoiceRegEmail] [nvarchar](320) NULL,")
            SQL.AppendLine("[AcEInvoiceSupplierMSICID] [nvarchar](20) NULL,")
            SQL.AppendLine("[EInvoiceRegBusinessActivityDescription] [nvarchar](300) NULL,")
            ' EInvoiceRegContactNumber allows only 15 characters, so a longer number written with
            ' spaces or dashes is rejected.
            SQL.AppendLine("[EInvoiceRegContactNumber] [nvarchar](15) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine0] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine1] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine2] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressPostalZone] [nvarchar](50) NULL,")
            SQL.AppendLine("[EInvoiceAddressCityName] [nvarchar](50) NULL,")
            SQL.AppendLine("[AcEInvoiceAddressStateID] [nvarchar](20) NULL DEFAULT '17',")
            SQL.AppendLine("[AcEInvoiceAddressCountryID] [nvarchar](20) NULL, ")
            ' EInvoiceIsNotApplicable is a single character here and defaults to 'N'.
            SQL.AppendLine("[EInvoiceIsNotApplicable] [nvarchar](1) NULL DEFAULT 'N',")
            ' INCardRemarks adds up to 200 characters and is the last column.
            SQL.AppendLine("[INCardRemarks] [nvarchar](200) NULL ")

            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            ' As in every creation step, failure is silent. Loaders that write INCardRemarks must
            ' cope with a table that may lack it.
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The columns are those of _v03 plus EInvoiceIsNotApplicable.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage_v04()
        ' This rebuilds DynaModAcCardByPage in place, so all rows staged under any earlier layout
        ' are lost.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            SQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            SQL.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            SQL.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Notes] [nvarchar](max) NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            SQL.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            SQL.AppendLine("[DateOfBirth] [datetime] NULL,")
            SQL.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MemberJoinDate] [datetime] NULL,")
            SQL.AppendLine("[MemberExpireDate] [datetime] NULL,")
            SQL.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            SQL.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            SQL.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            SQL.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            SQL.AppendLine("[IsOptInEReceipt] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsOptInPOSEReceiptByEmail] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsOptInPOSEReceiptByWhatsApp] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[WhatsAppID] [nvarchar](20) NULL,")

            SQL.AppendLine("[EInvoiceRegName] [nvarchar](300) NULL,")
            SQL.AppendLine("[EInvoiceRegTIN] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceIsMalaysian] [nvarchar](1) NULL DEFAULT 'Y',")
            SQL.AppendLine("[EInvoiceRegType] [nvarchar](20) NULL DEFAULT 'NRIC',")
            SQL.AppendLine("[EInvoiceRegNumber_NRIC] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_PASSPORT] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_BRN] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_ARMY] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegSSTNumber] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegTourismTaxRegNumber] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegEmail] [nvarchar](320) NULL,")
            SQL.AppendLine("[AcEInvoiceSupplierMSICID] [nvarchar](20) NULL,")
            SQL.AppendLine("[EInvoiceRegBusinessActivityDescription] [nvarchar](300) NULL,")
            SQL.AppendLine("[EInvoiceRegContactNumber] [nvarchar](15) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine0] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine1] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine2] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressPostalZone] [nvarchar](50) NULL,")
            SQL.AppendLine("[EInvoiceAddressCityName] [nvarchar](50) NULL,")
            SQL.AppendLine("[AcEInvoiceAddressStateID] [nvarchar](20) NULL DEFAULT '17',")
            SQL.AppendLine("[AcEInvoiceAddressCountryID] [nvarchar](20) NULL, ")
            ' EInvoiceIsNotApplicable ends this variant, so a loader that also sends INCardRemarks
            ' fails against this layout.
            SQL.AppendLine("[EInvoiceIsNotApplicable] [nvarchar](1) NULL DEFAULT 'N'")

            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The columns are those of _v02 plus the e-invoice registration and address block.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage_v03()
        ' Each call starts from an empty table, so this must run before the customer pages are
        ' loaded.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            SQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            SQL.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            SQL.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Notes] [nvarchar](max) NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            SQL.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            SQL.AppendLine("[DateOfBirth] [datetime] NULL,")
            SQL.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MemberJoinDate] [datetime] NULL,")
            SQL.AppendLine("[MemberExpireDate] [datetime] NULL,")
            SQL.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            SQL.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            SQL.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            SQL.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            SQL.AppendLine("[IsOptInEReceipt] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsOptInPOSEReceiptByEmail] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsOptInPOSEReceiptByWhatsApp] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[WhatsAppID] [nvarchar](20) NULL,")

            SQL.AppendLine("[EInvoiceRegName] [nvarchar](300) NULL,")
            SQL.AppendLine("[EInvoiceRegTIN] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceIsMalaysian] [nvarchar](1) NULL DEFAULT 'Y',")
            SQL.AppendLine("[EInvoiceRegType] [nvarchar](20) NULL DEFAULT 'NRIC',")
            SQL.AppendLine("[EInvoiceRegNumber_NRIC] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_PASSPORT] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_BRN] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegNumber_ARMY] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegSSTNumber] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegTourismTaxRegNumber] [nvarchar](40) NULL,")
            SQL.AppendLine("[EInvoiceRegEmail] [nvarchar](320) NULL,")
            SQL.AppendLine("[AcEInvoiceSupplierMSICID] [nvarchar](20) NULL,")
            SQL.AppendLine("[EInvoiceRegBusinessActivityDescription] [nvarchar](300) NULL,")
            SQL.AppendLine("[EInvoiceRegContactNumber] [nvarchar](15) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine0] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine1] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressLine2] [nvarchar](150) NULL,")
            SQL.AppendLine("[EInvoiceAddressPostalZone] [nvarchar](50) NULL,")
            SQL.AppendLine("[EInvoiceAddressCityName] [nvarchar](50) NULL,")
            SQL.AppendLine("[AcEInvoiceAddressStateID] [nvarchar](20) NULL DEFAULT '17',")
            ' AcEInvoiceAddressCountryID has no default, unlike the state ID above it.
            SQL.AppendLine("[AcEInvoiceAddressCountryID] [nvarchar](20) NULL")

            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The columns are those of the unsuffixed method plus the three e-receipt opt-in flags and
    ''' WhatsAppID.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage_v02()
        ' Like the other ByPage variants, this discards both DROP and CREATE errors.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            SQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            SQL.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            SQL.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            SQL.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            SQL.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            SQL.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Notes] [nvarchar](max) NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            SQL.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            SQL.AppendLine("[DateOfBirth] [datetime] NULL,")
            SQL.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            SQL.AppendLine("[MemberJoinDate] [datetime] NULL,")
            SQL.AppendLine("[MemberExpireDate] [datetime] NULL,")
            SQL.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            SQL.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            SQL.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            SQL.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            SQL.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            SQL.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            SQL.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            ' These three flags are NOT NULL with no default, so every loaded customer row must
            ' supply them.
            SQL.AppendLine("[IsOptInEReceipt] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsOptInPOSEReceiptByEmail] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[IsOptInPOSEReceiptByWhatsApp] [nvarchar](1) NOT NULL,")
            ' WhatsAppID may be NULL even when the opt-in flags are set, because nothing here ties
            ' these columns together.
            SQL.AppendLine("[WhatsAppID] [nvarchar](20) NULL")

            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The table built here is DynaModAcCustomerIdDeleteSync, despite the method name. It holds
    ''' customer IDs only and has no key, so the same ID can appear more than once.
    ''' </summary>
    Public Sub DropAndCreateTableAcCustomerIdOnly()
        ' Each call empties the table, so IDs collected for an earlier run do not carry over.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCustomerIdDeleteSync]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcCustomerIdDeleteSync]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCustomerIdDeleteSync](")
            ' This single NOT NULL column of 20 characters matches AcCustomerID in the card
            ' tables.
            SQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' ImageDisplay is NOT NULL, so a barcode cannot be staged without image bytes.
    ''' </summary>
    Public Sub DropAndCreateTableAcStockPOSImage()
        ' This rebuilds iCenterAcStockPOSImage on every call, dropping all staged images.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcStockPOSImage]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcStockPOSImage]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcStockPOSImage](")
            ' StockBarcode is NOT NULL with no key, so two images for the same barcode can be
            ' staged.
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            ' varbinary(max) holds up to about 2 GB per image.
            SQL.AppendLine("[ImageDisplay] [varbinary](max) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This rebuilds iCenterAcVoucherD and empties it on every call. Errors from both steps are
    ''' discarded.
    ''' </summary>
    Public Sub DropAndCreateTableAcVoucherD()
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcVoucherD]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcVoucherD]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcVoucherD](")
            SQL.AppendLine("[AcVoucherDID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcVoucherMID] [nvarchar](40) NOT NULL,")
            ' VoucherNo allows 50 characters, and each row also carries its master ID in
            ' AcVoucherMID.
            SQL.AppendLine("[VoucherNo] [nvarchar](50) NOT NULL,")
            ' VoucherUsedCount is an int, NOT NULL with no default, so loaders must always send a
            ' count.
            SQL.AppendLine("[VoucherUsedCount] [int] NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The Adh table below has the same columns except for its own ID and batch ID names. Loaders
    ''' for the two can share their price and discount mapping.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPlanSchStock()
        ' This rebuilds iCenterAcPromotionPlanSchStock on every call and discards any error.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPlanSchStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionPlanSchStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPlanSchStock](")
            SQL.AppendLine("[AcPromotionPlanSchStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionPlanID] [nvarchar](40) NOT NULL,")
            ' Each row points to its plan and its batch through these two 40-character IDs.
            SQL.AppendLine("[AcPromotionPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            ' POSPrice and POSPromoPrice both keep two decimals.
            SQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            ' DiscountType is one character, and DiscountRoundingMethod is a text value of up to
            ' 20 characters.
            SQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            ' The member discount columns are NOT NULL with no default, so rows must carry them
            ' even when no member pricing applies.
            SQL.AppendLine("[DiscountTypeForMember] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[DiscountValueForMember] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountAmountForMember] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountRoundingMethodForMember] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[PosPromoMemberPrice] [numeric](18, 2) NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This rebuilds iCenterAcPromotionPlanAdhStock with the same column types as the Sch table.
    ''' Only the names of the ID and batch ID columns differ.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPlanAdhStock()
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPlanAdhStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionPlanAdhStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPlanAdhStock](")
            SQL.AppendLine("[AcPromotionPlanAdhStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionPlanID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionPlanAdhPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            ' As in the Sch table, the member discount columns are NOT NULL with no default.
            SQL.AppendLine("[DiscountTypeForMember] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[DiscountValueForMember] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountAmountForMember] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountRoundingMethodForMember] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[PosPromoMemberPrice] [numeric](18, 2) NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' These tables hold four discount levels in place of the single DiscountValue used in the
    ''' other plan tables.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMemberGroupPlanSchStock()
        ' This rebuilds iCenterAcPromotionMemberGroupPlanSchStock on every call and discards any
        ' error.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMemberGroupPlanSchStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionMemberGroupPlanSchStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMemberGroupPlanSchStock](")
            SQL.AppendLine("[AcPromotionMemberGroupPlanSchStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionMemberGroupPlanID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionMemberGroupPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            ' Each of the four level columns is NOT NULL with no default, so a row must carry all
            ' four even when some levels are unused.
            SQL.AppendLine("[DiscountValueLevel1] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountValueLevel2] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountValueLevel3] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountValueLevel4] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            ' These four limit columns are NOT NULL but have defaults, so loaders may leave them
            ' out and get 0 or 'N'.
            SQL.AppendLine("[LimitedQtyByLocation] [int] NOT NULL DEFAULT 0,")
            SQL.AppendLine("[LimitedQtyByMember] [int] NOT NULL DEFAULT 0,")
            SQL.AppendLine("[ResetQtyByLocation] [nvarchar](1) NOT NULL DEFAULT 'N',")
            SQL.AppendLine("[ResetQtyByMember] [nvarchar](1) NOT NULL DEFAULT 'N'")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This rebuilds iCenterAcPromotionMemberGroupPlanAdhStock. It matches the Sch table apart from
    ''' the ID and batch ID column names, with the same four level columns and the same defaulted
    ''' limit columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMemberGroupPlanAdhStock()
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMemberGroupPlanAdhStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionMemberGroupPlanAdhStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMemberGroupPlanAdhStock](")
            SQL.AppendLine("[AcPromotionMemberGroupPlanAdhStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionMemberGroupPlanID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionMemberGroupPlanAdhPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[DiscountValueLevel1] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountValueLevel2] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountValueLevel3] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountValueLevel4] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL,")
            ' The limits default to 0 and 'N', as in the Sch table.
            SQL.AppendLine("[LimitedQtyByLocation] [int] NOT NULL DEFAULT 0,")
            SQL.AppendLine("[LimitedQtyByMember] [int] NOT NULL DEFAULT 0,")
            SQL.AppendLine("[ResetQtyByLocation] [nvarchar](1) NOT NULL DEFAULT 'N',")
            SQL.AppendLine("[ResetQtyByMember] [nvarchar](1) NOT NULL DEFAULT 'N'")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Mix-match and range-discount staging hold only the plan, batch, company and barcode keys,
    ''' with no price columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMixMatchPlanSchStock()
        ' This rebuilds iCenterAcPromotionMixMatchPlanSchStock on every call.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMixMatchPlanSchStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionMixMatchPlanSchStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMixMatchPlanSchStock](")
            SQL.AppendLine("[AcPromotionMixMatchPlanSchStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionMixMatchPlanID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionMixMatchPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")

            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            SQL.AppendLine("[Stamp] [int] NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This rebuilds iCenterAcPromotionRangeDiscPlanSchStock. Its columns match the mix-match table
    ''' apart from the plan-specific ID names.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionRangeDiscPlanSchStock()
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionRangeDiscPlanSchStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionRangeDiscPlanSchStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionRangeDiscPlanSchStock](")
            SQL.AppendLine("[AcPromotionRangeDiscPlanSchStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionRangeDiscPlanID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionRangeDiscPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Each row links a bought barcode and quantity to a free barcode and quantity, and all four
    ''' values are required.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionBuyAndFreePlanSchStock()
        ' This rebuilds iCenterAcPromotionBuyAndFreePlanSchStock on every call.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionBuyAndFreePlanSchStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionBuyAndFreePlanSchStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionBuyAndFreePlanSchStock](")
            SQL.AppendLine("[AcPromotionBuyAndFreePlanSchStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionBuyAndFreePlanID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionBuyAndFreePlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            ' QuantityBuy and QuantityFree are ints, so only whole quantities can be staged.
            SQL.AppendLine("[QuantityBuy] [int] NOT NULL,")
            SQL.AppendLine("[QuantityFree] [int] NOT NULL,")
            ' StockBarcodeFree is a separate 40-character barcode, and it is NOT NULL even when it
            ' equals StockBarcode.
            SQL.AppendLine("[StockBarcodeFree] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This rebuilds iCenterAcPromotionAddOnPlanSchStock. Each row pairs a barcode with an add-on
    ''' barcode and has the same single-level price and discount columns as the plain plan table,
    ''' without member columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionAddOnPlanSchStock()
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionAddOnPlanSchStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionAddOnPlanSchStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionAddOnPlanSchStock](")
            SQL.AppendLine("[AcPromotionAddOnPlanSchStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionAddOnPlanID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionAddOnPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            ' StockBarcodeAddOn is NOT NULL, so every row needs both barcodes.
            SQL.AppendLine("[StockBarcodeAddOn] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This rebuilds iCenterAcPromotionPwpPlanSchStock. It has the plain plan table's single-level
    ''' price and discount columns plus PwpValidAmount.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPwpPlanSchStock()
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPwpPlanSchStock]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionPwpPlanSchStock]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0

        Try
            SQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPwpPlanSchStock](")
            SQL.AppendLine("[AcPromotionPwpPlanSchStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionPwpPlanID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcPromotionPwpPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            SQL.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            ' PwpValidAmount keeps two decimals and is NOT NULL with no default.
            SQL.AppendLine("[PwpValidAmount] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            SQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[CreateDate] [datetime] NULL,")
            SQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            SQL.AppendLine("[EditDate] [datetime] NULL,")
            SQL.AppendLine("[Stamp] [int] NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Prices here keep four decimals. AcStockPriceBookD, as created in CreatePriceBook, keeps two.
    ''' A value moved from this table into that one is rounded, so 12.3456 becomes 12.35.
    ''' </summary>
    Public Sub DropAndCreateTableDynaModAcStockPriceBookD()
        ' This rebuilds DynaModAcStockPriceBookD on every call and leaves the permanent
        ' AcStockPriceBookD untouched.
        Dim SQL As New StringBuilder
        Try
            SQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStockPriceBookD]') AND type in (N'U'))")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("DROP Table [dbo].[DynaModAcStockPriceBookD]")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try

        SQL.Length = 0
        Try
            SQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStockPriceBookD](")
            SQL.AppendLine("[AcStockPriceBookDID] [nvarchar](40) NOT NULL,")
            ' AcStockPriceBookMID is 20 characters, the same length as the key of
            ' AcStockPriceBookM.
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            SQL.AppendLine("[PriceBookPrice] [numeric](18, 4) NOT NULL,")
            ' PriceBookIsTaxInclusive is a single character and NOT NULL.
            SQL.AppendLine("[PriceBookIsTaxInclusive] [nvarchar](1) NOT NULL")
            SQL.AppendLine(") ON [PRIMARY]")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub
#End Region

#Region "Version 5.03.008 Torrador IMS"
    ''' <summary>
    ''' Unlike the DropAndCreate methods, this creates only what is missing and never drops
    ''' anything. Existing price-book rows survive, and the method can be run again without changing
    ''' a table that already exists.
    ''' </summary>
    Public Sub CreatePriceBook()
        Dim SQL As New StringBuilder
        Try
            ' OBJECTPROPERTY with IsUserTable = 1 does the same job as the type 'U' test in the
            ' DropAndCreate methods. An object of another kind with this name does not count as
            ' the table.
            SQL.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcStockPriceBookM]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("CREATE TABLE [dbo].[AcStockPriceBookM](")
            ' The price book master key is AcStockPriceBookMID, 20 characters long.
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) Not NULL,")
            SQL.AppendLine("[AcStockPriceBookMDesc] [nvarchar](100) Not NULL,")
            SQL.AppendLine("[IsApplyToAllCustomer] [nvarchar](1) Not NULL,")
            SQL.AppendLine("[IsActive] [nvarchar](1) Not NULL,")
            SQL.AppendLine("[IsPriceExclusive] [nvarchar](1) Not NULL")
            SQL.AppendLine("Constraint [PK_AcStockPriceBookM] PRIMARY KEY CLUSTERED ")
            SQL.AppendLine("(")
            SQL.AppendLine("[AcStockPriceBookMID] Asc")
            SQL.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            SQL.AppendLine(") ON [PRIMARY]")
            SQL.AppendLine("End")
            SQL.AppendLine("")
            ' Each table has its own IF block, so a database that already has AcStockPriceBookM
            ' still gets AcStockPriceBookD if that table is missing.
            SQL.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcStockPriceBookD]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("CREATE TABLE [dbo].[AcStockPriceBookD](")
            ' AcStockPriceBookDID is the clustered primary key of the detail table, so a second
            ' row with the same ID is rejected.
            SQL.AppendLine("[AcStockPriceBookDID] [nvarchar](40) Not NULL,")
            SQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) Not NULL,")
            SQL.AppendLine("[AcCompanyID] [nvarchar](20) Not NULL,")
            SQL.AppendLine("[AcStockID] [nvarchar](40) Not NULL,")
            SQL.AppendLine("[AcStockUOMID] [nvarchar](20) Not NULL,")
            SQL.AppendLine("[PriceBookPrice] [numeric](18, 2) Not NULL,")
            SQL.AppendLine("[PriceBookIsTaxInclusive] [nvarchar](1) Not NULL,")
            SQL.AppendLine("Constraint [PK_AcStockPriceBookD] PRIMARY KEY CLUSTERED ")
            SQL.AppendLine("(")
            SQL.AppendLine("[AcStockPriceBookDID] Asc")
            SQL.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            SQL.AppendLine(") ON [PRIMARY]")
            SQL.AppendLine("End")
            SQL.AppendLine("")
            ' The new AcCard column has no default, so every existing customer row gets NULL in
            ' AcStockPriceBookMID. The ALTER runs only when dbo.mxTOFExist returns 0, so running
            ' this again leaves the column alone.
            SQL.AppendLine("If (dbo.mxTOFExist('AcCard','AcStockPriceBookMID',1) = 0) BEGIN")
            SQL.AppendLine("Alter Table AcCard")
            SQL.AppendLine("Add AcStockPriceBookMID NVARCHAR(20) NULL")
            SQL.AppendLine("End")
            ' All three blocks go to the server as one command text, and the empty Catch hides any
            ' error from any of them.
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

#End Region

#Region "Version 5.03.013 Torrador IMS"
    ''' <summary>
    ''' The unique index allows one row per AcClientSocketID and AcClientSocketSyncID pair, and a
    ''' second insert for the same pair fails. The defaults, the description and the indexes sit
    ''' inside the same IF block as the CREATE. A table that already exists without them does not
    ''' get them added.
    ''' </summary>
    Public Sub CreateAcClientSocketSyncAs()
        Dim SQL As New StringBuilder
        Try
            ' AcClientSocketSyncAs and AcClientSocketLog are tested separately, so either one can
            ' be created when the other already exists.
            SQL.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketSyncAs]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("CREATE TABLE [dbo].[AcClientSocketSyncAs](")
            ' AcClientSocketSyncAsID is the clustered primary key and is 40 characters long.
            SQL.AppendLine("[AcClientSocketSyncAsID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcClientSocketID] [nvarchar](40) NOT NULL,")
            SQL.AppendLine("[AcClientSocketSyncID] [nvarchar](20) NOT NULL,")
            ' SyncAutoRunInMinute is an int, and the default added below fills it when an insert
            ' leaves it out.
            SQL.AppendLine("[SyncAutoRunInMinute] [int] NOT NULL,")
            SQL.AppendLine("[SyncAutoRunEnabled] [nvarchar](1) NOT NULL,")
            ' The sync date, the times and the status fields are nullable, so a row can exist
            ' before any sync has run.
            SQL.AppendLine("[SyncDate] [datetime] NULL,")
            SQL.AppendLine("[SyncStartTime] [datetime] NULL,")
            SQL.AppendLine("[SyncEndTime] [datetime] NULL,")
            ' SyncStatus holds at most 10 characters.
            SQL.AppendLine("[SyncStatus] [nvarchar](10) NULL,")
            SQL.AppendLine("[SyncTriggerMethod] [nvarchar](20) NULL,")
            SQL.AppendLine("[SyncLog] [nvarchar](max) NULL,")
            SQL.AppendLine("CONSTRAINT [PK_AcClientSocketSyncAs] PRIMARY KEY CLUSTERED ")
            SQL.AppendLine("(")
            SQL.AppendLine("[AcClientSocketSyncAsID] ASC")
            SQL.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            SQL.AppendLine(") ON [PRIMARY]")
            ' 60 is applied only when an insert leaves SyncAutoRunInMinute out. An explicit value,
            ' including 0, is stored as given.
            SQL.AppendLine("ALTER TABLE [dbo].[AcClientSocketSyncAs] ADD  CONSTRAINT [DF_AcClientSocketSyncAs_SyncAutoRunInMinute]  DEFAULT ((60)) FOR [SyncAutoRunInMinute]")
            ' Both defaults carry explicit names, so they can be altered or dropped by name. N'Y'
            ' is used when an insert leaves SyncAutoRunEnabled out.
            SQL.AppendLine("ALTER TABLE [dbo].[AcClientSocketSyncAs] ADD  CONSTRAINT [DF_AcClientSocketSyncAs_SyncAutoRunEnabled]  DEFAULT (N'Y') FOR [SyncAutoRunEnabled]")
            ' The listed values are stored only as a column description. Nothing here stops other
            ' SyncTriggerMethod values from being written.
            SQL.AppendLine("EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'AUTO; MANUAL; MANUAL DOWNLOAD ALL; MANUAL UPDATE' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'AcClientSocketSyncAs', @level2type=N'COLUMN',@level2name=N'SyncTriggerMethod'")
            ' The unique index is nonclustered, so the clustered index stays on
            ' AcClientSocketSyncAsID.
            SQL.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_AcClientSocketSyncAs] ON [dbo].[AcClientSocketSyncAs]")
            SQL.AppendLine("(")
            SQL.AppendLine("[AcClientSocketID] ASC,")
            SQL.AppendLine("[AcClientSocketSyncID] ASC")
            SQL.AppendLine(") WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")

            ' END closes the whole SyncAs block, so the defaults, the description and the index
            ' are created only together with the table.
            SQL.AppendLine("END")
            SQL.AppendLine("")
            SQL.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketLog]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            SQL.AppendLine("BEGIN")
            SQL.AppendLine("CREATE TABLE [dbo].[AcClientSocketLog](")
            ' The ID is an identity column, so inserts must leave AcClientSocketLogID out unless
            ' IDENTITY_INSERT is switched on.
            SQL.AppendLine("[AcClientSocketLogID] [bigint] IDENTITY(1,1) NOT NULL,")
            SQL.AppendLine("[LogDate] [datetime] NULL,")
            SQL.AppendLine("[LogDateTime] [datetime] NULL,")
            SQL.AppendLine("[LogTitle] [nvarchar](100) NULL,")
            SQL.AppendLine("[LogTaskID] [nvarchar](40) NULL,")
            SQL.AppendLine("[LogBatchID] [nvarchar](40) NULL,")
            SQL.AppendLine("[LogBatchComplete] [nvarchar](1) NULL,")
            SQL.AppendLine("[LogBatchCompleteDate] [datetime] NULL,")
            ' LogMessage is nvarchar(max), so long messages are stored whole.
            SQL.AppendLine("[LogMessage] [nvarchar](max) NULL,")
            SQL.AppendLine("CONSTRAINT [PK_AcClientSocketLog] PRIMARY KEY CLUSTERED  ")
            SQL.AppendLine("(")
            SQL.AppendLine("[AcClientSocketLogID] ASC")
            SQL.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            SQL.AppendLine(") ON [PRIMARY]")
            ' Three nonclustered indexes support lookups by LogDate, LogTaskID and LogBatchID, and
            ' every insert also updates all three.
            SQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog] ON [dbo].[AcClientSocketLog]")
            SQL.AppendLine("(")
            SQL.AppendLine("[LogDate] ASC")
            SQL.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            SQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog_1] ON [dbo].[AcClientSocketLog]")
            SQL.AppendLine("(")
            SQL.AppendLine("[LogTaskID] ASC")
            SQL.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            SQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog_2] ON [dbo].[AcClientSocketLog]")
            SQL.AppendLine("(")
            SQL.AppendLine("[LogBatchID] ASC")
            SQL.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            SQL.AppendLine("END")
            SQL.AppendLine("")
            ' Both table blocks are sent together as one command text, and the Catch below hides
            ' any failure.
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Adding a nullable column with a DEFAULT does not fill existing rows, because WITH VALUES is
    ''' not used. Rows already in AcCSMSurveyResult get NULL in IsSync, not 'N'. Only rows inserted
    ''' later without an IsSync value get 'N'. Code that tests IsSync = 'N' therefore skips the
    ''' older rows.
    ''' </summary>
    Public Sub AlterTableAcCSMSurveyResult()
        Dim SQL As New StringBuilder
        Try
            ' The third argument here is 1, while IsPOSTableExists passes 0 to the same function.
            SQL.AppendLine("IF (dbo.mxTOFExist('AcCSMSurveyResult','IsSync',1) = 0) BEGIN")
            SQL.AppendLine("Alter Table AcCSMSurveyResult")
            ' This DEFAULT constraint is unnamed, so SQL Server generates a name for it. Dropping
            ' IsSync later requires looking up that generated name and dropping the constraint
            ' first.
            SQL.AppendLine("Add IsSync nvarchar(1) NULL DEFAULT 'N'")
            SQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(SQL.ToString)
            ' Like the other schema methods, this discards every error, so the caller cannot tell
            ' whether IsSync now exists.
            cmd.ExecuteNonQueryCommand()
        Catch
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' This runs only the two create-if-missing scripts, so it can be called on every start without
    ''' losing data. AlterTableAcCSMSurveyResult and the DropAndCreate methods are not part of it.
    ''' </summary>
    Public Sub NewDBStructure()
        ' CreatePriceBook runs first and CreateAcClientSocketSyncAs second. Each swallows its own
        ' errors, so the second runs even when the first fails.
        CreatePriceBook()
        CreateAcClientSocketSyncAs()
    End Sub

    ''' <summary>
    ''' Single quotes are doubled so that a name containing one stays inside the SQL literal; Ac'Tmp
    ''' is sent as 'Ac''Tmp'. Nothing is treated as "". The check is true only when the returned
    ''' value converts to 1.
    ''' </summary>
    Public Function IsPOSTableExists(ByVal paramTableName As String) As Boolean
        Dim strSafeTableName As String = If(paramTableName, "").Replace("'", "''")
        ' The name goes into the SQL text as a quoted literal, not as a parameter. The column
        ' argument is an empty literal and the third argument is 0.
        Dim strSQL As String = String.Format("SELECT dbo.mxTOFExist('{0}','',0) As IsTableExists", strSafeTableName)
        Dim cmd As New SmartSQLClientCommand(strSQL)
        Dim dt As System.Data.DataTable = cmd.ExecuteDataTable
        ' An empty result gives False.
        If dt.Rows.Count > 0 Then
            ' Convert.ToInt16 turns 1 into True, and 0 or 2 into False. A DBNull result throws
            ' InvalidCastException instead of giving False.
            Return Convert.ToInt16(dt.Rows(0)(0)) = 1
        Else
            Return False
        End If
    End Function

End Class
