' Wraps SQL Server access behind one shared SmartSQLClient object that ReInitInstance builds from
' a connection string and Instance() hands out. The execute helpers either run on the shared open
' SmartSQLClientConnection or open a short-lived connection from its ConnectionString, and most of
' them return exception text in a SmartAccErrMsgList instead of throwing. The lookup methods read
' settings and client-socket rows. GetPOSSysParam and GetiCenterAcSystem store version text in
' SmartUpdaterInfo, which DropAndCreateTableAcStkAll_v02 compares later, so they must run first.
' The remaining methods drop and recreate staging tables, or add missing tables and columns, and
' discard any exception.
Imports System.Text
Imports System.Data.SqlClient

Public Class SmartSQLClient
    ''' <summary>
    ''' The single shared object returned by Instance(). ReInitInstance replaces it, and every
    ''' caller that asks Instance() afterwards gets the replacement.
    ''' </summary>
    Private Shared FInstance As SmartSQLClient
    ''' <summary>
    ''' Written only by the string constructor or by the property setter. The constructor reads it
    ''' once to build the connection, so changing it later does not alter an existing
    ''' SmartSQLClientConnection.
    ''' </summary>
    Private FSmartSQLClientConnectionString As String

    ''' <summary>
    ''' Setting this property only stores the text. It does not rebuild, close or reopen
    ''' SmartSQLClientConnection.
    ''' </summary>
    Public Property SmartSQLClientConnectionString() As String
        Get
            Return FSmartSQLClientConnectionString
        End Get
        Set(ByVal value As String)
            FSmartSQLClientConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' The long-lived connection of this instance. TestConnection leaves it open.
    ''' ExecuteNonQuery(cmd) and ExecuteDataTable run on it directly, and the other helpers only
    ''' copy its ConnectionString to open their own connections.
    ''' </summary>
    Private FSmartSQLClientConnection As SqlConnection

    Public Property SmartSQLClientConnection() As SqlConnection
        Get
            Return FSmartSQLClientConnection
        End Get
        Set(ByVal value As SqlConnection)
            ' Assigning a new connection does not close the one being replaced. ReInitInstance
            ' closes only the connection that is current when it runs.
            FSmartSQLClientConnection = value
        End Set
    End Property
    Private FSmartSQLClientCommand As SqlCommand
    Private FSmartSQLClientTransaction As SqlTransaction = Nothing
    Private FSmartSQLClientDataAdapter As SqlDataAdapter

    ''' <summary>
    ''' Used by Instance() when nothing has been initialised yet. It leaves the connection field
    ''' Nothing, so the members that touch SmartSQLClientConnection need ReInitInstance or the
    ''' property setter to run first.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' The string is stored before the connection is built because the next line reads it back
    ''' through the property. The SqlConnection constructor throws ArgumentException on a malformed
    ''' string, and that exception escapes to ReInitInstance.
    ''' </summary>
    Private Sub New(ByVal strConnectionString As String)
        FSmartSQLClientConnectionString = strConnectionString

        FSmartSQLClientConnection = New SqlConnection(SmartSQLClientConnectionString)
        ' The Boolean from TestConnection is ignored. Construction succeeds even when the server
        ' cannot be reached, and the object then holds a closed connection.
        TestConnection()
    End Sub

    ''' <summary>
    ''' Lazily creates the instance with the parameterless constructor. Called before any
    ''' ReInitInstance, it returns an object without a connection.
    ''' </summary>
    Public Shared Function Instance() As SmartSQLClient
        If FInstance Is Nothing Then
            FInstance = New SmartSQLClient
        End If

        Return FInstance
    End Function

    ''' <summary>
    ''' Rebuilds the shared instance from an explicit connection string. Later calls to Instance()
    ''' return the new object. References that callers kept to the old object still point at its
    ''' now-closed connection.
    ''' </summary>
    Public Shared Sub ReInitInstance(ByVal strConnectionString As String)
        If FInstance IsNot Nothing Then
            ' The null-conditional call skips Close when the old instance was made by the
            ' parameterless constructor and has no connection.
            FInstance.SmartSQLClientConnection?.Close()
            ' The field is cleared before the new object is constructed. If that construction
            ' throws, the field stays Nothing, and the next Instance() call creates an unconnected
            ' object.
            FInstance = Nothing
        End If

        FInstance = New SmartSQLClient(strConnectionString)
    End Sub

    ''' <summary>
    ''' Same rebuild as the overload above, but the connection string is taken from
    ''' SmartClientEmbeddedDB.Instance().POSDatabaseConnectionString each time this runs.
    ''' </summary>
    Public Shared Sub ReInitInstance()
        If FInstance IsNot Nothing Then
            FInstance.SmartSQLClientConnection?.Close()
            FInstance = Nothing
        End If

        FInstance = New SmartSQLClient(SmartClientEmbeddedDB.Instance().POSDatabaseConnectionString)
    End Sub


    ''' <summary>
    ''' Reopens the shared connection and reports whether the open worked. On True the connection is
    ''' left open for ExecuteNonQuery(cmd) and ExecuteDataTable.
    ''' </summary>
    Public Function TestConnection() As Boolean
        Dim blnResult As Boolean = False
        Try
            ' SqlConnection.Open throws InvalidOperationException on a connection that is already
            ' open, and Close on a closed connection does nothing. Closing first therefore makes
            ' this method repeatable and gives a freshly opened connection each time.
            SmartSQLClientConnection.Close()

            SmartSQLClientConnection.Open()

            ' Reached only when Open completed without an exception.
            blnResult = True
        Catch ex As Exception
            ' Any failure gives False with no detail: a missing connection
            ' (NullReferenceException), a network or login error, or a timeout.
            blnResult = False
        End Try
        Return blnResult
    End Function


    ''' <summary>
    ''' Despite the name, it does not look at SmartSQLClientConnection. It checks that the embedded
    ''' POS database can be opened at all, using a throwaway connection, and returns True only if
    ''' Open succeeded.
    ''' </summary>
    Public Function CheckConnectionIsOpen() As Boolean
        Dim boolResult As Boolean = False
        Try
            ' The Using block disposes the probe connection even when Open throws, so a failed
            ' check leaves no connection behind.
            Using sqlConnection As New SqlClient.SqlConnection(SmartClientEmbeddedDB.Instance.POSDatabaseConnectionString)
                sqlConnection.Open()
                sqlConnection.Close()
            End Using
            boolResult = True
        Catch ex As Exception
            boolResult = False
        End Try
        Return boolResult
    End Function

    ''' <summary>
    ''' Runs one statement on a fresh connection opened from the shared connection's
    ''' ConnectionString, so the shared connection's open state does not matter. Success is an empty
    ''' list. Each failure adds one entry holding the exception text, and nothing is thrown to the
    ''' caller.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal SQL As String) As SmartAccErrMsgList
        Dim itemZReport = New SmartAccErrMsgList

        Try
            ' Reading SmartSQLClientConnection.ConnectionString happens inside the Try. On an
            ' instance without a connection, the NullReferenceException is therefore also returned
            ' as a list entry.
            Using vSqlConnection As New SqlClient.SqlConnection(SmartSQLClientConnection.ConnectionString)
                Using cmd As New SqlClient.SqlCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = SQL
                    cmd.Connection = vSqlConnection
                    cmd.CommandTimeout = 900 ' Set the maximum timeout from 30 seconds to 15 minutes.

                    ' The connection is opened only after the command is fully configured. Leaving
                    ' the Using blocks disposes both the command and the connection, including
                    ' when ExecuteNonQuery throws.
                    vSqlConnection.Open()

                    cmd.ExecuteNonQuery()

                End Using
            End Using
        Catch ex As Exception
            ' Exception.ToString includes the type, the message and the stack trace, so the list
            ' entry is diagnostic text rather than a short message.
            itemZReport.Add(ex.ToString)
        End Try

        Return itemZReport

    End Function

    ''' <summary>
    ''' Executes a command the caller built, on the shared long-lived connection. The command's
    ''' Connection and CommandTimeout are overwritten. The command is not disposed here, so the
    ''' caller still owns it.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal cmd As SqlCommand) As SmartAccErrMsgList
        Dim itemZReport = New SmartAccErrMsgList
        Try
            ' SqlCommand.ExecuteNonQuery requires an open connection. This overload therefore
            ' depends on TestConnection having left SmartSQLClientConnection open. A closed
            ' connection produces an InvalidOperationException, which ends up in the returned
            ' list.
            cmd.Connection = SmartSQLClientConnection
            cmd.CommandTimeout = 900 ' Set the maximum timeout from 30 seconds to 15 minutes.
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            itemZReport.Add(ex.ToString)
        End Try
        Return itemZReport
    End Function


    ''' <summary>
    ''' Runs a parameterised query on a thread-pool thread through Task.Run and returns every result
    ''' set as a DataSet. It uses the connection string passed in, not this instance's connection.
    ''' Exceptions are not caught; they surface when the task is awaited.
    ''' </summary>
    Public Function GetDataSetAsync(ByVal sConnectionString As String, ByVal sSQL As String, ByVal ParamArray parameters() As SqlParameter) As Task(Of DataSet)
        Return Task.Run(Function()
                            Using cn As New SqlClient.SqlConnection(sConnectionString)
                                Using da As New SqlClient.SqlDataAdapter(sSQL, cn)
                                    da.SelectCommand.CommandType = CommandType.Text
                                    ' A ParamArray called with no arguments receives an empty
                                    ' array. Nothing arrives only when the caller passes Nothing
                                    ' explicitly, and this check covers that case. A SqlParameter
                                    ' can belong to only one parameter collection at a time, so
                                    ' the same objects cannot be reused while this command holds
                                    ' them.
                                    If (parameters IsNot Nothing) Then
                                        da.SelectCommand.Parameters.AddRange(parameters)
                                    End If

                                    Dim ds As New DataSet
                                    ' Fill opens the closed connection itself and closes it
                                    ' afterwards. No CommandTimeout is set here, so the SqlCommand
                                    ' default of 30 seconds applies, unlike the 900 seconds used
                                    ' by the other helpers.
                                    da.Fill(ds)
                                    Return ds
                                End Using
                            End Using
                        End Function)

    End Function

    ''' <summary>
    ''' Runs a query on the shared connection and returns only the first result set. There is no
    ''' Try, so SQL errors and a missing connection propagate to the caller.
    ''' </summary>
    Public Function ExecuteDataTable(ByVal strSQL As String) As DataTable
        Using ds As New DataSet()

            Dim SmartSQLClientCommand As New SqlCommand
            ' SqlDataAdapter.Fill opens the connection if it is closed and returns it to its
            ' previous state afterwards. This method therefore works whether or not TestConnection
            ' left the shared connection open.
            SmartSQLClientCommand.Connection = Me.SmartSQLClientConnection
            SmartSQLClientCommand.CommandTimeout = 900 ' Set the maximum timeout from 30 seconds to 15 minutes.

            With SmartSQLClientCommand
                .CommandText = strSQL
                Using vSqlDataAdapter As New SqlDataAdapter(SmartSQLClientCommand)
                    vSqlDataAdapter.Fill(ds)
                End Using
            End With

            ' The SQL must produce at least one result set. A statement that returns none leaves
            ' the DataSet without tables, and Tables(0) throws. Any further result sets are
            ' ignored.
            Return ds.Tables(0)
        End Using
    End Function

    ''' <summary>
    ''' Returns DownCounter from the first SysSetting row as text, or an empty string when the table
    ''' has no rows. The query runs through SmartSQLClientCommand rather than through this object's
    ''' helpers.
    ''' </summary>
    Public Function GetPOSCounterDownload() As String
        Dim StrResult = ""
        Dim itemIMSReceived = New SmartAccErrMsgList
        Dim vSmartSQLClientCommand As New SmartSQLClientCommand("Select DownCounter From SysSetting")
        ' itemIMSReceived collects errors from the query, but nothing reads it afterwards. A
        ' failed query therefore looks the same as whatever table ExecuteDataTable hands back.
        Dim dt As DataTable = vSmartSQLClientCommand.ExecuteDataTable(itemIMSReceived)

        If dt.Rows.Count > 0 Then
            ' Only the first column of the first row is used. Any extra rows are ignored.
            StrResult = dt.Rows(0).Item(0).ToString
        Else
            Return ""
        End If

        Return StrResult
    End Function
    ''' <summary>
    ''' Same pattern as GetPOSCounterDownload, but for UpCounter, and it calls the ExecuteDataTable
    ''' overload that takes no error list.
    ''' </summary>
    Public Function GetPOSCounterUpload() As String
        Dim StrResult = ""

        Dim vSmartSQLClientCommand As New SmartSQLClientCommand("Select UpCounter From SysSetting")
        Dim dt As DataTable = vSmartSQLClientCommand.ExecuteDataTable()

        If dt.Rows.Count > 0 Then
            StrResult = dt.Rows(0).Item(0).ToString
        Else
            Return ""
        End If

        Return StrResult
    End Function

    ''' <summary>
    ''' Two queries run in sequence. GetPOSCounterUpload runs first, and its result becomes the
    ''' AcLocationID filter for the AcLocation lookup. The AcCompanyID of the matching row is
    ''' returned as text.
    ''' </summary>
    Public Function GetPOSCounterCompanyUpload() As String
        Dim StrResult = ""
        Dim itemIMSReceived = New SmartAccErrMsgList
        Dim vSmartSQLClientCommand As New SmartCommand("Select AcCompanyID From AcLocation WHERE AcLocationID = @AcLocationID#s")
        ' GetPOSCounterUpload is evaluated before the parameter is set. An empty SysSetting
        ' therefore yields an empty-string location ID.
        vSmartSQLClientCommand.SetParameter("AcLocationID", GetPOSCounterUpload)
        Dim dt As DataTable = vSmartSQLClientCommand.ExecuteDataTable(itemIMSReceived)
        ' No row count is checked. When no AcLocation row matches, Rows.Item(0) throws, and the
        ' exception propagates to the caller.
        StrResult = dt.Rows.Item(0).Item(0).ToString


        Return StrResult
    End Function


    ''' <summary>
    ''' Maps a client-socket ID to its AcLocationID through AcClientSocket. As in the method above,
    ''' a missing row makes Rows.Item(0) throw instead of returning an empty string.
    ''' </summary>
    Public Function GetAcLocationByClientSocketID(ByVal strAcClientSocketID As String) As String
        Dim StrResult = ""
        Dim itemIMSReceived = New SmartAccErrMsgList
        Dim vSmartSQLClientCommand As New SmartCommand("Select AcLocationID From AcClientSocket WHERE AcClientSocketID = @AcClientSocketID#s")
        vSmartSQLClientCommand.SetParameter("AcClientSocketID", strAcClientSocketID)
        Dim dt As DataTable = vSmartSQLClientCommand.ExecuteDataTable(itemIMSReceived)
        StrResult = dt.Rows.Item(0).Item(0).ToString

        Return StrResult
    End Function

    ''' <summary>
    ''' Looks up the company, location and terminal of one client socket and returns them through
    ''' the ByRef arguments. The Boolean result says whether a row was found.
    ''' </summary>
    Public Function GetCompanyLocationTerminalByClientSocketID(ByVal paramAcClientSocketID As String, ByRef paramAcCompanyID As String _
                       , ByRef paramAcLocationID As String, ByRef paramAcTerminalID As String) As Boolean
        ' Assigning to the function name sets the return value without leaving the function.
        ' Everything below either keeps False or switches it to True.
        GetCompanyLocationTerminalByClientSocketID = False
        Dim itemIMSReceived = New SmartAccErrMsgList
        Dim vSmartSQLClientCommand As New SmartCommand("Select AcCompanyID, AcLocationID, TerminalID From AcClientSocket WHERE AcClientSocketID = @AcClientSocketID#s")
        vSmartSQLClientCommand.SetParameter("AcClientSocketID", paramAcClientSocketID)
        Dim dt As DataTable = vSmartSQLClientCommand.ExecuteDataTable(itemIMSReceived)

        If dt IsNot Nothing Then
            ' The three ByRef outputs are written only when a row exists. Otherwise the caller's
            ' variables keep the values they were passed in with.
            If dt.Rows.Count > 0 Then
                GetCompanyLocationTerminalByClientSocketID = True
                ' Columns are read by name, so the SELECT list must keep these aliases. Database
                ' NULLs become empty strings through ToString.
                paramAcCompanyID = dt.Rows(0)("AcCompanyID").ToString()
                paramAcLocationID = dt.Rows(0)("AcLocationID").ToString()
                paramAcTerminalID = dt.Rows(0)("TerminalID").ToString()
            Else
                GetCompanyLocationTerminalByClientSocketID = False
            End If
        Else
            GetCompanyLocationTerminalByClientSocketID = False
        End If
    End Function


    ''' <summary>
    ''' Calls a stored procedure for this socket, location and terminal and returns True when its
    ''' first row reports backup as enabled. The whole result table is also handed back through
    ''' paramDtResult for callers that need more columns.
    ''' </summary>
    Public Function GetPOSDataIsBackupEnabled(ByVal paramAcClientSocketID As String, ByVal paramAcCompanyID As String _
     , ByVal paramAcLocationID As String, ByVal paramAcTerminalID As String _
     , ByRef paramDtResult As DataTable) As Boolean
        GetPOSDataIsBackupEnabled = False
        Dim itemIMSReceived = New SmartAccErrMsgList
        ' The three values are bound as parameters in the order the procedure call lists them.
        ' Their order must match the stored procedure's parameter order.
        Dim vSmartSQLClientCommand As New SmartCommand("EXEC pfAcClientSocketBackupPOSAddNewUpdateExists @AcClientSocketID#s, @AcLocationID#s, @AcTerminalID#s")
        vSmartSQLClientCommand.SetParameter("AcClientSocketID", paramAcClientSocketID)
        vSmartSQLClientCommand.SetParameter("AcLocationID", paramAcLocationID)
        vSmartSQLClientCommand.SetParameter("AcTerminalID", paramAcTerminalID)
        Dim dt As DataTable = vSmartSQLClientCommand.ExecuteDataTable(itemIMSReceived)
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                ' String.Equals is an ordinal, case-sensitive comparison, so only exactly "Y"
                ' enables backup. For example, "y" or "Y " returns False. A result without an
                ' IsBackupEnabled column throws.
                GetPOSDataIsBackupEnabled = dt.Rows(0)("IsBackupEnabled").ToString().Equals("Y")
            Else
                GetPOSDataIsBackupEnabled = False
            End If
            ' The table is handed back even when it has no rows. When dt is Nothing, paramDtResult
            ' keeps whatever the caller passed in.
            paramDtResult = dt
        Else
            GetPOSDataIsBackupEnabled = False
        End If
    End Function

    ''' <summary>
    ''' Records the end of a backup run through a stored procedure. The error flag and log are
    ''' derived from paramERscMaster, and any failure of this call is then appended to the same
    ''' list.
    ''' </summary>
    Public Sub DoSetAcClientSocketBackupPOSSetProcessEnd(ByVal paramAcClientSocketID As String, ByVal paramAcCompanyID As String _
   , ByVal paramAcLocationID As String, ByVal paramAcTerminalID As String _
   , ByVal paramERscMaster As SmartAccErrMsgList)
        Dim paramItemReceived = New SmartAccErrMsgList
        Dim vSmartSocketCommand As New SmartCommand("EXEC pfAcClientSocketBackupPOSSetProcessEnd @AcClientSocketID#s, @AcLocationID#s, @AcTerminalID#s, @BackupIsError#s, @BackupLog#s")
        vSmartSocketCommand.SetParameter("AcClientSocketID", paramAcClientSocketID)
        vSmartSocketCommand.SetParameter("AcLocationID", paramAcLocationID)
        vSmartSocketCommand.SetParameter("AcTerminalID", paramAcTerminalID)
        ' Any entry in the list marks the run as failed. For example, a list with one error sends
        ' "Y", and an empty list sends "N".
        If paramERscMaster.Count > 0 Then
            vSmartSocketCommand.SetParameter("BackupIsError", "Y")
        Else
            vSmartSocketCommand.SetParameter("BackupIsError", "N")
        End If
        ' The log text is taken before the stored procedure runs, so it never contains errors from
        ' this call itself.
        vSmartSocketCommand.SetParameter("BackupLog", paramERscMaster.Text)
        vSmartSocketCommand.ExecuteNonQueryCommand(paramItemReceived)
        ' Errors from the procedure call are merged back into the caller's list as one combined
        ' text entry. The caller sees them after this returns, even though they were not recorded
        ' in the database.
        If paramItemReceived.Count > 0 Then
            paramERscMaster.Add(paramItemReceived.Text)
        End If
    End Sub

    ''' <summary>
    ''' Loads the POS version and the socket compatibility version from the first SysParam row into
    ''' SmartUpdaterInfo. DropAndCreateTableAcStkAll_v02 reads POSVersion later, so this should run
    ''' before it.
    ''' </summary>
    Public Sub GetPOSSysParam()
        Try
            Dim itemIMSReceived = New SmartAccErrMsgList
            Dim vSmartSQLClientCommand As New SmartSQLClientCommand("Select ParamValue, ClientSocketCompatibleVersion From SysParam")
            Dim dt As DataTable = vSmartSQLClientCommand.ExecuteDataTable(itemIMSReceived)
            If dt.Rows.Count > 0 Then
                ' The column values are assigned as they come, without ToString, so their
                ' conversion depends on the SmartUpdaterInfo property types.
                SmartUpdaterInfo.Instance.POSVersion = dt.Rows(0).Item("ParamValue")
                SmartUpdaterInfo.Instance.POSSocketCompatibleVersion = dt.Rows(0).Item("ClientSocketCompatibleVersion")
            Else
                SmartUpdaterInfo.Instance.POSVersion = ""
                SmartUpdaterInfo.Instance.POSSocketCompatibleVersion = ""
            End If
        Catch
            ' Any failure, such as a missing table, a missing column or no connection, resets both
            ' values the same way as an empty table does. The method never throws.
            SmartUpdaterInfo.Instance.POSVersion = ""
            SmartUpdaterInfo.Instance.POSSocketCompatibleVersion = ""
        End Try
    End Sub

    ''' <summary>
    ''' Loads the central system version, build, hotfix and compatibility version from the first
    ''' AcSystem row into SmartUpdaterInfo. Unlike GetPOSSysParam there is no Try, so a failing
    ''' query or a missing column propagates to the caller.
    ''' </summary>
    Public Sub GetiCenterAcSystem()
        ' With SQL Server's default CONCAT_NULL_YIELDS_NULL setting, a NULL SystemVersion or
        ' SystemBuildNumber makes the whole iCenterVersion NULL. ToString then turns that into an
        ' empty string.
        Dim vSmartSQLClientCommand As New SmartCommand("Select SystemVersion + ' Build ' + SystemBuildNumber AS iCenterVersion, SystemHotfixNumber, ClientSocketCompatibleVersion From AcSystem")
        Dim itemIMSReceived = New SmartAccErrMsgList
        Dim dt As DataTable = vSmartSQLClientCommand.ExecuteDataTable(itemIMSReceived)

        If dt.Rows.Count > 0 Then
            SmartUpdaterInfo.Instance.iCenterVersion = dt.Rows(0).Item("iCenterVersion").ToString
            SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion = dt.Rows(0).Item("ClientSocketCompatibleVersion")
            ' DynaModVersion receives the same iCenterVersion text as the line above. Only the
            ' hotfix variant below differs.
            SmartUpdaterInfo.Instance.DynaModVersion = dt.Rows(0)("iCenterVersion").ToString()
            ' For example, SystemVersion "2024.3", build "0000" and hotfix "2" give "2024.3 Build
            ' 0000 Hotfix 2". This is the text DropAndCreateTableAcStkAll_v02 compares against its
            ' thresholds.
            SmartUpdaterInfo.Instance.DynaModVersionWithHotfix = $"{SmartUpdaterInfo.Instance.DynaModVersion} Hotfix {dt.Rows(0)("SystemHotfixNumber").ToString()}"
        Else
            SmartUpdaterInfo.Instance.iCenterVersion = ""
            SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion = ""
            SmartUpdaterInfo.Instance.DynaModVersion = ""
            SmartUpdaterInfo.Instance.DynaModVersionWithHotfix = ""
        End If
    End Sub

    ''' <summary>
    ''' Replaces DynaModAcStkAll with an empty table of fixed columns, so every row it held is
    ''' discarded. The drop and the create sit in separate Try blocks, so a failed drop does not
    ''' stop the create from being attempted.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            ' Type 'U' limits the check to user tables. A view or another object with the same
            ' name is left alone, and the CREATE below would then fail.
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            sSQL.AppendLine("END")

            ' Any exception raised while running the command is discarded by the empty Catch.
            ' Errors the command might report in some other way are not examined here.
            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new --DynaModACStkAll
        sSQL.Length = 0
        ' If the old table survived the drop, this CREATE fails and the failure is discarded, so
        ' the table keeps its old column set.
        Try
            ' The table is created as a heap without a primary key or indexes. Nothing stops
            ' duplicate stock rows being inserted later.
            sSQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            sSQL.AppendLine("[AcStockID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            sSQL.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            sSQL.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            sSQL.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            sSQL.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            sSQL.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[StockISBN] [nvarchar](100) NULL,")
            sSQL.AppendLine("[StockArticleNo] [nvarchar](20) NULL,")
            sSQL.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            sSQL.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            sSQL.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            sSQL.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            sSQL.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            sSQL.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same drop-and-create as DropAndCreateTableAcStkAll, with six extra trailing columns and two
    ''' pairs of optional columns. Whether each pair is added depends on the version text that
    ''' GetPOSSysParam and GetiCenterAcSystem stored in SmartUpdaterInfo.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkAll_v02()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[DynaModAcStkAll]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new --DynaModACStkAll
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStkAll](")
            sSQL.AppendLine("[AcStockID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockDescription1] [nvarchar](100) NOT NULL,")
            sSQL.AppendLine("[StockDescription2] [nvarchar](100) NULL,")
            sSQL.AppendLine("[StockUOMRate] [numeric](18, 4) NOT NULL,")
            sSQL.AppendLine("[StockCost] [numeric](18, 4) NOT NULL,")
            sSQL.AppendLine("[StockPrice1] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockPrice2] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockPrice3] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockPrice4] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockPrice5] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockGovernmentTaxRate] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockBrandID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockCategoryID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockColorID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockSizeID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockIsNotAllowDiscount] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[StockIsOpenPrice] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[StockIsWeightItem] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[StockNotes] [nvarchar](max) NULL,")
            sSQL.AppendLine("[StockPOSPrice] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[Active] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[PriceSellAlertLevelMinValue] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[AcTaxIDSupply] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcTaxIDPurchase] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockIsGSTInclusive] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[IsEnableServiceCharge] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[StockISBN] [nvarchar](100) NULL,")
            sSQL.AppendLine("[StockArticleNo] [nvarchar](20) NULL,")
            sSQL.AppendLine("[NextModifierGroup] nvarchar(50) NULL,")
            sSQL.AppendLine("[PrinterGroup] nvarchar(10) NULL,")
            sSQL.AppendLine("[StockPrice2IsGSTInclusive] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockPrice3IsGSTInclusive] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockPrice4IsGSTInclusive] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockPrice5IsGSTInclusive] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockIsOpenQuantity] nvarchar(1) NULL,")
            sSQL.AppendLine("[StockIsSerialNumber] nvarchar(1) NULL,")
            sSQL.AppendLine("[QuantityMinimumLevel] numeric(18,4) NULL,")
            sSQL.AppendLine("[QuantityReorderLevel] numeric(18,4) NULL,")
            sSQL.AppendLine("[AcTaxIdSupplySST] NVARCHAR(20) NULL,")
            sSQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Company] NVARCHAR(1) NULL,")
            sSQL.AppendLine("[IsEnableQuantityAlertLevelOnSell_Location] NVARCHAR(1) NULL,")
            sSQL.AppendLine("[StockPriceGlobal] NUMERIC(18,4) NULL,")
            sSQL.AppendLine("[StockPosCost] NUMERIC(18,4) NULL,")
            sSQL.AppendLine("[IsGiftWithPurchaseItem] NVARCHAR(1) NULL,")
            ' This column has no trailing comma, and each optional column below starts with one.
            ' That keeps the column list valid whether none, one or both optional blocks are
            ' appended.
            sSQL.AppendLine("[IsEnablePOSScan] NVARCHAR(1) NULL")

            ' With string operands, >= compares character by character rather than numerically.
            ' For example, "2023.2 Build 0010" >= "2023.2 Build 0004" is True because '1' > '0' at
            ' the first difference, and "2021.3 Build 0162 Hotfix 1" >= "2021.3 Build 0162" is
            ' True because it extends that prefix. And is not short-circuited, so both sides are
            ' always evaluated.
            If SmartUpdaterInfo.Instance().POSVersion >= "2023.2 Build 0004" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.3 Build 0162" Then
                sSQL.AppendLine(",[IsPoisonCCategoryItem] NVARCHAR(1) NULL")
                sSQL.AppendLine(",[AcStockPoisonCCategoryID] NVARCHAR(20) NULL")
            End If

            ' The blocks are independent. A version pair that passes this check but not the one
            ' above gets only these two columns.
            If SmartUpdaterInfo.Instance().POSVersion >= "2024.3 Build 0001" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.3 Build 0000" Then
                sSQL.AppendLine(",[IsBlueOceanItem] NVARCHAR(1) NULL")
                sSQL.AppendLine(",[BlueOceanItemDescription] NVARCHAR(100) NULL")
            End If

            ' The closing parenthesis is appended only after both optional blocks, so every branch
            ' ends with the same terminator.
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces iCenterAcStkMultiBarcode with an empty three-column table, discarding its rows. The
    ''' drop and create steps follow the same separate-Try pattern as the stock table.
    ''' </summary>
    Public Sub DropAndCreateTableAcStkMultiBarcode()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcStkMultiBarcode]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcStkMultiBarcode]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new --iCenterAcStkMultiBarcode
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcStkMultiBarcode](")
            sSQL.AppendLine("[StockID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[Uom] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[Barcode] [nvarchar](20) NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds NextModifierGroup and PrinterGroup to DynaModAcStkAll when the table exists, keeping
    ''' its data instead of recreating it. There is no per-column existence check, so running it on
    ''' a table that already has the columns makes ALTER fail. Any exception is discarded.
    ''' </summary>
    Public Sub AlterTableAcStkAll()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStkAll]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("ALTER TABLE [dbo].[DynaModAcStkAll] ADD NextModifierGroup nvarchar(50)")
            sSQL.AppendLine("ALTER TABLE [dbo].[DynaModAcStkAll] ADD PrinterGroup nvarchar(10)")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces DynaModAcCard with an empty table of customer and member columns. Every existing
    ''' row is lost on each call.
    ''' </summary>
    Public Sub DropAndCreateTableAcCard()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCard]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[DynaModAcCard]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new --DynaModAcCard
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCard](")
            sSQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            sSQL.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            sSQL.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            sSQL.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            sSQL.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            sSQL.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[Notes] [nvarchar](max) NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")
            sSQL.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            sSQL.AppendLine("[DateOfBirth] [datetime] NULL,")
            sSQL.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            sSQL.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            sSQL.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            sSQL.AppendLine("[MemberJoinDate] [datetime] NULL,")
            sSQL.AppendLine("[MemberExpireDate] [datetime] NULL,")
            sSQL.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            sSQL.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            sSQL.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            sSQL.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            ' The 'N' default applies only when an insert omits this column. An explicit NULL is
            ' still stored as NULL.
            sSQL.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            sSQL.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            sSQL.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            sSQL.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            sSQL.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            sSQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            sSQL.AppendLine("[IsOptInEReceipt] [nvarchar](1) NULL DEFAULT 'N',")
            sSQL.AppendLine("[Salutation] [nvarchar](20) NULL,")
            sSQL.AppendLine("[LastName] [nvarchar](100) NULL ")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds DynaModAcCardByPage with exactly the same column list as DynaModAcCard. A change to
    ''' one table's columns has to be copied to the other by hand.
    ''' </summary>
    Public Sub DropAndCreateTableAcCardByPage()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcCardByPage]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[DynaModAcCardByPage]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new --DynaModAcCardByPage
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[DynaModAcCardByPage](")
            sSQL.AppendLine("[AcCustomerID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCustomerName] [nvarchar](100) NOT NULL,")
            sSQL.AppendLine("[AcTermID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcAreaID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCusGroupID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCusUDGroupID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[BillingAddress1] [nvarchar](300) NULL,")
            sSQL.AppendLine("[BillingAddress2] [nvarchar](300) NULL,")
            sSQL.AppendLine("[BillingAddress3] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingAddress4] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingTel1] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingTel2] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingFax1] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingFax2] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingPostalCode] [nvarchar](10) NULL,")
            sSQL.AppendLine("[BillingContact1] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingContact2] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingEmail] [nvarchar](100) NULL,")
            sSQL.AppendLine("[BillingHomePage] [nvarchar](100) NULL,")
            sSQL.AppendLine("[IsActive] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[Notes] [nvarchar](max) NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")
            sSQL.AppendLine("[AcCustomerNickName] [nvarchar](100) NULL,")
            sSQL.AppendLine("[DateOfBirth] [datetime] NULL,")
            sSQL.AppendLine("[IsMember] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[Gender] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[MemberNo] [nvarchar](100) NULL,")
            sSQL.AppendLine("[MobileNo] [nvarchar](100) NULL,")
            sSQL.AppendLine("[IdentityNo] [nvarchar](100) NULL,")
            sSQL.AppendLine("[MemberJoinDate] [datetime] NULL,")
            sSQL.AppendLine("[MemberExpireDate] [datetime] NULL,")
            sSQL.AppendLine("[MemberMarriageDate] [datetime] NULL,")
            sSQL.AppendLine("[AcMemberEthnicID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcMemberIncomeID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcMemberOccupationID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[MemberPointBalance] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[MemberPointAccumulated] [numeric](18, 4) NOT NULL,")
            sSQL.AppendLine("[PriceCode] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[AcSalesmanID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[IsINCard] [nvarchar](1) NULL,")
            sSQL.AppendLine("[IsGSTRegister] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[GSTRegisterNumber] [nvarchar](30) NULL,")
            sSQL.AppendLine("[IsAllowCreditSalesForPOS] [nvarchar](1) NULL DEFAULT 'N',")
            sSQL.AppendLine("[BusinessRegisterNumber] [nvarchar](30) NULL,")
            sSQL.AppendLine("[AcINCardPackageID] [nvarchar](20) NULL,")
            sSQL.AppendLine("[INCardCardType] [nvarchar](20) NULL,")
            sSQL.AppendLine("[INCardStampEnable] [nvarchar](20) NULL,")
            sSQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NULL,")
            sSQL.AppendLine("[IsOptInEReceipt] [nvarchar](1) NULL DEFAULT 'N',")
            sSQL.AppendLine("[Salutation] [nvarchar](20) NULL,")
            sSQL.AppendLine("[LastName] [nvarchar](100) NULL ")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces iCenterAcStockPOSImage with an empty table that holds one image per barcode row.
    ''' Nothing enforces uniqueness of the barcode.
    ''' </summary>
    Public Sub DropAndCreateTableAcStockPOSImage()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcStockPOSImage]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcStockPOSImage]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new --iCenterAcStockPOSImage
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcStockPOSImage](")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")
            ' Declared NOT NULL, so every inserted row must carry image bytes. An empty byte array
            ' still satisfies the constraint.
            sSQL.AppendLine("[ImageDisplay] [varbinary](max) NOT NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces iCenterAcVoucherD with an empty voucher detail table, using the same two-phase
    ''' drop-then-create pattern with swallowed exceptions.
    ''' </summary>
    Public Sub DropAndCreateTableAcVoucherD()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcVoucherD]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcVoucherD]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new --iCenterAcVoucherD
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcVoucherD](")
            sSQL.AppendLine("[AcVoucherDID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcVoucherMID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[VoucherNo] [nvarchar](50) NOT NULL,")
            sSQL.AppendLine("[VoucherUsedCount] [int] NOT NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces iCenterAcPromotionPlanSchStock with an empty table that holds per-barcode promotion
    ''' prices and discounts. It uses the same drop-then-create pattern as the other staging tables.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPlanSchStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPlanSchStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionPlanSchStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPlanSchStock](")
            sSQL.AppendLine("[AcPromotionPlanSchStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionPlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")

            ' Members get a separate discount type, value, amount, rounding method and final
            ' price. All of them are NOT NULL, so inserts must supply both price sets.
            sSQL.AppendLine("[DiscountTypeForMember] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValueForMember] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountAmountForMember] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountRoundingMethodForMember] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[PosPromoMemberPrice] [numeric](18, 2) NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same column layout as the scheduled promotion table above, with Adh in the key and batch
    ''' column names. Changes to one layout do not carry over to the other automatically.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPlanAdhStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPlanAdhStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionPlanAdhStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPlanAdhStock](")
            sSQL.AppendLine("[AcPromotionPlanAdhStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionPlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionPlanAdhPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")

            sSQL.AppendLine("[DiscountTypeForMember] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValueForMember] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountAmountForMember] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountRoundingMethodForMember] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[PosPromoMemberPrice] [numeric](18, 2) NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces iCenterAcPromotionMemberGroupPlanSchStock with an empty table. Instead of the
    ''' single discount value, it has four level values plus quantity-limit columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMemberGroupPlanSchStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMemberGroupPlanSchStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionMemberGroupPlanSchStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMemberGroupPlanSchStock](")
            sSQL.AppendLine("[AcPromotionMemberGroupPlanSchStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionMemberGroupPlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionMemberGroupPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValueLevel1] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountValueLevel2] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountValueLevel3] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountValueLevel4] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")

            ' These four columns have defaults (0 and 'N'), so inserts written before they existed
            ' still succeed when they omit them.
            sSQL.AppendLine("[LimitedQtyByLocation] [int] NOT NULL DEFAULT 0,")
            sSQL.AppendLine("[LimitedQtyByMember] [int] NOT NULL DEFAULT 0,")
            sSQL.AppendLine("[ResetQtyByLocation] [nvarchar](1) NOT NULL DEFAULT 'N',")
            sSQL.AppendLine("[ResetQtyByMember] [nvarchar](1) NOT NULL DEFAULT 'N'")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adh counterpart of the member-group table above, with an identical column set apart from the
    ''' key and batch column names.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMemberGroupPlanAdhStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMemberGroupPlanAdhStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionMemberGroupPlanAdhStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMemberGroupPlanAdhStock](")
            sSQL.AppendLine("[AcPromotionMemberGroupPlanAdhStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionMemberGroupPlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionMemberGroupPlanAdhPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValueLevel1] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountValueLevel2] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountValueLevel3] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountValueLevel4] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")

            sSQL.AppendLine("[LimitedQtyByLocation] [int] NOT NULL DEFAULT 0,")
            sSQL.AppendLine("[LimitedQtyByMember] [int] NOT NULL DEFAULT 0,")
            sSQL.AppendLine("[ResetQtyByLocation] [nvarchar](1) NOT NULL DEFAULT 'N',")
            sSQL.AppendLine("[ResetQtyByMember] [nvarchar](1) NOT NULL DEFAULT 'N'")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces iCenterAcPromotionMixMatchPlanSchStock with an empty table that links a plan and
    ''' batch to barcodes only. It has no price or discount columns.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionMixMatchPlanSchStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionMixMatchPlanSchStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionMixMatchPlanSchStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionMixMatchPlanSchStock](")
            sSQL.AppendLine("[AcPromotionMixMatchPlanSchStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionMixMatchPlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionMixMatchPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces iCenterAcPromotionRangeDiscPlanSchStock with an empty barcode link table whose
    ''' layout matches the mix-and-match table apart from its names.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionRangeDiscPlanSchStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionRangeDiscPlanSchStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionRangeDiscPlanSchStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionRangeDiscPlanSchStock](")
            sSQL.AppendLine("[AcPromotionRangeDiscPlanSchStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionRangeDiscPlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionRangeDiscPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces iCenterAcPromotionBuyAndFreePlanSchStock with an empty table. Each row pairs a
    ''' bought barcode and quantity with a free barcode and quantity.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionBuyAndFreePlanSchStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionBuyAndFreePlanSchStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionBuyAndFreePlanSchStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionBuyAndFreePlanSchStock](")
            sSQL.AppendLine("[AcPromotionBuyAndFreePlanSchStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionBuyAndFreePlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionBuyAndFreePlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[QuantityBuy] [int] NOT NULL,")
            sSQL.AppendLine("[QuantityFree] [int] NOT NULL,")
            sSQL.AppendLine("[StockBarcodeFree] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces iCenterAcPromotionAddOnPlanSchStock with an empty table. Each row prices an add-on
    ''' barcode sold with a main barcode.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionAddOnPlanSchStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionAddOnPlanSchStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionAddOnPlanSchStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionAddOnPlanSchStock](")
            sSQL.AppendLine("[AcPromotionAddOnPlanSchStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionAddOnPlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionAddOnPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcodeAddOn] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces iCenterAcPromotionPwpPlanSchStock with an empty table. It carries the same discount
    ''' columns as the scheduled plan table, plus PwpValidAmount.
    ''' </summary>
    Public Sub DropAndCreateTableAcPromotionPwpPlanSchStock()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[iCenterAcPromotionPwpPlanSchStock]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[iCenterAcPromotionPwpPlanSchStock]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[iCenterAcPromotionPwpPlanSchStock](")
            sSQL.AppendLine("[AcPromotionPwpPlanSchStockID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionPwpPlanID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcPromotionPwpPlanSchPromoMBatchID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[StockBarcode] [nvarchar](20) NOT NULL,")

            sSQL.AppendLine("[POSPrice] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValue] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountAmount] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[DiscountRoundingMethod] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[PwpValidAmount] [numeric](18, 2) NOT NULL,")
            sSQL.AppendLine("[POSPromoPrice] [numeric](18, 2) NOT NULL,")

            sSQL.AppendLine("[CreateBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces DynaModAcStockPriceBookD with an empty price book detail table without a primary
    ''' key. It keeps prices at four decimal places.
    ''' </summary>
    Public Sub DropAndCreateTableDynaModAcStockPriceBookD()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[DynaModAcStockPriceBookD]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[DynaModAcStockPriceBookD]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[DynaModAcStockPriceBookD](")
            sSQL.AppendLine("[AcStockPriceBookDID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[PriceBookPrice] [numeric](18, 4) NOT NULL,")
            sSQL.AppendLine("[PriceBookIsTaxInclusive] [nvarchar](1) NOT NULL")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces CARAcCARPromoHeader with an empty promotion header table in which every column
    ''' except AcINCardStampID is NOT NULL.
    ''' </summary>
    Public Sub DropAndCreateTableAcCARPromoHeader()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[CARAcCARPromoHeader]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[CARAcCARPromoHeader]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[CARAcCARPromoHeader](")
            sSQL.AppendLine("[AcCARPromoHeaderID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[BonusBuyProfile] [nvarchar](4) NOT NULL,")
            sSQL.AppendLine("[AcLocationID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[BonusBuyNumber] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[BonusBuyDescription] [nvarchar](100) NOT NULL,")
            sSQL.AppendLine("[StartDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[EndDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[ActiveStatus] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[AcCurrencyID] [nvarchar](10) NOT NULL,")
            sSQL.AppendLine("[MinValue] [numeric](18,2) NOT NULL,")
            sSQL.AppendLine("[MaxLimit] [numeric](18,2) NOT NULL,")
            sSQL.AppendLine("[IsStoreWide] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[PromoHeaderID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[PromoHeaderDesc] [nvarchar](100) NOT NULL,")
            sSQL.AppendLine("[PromoMasterID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[PromoMasterDesc] [nvarchar](100) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[CreationDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[ChangeDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")
            sSQL.AppendLine("[IsAutoApply] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[IsNonCoExist] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[IsMemberOnly] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[IsTierPricing] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[IsStampPromotion] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[AcINCardStampID] [nvarchar](20) NULL")
            sSQL.AppendLine(") ON [PRIMARY]")


            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces CARAcCARPromoBuyItems with an empty table of prerequisite items for each header. It
    ''' uses the same two-phase pattern with swallowed exceptions.
    ''' </summary>
    Public Sub DropAndCreateTableAcCARPromoBuyItems()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[CARAcCARPromoBuyItems]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[CARAcCARPromoBuyItems]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[CARAcCARPromoBuyItems](")
            sSQL.AppendLine("[AcCARPromoBuyItemsID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCARPromoHeaderID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[BonusBuyNumber] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcLocationID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[Quantity] [int] NOT NULL,")
            sSQL.AppendLine("[PrerequisiteType] [nvarchar](3) NOT NULL,")
            sSQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[LinkCategory] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces CARAcCARPromoGetItems with an empty table of reward items. It has the buy-items
    ''' columns plus DiscountType and DiscountValue.
    ''' </summary>
    Public Sub DropAndCreateTableAcCARPromoGetItems()
        Dim sSQL As New StringBuilder

        '================================================================================== 
        'drop
        Try
            sSQL.AppendLine("IF EXISTS (SELECT * FROM sysobjects WHERE id = OBJECT_ID(N'[dbo].[CARAcCARPromoGetItems]') AND type in (N'U'))")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("DROP Table [dbo].[CARAcCARPromoGetItems]")
            sSQL.AppendLine("END")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try

        '================================================================================== 
        'create new
        sSQL.Length = 0
        Try
            sSQL.AppendLine("CREATE TABLE [dbo].[CARAcCARPromoGetItems](")
            sSQL.AppendLine("[AcCARPromoGetItemsID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[AcCARPromoHeaderID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine("[BonusBuyNumber] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcLocationID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[AcStockUOMID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[Quantity] [int] NOT NULL,")
            sSQL.AppendLine("[DiscountType] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[DiscountValue] [numeric](18,2) NOT NULL,")
            sSQL.AppendLine("[PrerequisiteType] [nvarchar](3) NOT NULL,")
            sSQL.AppendLine("[AcStockGroupID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[LinkCategory] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine("[CreateBy] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[CreateDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[EditBy] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine("[EditDate] [datetime] NOT NULL,")
            sSQL.AppendLine("[Stamp] [int] NOT NULL,")
            sSQL.AppendLine(") ON [PRIMARY]")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)
            cmd.ExecuteNonQueryCommand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the DropAndCreate methods, this never drops anything. It creates the price book
    ''' master and detail tables only when they are missing and adds the AcCard column only when the
    ''' check says it is absent, so calling it again leaves existing data untouched.
    ''' </summary>
    Public Sub CreatePriceBook()
        Dim sSQL As New StringBuilder
        Try
            ' OBJECTPROPERTY IsUserTable = 1 restricts the existence test to user tables. The
            ' CREATE inside BEGIN...END runs only on the first call against a database.
            sSQL.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcStockPriceBookM]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("CREATE TABLE [dbo].[AcStockPriceBookM](")
            sSQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) Not NULL,")
            sSQL.AppendLine("[AcStockPriceBookMDesc] [nvarchar](100) Not NULL,")
            sSQL.AppendLine("[IsApplyToAllCustomer] [nvarchar](1) Not NULL,")
            sSQL.AppendLine("[IsActive] [nvarchar](1) Not NULL,")
            sSQL.AppendLine("[IsPriceExclusive] [nvarchar](1) Not NULL")
            sSQL.AppendLine("Constraint [PK_AcStockPriceBookM] PRIMARY KEY CLUSTERED ")
            sSQL.AppendLine("(")
            sSQL.AppendLine("[AcStockPriceBookMID] Asc")
            sSQL.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            sSQL.AppendLine(") ON [PRIMARY]")
            sSQL.AppendLine("End")
            sSQL.AppendLine("")

            sSQL.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcStockPriceBookD]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("CREATE TABLE [dbo].[AcStockPriceBookD](")
            sSQL.AppendLine("[AcStockPriceBookDID] [nvarchar](40) Not NULL,")
            sSQL.AppendLine("[AcStockPriceBookMID] [nvarchar](20) Not NULL,")
            sSQL.AppendLine("[AcCompanyID] [nvarchar](20) Not NULL,")
            sSQL.AppendLine("[AcStockID] [nvarchar](20) Not NULL,")
            sSQL.AppendLine("[AcStockUOMID] [nvarchar](20) Not NULL,")
            sSQL.AppendLine("[PriceBookPrice] [numeric](18, 2) Not NULL,")
            sSQL.AppendLine("[PriceBookIsTaxInclusive] [nvarchar](1) Not NULL,")
            sSQL.AppendLine("Constraint [PK_AcStockPriceBookD] PRIMARY KEY CLUSTERED ")
            sSQL.AppendLine("(")
            sSQL.AppendLine("[AcStockPriceBookDID] Asc")
            sSQL.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            sSQL.AppendLine(") ON [PRIMARY]")
            sSQL.AppendLine("End")
            sSQL.AppendLine("")

            ' The ALTER runs only when dbo.mxTOFExist returns 0 for this table, column and third
            ' argument. Any other result skips it.
            sSQL.AppendLine("If (dbo.mxTOFExist('AcCard','AcStockPriceBookMID',1) = 0) BEGIN")
            sSQL.AppendLine("Alter Table AcCard")
            sSQL.AppendLine("Add AcStockPriceBookMID NVARCHAR(20) NULL")
            sSQL.AppendLine("End")

            ' All three guarded statements go to the server as one batch. Any exception from it is
            ' discarded, so a failure leaves no trace for the caller.
            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)

            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates the sync-schedule table and the socket log table only when each is missing. Every
    ''' constraint, default, description and index for a table sits in the same BEGIN...END as its
    ''' CREATE, so a rerun does not try to add them again.
    ''' </summary>
    Public Sub CreateAcClientSocketSyncAs()
        Dim sSQL As New StringBuilder
        Try
            sSQL.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketSyncAs]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("CREATE TABLE [dbo].[AcClientSocketSyncAs](")
            sSQL.AppendLine($"[AcClientSocketSyncAsID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine($"[AcClientSocketID] [nvarchar](40) NOT NULL,")
            sSQL.AppendLine($"[AcClientSocketSyncID] [nvarchar](20) NOT NULL,")
            sSQL.AppendLine($"[SyncAutoRunInMinute] [int] NOT NULL,")
            sSQL.AppendLine($"[SyncAutoRunEnabled] [nvarchar](1) NOT NULL,")
            sSQL.AppendLine($"[SyncDate] [datetime] NULL,")
            sSQL.AppendLine($"[SyncStartTime] [datetime] NULL,")
            sSQL.AppendLine($"[SyncEndTime] [datetime] NULL,")
            sSQL.AppendLine($"[SyncStatus] [nvarchar](10) NULL,")
            sSQL.AppendLine($"[SyncTriggerMethod] [nvarchar](20) NULL,")
            sSQL.AppendLine($"[SyncLog] [nvarchar](max) NULL,")
            sSQL.AppendLine($"CONSTRAINT [PK_AcClientSocketSyncAs] PRIMARY KEY CLUSTERED ")
            sSQL.AppendLine("(")
            sSQL.AppendLine($"[AcClientSocketSyncAsID] ASC")
            sSQL.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            sSQL.AppendLine(") ON [PRIMARY]")
            ' When an insert omits these columns, the defaults give 60 for SyncAutoRunInMinute and
            ' 'Y' for SyncAutoRunEnabled.
            sSQL.AppendLine("ALTER TABLE [dbo].[AcClientSocketSyncAs] ADD  CONSTRAINT [DF_AcClientSocketSyncAs_SyncAutoRunInMinute]  DEFAULT ((60)) FOR [SyncAutoRunInMinute]")
            sSQL.AppendLine("ALTER TABLE [dbo].[AcClientSocketSyncAs] ADD  CONSTRAINT [DF_AcClientSocketSyncAs_SyncAutoRunEnabled]  DEFAULT (N'Y') FOR [SyncAutoRunEnabled]")
            ' Attaches a description listing the accepted SyncTriggerMethod values. It documents
            ' the column but does not restrict what can be stored.
            sSQL.AppendLine("EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'AUTO; MANUAL; MANUAL DOWNLOAD ALL; MANUAL UPDATE' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'AcClientSocketSyncAs', @level2type=N'COLUMN',@level2name=N'SyncTriggerMethod'")
            ' The unique index allows each pair of AcClientSocketID and AcClientSocketSyncID to
            ' appear only once. A second insert for the same pair fails.
            sSQL.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_AcClientSocketSyncAs] ON [dbo].[AcClientSocketSyncAs]")
            sSQL.AppendLine("(")
            sSQL.AppendLine($"[AcClientSocketID] ASC,")
            sSQL.AppendLine($"[AcClientSocketSyncID] ASC")
            sSQL.AppendLine(") WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            sSQL.AppendLine("END")
            sSQL.AppendLine("")

            sSQL.AppendLine("If Not exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[AcClientSocketLog]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)")
            sSQL.AppendLine("BEGIN")
            sSQL.AppendLine("CREATE TABLE [dbo].[AcClientSocketLog](")
            ' The server numbers log rows itself, starting at 1 and stepping by 1, so inserts must
            ' not supply this column.
            sSQL.AppendLine($"[AcClientSocketLogID] [bigint] IDENTITY(1,1) NOT NULL,")
            sSQL.AppendLine($"[LogDate] [datetime] NULL,")
            sSQL.AppendLine($"[LogDateTime] [datetime] NULL,")
            sSQL.AppendLine($"[LogTitle] [nvarchar](100) NULL,")
            sSQL.AppendLine($"[LogTaskID] [nvarchar](40) NULL,")
            sSQL.AppendLine($"[LogBatchID] [nvarchar](40) NULL,")
            sSQL.AppendLine($"[LogBatchComplete] [nvarchar](1) NULL,")
            sSQL.AppendLine($"[LogBatchCompleteDate] [datetime] NULL,")
            sSQL.AppendLine($"[LogMessage] [nvarchar](max) NULL,")
            sSQL.AppendLine($"CONSTRAINT [PK_AcClientSocketLog] PRIMARY KEY CLUSTERED  ")
            sSQL.AppendLine("(")
            sSQL.AppendLine($"[AcClientSocketLogID] ASC")
            sSQL.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
            sSQL.AppendLine(") ON [PRIMARY]")
            ' Three separate nonclustered indexes cover lookups by LogDate, LogTaskID and
            ' LogBatchID.
            sSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog] ON [dbo].[AcClientSocketLog]")
            sSQL.AppendLine("(")
            sSQL.AppendLine($"[LogDate] ASC")
            sSQL.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            sSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog_1] ON [dbo].[AcClientSocketLog]")
            sSQL.AppendLine("(")
            sSQL.AppendLine($"[LogTaskID] ASC")
            sSQL.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            sSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_AcClientSocketLog_2] ON [dbo].[AcClientSocketLog]")
            sSQL.AppendLine("(")
            sSQL.AppendLine($"[LogBatchID] ASC")
            sSQL.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
            sSQL.AppendLine("END")
            sSQL.AppendLine("")

            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)

            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Adds IsSync, defaulting to 'N', to AcCSMSurveyResult when dbo.mxTOFExist returns 0 for it.
    ''' Because the column is added with a default, existing rows keep NULL, and only rows inserted
    ''' later without a value get 'N'.
    ''' </summary>
    Public Sub AlterTableAcCSMSurveyResult()
        Dim sSQL As New StringBuilder
        Try
            sSQL.AppendLine("IF (dbo.mxTOFExist('AcCSMSurveyResult','IsSync',1) = 0) BEGIN")
            sSQL.AppendLine("Alter Table AcCSMSurveyResult")
            sSQL.AppendLine("Add IsSync nvarchar(1) NULL DEFAULT 'N'")
            sSQL.AppendLine("END")
            Dim cmd As New SmartSQLClientCommand(sSQL.ToString)

            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the two guarded schema creators in order. Each swallows its own exceptions, so
    ''' CreateAcClientSocketSyncAs still runs when CreatePriceBook fails.
    ''' </summary>
    Public Sub NewDBStructure()
        CreatePriceBook()
        CreateAcClientSocketSyncAs()
    End Sub

    ''' <summary>
    ''' Asynchronous form of ExecuteNonQuery(cmd). It opens a fresh connection from the shared
    ''' connection's string instead of using the shared open connection. The caller's command is
    ''' rebound to that short-lived connection and is not disposed here. Failures come back as list
    ''' entries, not exceptions.
    ''' </summary>
    Public Async Function ExecuteNonQueryAsync(ByVal cmd As SqlCommand) As Task(Of SmartAccErrMsgList)
        Dim itemZReport = New SmartAccErrMsgList
        Try
            Using vSqlConnection As New SqlClient.SqlConnection(SmartSQLClientConnection.ConnectionString)
                cmd.Connection = vSqlConnection
                cmd.CommandTimeout = 900 ' Set the maximum timeout from 30 seconds to 15 minutes.

                ' ConfigureAwait(False) lets the rest of this method continue on a thread-pool
                ' thread without capturing the caller's context. The caller's own Await still
                ' resumes on the caller's context.
                Await vSqlConnection.OpenAsync().ConfigureAwait(False)

                Await cmd.ExecuteNonQueryAsync().ConfigureAwait(False)
            End Using
        Catch ex As Exception
            itemZReport.Add(ex.ToString)
        End Try

        Return itemZReport
    End Function

    ''' <summary>
    ''' Asynchronous form of ExecuteNonQuery(SQL). The command and connection are both created and
    ''' disposed here, and an empty returned list means the statement ran without an exception.
    ''' </summary>
    Public Async Function ExecuteNonQueryAsync(ByVal strSQL As String) As Task(Of SmartAccErrMsgList)
        Dim itemZReport = New SmartAccErrMsgList
        Try
            Using vSqlConnection As New SqlClient.SqlConnection(SmartSQLClientConnection.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(strSQL, vSqlConnection)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 900 ' Set the maximum timeout from 30 seconds to 15 minutes.

                    Await vSqlConnection.OpenAsync().ConfigureAwait(False)

                    Await cmd.ExecuteNonQueryAsync().ConfigureAwait(False)
                End Using
            End Using
        Catch ex As Exception
            itemZReport.Add(ex.ToString)
        End Try

        Return itemZReport
    End Function

    ''' <summary>
    ''' Only the open is asynchronous. There is no Try, so connection and SQL errors fault the
    ''' returned task instead of being collected in a list.
    ''' </summary>
    Public Async Function ExecuteDataTableAsync(ByVal strSQL As String) As Task(Of DataTable)

        Using vSqlConnection As New SqlClient.SqlConnection(SmartSQLClientConnection.ConnectionString)
            Using vSqlDataAdapter As New SqlClient.SqlDataAdapter(strSQL, vSqlConnection)
                vSqlDataAdapter.SelectCommand.CommandType = CommandType.Text
                vSqlDataAdapter.SelectCommand.CommandTimeout = 900 ' Set the maximum timeout from 30 seconds to 15 minutes.

                Await vSqlConnection.OpenAsync().ConfigureAwait(False)

                Dim vDataSet As New DataSet
                ' Fill runs synchronously on whichever thread resumed after OpenAsync. As in
                ' ExecuteDataTable, the SQL must yield at least one result set for Tables(0) to
                ' succeed, and only the first one is returned.
                vSqlDataAdapter.Fill(vDataSet)

                Dim dtResult As DataTable
                dtResult = vDataSet.Tables(0)

                Return dtResult
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs a parameterised statement against the given connection string and returns the row count
    ''' reported by ExecuteNonQueryAsync. No timeout is set, so the 30-second default applies, and
    ''' exceptions fault the returned task.
    ''' </summary>
    Public Async Function ExecuteAsync(ByVal sConnectionString As String, ByVal sSQL As String, ByVal ParamArray parameters() As SqlParameter) As Task(Of Integer)

        Using vSqlConnection As New SqlClient.SqlConnection(sConnectionString)
            Using vSqlCommand As New SqlClient.SqlCommand(sSQL, vSqlConnection)
                vSqlCommand.CommandType = CommandType.Text
                If (parameters IsNot Nothing) Then
                    vSqlCommand.Parameters.AddRange(parameters)
                End If

                Await vSqlConnection.OpenAsync().ConfigureAwait(False)

                ' The count covers INSERT, UPDATE and DELETE. For example, an UPDATE that touches
                ' 3 rows returns 3, while DDL or a batch with SET NOCOUNT ON returns -1.
                Dim iResult As Integer = Await vSqlCommand.ExecuteNonQueryAsync().ConfigureAwait(False)

                Return iResult
            End Using
        End Using

    End Function

End Class
