Imports System.Data.SqlClient
Imports SmartAccLibrary
Imports System.Text

''' <summary>
''' Data access for the store's POS SQL Server. It keeps one process-wide instance with a shared
''' connection, and most query helpers open a fresh connection for each call. It also reads
''' terminal, location and version settings, records backup status, and holds the DDL that rebuilds
''' staging tables. The ExecuteNonQuery helpers report failure by returning a SmartAccErrMsgList.
''' The DDL methods swallow exceptions. ExecuteDataTable, ExecuteDataTableAsync, ExecuteAsync,
''' GetDataSetAsync and the lookups that index Rows(0) let exceptions reach the caller.
''' </summary>
Public Class SmartSQLClient
    ''' <summary>
    ''' Holds the instance returned by Instance. It is written only inside SyncLock FInstanceLock,
    ''' by Instance on first use and by ReInitInstance. Instance also reads it once without the lock
    ''' on its fast path.
    ''' </summary>
    Private Shared FInstance As SmartSQLClient
    ''' <summary>
    ''' Per-instance lock that guards only the shared connection. Each instance has its own lock, so
    ''' an instance replaced by ReInitInstance and its successor never wait on each other while
    ''' opening connections.
    ''' </summary>
    Private ReadOnly FConnectionLock As New Object

    ''' <summary>
    ''' Backing store for SmartSQLClientConnectionString. On the parameterless path it starts as
    ''' Nothing and the getter fills it later. The string constructor sets it directly after its
    ''' Replace.
    ''' </summary>
    Private FSmartSQLClientConnectionString As String
    ''' <summary>
    ''' The shared connection handed out through SmartSQLClientConnection. Nothing in this class
    ''' disposes it, and it is closed only when found Broken, so once opened it stays open for the
    ''' life of the instance.
    ''' </summary>
    Private FSmartSQLClientConnection As SqlConnection
    Private FSmartSQLClientCommand As SqlCommand
    Private FSmartSQLClientTransaction As SqlTransaction = Nothing
    Private FSmartSQLClientDataAdapter As SqlDataAdapter

    ''' <summary>
    ''' Shared by all instances, so Instance and both ReInitInstance overloads serialise their
    ''' writes to FInstance on the same object.
    ''' </summary>
    Private Shared ReadOnly FInstanceLock As New Object

    ''' <summary>
    ''' Falls back to the embedded POS database string whenever the stored value is Nothing or
    ''' empty.
    ''' </summary>
    Public Property SmartSQLClientConnectionString As String
        Get
            ' The fallback is copied into the field on first read. Later changes to
            ' SmartClientEmbeddedDB's string are not picked up until this is set back to an empty
            ' value or the instance is rebuilt.
            If String.IsNullOrEmpty(FSmartSQLClientConnectionString) Then
                ' If the embedded string is also Nothing or empty, the field stays empty. The next
                ' read then calls SmartClientEmbeddedDB.Instance again, so the lookup repeats
                ' until a non-empty value appears.
                FSmartSQLClientConnectionString = SmartClientEmbeddedDB.Instance.POSDatabaseConnectionString
            End If
            ' Every per-call helper reads this property when it builds its connection, so the
            ' value returned here decides which server and database each of them talks to.
            Return FSmartSQLClientConnectionString
        End Get
        Set(value As String)
            ' Every connection built after this assignment uses the new value, including per-call
            ' ones. The shared connection already in FSmartSQLClientConnection keeps the string it
            ' was created with.
            FSmartSQLClientConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' This is the shared, long-lived connection. The per-call helpers below do not use it. They
    ''' each open their own connection from SmartSQLClientConnectionString.
    ''' </summary>
    Public Property SmartSQLClientConnection As SqlConnection
        Get
            ' Reading this property can open a network connection, so a read may block up to the
            ' connect timeout in the connection string.
            EnsureSharedConnectionUsable()
            ' The field is returned even when EnsureSharedConnectionUsable failed silently. A
            ' caller should check for Nothing and for State = Open before issuing commands on it.
            Return FSmartSQLClientConnection
        End Get
        Set(ByVal value As SqlConnection)
            ' Replacing the connection does not close the previous one. Assigning Nothing makes
            ' the next read build a new connection from SmartSQLClientConnectionString.
            FSmartSQLClientConnection = value
        End Set
    End Property

    ''' <summary>
    ''' Creates, repairs and opens the shared connection under FConnectionLock. Every exception is
    ''' swallowed, so callers of SmartSQLClientConnection can get a connection that is still closed,
    ''' or Nothing if the SqlConnection constructor threw on a malformed connection string.
    ''' </summary>
    Private Sub EnsureSharedConnectionUsable()
        ' The SyncLock sits inside the Try. When the constructor or Open throws, the lock is
        ' released as the exception leaves the SyncLock block, and the empty Catch then absorbs
        ' it.
        Try
            ' The lock covers only the check-and-open sequence. Commands run on the returned
            ' connection are not serialised, and a single SqlConnection is not meant to run
            ' commands from several threads at once.
            SyncLock FConnectionLock
                ' Checked inside the lock, so two threads arriving together cannot each build a
                ' SqlConnection and lose one of them.
                If FSmartSQLClientConnection Is Nothing Then
                    ' Reads the property rather than the field, so an empty stored string is
                    ' replaced by the embedded POS string before the connection is built.
                    FSmartSQLClientConnection = New SqlConnection(Me.SmartSQLClientConnectionString)
                End If

                ' A Broken connection cannot be reopened directly, because Open requires the
                ' Closed state. It is closed first so the next check reopens it.
                If FSmartSQLClientConnection.State = ConnectionState.Broken Then
                    ' After Close the State is Closed, so the next If reopens it in this same call
                    ' instead of returning a Broken connection.
                    FSmartSQLClientConnection.Close()
                End If

                ' Only Closed triggers Open. A connection that is Connecting, Executing or
                ' Fetching is returned as it is.
                If FSmartSQLClientConnection.State = ConnectionState.Closed Then
                    ' If Open fails, for example after the connect timeout, the connection stays
                    ' Closed and the error is swallowed. The next read of SmartSQLClientConnection
                    ' makes a new attempt.
                    FSmartSQLClientConnection.Open()
                End If
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Used only by Instance. It leaves every field at its default, so no string is chosen and
    ''' nothing connects until a member first reads SmartSQLClientConnectionString or
    ''' SmartSQLClientConnection.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stores the given string, creates the shared connection and tests it straight away. The
    ''' constructor does not throw when the server is unreachable, because TestConnection catches
    ''' and the result is ignored.
    ''' </summary>
    Private Sub New(ByVal strConnectionString As String)
        ' The match is an exact, case-sensitive substring, spaces included, so "Asynchronous
        ' Processing=True" without spaces passes through unchanged. A Nothing argument throws
        ' NullReferenceException here, before ReInitInstance touches FInstance.
        Me.FSmartSQLClientConnectionString = strConnectionString.Replace("Asynchronous Processing = True", "MultipleActiveResultSets = True")
        ' Goes through the property, so an argument that ended up empty falls back to the embedded
        ' string. A malformed string makes the SqlConnection constructor throw, and ReInitInstance
        ' then exits without replacing the current instance.
        Me.FSmartSQLClientConnection = New SqlConnection(Me.SmartSQLClientConnectionString)
        ' Opens a throwaway connection and, if that works, this shared one too. A reachable server
        ' therefore leaves the new instance connected before ReInitInstance publishes it.
        Me.TestConnection()
    End Sub

    ''' <summary>
    ''' Returns the process-wide instance and creates it on first use. Double-checked locking keeps
    ''' the lock off the common path once the instance exists.
    ''' </summary>
    Public Shared Function Instance() As SmartSQLClient
        ' Unlocked fast path. Once FInstance is set, every later call returns without touching
        ' FInstanceLock.
        If FInstance Is Nothing Then
            ' Only threads that saw Nothing contend for this lock, which happens during the first
            ' calls.
            SyncLock FInstanceLock
                ' Re-checked inside the lock so that two threads passing the outer check do not
                ' both construct an instance.
                If FInstance Is Nothing Then
                    ' The parameterless constructor does not connect. The shared connection is
                    ' created on the first read of SmartSQLClientConnection.
                    FInstance = New SmartSQLClient
                End If
            End SyncLock
        End If

        ' The instance returned here can be replaced by ReInitInstance a moment later. Callers
        ' that cache the result keep using the older instance.
        Return FInstance
    End Function

    ''' <summary>
    ''' Replaces the process-wide instance with one bound to strConnectionString. Code that already
    ''' holds the previous instance keeps using it and its connection.
    ''' </summary>
    Public Shared Sub ReInitInstance(ByVal strConnectionString As String)
        ' Built outside the lock, so the connection test in the constructor does not block threads
        ' calling Instance.
        Dim objInstance As New SmartSQLClient(strConnectionString)
        ' The lock orders this write against the creation branch in Instance. If a first call to
        ' Instance races with this, either it sees this instance in its re-check or its own new
        ' instance is overwritten here. Either way ReInitInstance's instance is the one left in
        ' FInstance.
        SyncLock FInstanceLock
            ' The previous instance is neither closed nor disposed, so its shared connection stays
            ' open for as long as something references it.
            FInstance = objInstance
        End SyncLock
    End Sub

    ''' <summary>
    ''' Rebuilds from the embedded POS database string. Any string set on the old instance through
    ''' SmartSQLClientConnectionString is dropped.
    ''' </summary>
    Public Shared Sub ReInitInstance()
        ' The embedded string is read at the moment of the call, so a change made on
        ' SmartClientEmbeddedDB since startup is picked up. It still passes through the
        ' constructor's Replace.
        ReInitInstance(SmartClientEmbeddedDB.Instance.POSDatabaseConnectionString)
    End Sub

    ''' <summary>
    ''' True only when a throwaway connection opens. It does not report the state of the shared
    ''' connection.
    ''' </summary>
    Public Function TestConnection() As Boolean
        ' Starts False, so any path that fails before the assignment below reports failure.
        Dim blnReturnValue As Boolean = False
        ' The Try also covers the SqlConnection constructor, so a malformed connection string
        ' gives False instead of an exception.
        Try
            ' A separate connection is used, so a failed attempt leaves the shared connection
            ' unchanged.
            Using thmConn As New SqlConnection(Me.SmartSQLClientConnectionString)
                ' Open waits up to the connect timeout from the connection string before throwing.
                ' The Using then closes the connection straight away, which returns it to the pool
                ' when pooling is on.
                thmConn.Open()
            End Using
            blnReturnValue = True
            ' Runs only after the test connection succeeded. Its own failures are swallowed and do
            ' not change the result.
            Me.EnsureSharedConnectionUsable()
        Catch ex As Exception
            ' Reached for every failure to build or open the test connection. The exception is
            ' discarded, so the caller learns only that the test failed.
            blnReturnValue = False
        End Try
        ' Reflects only the throwaway open. The state the shared connection reached in
        ' EnsureSharedConnectionUsable plays no part.
        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Unlike TestConnection, this always uses SmartClientEmbeddedDB's string, not this instance's.
    ''' After ReInitInstance with a different string the two checks can disagree.
    ''' </summary>
    Public Function CheckConnectionIsOpen() As Boolean
        ' Starts False, so a failure anywhere in the Try leaves the result as not connected.
        Dim blnReturnValue As Boolean = False
        Try
            ' SmartClientEmbeddedDB is read on each call, so this check follows the embedded POS
            ' database even after the instance was rebuilt with another string.
            Using thmConn As New SqlConnection(SmartClientEmbeddedDB.Instance.POSDatabaseConnectionString)
                ' A successful open shows that the server accepted the login. No query is run.
                thmConn.Open()
                thmConn.Close()
            End Using
            ' Set only after both the open and the close returned.
            blnReturnValue = True
        Catch ex As Exception
            ' Any exception, including a timeout while opening, becomes False and is not logged.
            blnReturnValue = False
        End Try
        ' The result says nothing about this instance's shared connection.
        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Writes the whole DataTable through the caller's SqlBulkCopy, retrying connection-type
    ''' failures. The caller keeps ownership of paramBulkCopy and its connection.
    ''' </summary>
    Public Sub BulkCopyWriteToServer(ByVal paramBulkCopy As SqlBulkCopy, ByVal paramDtData As DataTable)
        ' Three attempts in total. After attempt 1 the wait is 2000 ms and after attempt 2 it is
        ' 4000 ms, so at most 6 s of sleeping plus three write times.
        Const intMaxRetries As Integer = 3
        ' intAttempt runs 1, 2, 3. It drives both the retry filter and the growing wait below.
        For intAttempt As Integer = 1 To intMaxRetries
            ' The When filter on the Catch is evaluated before the stack unwinds. On attempt 3, or
            ' for an error that IsRetryableConnectionError rejects, the filter is False. The
            ' exception then leaves this method with its original type and stack trace.
            Try
                ' Each retry resends every row of paramDtData from the start.
                paramBulkCopy.WriteToServer(paramDtData)
                ' Leaves the loop after the first successful write, so no later attempt resends
                ' the data.
                Exit For
            Catch ex As Exception When intAttempt < intMaxRetries AndAlso IsRetryableConnectionError(ex)
                ' Each retried failure is logged with its attempt number, so two retries give
                ' "attempt 1/3" and "attempt 2/3". The failure of attempt 3 is not logged here,
                ' because the filter lets it escape.
                SmartFileLogger.Instance.WriteToLog(
                    String.Format("BulkCopy to {0} attempt {1}/{2} failed: {3}. Retrying...",
                    paramBulkCopy.DestinationTableName, intAttempt, intMaxRetries, ex.Message),
                    "BulkCopyWriteToServer", "", "")
                ' Thread.Sleep blocks the calling thread for the whole wait.
                System.Threading.Thread.Sleep(2000 * intAttempt)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Decides which failures BulkCopyWriteToServer retries. Adding a number here widens the set of
    ''' retried errors.
    ''' </summary>
    Private Function IsRetryableConnectionError(ByVal ex As Exception) As Boolean
        ' Every InvalidOperationException counts as retryable, whatever its cause.
        If TypeOf ex Is InvalidOperationException Then Return True
        ' TryCast returns Nothing instead of throwing for any other exception type.
        Dim sqlEx As SqlException = TryCast(ex, SqlException)
        ' SqlException.Number reports the first error in the exception's Errors collection, so
        ' only that error decides whether a retry happens.
        If sqlEx IsNot Nothing Then
            ' Only SqlException.Number is checked. Other exception types, including wrapped ones,
            ' are not retried.
            Select Case sqlEx.Number
                ' Matching is on the exact integer. A SqlException whose Number is not listed
                ' falls through to the final Return False, and BulkCopyWriteToServer rethrows it
                ' on the attempt where it occurred.
                Case -2, -1, 2, 20, 53, 64, 121, 232, 233, 997, 1205, 4060, 10053, 10054, 10060
                    ' One listed number is enough to retry. The error message is not inspected.
                    Return True
            End Select
        End If
        ' Reached for unlisted SQL error numbers and for any non-SQL exception other than
        ' InvalidOperationException.
        Return False
    End Function

    ''' <summary>
    ''' Runs one text batch on its own connection. An empty returned list means success. A failure
    ''' is returned as one entry holding the full exception text with its stack trace; it is not
    ''' thrown.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal SQL As String) As SmartAccErrMsgList
        ' A new list per call, so errors from earlier calls never appear in this result.
        Dim objReturnValue As New SmartAccErrMsgList
        Try
            ' Each call builds its own connection from SmartSQLClientConnectionString and does not
            ' touch the shared one. With pooling the physical connection can still be reused
            ' between calls.
            Using cmnConnection = New SqlClient.SqlConnection(Me.SmartSQLClientConnectionString)
                Using cmdLocal As New SqlClient.SqlCommand
                    ' Text sends SQL as one batch, so several statements can run together. A GO
                    ' separator is not understood, because GO belongs to client tools and is not
                    ' T-SQL.
                    cmdLocal.CommandType = CommandType.Text
                    ' No parameters are attached, so any values must already be written into the
                    ' SQL text by the caller.
                    cmdLocal.CommandText = SQL
                    cmdLocal.Connection = cmnConnection
                    ' 900 seconds, which is 15 minutes per statement before the client gives up.
                    cmdLocal.CommandTimeout = 900
                    ' Opened only after the command is fully set up. A failure to connect is
                    ' caught below in the same way as a failure of the statement.
                    cmnConnection.Open()
                    ' The rows-affected count is discarded, so a statement that changes zero rows
                    ' still yields an empty list.
                    cmdLocal.ExecuteNonQuery()
                End Using
            End Using
        Catch dbEx As Exception
            ' Exception.ToString includes the type, message, inner exceptions and stack trace, so
            ' a single entry can run to many lines.
            objReturnValue.Add(dbEx.ToString)
        End Try
        ' Callers test Count on this list. Zero entries means the batch ran without an exception.
        Return objReturnValue
    End Function

    ''' <summary>
    ''' Runs the caller's command on a new connection that is disposed before returning. Afterwards
    ''' cmd.Connection still refers to that disposed connection, and disposing cmd stays the
    ''' caller's job.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal cmd As SqlClient.SqlCommand) As SmartAccErrMsgList
        ' A new list per call, as in the text overload.
        Dim objReturnValue As New SmartAccErrMsgList
        Try
            ' This method owns the connection, and the caller's command only borrows it for the
            ' duration of the call.
            Using cmnConnection = New SqlClient.SqlConnection(Me.SmartSQLClientConnectionString)
                ' Replaces any connection the caller had set. A Nothing cmd throws here, and the
                ' error is returned in the list rather than thrown.
                cmd.Connection = cmnConnection
                ' Overwrites any CommandTimeout the caller set on cmd.
                cmd.CommandTimeout = 900
                ' Parameters already on cmd are sent as the caller left them.
                cmnConnection.Open()
                ' The rows-affected count is ignored, as in the text overload.
                cmd.ExecuteNonQuery()
            End Using
        Catch dbEx As Exception
            ' Captures the same full ToString text as the text overload.
            objReturnValue.Add(dbEx.ToString)
        End Try
        ' An empty list means success.
        Return objReturnValue
    End Function

    ''' <summary>
    ''' Runs a synchronous Fill on a thread-pool thread against sConnectionString, not this
    ''' instance's string. No CommandTimeout is set, so the SqlCommand default of 30 seconds
    ''' applies.
    ''' </summary>
    Public Function GetDataSetAsync(ByVal sConnectionString As String, ByVal sSQL As String, ByVal ParamArray parameters() As SqlParameter) As Task(Of DataSet)
        ' The returned Task holds any exception thrown inside the lambda. It surfaces only when
        ' the caller awaits the task or reads its Result.
        Return Task.Run(Of DataSet)(
        Function()
            ' sConnectionString is used exactly as passed. An empty value gets no fallback to the
            ' embedded string, so Fill then fails because the connection has no string to open
            ' with.
            Using cn As New SqlConnection(sConnectionString)
                ' The adapter builds its SelectCommand from sSQL and cn, which is why the command
                ' type and parameters are set through da.SelectCommand.
                Using da As New SqlDataAdapter(sSQL, cn)
                    ' Text means sSQL is sent as a batch. A bare procedure name would need
                    ' CommandType.StoredProcedure instead.
                    da.SelectCommand.CommandType = CommandType.Text
                    ' A SqlParameter can belong to only one parameter collection at a time, so
                    ' callers pass new parameter objects on each call.
                    If Not parameters Is Nothing Then da.SelectCommand.Parameters.AddRange(parameters)
                    ' Created inside the Usings but returned from them. A filled DataSet keeps its
                    ' rows after the adapter and connection are disposed.
                    Dim ds As New DataSet
                    ' Fill opens and closes the connection itself. Every result set of the batch
                    ' becomes a table in the returned DataSet.
                    da.Fill(ds)
                    ' The Return leaves both Using blocks, so the adapter and connection are
                    ' disposed before the Task completes.
                    Return ds
                End Using
            End Using
        End Function)
    End Function

    ''' <summary>
    ''' Returns only the first result set. Exceptions propagate. A batch that returns no result set
    ''' makes Tables(0) throw.
    ''' </summary>
    Public Function ExecuteDataTable(ByVal strSQL As String) As DataTable
        ' The DataSet is created before the connection, so its data outlives it. Tables(0) is read
        ' only after the connection's Using has ended.
        Using dsLocal As New DataSet
            ' Built from the property, so unlike GetDataSetAsync an empty stored string falls back
            ' to the embedded POS string.
            Using thmConnQuery As New SqlConnection(Me.SmartSQLClientConnectionString)
                ' Created with no text and no connection. Both are set before the adapter uses the
                ' command.
                Dim thmCmd As SqlCommand = New SqlClient.SqlCommand()
                thmCmd.Connection = thmConnQuery
                ' Applies to Fill's execution of strSQL. Opening the connection is still bounded
                ' by the connect timeout in the connection string.
                thmCmd.CommandTimeout = 900
                ' This Using disposes the SqlCommand created just above.
                Using thmCmdQuery As SqlClient.SqlCommand = thmCmd
                    ' strSQL is sent unchanged, with no parameters.
                    thmCmdQuery.CommandText = strSQL
                    ' The adapter takes thmCmdQuery as its SelectCommand, so the connection and
                    ' timeout set above apply to the Fill.
                    Using daLocal As New SqlClient.SqlDataAdapter(thmCmdQuery)
                        ' Fill opens the closed connection and closes it again when done.
                        daLocal.Fill(dsLocal)
                    End Using
                End Using
            End Using
            ' When the batch yields several result sets, the later ones are loaded into dsLocal
            ' but are not returned.
            Return dsLocal.Tables(0)
        End Using
    End Function

    ''' <summary>
    ''' Reads SysSetting.DownCounter from the first row and returns "" when the table has no rows.
    ''' </summary>
    Public Function GetPOSCounterDownload() As String
        ' objErrMsgList is passed to the command but not read afterwards, so a failure recorded in
        ' it is not reported by this method.
        Dim objErrMsgList As New SmartAccErrMsgList
        ' There is no WHERE or ORDER BY. With several SysSetting rows, the value comes from
        ' whichever row the server returns first.
        Dim objCommand As New SmartSQLClientCommand("Select DownCounter From SysSetting")
        Dim dtResult As DataTable = objCommand.ExecuteDataTable(objErrMsgList)
        Dim strReturnValue As String
        ' A zero-row table takes the Else branch, so a value is read only when at least one row
        ' exists.
        If dtResult.Rows.Count > 0 Then
            ' A NULL DownCounter becomes "" through DBNull.ToString. That is the same result as no
            ' row, so callers cannot tell the two cases apart.
            strReturnValue = dtResult.Rows(0).Item(0).ToString
        Else
            ' Returns at once, and strReturnValue is never assigned on this path.
            Return ""
        End If
        Return strReturnValue
    End Function

    ''' <summary>
    ''' Reads SysSetting.UpCounter the same way. GetPOSCounterCompanyUpload uses this value as a
    ''' location ID.
    ''' </summary>
    Public Function GetPOSCounterUpload() As String
        ' Uses the overload without an error list, unlike GetPOSCounterDownload.
        Dim objCommand As New SmartSQLClientCommand("Select UpCounter From SysSetting")
        Dim dtResult As DataTable = objCommand.ExecuteDataTable()
        Dim strReturnValue As String
        ' Same empty-table check as the download counter.
        If dtResult.Rows.Count > 0 Then
            ' A NULL becomes "" here too, and GetPOSCounterCompanyUpload then uses that "" as a
            ' location ID.
            strReturnValue = dtResult.Rows(0).Item(0).ToString
        Else
            Return ""
        End If
        Return strReturnValue
    End Function

    ''' <summary>
    ''' Looks up the company of the location whose AcLocationID equals SysSetting.UpCounter. Rows(0)
    ''' throws when no AcLocation row matches.
    ''' </summary>
    Public Function GetPOSCounterCompanyUpload() As String
        ' The error list is passed in but not examined before Rows(0) is read.
        Dim objErrMsgList As New SmartAccErrMsgList
        ' The query text keeps the @AcLocationID#s placeholder as written. SetParameter supplies
        ' its value under the name AcLocationID.
        Dim objCommand As New SmartCommand("Select AcCompanyID From AcLocation WHERE AcLocationID = @AcLocationID#s")
        ' GetPOSCounterUpload runs a query of its own here, so this method makes two round trips.
        objCommand.SetParameter("AcLocationID", GetPOSCounterUpload)
        ' The UpCounter value is sent as it came back, so an empty counter is looked up as an
        ' empty location ID.
        Dim dtResult As DataTable = objCommand.ExecuteDataTable(objErrMsgList)
        ' If several AcLocation rows share the ID, the others are ignored. A NULL AcCompanyID
        ' comes back as "".
        Return dtResult.Rows(0).Item(0).ToString
    End Function

    ''' <summary>
    ''' Returns AcClientSocket.AcLocationID for the socket ID. Rows(0) throws when the socket ID is
    ''' unknown.
    ''' </summary>
    Public Function GetAcLocationByClientSocketID(ByVal strAcClientSocketID As String) As String
        ' The error list is not read, so a failed query shows up only through what the command
        ' returns.
        Dim objErrMsgList As New SmartAccErrMsgList
        Dim objCommand As New SmartCommand("Select AcLocationID From AcClientSocket WHERE AcClientSocketID = @AcClientSocketID#s")
        ' strAcClientSocketID is passed as given. Nothing or "" is not rejected before the query
        ' runs.
        objCommand.SetParameter("AcClientSocketID", strAcClientSocketID)
        Dim dtResult As DataTable = objCommand.ExecuteDataTable(objErrMsgList)
        ' Rows(0) is read without a count check. GetCompanyLocationTerminalByClientSocketID
        ' handles an unknown socket by returning False instead.
        Return dtResult.Rows(0).Item(0).ToString
    End Function

    ''' <summary>
    ''' Fills the three ByRef outputs from the first matching AcClientSocket row and returns True.
    ''' When no row matches, the outputs keep whatever the caller passed in and the result is False.
    ''' </summary>
    Public Function GetCompanyLocationTerminalByClientSocketID(ByVal paramAcClientSocketID As String, ByRef paramAcCompanyID As String, ByRef paramAcLocationID As String, ByRef paramAcTerminalID As String) As Boolean
        ' Starts False, and only the branch that finds a row sets it to True.
        Dim blnReturnValue As Boolean = False
        Dim objErrMsgList As New SmartAccErrMsgList
        ' All three values come from AcClientSocket in one round trip.
        Dim objCommand As New SmartCommand("Select AcCompanyID, AcLocationID, TerminalID From AcClientSocket WHERE AcClientSocketID = @AcClientSocketID#s")
        objCommand.SetParameter("AcClientSocketID", paramAcClientSocketID)
        Dim dtResult As DataTable = objCommand.ExecuteDataTable(objErrMsgList)
        ' Guards against a command that returns no table at all. That case and an empty table both
        ' end with False.
        If Not dtResult Is Nothing Then
            If dtResult.Rows.Count > 0 Then
                blnReturnValue = True
                ' ToString turns a NULL column into "".
                paramAcCompanyID = dtResult.Rows(0).Item("AcCompanyID").ToString
                ' Columns are read by name, so a result missing one of them throws
                ' ArgumentException. By then the outputs assigned before it have already been
                ' overwritten.
                paramAcLocationID = dtResult.Rows(0).Item("AcLocationID").ToString
                ' The value is read from the column named TerminalID, although the parameter is
                ' named paramAcTerminalID.
                paramAcTerminalID = dtResult.Rows(0).Item("TerminalID").ToString
            Else
                blnReturnValue = False
            End If
        Else
            blnReturnValue = False
        End If
        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Calls pfAcClientSocketBackupPOSAddNewUpdateExists for this socket, location and terminal.
    ''' Returns True only when the first row's IsBackupEnabled is exactly "Y" (ordinal,
    ''' case-sensitive).
    ''' </summary>
    Public Function GetPOSDataIsBackupEnabled(ByVal paramAcClientSocketID As String, ByVal paramAcCompanyID As String, ByVal paramAcLocationID As String, ByVal paramAcTerminalID As String, ByRef paramDtResult As DataTable) As Boolean
        ' Starts False, so any path that finds no row or no table reports backup as disabled.
        Dim blnReturnValue As Boolean = False
        Dim objErrMsgList As New SmartAccErrMsgList
        ' A positional EXEC, so the three values bind to the procedure's first three parameters in
        ' this order, whatever the procedure names them.
        Dim objCommand As New SmartCommand("EXEC pfAcClientSocketBackupPOSAddNewUpdateExists @AcClientSocketID#s, @AcLocationID#s, @AcTerminalID#s")
        objCommand.SetParameter("AcClientSocketID", paramAcClientSocketID)
        objCommand.SetParameter("AcLocationID", paramAcLocationID)
        objCommand.SetParameter("AcTerminalID", paramAcTerminalID)
        Dim dtResult As DataTable = objCommand.ExecuteDataTable(objErrMsgList)
        If Not dtResult Is Nothing Then
            If dtResult.Rows.Count > 0 Then
                ' The comparison is ordinal, so "y", " Y" or NULL all count as disabled.
                blnReturnValue = dtResult.Rows(0).Item("IsBackupEnabled").ToString.Equals("Y")
            Else
                blnReturnValue = False
            End If
            ' paramDtResult is set whenever a table came back, including one with zero rows. It is
            ' left untouched when the result is Nothing.
            paramDtResult = dtResult
        Else
            ' When the table is Nothing, the ByRef paramDtResult keeps the caller's value.
            blnReturnValue = False
        End If
        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Records the end of a backup run through pfAcClientSocketBackupPOSSetProcessEnd.
    ''' </summary>
    Public Sub DoSetAcClientSocketBackupPOSSetProcessEnd(ByVal paramAcClientSocketID As String, ByVal paramAcCompanyID As String, ByVal paramAcLocationID As String, ByVal paramAcTerminalID As String, ByVal paramERscMaster As SmartAccErrMsgList)
        ' paramERscMaster is both read and written. Its Count sets BackupIsError, its Text becomes
        ' BackupLog, and a failure of this call is appended to it afterwards. A Nothing list
        ' throws at the Count check.
        Dim objErrMsgList As New SmartAccErrMsgList
        ' Five positional arguments, whose order must match the procedure's parameter order.
        Dim objCommand As New SmartCommand("EXEC pfAcClientSocketBackupPOSSetProcessEnd @AcClientSocketID#s, @AcLocationID#s, @AcTerminalID#s, @BackupIsError#s, @BackupLog#s")
        objCommand.SetParameter("AcClientSocketID", paramAcClientSocketID)
        objCommand.SetParameter("AcLocationID", paramAcLocationID)
        objCommand.SetParameter("AcTerminalID", paramAcTerminalID)
        ' Any entry in paramERscMaster marks the run as failed.
        If paramERscMaster.Count > 0 Then
            ' The flag is sent as the text "Y".
            objCommand.SetParameter("BackupIsError", "Y")
        Else
            ' "N" is sent when the caller collected no messages, in which case BackupLog carries
            ' the text of an empty list.
            objCommand.SetParameter("BackupIsError", "N")
        End If
        ' The whole message text is sent as BackupLog.
        objCommand.SetParameter("BackupLog", paramERscMaster.Text)
        ' Failures of this call go to the local list, not straight into paramERscMaster, so the
        ' BackupLog already sent never contains them.
        objCommand.ExecuteNonQueryCommand(objErrMsgList)
        ' On failure the caller's list grows by one entry holding the whole local text, so a later
        ' Count check by the caller sees at least one error.
        If objErrMsgList.Count > 0 Then
            paramERscMaster.Add(objErrMsgList.Text)
        End If
    End Sub

    ''' <summary>
    ''' Loads the POS version and the socket compatibility version from the first SysParam row into
    ''' SmartUpdaterInfo. When there is no row or the read fails, the values last captured are
    ''' restored; both are blanked only if that restore returns False.
    ''' </summary>
    Public Sub GetPOSSysParam()
        ' One Try covers the query and both assignments. A failure after the query, such as a
        ' conversion during assignment, takes the same restore-or-blank path as an empty result.
        Try
            Dim objErrMsgList As New SmartAccErrMsgList
            ' There is no ORDER BY. With several SysParam rows, the first row returned supplies
            ' both values.
            Dim objCommand As New SmartSQLClientCommand("Select ParamValue, ClientSocketCompatibleVersion From SysParam")
            Dim dtResult As DataTable = objCommand.ExecuteDataTable(objErrMsgList)
            ' AndAlso short-circuits, so Rows is never read on a Nothing table.
            If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then
                ' There is no ToString here, unlike GetiCenterAcSystem. The raw column value is
                ' converted by the property assignment, and if that conversion throws, the Catch
                ' below runs.
                SmartUpdaterInfo.Instance.POSVersion = dtResult.Rows(0).Item("ParamValue")
                SmartUpdaterInfo.Instance.POSSocketCompatibleVersion = dtResult.Rows(0).Item("ClientSocketCompatibleVersion")
                ' Runs only after both values were assigned, so a failure during assignment never
                ' captures a partial pair.
                SmartUpdaterInfo.Instance.CaptureLastConnectPOSVersion()
            ElseIf SmartUpdaterInfo.Instance.RestoreLastConnectPOSVersion = False Then
                ' Reached only when no usable row came back and RestoreLastConnectPOSVersion
                ' returned False. The restore call runs in every no-row case, because it is the
                ' ElseIf condition.
                SmartUpdaterInfo.Instance.POSVersion = ""
                SmartUpdaterInfo.Instance.POSSocketCompatibleVersion = ""
            End If
        Catch ex As Exception
            ' Exceptions follow the same restore-then-blank rule. An exception thrown by the
            ' restore call itself escapes the method, because nothing inside this Catch handles
            ' it.
            If SmartUpdaterInfo.Instance.RestoreLastConnectPOSVersion = False Then
                SmartUpdaterInfo.Instance.POSVersion = ""
                SmartUpdaterInfo.Instance.POSSocketCompatibleVersion = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads the head-office system version, compatibility version and hotfix label from the first
    ''' AcSystem row. It uses the same restore-then-blank fallback as GetPOSSysParam.
    ''' </summary>
    Public Sub GetiCenterAcSystem()
        ' As in GetPOSSysParam, one Try spans the query and every assignment.
        Try
            ' With SystemVersion "X" and SystemBuildNumber "B", iCenterVersion is "X Build B". If
            ' either column is NULL, the concatenation gives NULL under SQL Server's default
            ' CONCAT_NULL_YIELDS_NULL setting.
            Dim objSQLCom As New SmartCommand("Select SystemVersion + ' Build ' + SystemBuildNumber AS iCenterVersion, SystemHotfixNumber, ClientSocketCompatibleVersion From AcSystem")
            Dim objErrMsgList As New SmartAccErrMsgList
            ' This read goes through SmartCommand, like the AcLocation and AcClientSocket lookups,
            ' not through SmartSQLClientCommand.
            Dim dtResult As DataTable = objSQLCom.ExecuteDataTable(objErrMsgList)
            If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then
                ' iCenterVersion and DynaModVersion are read from the same column, so both receive
                ' the same text.
                SmartUpdaterInfo.Instance.iCenterVersion = dtResult.Rows(0).Item("iCenterVersion").ToString
                ' The raw value is assigned without ToString, so a NULL depends on the property's
                ' conversion and can end in the Catch.
                SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion = dtResult.Rows(0).Item("ClientSocketCompatibleVersion")
                ' ToString turns a NULL iCenterVersion into "", so DynaModVersion can be empty
                ' while the row still counts as found.
                SmartUpdaterInfo.Instance.DynaModVersion = dtResult.Rows(0).Item("iCenterVersion").ToString
                ' With SystemHotfixNumber "H", this yields "X Build B Hotfix H". A NULL hotfix
                ' gives "X Build B Hotfix ".
                SmartUpdaterInfo.Instance.DynaModVersionWithHotfix = String.Format("{0} Hotfix {1}", SmartUpdaterInfo.Instance.DynaModVersion, dtResult.Rows(0).Item("SystemHotfixNumber").ToString)
                ' The four values are captured only after all of them have been set.
                SmartUpdaterInfo.Instance.CaptureLastConnectDynaModVersion()
            ElseIf SmartUpdaterInfo.Instance.RestoreLastConnectDynaModVersion = False Then
                ' Blanks all four together when no row came back and no earlier capture could be
                ' restored.
                SmartUpdaterInfo.Instance.iCenterVersion = ""
                SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion = ""
                SmartUpdaterInfo.Instance.DynaModVersion = ""
                SmartUpdaterInfo.Instance.DynaModVersionWithHotfix = ""
            End If
        Catch ex As Exception
            ' The same fallback applies when the query or an assignment throws.
            If SmartUpdaterInfo.Instance.RestoreLastConnectDynaModVersion = False Then
                SmartUpdaterInfo.Instance.iCenterVersion = ""
                SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion = ""
                SmartUpdaterInfo.Instance.DynaModVersion = ""
                SmartUpdaterInfo.Instance.DynaModVersionWithHotfix = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds DynaModAcStkAll with the base column set, which ends at AcTaxIdSupplySST. All rows
    ''' already in the table are discarded. Every DropAndCreateTableAcStkAll variant targets this
    ''' same table, so the variant run last decides its shape, and a loader written for a newer
    ''' variant finds columns missing after an older one runs.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll()
        ' One builder is reused for both batches, which is why it is emptied between them.
        Dim objSQLStringBuilder As New StringBuilder
        ' Drop and create run in separate Try blocks, so the create is still attempted when the
        ' drop fails. If the old table survived, the CREATE fails because the name is taken and
        ' the old shape remains.
        Try
            ' type 'U' restricts the match to user tables. A view or other object with this name
            ' is not dropped, and the CREATE then fails on the name.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            ' OBJECT_ID returns NULL for an unknown name, so on a first run the IF matches nothing
            ' and only the CREATE batch does any work.
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' Runs without an error list. Problems are seen here only if the command throws, and
            ' the empty Catch then ignores them.
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the builder so the CREATE text does not carry the DROP batch with it.
        objSQLStringBuilder.Length = 0
        ' Reached whether the drop succeeded, failed or had nothing to drop.
        Try
            ' The staging table has no primary key or index, so duplicate rows are accepted and
            ' lookups scan the whole table. If it is filled through SqlBulkCopy without column
            ' mappings, columns are matched by ordinal, which makes the order here significant.
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            ' The nvarchar sizes are hard limits. Under SQL Server's default ANSI_WARNINGS ON, a
            ' 41-character AcStockID makes the insert fail.
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            ' UOM rate and cost keep four decimals while the prices keep two. A price of 1.005
            ' stored in StockPrice1 becomes 1.01.
            objSQLStringBuilder.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            ' StockCost keeps four decimals, so 2.34567 is stored as 2.3457.
            objSQLStringBuilder.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            ' numeric(18,2) leaves 16 digits before the decimal point. A 17-digit price overflows
            ' and the row is rejected.
            objSQLStringBuilder.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            ' The tax rate also keeps two decimals, so 6.125 is stored as 6.13.
            objSQLStringBuilder.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            ' StockBarcode is NOT NULL, so every stock line needs a barcode value, even if that
            ' value is an empty string.
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            ' These single-character flags are NOT NULL without a default, so every loaded row
            ' must supply a value.
            objSQLStringBuilder.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            ' nvarchar(max) has no declared length, so this column never cuts off long notes.
            objSQLStringBuilder.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            ' Active is a one-character NOT NULL flag, so a two-character value such as "No" is
            ' rejected.
            objSQLStringBuilder.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            ' Both tax IDs are required, unlike AcTaxIdSupplySST further down, which is nullable.
            objSQLStringBuilder.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            ' The audit columns are nullable, so rows without creator or editor details load
            ' without error.
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            ' NextModifierGroup and PrinterGroup are declared here with the same types and sizes
            ' that AlterTableAcStkAll adds.
            objSQLStringBuilder.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            objSQLStringBuilder.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            ' The quantity levels keep four decimals, so 1.23456 becomes 1.2346.
            objSQLStringBuilder.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            ' Last column common to every variant. Each versioned method continues after it in the
            ' same order.
            objSQLStringBuilder.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")

            ' Places the table on the PRIMARY filegroup.
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            ' The CREATE is sent as its own batch, separate from the DROP.
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' A failure here is ignored, for example when the name is still taken. The method can
            ' therefore return with no DynaModAcStkAll or with the old one.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Newest column set: v06 plus Remark nvarchar(200) as the last column.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v07()
        Dim objSQLStringBuilder As New StringBuilder
        ' Same drop step as the base method. Only the CREATE differs between the variants.
        Try
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Empties the builder so the CREATE text starts clean.
        objSQLStringBuilder.Length = 0
        Try
            ' The first 46 columns match the base method name for name and type. A loader built
            ' for the base set finds those columns at the same ordinals.
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            objSQLStringBuilder.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            ' From here to StockAcStockUOMIDBaseID the list follows v06 column for column. Each of
            ' v02 to v06 keeps the previous variant's order and appends to it.
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            ' The three e-invoice item IDs use nvarchar(20), the size used for the other ID
            ' columns in this table.
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            ' IsStockForceEInvoice is nullable, unlike StockTakeAwayCharge right after it.
            objSQLStringBuilder.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL,")
            ' StockTakeAwayCharge is NOT NULL with no default. A loaded row that lacks it fails
            ' the insert.
            objSQLStringBuilder.AppendLine("[StockTakeAwayCharge] numeric(18,2) NOT NULL,")
            ' Both batch columns are nullable, so rows without batch data still load.
            objSQLStringBuilder.AppendLine("[StockIsBatchControl] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBatchSellMethodID] nvarchar(20) NULL,")
            ' EInvoiceIsNotApplicable is nvarchar(20) here but nvarchar(1) in DynaModAcCardByPage.
            objSQLStringBuilder.AppendLine("[EInvoiceIsNotApplicable] nvarchar(20) NULL, ")
            ' OpticalLensType and AcStockUOMIDBaseID are nullable nvarchar(20) columns that follow
            ' EInvoiceIsNotApplicable in each variant that has them.
            objSQLStringBuilder.AppendLine("[OpticalLensType] nvarchar(20) NULL, ")
            objSQLStringBuilder.AppendLine("[AcStockUOMIDBaseID] nvarchar(20) NULL, ")
            ' With 61 columns in all, v07 is the widest shape this class gives DynaModAcStkAll.
            objSQLStringBuilder.AppendLine("[Remark] nvarchar(200) NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            ' Sent as its own batch after the drop.
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' Errors are swallowed, so the caller cannot tell from this method whether the v07
            ' shape now exists.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' v05 plus EInvoiceIsNotApplicable, OpticalLensType and AcStockUOMIDBaseID.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v06()
        Dim objSQLStringBuilder As New StringBuilder
        ' Drop step identical to the other variants.
        Try
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            objSQLStringBuilder.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL,")
            ' As in v04, v05 and v07, StockTakeAwayCharge is NOT NULL without a default.
            objSQLStringBuilder.AppendLine("[StockTakeAwayCharge] numeric(18,2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsBatchControl] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBatchSellMethodID] nvarchar(20) NULL,")
            ' EInvoiceIsNotApplicable is nvarchar(20) here, the same as in v07.
            objSQLStringBuilder.AppendLine("[EInvoiceIsNotApplicable] nvarchar(20) NULL, ")
            objSQLStringBuilder.AppendLine("[OpticalLensType] nvarchar(20) NULL, ")
            ' This column ends v06 at 60 columns. The only v07 addition, Remark, follows it.
            objSQLStringBuilder.AppendLine("[AcStockUOMIDBaseID] nvarchar(20) NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' Same swallowed-error create as the other variants.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' v04 plus StockIsBatchControl and AcStockBatchSellMethodID.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v05()
        Dim objSQLStringBuilder As New StringBuilder
        ' Same guarded drop as the other variants.
        Try
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            objSQLStringBuilder.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")

            ' Starts the block that this variant shares with v02, v03 and v04, in the same order.
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL,")
            ' NOT NULL, so a v05 load must supply a take-away charge for every row, such as 0.
            objSQLStringBuilder.AppendLine("[StockTakeAwayCharge] numeric(18,2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsBatchControl] nvarchar(1) NULL,")
            ' Last v05 column. v06 appends EInvoiceIsNotApplicable, OpticalLensType and
            ' AcStockUOMIDBaseID after it.
            objSQLStringBuilder.AppendLine("[AcStockBatchSellMethodID] nvarchar(20) NULL")

            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' A failure leaves whatever shape the drop step left behind.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' v03 plus StockTakeAwayCharge, which is NOT NULL and has no default.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v04()
        Dim objSQLStringBuilder As New StringBuilder
        ' Same guarded drop as the other variants.
        Try
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            objSQLStringBuilder.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")

            ' From here on the list matches v03, with one column appended at the end.
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL,")
            ' Closes the list, and is the only NOT NULL column among the additions after
            ' AcTaxIdSupplySST in this variant.
            objSQLStringBuilder.AppendLine("[StockTakeAwayCharge] numeric(18,2) NOT NULL")

            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' v02 plus AcEInvoiceItemClassificationID, AcEInvoiceItemTaxTypeID,
    ''' AcEInvoiceItemOriginCountryID and IsStockForceEInvoice.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v03()
        Dim objSQLStringBuilder As New StringBuilder
        ' Same guarded drop as the other variants.
        Try
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            objSQLStringBuilder.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")

            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL,")
            ' The e-invoice item columns are nullable, so loads that leave them empty still
            ' succeed.
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemClassificationID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemTaxTypeID] NVARCHAR(20) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceItemOriginCountryID] NVARCHAR(20) NULL,")
            ' Last v03 column. v04 appends StockTakeAwayCharge after it.
            objSQLStringBuilder.AppendLine("[IsStockForceEInvoice] NVARCHAR(1) NULL")

            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Base set plus the two quantity-alert flags, IsEnablePOSScan and
    ''' IsStockBindToSalesmanCustomer, all nullable.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v02()
        Dim objSQLStringBuilder As New StringBuilder
        ' Same guarded drop as the other variants.
        Try
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[StockISBN] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[StockArticleNo] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            objSQLStringBuilder.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            objSQLStringBuilder.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")

            ' The first additions after the base set, all single-character flags.
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            objSQLStringBuilder.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL,")
            ' Last v02 column. v03 appends the e-invoice item columns after it.
            objSQLStringBuilder.AppendLine("[IsStockBindToSalesmanCustomer] NVARCHAR(1) NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds DynaModAcRFIDAntzStockCompany with drop-then-create, so existing rows are lost.
    ''' </summary>
    Public Sub DropAndCreateTableAcRFIDAntzStockCompany()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same IF EXISTS guard as the stock tables, applied to DynaModAcRFIDAntzStockCompany.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcRFIDAntzStockCompany]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcRFIDAntzStockCompany]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcRFIDAntzStockCompany](")

            ' The ID column is not declared as a key, so duplicate IDs are accepted.
            objSQLStringBuilder.AppendLine("[AcRFIDAntzStockCompanyID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            ' RFIDSerialNumber allows up to 60 characters, wider than the 40 used for stock IDs.
            objSQLStringBuilder.AppendLine("[RFIDSerialNumber] [nvarchar](60) NOT NULL,")
            ' RFIDStatus is free text of up to 40 characters, and no constraint limits its values.
            objSQLStringBuilder.AppendLine("[RFIDStatus] [nvarchar](40) NOT NULL,")
            ' RFIDQuantityBalance is an int, so fractional quantities cannot be staged here.
            objSQLStringBuilder.AppendLine("[RFIDQuantityBalance] [int] NOT NULL,")
            ' A required one-character flag. The extra spaces before NOT NULL have no effect.
            objSQLStringBuilder.AppendLine("[IsPosSellable] [nvarchar](1)  NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20)  NULL,")
            ' Unlike most staging tables here, CreateDate, EditBy and EditDate are NOT NULL while
            ' CreateBy stays nullable. Rows without an editor or dates are rejected.
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NOT NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NOT NULL,")
            ' Stamp is an int NOT NULL, so values above 2,147,483,647 cannot be stored.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")

            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcStkMultiBarcode. This table uses short column names (StockID, Uom,
    ''' Barcode) instead of the Ac-prefixed names used by DynaModAcStkAll.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkMultiBarcode()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Only a user table with this name is dropped.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcStkMultiBarcode]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcStkMultiBarcode]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcStkMultiBarcode](")
            ' StockID has the same nvarchar(40) size as AcStockID in DynaModAcStkAll, so any stock
            ' ID staged there fits here.
            objSQLStringBuilder.AppendLine("[StockID] [nvarchar](40) NOT NULL,")
            ' Uom matches the nvarchar(20) of AcStockUOMID in DynaModAcStkAll.
            objSQLStringBuilder.AppendLine("[Uom] [nvarchar](20) NOT NULL,")
            ' No key is defined, so the same barcode may appear more than once.
            objSQLStringBuilder.AppendLine("[Barcode] [nvarchar](40) NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds DynaModAcSalesmanCustomerStockAsAll, mapping a salesman and customer pair to a
    ''' stock and UOM.
    ''' </summary>
    Public Sub DropAndCreateTableAcSalesmanCustomerStockAsAll()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcSalesmanCustomerStockAsAll]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcSalesmanCustomerStockAsAll]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcSalesmanCustomerStockAsAll](")
            ' The row ID is nvarchar(40) and is not declared as a key.
            objSQLStringBuilder.AppendLine("[AcSalesmanCustomerStockAsID] [nvarchar](40) NOT NULL,")
            ' AcSalesmanID and AcCustomerID are nvarchar(20), the same sizes as in DynaModAcCard.
            objSQLStringBuilder.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default, so every loaded row must carry it.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")

            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds NextModifierGroup and PrinterGroup to an existing DynaModAcStkAll. The IF checks only
    ''' that the table exists, not the columns. Every DropAndCreateTableAcStkAll variant already
    ''' creates both columns, so this succeeds only on a table built without them.
    ''' </summary>
    Public Sub AlterTableAcStkAll()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Only the table's existence is tested, so when the table is missing nothing runs and
            ' no error arises.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            ' Neither ADD states NULL or NOT NULL. With SqlClient's default ANSI_NULL_DFLT_ON the
            ' new columns are nullable, which matches the DropAndCreate variants.
            objSQLStringBuilder.AppendLine("ALTER TABLE [dbo].[DynaModAcStkAll] ADD NextModifierGroup nvarchar(50)")
            objSQLStringBuilder.AppendLine("ALTER TABLE [dbo].[DynaModAcStkAll] ADD PrinterGroup nvarchar(10)")
            objSQLStringBuilder.AppendLine("END")

            ' The variable is named objSQLCommandDROP but carries the ALTER batch.
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' Failures, including the column-already-exists case, are swallowed.
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds DynaModAcCard, the staged customer list. Address lines here are nvarchar(100).
    ''' </summary>
    Public Sub DropAndCreateTableAcCard()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCard]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcCard]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcCard](")
            ' AcCustomerID is NOT NULL but has no key, so the same customer can be staged twice.
            objSQLStringBuilder.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            ' The address lines here are nvarchar(100). DynaModAcCardByPage widens the first two
            ' to 300, so data staged for that table may not fit here.
            objSQLStringBuilder.AppendLine("[BillingAddress1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            ' BillingPostalCode holds at most 10 characters. An 11-character value fails the
            ' insert.
            objSQLStringBuilder.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            ' IsActive is required on every customer row.
            objSQLStringBuilder.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Notes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is an int NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[DateOfBirth] [datetime] NULL,")
            ' IsMember and Gender are required one-character values, even for rows that are not
            ' members.
            objSQLStringBuilder.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            ' The membership dates are nullable, so non-members can leave them empty.
            objSQLStringBuilder.AppendLine("[MemberJoinDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberExpireDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            ' The three member lookup IDs are NOT NULL, so every row needs a value, even if it is
            ' an empty string.
            objSQLStringBuilder.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            ' Point balance keeps two decimals and accumulated points keep four. A balance of
            ' 10.125 is stored as 10.13.
            objSQLStringBuilder.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            ' MemberPointAccumulated keeps four decimals, so 12.34567 is stored as 12.3457.
            objSQLStringBuilder.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            ' PriceCode is a single required character.
            objSQLStringBuilder.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            ' IsINCard is nullable, unlike the neighbouring IsGSTRegister flag.
            objSQLStringBuilder.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            objSQLStringBuilder.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            ' GSTRegisterNumber holds up to 30 characters.
            objSQLStringBuilder.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            ' The DEFAULT applies only when an insert leaves the column out. An explicit NULL is
            ' stored as NULL.
            objSQLStringBuilder.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            objSQLStringBuilder.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            ' AcStockPriceBookMID is nvarchar(20), the size of the AcStockPriceBookM key that
            ' CreatePriceBook creates.
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same columns and order as DynaModAcCard, except BillingAddress1 and BillingAddress2 are
    ''' widened to nvarchar(300). The target table is DynaModAcCardByPage.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            objSQLStringBuilder.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            ' First of the two widened address lines. A 150-character line fits here but not in
            ' DynaModAcCard.
            objSQLStringBuilder.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            ' BillingAddress3 and BillingAddress4 stay at nvarchar(100).
            objSQLStringBuilder.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Notes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[DateOfBirth] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MemberJoinDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberExpireDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            objSQLStringBuilder.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            objSQLStringBuilder.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            ' The last column of the unversioned shape. The versioned methods append after it.
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Newest DynaModAcCardByPage shape: v04 plus INCardRemarks nvarchar(200).
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage_v05()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other DynaModAcCardByPage variants.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            ' The column list up to AcStockPriceBookMID is identical to
            ' DropAndCreateTableAcCardByPage.
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            objSQLStringBuilder.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Notes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[DateOfBirth] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MemberJoinDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberExpireDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            objSQLStringBuilder.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            objSQLStringBuilder.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            ' The three e-receipt opt-in flags are NOT NULL with no default, so every loaded
            ' customer row must supply them.
            objSQLStringBuilder.AppendLine("[IsOptInEReceipt] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInPOSEReceiptByEmail] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInPOSEReceiptByWhatsApp] [nvarchar](1) NOT NULL,")
            ' WhatsAppID is a nullable nvarchar(20) and the only column in this group that is not
            ' a flag.
            objSQLStringBuilder.AppendLine("[WhatsAppID] [nvarchar](20) NULL,")
            ' EInvoiceRegName allows 300 characters, the widest name column in this table.
            objSQLStringBuilder.AppendLine("[EInvoiceRegName] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegTIN] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber] [nvarchar](40) NULL,")
            ' These defaults fill EInvoiceIsMalaysian, EInvoiceRegType and
            ' AcEInvoiceAddressStateID only when an insert omits the column.
            objSQLStringBuilder.AppendLine("[EInvoiceIsMalaysian] [nvarchar](1) NULL DEFAULT 'Y',")
            objSQLStringBuilder.AppendLine("[EInvoiceRegType] [nvarchar](20) NULL DEFAULT 'NRIC',")
            ' One registration-number column per document type sits alongside the general
            ' EInvoiceRegNumber column.
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_NRIC] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_PASSPORT] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_BRN] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_ARMY] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegSSTNumber] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegTourismTaxRegNumber] [nvarchar](40) NULL,")
            ' EInvoiceRegEmail allows 320 characters, wider than BillingEmail's 100.
            objSQLStringBuilder.AppendLine("[EInvoiceRegEmail] [nvarchar](320) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceSupplierMSICID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegBusinessActivityDescription] [nvarchar](300) NULL,")
            ' EInvoiceRegContactNumber holds at most 15 characters, so a longer number fails the
            ' insert.
            objSQLStringBuilder.AppendLine("[EInvoiceRegContactNumber] [nvarchar](15) NULL,")
            ' The three e-invoice address lines are nvarchar(150) each, wider than the 100 of
            ' BillingAddress3 and BillingAddress4.
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine0] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine1] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine2] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressPostalZone] [nvarchar](50) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressCityName] [nvarchar](50) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceAddressStateID] [nvarchar](20) NULL DEFAULT '17',")
            objSQLStringBuilder.AppendLine("[AcEInvoiceAddressCountryID] [nvarchar](20) NULL, ")
            ' Defaults to 'N' when an insert leaves the column out, as in v04.
            objSQLStringBuilder.AppendLine("[EInvoiceIsNotApplicable] [nvarchar](1) NULL DEFAULT 'N',")
            ' INCardRemarks closes the list and is the only column v05 adds over v04.
            objSQLStringBuilder.AppendLine("[INCardRemarks] [nvarchar](200) NULL ")

            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' v03 plus EInvoiceIsNotApplicable nvarchar(1), which defaults to 'N' when omitted.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage_v04()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other DynaModAcCardByPage variants.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            ' Columns up to AcEInvoiceAddressCountryID match v03 exactly.
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            objSQLStringBuilder.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Notes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[DateOfBirth] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MemberJoinDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberExpireDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            objSQLStringBuilder.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            objSQLStringBuilder.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInEReceipt] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInPOSEReceiptByEmail] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInPOSEReceiptByWhatsApp] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[WhatsAppID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegName] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegTIN] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceIsMalaysian] [nvarchar](1) NULL DEFAULT 'Y',")
            objSQLStringBuilder.AppendLine("[EInvoiceRegType] [nvarchar](20) NULL DEFAULT 'NRIC',")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_NRIC] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_PASSPORT] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_BRN] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_ARMY] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegSSTNumber] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegTourismTaxRegNumber] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegEmail] [nvarchar](320) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceSupplierMSICID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegBusinessActivityDescription] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegContactNumber] [nvarchar](15) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine0] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine1] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine2] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressPostalZone] [nvarchar](50) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressCityName] [nvarchar](50) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceAddressStateID] [nvarchar](20) NULL DEFAULT '17',")
            objSQLStringBuilder.AppendLine("[AcEInvoiceAddressCountryID] [nvarchar](20) NULL, ")
            ' Last v04 column. v05 appends INCardRemarks after it.
            objSQLStringBuilder.AppendLine("[EInvoiceIsNotApplicable] [nvarchar](1) NULL DEFAULT 'N'")


            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' v02 plus the e-invoice registration and address columns, from EInvoiceRegName through
    ''' AcEInvoiceAddressCountryID.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage_v03()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other DynaModAcCardByPage variants.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            ' Columns up to WhatsAppID match v02 exactly.
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            objSQLStringBuilder.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Notes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[DateOfBirth] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MemberJoinDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberExpireDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            objSQLStringBuilder.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            objSQLStringBuilder.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInEReceipt] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInPOSEReceiptByEmail] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInPOSEReceiptByWhatsApp] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[WhatsAppID] [nvarchar](20) NULL,")
            ' Starts the e-invoice block that v03 appends after WhatsAppID.
            objSQLStringBuilder.AppendLine("[EInvoiceRegName] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegTIN] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceIsMalaysian] [nvarchar](1) NULL DEFAULT 'Y',")
            objSQLStringBuilder.AppendLine("[EInvoiceRegType] [nvarchar](20) NULL DEFAULT 'NRIC',")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_NRIC] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_PASSPORT] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_BRN] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegNumber_ARMY] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegSSTNumber] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegTourismTaxRegNumber] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegEmail] [nvarchar](320) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceSupplierMSICID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegBusinessActivityDescription] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceRegContactNumber] [nvarchar](15) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine0] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine1] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressLine2] [nvarchar](150) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressPostalZone] [nvarchar](50) NULL,")
            objSQLStringBuilder.AppendLine("[EInvoiceAddressCityName] [nvarchar](50) NULL,")
            objSQLStringBuilder.AppendLine("[AcEInvoiceAddressStateID] [nvarchar](20) NULL DEFAULT '17',")
            ' Last v03 column. v04 appends EInvoiceIsNotApplicable after it.
            objSQLStringBuilder.AppendLine("[AcEInvoiceAddressCountryID] [nvarchar](20) NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' DynaModAcCardByPage columns plus the three NOT NULL e-receipt opt-in flags and WhatsAppID.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage_v02()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other DynaModAcCardByPage variants.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        ' Clears the DROP text before the CREATE is built.
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            objSQLStringBuilder.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Notes] [nvarchar](max) NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[DateOfBirth] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[MemberJoinDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberExpireDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            objSQLStringBuilder.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            objSQLStringBuilder.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            objSQLStringBuilder.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            ' v02 is the first DynaModAcCardByPage shape that requires these opt-in flags, so its
            ' loaders must supply them.
            objSQLStringBuilder.AppendLine("[IsOptInEReceipt] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInPOSEReceiptByEmail] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[IsOptInPOSEReceiptByWhatsApp] [nvarchar](1) NOT NULL,")
            ' Last v02 column. v03 continues after it.
            objSQLStringBuilder.AppendLine("[WhatsAppID] [nvarchar](20) NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The table rebuilt here is DynaModAcCustomerIdDeleteSync, not a name containing
    ''' "CustomerIdOnly". Search for that table name when tracing its use.
    ''' </summary>
    Public Sub DropAndCreateTableAcCustomerIdOnly()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Only a user table named DynaModAcCustomerIdDeleteSync is dropped.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCustomerIdDeleteSync]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcCustomerIdDeleteSync]")
            objSQLStringBuilder.AppendLine("END")
            ' The type is inferred through = New and is the same SmartSQLClientCommand the other
            ' methods declare explicitly.
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcCustomerIdDeleteSync](")
            ' The only column, NOT NULL with no key, so a customer ID can be listed twice.
            objSQLStringBuilder.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcStockPOSImage, with images keyed by StockBarcode.
    ''' </summary>
    Public Sub DropAndCreateTableAcStockPOSImage()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcStockPOSImage]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcStockPOSImage]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcStockPOSImage](")
            ' StockBarcode is nvarchar(40), the same size as StockBarcode in DynaModAcStkAll and
            ' the promotion tables.
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            ' NOT NULL, so every row must carry image bytes. An empty array is accepted, NULL is
            ' not.
            objSQLStringBuilder.AppendLine("[ImageDisplay] [varbinary](max) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcVoucherD, the staged voucher numbers and their used counts.
    ''' </summary>
    Public Sub DropAndCreateTableAcVoucherD()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcVoucherD]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcVoucherD]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcVoucherD](")
            ' Both voucher IDs are nvarchar(40) and neither is declared as a key.
            objSQLStringBuilder.AppendLine("[AcVoucherDID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcVoucherMID] [nvarchar](40) NOT NULL,")
            ' VoucherNo holds up to 50 characters.
            objSQLStringBuilder.AppendLine("[VoucherNo] [nvarchar](50) NOT NULL,")
            ' VoucherUsedCount is an int NOT NULL, so a count above 2,147,483,647 cannot be
            ' stored.
            objSQLStringBuilder.AppendLine("[VoucherUsedCount] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionPlanSchStock. It has the same columns as
    ''' iCenterAcPromotionPlanAdhStock apart from the ID and batch-ID column names.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPlanSchStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPlanSchStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionPlanSchStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPlanSchStock](")
            ' The row ID is not declared as a key, so duplicates are accepted.
            objSQLStringBuilder.AppendLine("[AcPromotionPlanSchStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionPlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            ' AcCompanyID is nvarchar(20) and required on every promotion row.
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            ' POSPrice keeps two decimals, so 3.999 is stored as 4.00.
            objSQLStringBuilder.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            ' DiscountType is a single required character.
            objSQLStringBuilder.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            ' The rounding method is free text of up to 20 characters, and no constraint limits
            ' its values.
            objSQLStringBuilder.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            ' POSPromoPrice is required and, like POSPrice, keeps two decimals.
            objSQLStringBuilder.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            ' The member-pricing columns are NOT NULL with no default, so rows must carry member
            ' values even when they match the non-member ones.
            objSQLStringBuilder.AppendLine("[DiscountTypeForMember] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValueForMember] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountAmountForMember] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountRoundingMethodForMember] [nvarchar](20) NOT NULL,")
            ' Last column. The Adh table ends with the same member price column.
            objSQLStringBuilder.AppendLine("[PosPromoMemberPrice] [numeric](18, 2) NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionPlanAdhStock. Its columns mirror the Sch table, with Adh names
    ''' for the ID and batch-ID columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPlanAdhStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPlanAdhStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionPlanAdhStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPlanAdhStock](")
            ' Only this ID column and the batch column below differ in name from the Sch table.
            objSQLStringBuilder.AppendLine("[AcPromotionPlanAdhStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionPlanID] [nvarchar](40) NOT NULL,")
            ' The batch ID column uses Adh in its name where the Sch table uses Sch.
            objSQLStringBuilder.AppendLine("[AcPromotionPlanAdhPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")
            ' The member-pricing columns sit at the same positions as in
            ' iCenterAcPromotionPlanSchStock.
            objSQLStringBuilder.AppendLine("[DiscountTypeForMember] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValueForMember] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountAmountForMember] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountRoundingMethodForMember] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[PosPromoMemberPrice] [numeric](18, 2) NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionMemberGroupPlanSchStock, with four discount levels in place of a
    ''' single DiscountValue.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMemberGroupPlanSchStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMemberGroupPlanSchStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionMemberGroupPlanSchStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMemberGroupPlanSchStock](")
            ' The row ID is not declared as a key.
            objSQLStringBuilder.AppendLine("[AcPromotionMemberGroupPlanSchStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionMemberGroupPlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionMemberGroupPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            ' Four level values replace the single DiscountValue of
            ' iCenterAcPromotionPlanSchStock. Each is NOT NULL, so unused levels still need a
            ' value such as 0.
            objSQLStringBuilder.AppendLine("[DiscountValueLevel1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValueLevel2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValueLevel3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValueLevel4] [numeric](18, 2) NOT NULL,")
            ' A single DiscountAmount remains alongside the four level values.
            objSQLStringBuilder.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default, unlike the four columns after it.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")

            ' These defaults apply when an insert omits the column: 0 for the quantity limits and
            ' 'N' for the reset flags.
            objSQLStringBuilder.AppendLine("[LimitedQtyByLocation] [int] NOT NULL DEFAULT 0,")
            ' LimitedQtyByMember becomes 0 when an insert omits it.
            objSQLStringBuilder.AppendLine("[LimitedQtyByMember] [int] NOT NULL DEFAULT 0,")
            objSQLStringBuilder.AppendLine("[ResetQtyByLocation] [nvarchar](1) NOT NULL DEFAULT 'N',")
            ' Last column. It defaults to 'N' when omitted.
            objSQLStringBuilder.AppendLine("[ResetQtyByMember] [nvarchar](1) NOT NULL DEFAULT 'N'")

            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionMemberGroupPlanAdhStock. Its columns mirror the Sch variant apart
    ''' from the Adh ID and batch-ID names.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMemberGroupPlanAdhStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMemberGroupPlanAdhStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionMemberGroupPlanAdhStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMemberGroupPlanAdhStock](")
            ' Only this ID and the batch ID below use Adh where the Sch table uses Sch.
            objSQLStringBuilder.AppendLine("[AcPromotionMemberGroupPlanAdhStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionMemberGroupPlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionMemberGroupPlanAdhPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            ' Like the Sch table, the four levels are NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[DiscountValueLevel1] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValueLevel2] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValueLevel3] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValueLevel4] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL,")

            ' The same defaults as the Sch table apply when the column is omitted.
            objSQLStringBuilder.AppendLine("[LimitedQtyByLocation] [int] NOT NULL DEFAULT 0,")
            objSQLStringBuilder.AppendLine("[LimitedQtyByMember] [int] NOT NULL DEFAULT 0,")
            objSQLStringBuilder.AppendLine("[ResetQtyByLocation] [nvarchar](1) NOT NULL DEFAULT 'N',")
            ' Last column, matching the end of the Sch table.
            objSQLStringBuilder.AppendLine("[ResetQtyByMember] [nvarchar](1) NOT NULL DEFAULT 'N'")

            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionMixMatchPlanSchStock. It holds only which barcodes belong to a
    ''' plan batch and carries no price or discount columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMixMatchPlanSchStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMixMatchPlanSchStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionMixMatchPlanSchStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMixMatchPlanSchStock](")
            ' The row ID is not declared as a key.
            objSQLStringBuilder.AppendLine("[AcPromotionMixMatchPlanSchStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionMixMatchPlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionMixMatchPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            ' There is no key, so one barcode can appear in several rows of the same batch.
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionRangeDiscPlanSchStock. Like the mix-and-match table, it holds
    ''' barcode membership only.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionRangeDiscPlanSchStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionRangeDiscPlanSchStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionRangeDiscPlanSchStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionRangeDiscPlanSchStock](")
            ' Same column layout as the mix-and-match table, with RangeDisc in the ID names.
            objSQLStringBuilder.AppendLine("[AcPromotionRangeDiscPlanSchStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionRangeDiscPlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionRangeDiscPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            ' There is no key, so duplicate barcodes within a batch are accepted.
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds iCenterAcPromotionBuyAndFreePlanSchStock. Each row pairs a bought barcode and
    ''' quantity with a free barcode and quantity.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionBuyAndFreePlanSchStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionBuyAndFreePlanSchStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionBuyAndFreePlanSchStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionBuyAndFreePlanSchStock](")
            ' The row ID is not declared as a key.
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanSchStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            ' Both quantities are ints, so only whole-unit buy and free counts can be staged.
            objSQLStringBuilder.AppendLine("[QuantityBuy] [int] NOT NULL,")
            ' QuantityFree is required, so a row needs a count even when it is 0.
            objSQLStringBuilder.AppendLine("[QuantityFree] [int] NOT NULL,")
            ' StockBarcodeFree is NOT NULL, so every row names a free item, even one with the same
            ' barcode as StockBarcode.
            objSQLStringBuilder.AppendLine("[StockBarcodeFree] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionBuyAndFreePlanStockBuy. Its batch column is named
    ''' AcPromotionBuyAndFreePlanSchPromoMBatchID, the same name the Sch and StockFree tables use.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionBuyAndFreePlanStockBuy()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionBuyAndFreePlanStockBuy]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionBuyAndFreePlanStockBuy]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionBuyAndFreePlanStockBuy](")
            ' The ID column carries StockBuy in its name, while the batch column below does not.
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanStockBuyID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            ' Barcode membership only. This table has no quantity columns.
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionBuyAndFreePlanStockFree. It has the same shape as the StockBuy
    ''' table.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionBuyAndFreePlanStockFree()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionBuyAndFreePlanStockFree]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionBuyAndFreePlanStockFree]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionBuyAndFreePlanStockFree](")
            ' The ID column carries StockFree in its name. The remaining columns match the
            ' StockBuy table.
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanStockFreeID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionBuyAndFreePlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            ' Barcode membership only, with no quantity or price columns.
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionAddOnPlanSchStock. StockBarcodeAddOn names the add-on item tied
    ''' to StockBarcode.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionAddOnPlanSchStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionAddOnPlanSchStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionAddOnPlanSchStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionAddOnPlanSchStock](")
            ' The row ID is not declared as a key.
            objSQLStringBuilder.AppendLine("[AcPromotionAddOnPlanSchStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionAddOnPlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionAddOnPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            ' StockBarcodeAddOn is NOT NULL and nvarchar(40), the same size as StockBarcode.
            objSQLStringBuilder.AppendLine("[StockBarcodeAddOn] [nvarchar](40) NOT NULL,")
            ' The price and discount columns after this one follow the same order as in
            ' iCenterAcPromotionPlanSchStock.
            objSQLStringBuilder.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            ' POSPromoPrice is required and keeps two decimals.
            objSQLStringBuilder.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds iCenterAcPromotionPwpPlanSchStock. It adds PwpValidAmount to the usual discount
    ''' columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPwpPlanSchStock()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPwpPlanSchStock]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[iCenterAcPromotionPwpPlanSchStock]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDrop = New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDrop.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPwpPlanSchStock](")
            ' The row ID is not declared as a key.
            objSQLStringBuilder.AppendLine("[AcPromotionPwpPlanSchStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionPwpPlanID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcPromotionPwpPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[StockBarcode] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            ' PwpValidAmount sits between DiscountRoundingMethod and POSPromoPrice, so a loader
            ' that matches columns by ordinal must place it there.
            objSQLStringBuilder.AppendLine("[PwpValidAmount] [numeric](18, 2) NOT NULL,")
            ' POSPromoPrice is required and keeps two decimals.
            objSQLStringBuilder.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")
            objSQLStringBuilder.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[CreateDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[EditBy] [nvarchar](20) NULL,")
            objSQLStringBuilder.AppendLine("[EditDate] [datetime] NULL,")
            ' Stamp is NOT NULL with no default.
            objSQLStringBuilder.AppendLine("[Stamp] [int] NOT NULL")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds DynaModAcStockPriceBookD, the staging copy of the price book lines.
    ''' </summary>
    Public Sub DropAndCreateTableDynaModAcStockPriceBookD()
        Dim objSQLStringBuilder As New StringBuilder
        Try
            ' Same guarded drop as the other staging tables.
            objSQLStringBuilder.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStockPriceBookD]') AND type in (N'U'))")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("DROP Table [dbo].[DynaModAcStockPriceBookD]")
            objSQLStringBuilder.AppendLine("END")
            Dim objSQLCommandDROP As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            objSQLCommandDROP.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
        objSQLStringBuilder.Length = 0
        Try
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[DynaModAcStockPriceBookD](")
            ' The line ID is not declared as a key, unlike AcStockPriceBookDID in
            ' CreatePriceBook's table.
            objSQLStringBuilder.AppendLine("[AcStockPriceBookDID] [nvarchar](40) NOT NULL,")
            ' nvarchar(20), the size of the AcStockPriceBookM key created by CreatePriceBook.
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            ' This staging column keeps four decimals, but AcStockPriceBookD in CreatePriceBook
            ' keeps two. A staged 12.3456 stored there becomes 12.35.
            objSQLStringBuilder.AppendLine("[PriceBookPrice] [numeric](18, 4) NOT NULL,")
            ' A required one-character flag, and the last column.
            objSQLStringBuilder.AppendLine("[PriceBookIsTaxInclusive] [nvarchar](1) NOT NULL")

            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' The create result is not checked or reported.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates AcStockPriceBookM and AcStockPriceBookD only when they are missing, and adds
    ''' AcCard.AcStockPriceBookMID only when dbo.mxTOFExist returns 0 for it. Unlike the
    ''' DropAndCreate methods, it never removes data, so it can run on every start.
    ''' </summary>
    Public Sub CreatePriceBook()
        Dim objSQLStringBuilder As New StringBuilder
        ' The whole batch is built and sent inside this single Try, and any exception from sending
        ' it is ignored.
        Try
            ' If the table already exists, nothing inside this block runs, so an older table with
            ' a different shape is left as it is.
            objSQLStringBuilder.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcStockPriceBookM]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            ' BEGIN and End group the CREATE under the IF, so it runs only when the table is
            ' missing.
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[AcStockPriceBookM](")
            ' The master key is nvarchar(20), matching AcStockPriceBookMID in AcCard and in the
            ' staging tables.
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) Not NULL,")
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMDesc] [nvarchar](100) Not NULL,")
            ' The three flags are required single characters.
            objSQLStringBuilder.AppendLine("[IsApplyToAllCustomer] [nvarchar](1) Not NULL,")
            objSQLStringBuilder.AppendLine("[IsActive] [nvarchar](1) Not NULL,")
            objSQLStringBuilder.AppendLine("[IsPriceExclusive] [nvarchar](1) Not NULL")
            ' A clustered primary key on AcStockPriceBookMID, so two books with the same ID are
            ' rejected and rows are stored in ID order.
            objSQLStringBuilder.AppendLine("Constraint [PK_AcStockPriceBookM] PRIMARY KEY CLUSTERED ")
            objSQLStringBuilder.AppendLine("(")
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] Asc")
            ' IGNORE_DUP_KEY = OFF makes a duplicate key raise an error instead of silently
            ' dropping the row.
            objSQLStringBuilder.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            objSQLStringBuilder.AppendLine("End")
            ' The blank line only separates the statements within the batch text.
            objSQLStringBuilder.AppendLine("")
            ' This test runs whether or not the master table was just created, so each table is
            ' created on its own when missing.
            objSQLStringBuilder.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcStockPriceBookD]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[AcStockPriceBookD](")
            objSQLStringBuilder.AppendLine("[AcStockPriceBookDID] [nvarchar](40) Not NULL,")
            ' No foreign key links this column to AcStockPriceBookM, so a detail line can name a
            ' book that does not exist.
            objSQLStringBuilder.AppendLine("[AcStockPriceBookMID] [nvarchar](20) Not NULL,")
            objSQLStringBuilder.AppendLine("[AcCompanyID] [nvarchar](20) Not NULL,")
            objSQLStringBuilder.AppendLine("[AcStockID] [nvarchar](40) Not NULL,")
            objSQLStringBuilder.AppendLine("[AcStockUOMID] [nvarchar](20) Not NULL,")
            objSQLStringBuilder.AppendLine("[PriceBookPrice] [numeric](18, 2) Not NULL,")
            ' A required one-character flag.
            objSQLStringBuilder.AppendLine("[PriceBookIsTaxInclusive] [nvarchar](1) Not NULL,")
            ' Keyed on AcStockPriceBookDID alone, so the same stock and UOM can appear twice
            ' within one book.
            objSQLStringBuilder.AppendLine("Constraint [PK_AcStockPriceBookD] PRIMARY KEY CLUSTERED ")
            objSQLStringBuilder.AppendLine("(")
            objSQLStringBuilder.AppendLine("[AcStockPriceBookDID] Asc")
            objSQLStringBuilder.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            objSQLStringBuilder.AppendLine("End")
            objSQLStringBuilder.AppendLine("")
            ' The new AcCard column is nullable with no default, so existing customers get NULL.
            objSQLStringBuilder.AppendLine("If (dbo.mxTOFExist('AcCard','AcStockPriceBookMID',1) = 0) BEGIN")
            ' This step needs the scalar function dbo.mxTOFExist in the POS database.
            ' AlterTableAcCSMSurveyResult and IsPOSTableExists call the same function.
            objSQLStringBuilder.AppendLine("Alter Table AcCard")
            objSQLStringBuilder.AppendLine("Add AcStockPriceBookMID NVARCHAR(20) NULL")
            ' Closes the conditional ALTER, which runs only while the function reports 0 for the
            ' column.
            objSQLStringBuilder.AppendLine("End")

            ' All three steps go to the server as one batch.
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' Sent once. A failure is swallowed, so callers such as NewDBStructure carry on.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates AcClientSocketSyncAs and AcClientSocketLog only when each is missing. Their
    ''' defaults, description and indexes are created only together with their table.
    ''' </summary>
    Public Sub CreateAcClientSocketSyncAs()

        Dim objSQLStringBuilder As New StringBuilder
        ' One Try around both table blocks and their single execute.
        Try
            ' Uses the same OBJECTPROPERTY IsUserTable test as CreatePriceBook.
            objSQLStringBuilder.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketSyncAs]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[AcClientSocketSyncAs](")
            ' The row ID is nvarchar(40) and becomes the clustered primary key below.
            objSQLStringBuilder.AppendLine("[AcClientSocketSyncAsID] [nvarchar](40) NOT NULL,")
            objSQLStringBuilder.AppendLine("[AcClientSocketID] [nvarchar](40) NOT NULL,")
            ' AcClientSocketSyncID is nvarchar(20) and is paired with AcClientSocketID in the
            ' unique index below.
            objSQLStringBuilder.AppendLine("[AcClientSocketSyncID] [nvarchar](20) NOT NULL,")
            ' The run interval is a whole number of minutes.
            objSQLStringBuilder.AppendLine("[SyncAutoRunInMinute] [int] NOT NULL,")
            objSQLStringBuilder.AppendLine("[SyncAutoRunEnabled] [nvarchar](1) NOT NULL,")
            ' The three sync timestamps are nullable, so a row can exist before its first run.
            objSQLStringBuilder.AppendLine("[SyncDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[SyncStartTime] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[SyncEndTime] [datetime] NULL,")
            ' SyncStatus holds at most 10 characters.
            objSQLStringBuilder.AppendLine("[SyncStatus] [nvarchar](10) NULL,")
            objSQLStringBuilder.AppendLine("[SyncTriggerMethod] [nvarchar](20) NULL,")
            ' SyncLog is nvarchar(max), so long logs are never cut off by the column.
            objSQLStringBuilder.AppendLine("[SyncLog] [nvarchar](max) NULL,")
            ' Clustered on the row ID, so the row ID alone decides how rows are ordered on disk.
            objSQLStringBuilder.AppendLine("CONSTRAINT [PK_AcClientSocketSyncAs] PRIMARY KEY CLUSTERED ")
            objSQLStringBuilder.AppendLine("(")
            objSQLStringBuilder.AppendLine("[AcClientSocketSyncAsID] ASC")
            objSQLStringBuilder.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            ' The named defaults make a new sync row run automatically every 60 minutes when an
            ' insert omits these two columns.
            objSQLStringBuilder.AppendLine("ALTER TABLE [dbo].[AcClientSocketSyncAs] ADD  CONSTRAINT [DF_AcClientSocketSyncAs_SyncAutoRunInMinute]  DEFAULT ((60)) FOR [SyncAutoRunInMinute]")
            ' The second named default, so a row that omits SyncAutoRunEnabled gets 'Y'.
            objSQLStringBuilder.AppendLine("ALTER TABLE [dbo].[AcClientSocketSyncAs] ADD  CONSTRAINT [DF_AcClientSocketSyncAs_SyncAutoRunEnabled]  DEFAULT (N'Y') FOR [SyncAutoRunEnabled]")
            ' The description lists the expected SyncTriggerMethod values. It documents them only
            ' and does not restrict what can be stored.
            objSQLStringBuilder.AppendLine("EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'AUTO; MANUAL; MANUAL DOWNLOAD ALL; MANUAL UPDATE' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'AcClientSocketSyncAs', @level2type=N'COLUMN',@level2name=N'SyncTriggerMethod'")
            ' Unique on socket plus sync ID, so each socket has at most one row per sync kind and
            ' a second insert for the same pair fails.
            objSQLStringBuilder.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_AcClientSocketSyncAs] ON [dbo].[AcClientSocketSyncAs]")
            objSQLStringBuilder.AppendLine("(")
            objSQLStringBuilder.AppendLine("[AcClientSocketID] ASC,")
            objSQLStringBuilder.AppendLine("[AcClientSocketSyncID] ASC")
            objSQLStringBuilder.AppendLine(") WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            objSQLStringBuilder.AppendLine("END")
            objSQLStringBuilder.AppendLine("")

            ' Checked independently of AcClientSocketSyncAs, so a database that already has one of
            ' the tables still gets the other.
            objSQLStringBuilder.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketLog]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            objSQLStringBuilder.AppendLine("BEGIN")
            objSQLStringBuilder.AppendLine("CREATE TABLE [dbo].[AcClientSocketLog](")
            ' The server assigns log IDs, so inserts must leave this column out.
            objSQLStringBuilder.AppendLine("[AcClientSocketLogID] [bigint] IDENTITY(1,1) NOT NULL,")
            ' LogDate and LogDateTime are separate nullable datetimes, and the first index below
            ' covers LogDate only.
            objSQLStringBuilder.AppendLine("[LogDate] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[LogDateTime] [datetime] NULL,")
            objSQLStringBuilder.AppendLine("[LogTitle] [nvarchar](100) NULL,")
            objSQLStringBuilder.AppendLine("[LogTaskID] [nvarchar](40) NULL,")
            objSQLStringBuilder.AppendLine("[LogBatchID] [nvarchar](40) NULL,")
            ' LogBatchComplete is a nullable one-character flag.
            objSQLStringBuilder.AppendLine("[LogBatchComplete] [nvarchar](1) NULL,")
            objSQLStringBuilder.AppendLine("[LogBatchCompleteDate] [datetime] NULL,")
            ' LogMessage is nvarchar(max) and nullable.
            objSQLStringBuilder.AppendLine("[LogMessage] [nvarchar](max) NULL,")
            ' Clustered on the identity column, so new log rows are added at the end of the index.
            objSQLStringBuilder.AppendLine("CONSTRAINT [PK_AcClientSocketLog] PRIMARY KEY CLUSTERED  ")
            objSQLStringBuilder.AppendLine("(")
            objSQLStringBuilder.AppendLine("[AcClientSocketLogID] ASC")
            objSQLStringBuilder.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            objSQLStringBuilder.AppendLine(") ON [PRIMARY]")
            ' These three indexes support lookups by log date, task ID and batch ID.
            objSQLStringBuilder.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog] ON [dbo].[AcClientSocketLog]")
            objSQLStringBuilder.AppendLine("(")
            objSQLStringBuilder.AppendLine("[LogDate] ASC")
            objSQLStringBuilder.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            objSQLStringBuilder.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog_1] ON [dbo].[AcClientSocketLog]")
            objSQLStringBuilder.AppendLine("(")
            objSQLStringBuilder.AppendLine("[LogTaskID] ASC")
            objSQLStringBuilder.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            objSQLStringBuilder.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog_2] ON [dbo].[AcClientSocketLog]")
            objSQLStringBuilder.AppendLine("(")
            objSQLStringBuilder.AppendLine("[LogBatchID] ASC")
            objSQLStringBuilder.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            objSQLStringBuilder.AppendLine("END")
            objSQLStringBuilder.AppendLine("")

            ' Both table blocks are sent as one batch.
            Dim objSQLCommandCREATE As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' Failures are swallowed, so the caller is not told whether either table now exists.
            objSQLCommandCREATE.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds AcCSMSurveyResult.IsSync when dbo.mxTOFExist returns 0 for it.
    ''' </summary>
    Public Sub AlterTableAcCSMSurveyResult()
        Dim objSQLStringBuilder As New StringBuilder
        ' A single Try around the one conditional ALTER.
        Try
            ' Called as ('AcCSMSurveyResult','IsSync',1). IsPOSTableExists calls the same function
            ' with an empty column name and 0.
            objSQLStringBuilder.AppendLine("IF (dbo.mxTOFExist('AcCSMSurveyResult','IsSync',1) = 0) BEGIN")
            objSQLStringBuilder.AppendLine("Alter Table AcCSMSurveyResult")
            ' A nullable column added with a DEFAULT but without WITH VALUES leaves existing rows
            ' NULL. Only later inserts that omit it get 'N'.
            objSQLStringBuilder.AppendLine("Add IsSync nvarchar(1) NULL DEFAULT 'N'")
            objSQLStringBuilder.AppendLine("END")

            ' The variable name says ALTER, and the batch is the conditional ALTER built above.
            Dim objSQLCommandALTER As New SmartSQLClientCommand(objSQLStringBuilder.ToString)
            ' Errors are swallowed, as in the DDL methods.
            objSQLCommandALTER.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the two create-if-missing schema steps in order. Neither drops data, so calling this
    ''' again does no harm.
    ''' </summary>
    Public Sub NewDBStructure()
        ' Runs first, so the price book tables and the AcCard column are handled before the socket
        ' tables.
        Me.CreatePriceBook()
        ' Runs even when CreatePriceBook failed, because that method swallows its own errors.
        Me.CreateAcClientSocketSyncAs()


    End Sub

    ''' <summary>
    ''' True only when dbo.mxTOFExist returns 1 for the table name; no row gives False.
    ''' </summary>
    Public Function IsPOSTableExists(ByVal paramTableName As String) As Boolean
        ' Single quotes are doubled before the name goes into the SQL text, so O'Brien is sent as
        ' 'O''Brien'. Nothing becomes an empty string.
        Dim objCmd As New SmartSQLClientCommand(String.Format("SELECT dbo.mxTOFExist('{0}','',0) As IsTableExists", If(paramTableName, "").Replace("'", "''")))
        ' Uses the overload without an error list.
        Dim dtResult As DataTable = objCmd.ExecuteDataTable()
        Dim blnReturnValue As Boolean
        ' An empty result takes the early Return False below.
        If dtResult.Rows.Count > 0 Then
            ' Convert.ToInt16 throws on a NULL result, so that case reaches the caller as an
            ' exception.
            blnReturnValue = Convert.ToInt16(dtResult.Rows(0).Item(0)) = 1
        Else
            ' No row at all is treated the same as a result other than 1.
            Return False
        End If
        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Async form of ExecuteNonQuery(cmd). It has the same contract: a new connection is disposed
    ''' on exit, CommandTimeout is forced to 900 seconds, and failures come back in the returned
    ''' list.
    ''' </summary>
    Public Async Function ExecuteNonQueryAsync(ByVal cmd As SqlClient.SqlCommand) As Task(Of SmartAccErrMsgList)
        ' A new list per call, as in the synchronous overloads.
        Dim objReturnValue As New SmartAccErrMsgList
        Try
            ' A new connection per call, built from the property so the embedded fallback applies.
            Using cmnConnection As New SqlClient.SqlConnection(Me.SmartSQLClientConnectionString)
                cmd.Connection = cmnConnection
                cmd.CommandTimeout = 900
                ' ConfigureAwait(False) resumes on a thread-pool thread, so a UI-thread caller
                ' that blocks on the result does not deadlock on its own context.
                Await cmnConnection.OpenAsync.ConfigureAwait(False)
                ' The rows-affected count is discarded.
                Await cmd.ExecuteNonQueryAsync.ConfigureAwait(False)
            End Using
        Catch dbEx As Exception
            ' SQL and connection errors, thrown before or after either await, complete the Task
            ' normally with one entry instead of faulting it.
            objReturnValue.Add(dbEx.ToString)
        End Try
        ' An empty list means success.
        Return objReturnValue
    End Function

    ''' <summary>
    ''' Text-batch form of ExecuteNonQueryAsync. Failures come back in the returned list rather than
    ''' being thrown.
    ''' </summary>
    Public Async Function ExecuteNonQueryAsync(ByVal strSQL As String) As Task(Of SmartAccErrMsgList)
        Dim objReturnValue As New SmartAccErrMsgList
        Try
            ' A new connection from the property, as in the other per-call helpers.
            Using cmnConnection = New SqlConnection(Me.SmartSQLClientConnectionString)
                ' The command is nested inside the connection's Using, so it is disposed first.
                Using cmd As New SqlCommand(strSQL, cmnConnection)
                    cmd.CommandType = CommandType.Text
                    ' Gives the statement up to 900 seconds, overriding the 30-second SqlCommand
                    ' default.
                    cmd.CommandTimeout = 900
                    Await cmnConnection.OpenAsync.ConfigureAwait(False)
                    Await cmd.ExecuteNonQueryAsync.ConfigureAwait(False)
                End Using
            End Using
        Catch dbEx As Exception
            ' Captures the full ToString text, as in every ExecuteNonQuery form.
            objReturnValue.Add(dbEx.ToString)
        End Try
        ' An empty list means success.
        Return objReturnValue
    End Function


    ''' <summary>
    ''' Only the open is asynchronous. Fill runs synchronously on whatever thread resumes after the
    ''' await. Exceptions propagate, and a batch with no result set makes Tables(0) throw.
    ''' </summary>
    Public Async Function ExecuteDataTableAsync(ByVal strSQL As String) As Task(Of DataTable)
        ' Built from the property, so the embedded fallback applies.
        Using thmConnQuery As New SqlConnection(Me.SmartSQLClientConnectionString)
            ' The adapter builds its SelectCommand from strSQL and this connection.
            Using da As New SqlDataAdapter(strSQL, thmConnQuery)
                da.SelectCommand.CommandType = CommandType.Text
                ' Gives Fill up to 900 seconds. Opening is bounded separately by the connect
                ' timeout.
                da.SelectCommand.CommandTimeout = 900
                Await thmConnQuery.OpenAsync.ConfigureAwait(False)
                Dim ds As New DataSet
                ' Fill leaves an already-open connection open. The enclosing Using closes it.
                da.Fill(ds)
                ' The adapter and connection are disposed as the Usings end, after Fill has loaded
                ' every row.
                Return ds.Tables(0)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs against sConnectionString, not this instance's string, with the default 30-second
    ''' command timeout. Exceptions propagate to the awaiting caller.
    ''' </summary>
    Public Async Function ExecuteAsync(ByVal sConnectionString As String, ByVal sSQL As String, ByVal ParamArray parameters() As SqlParameter) As Task(Of Integer)
        ' sConnectionString is used directly, with no fallback to the embedded string.
        Using cn As New SqlConnection(sConnectionString)
            ' The command is nested inside the connection's Using, so it is disposed first.
            Using cm As New SqlCommand(sSQL, cn)
                cm.CommandType = CommandType.Text
                ' When the caller passes no parameters, the ParamArray is an empty array rather
                ' than Nothing, so this check matters only when Nothing is passed explicitly.
                If Not parameters Is Nothing Then cm.Parameters.AddRange(parameters)
                ' A failure to open faults the returned Task instead of being caught.
                Await cn.OpenAsync.ConfigureAwait(False)
                ' Returns rows affected. A batch that sets NOCOUNT ON returns -1.
                Return Await cm.ExecuteNonQueryAsync.ConfigureAwait(False)
            End Using
        End Using
    End Function

End Class
