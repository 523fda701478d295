' Drives a wizard that restores tables from records held on the server for this client socket,
' location and terminal. On load, DoInitData resolves the terminal identity, shows the connection
' settings and loads the restore rules, the process header and the per-table process rows into
' dsMaster. Analysis then fetches the restorable records for each process row into FdsRestorable
' and enables restoring only if every fetch succeeded. Restoring a table empties it, replays each
' fetched row through that table's restore stored procedure, and writes counts, times and status
' back to the process detail and header rows.
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Text
Imports SmartAccLibrary.SmartConstant


Imports RemObjects.SDK
Imports RemObjects.DataAbstract

Public Class cli20060RestoreWizard

    'Const Declaration
    Private Const FTableAcRestoreRuleD As String = "AcRestoreRuleD"
    Private Const FTableAcRestoreProcessM As String = "AcRestoreProcessM"
    Private Const FTableAcRestoreProcessD As String = "AcRestoreProcessD"

    'Class Private Variable
    Dim FIsValidToProceed As Boolean = False

    ''' <summary>
    ''' Identity values shown on the form and sent as parameters of every per-table server query in
    ''' DoAnalyseRestorableData.
    ''' </summary>
    Dim FAcClientSocketID As String = String.Empty
    Dim FAcCompanyID As String = String.Empty
    Dim FAcLocationID As String = String.Empty
    Dim FAcTerminalID As String = String.Empty

    ''' <summary>
    ''' Holds one DataTable per analysed target table, named after that table; DoRestore_Table looks
    ''' tables up by this name and refuses to restore a table it cannot find here.
    ''' </summary>
    Dim FdsRestorable As DataSet = Nothing
    ''' <summary>
    ''' True only when every fetch in the latest analysis returned no errors; it gates the two
    ''' restore buttons.
    ''' </summary>
    Dim FIsValidToRestore As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FdsRestorable = New DataSet("Restorable")

        ' Every action starts disabled; DoInitData enables analysis once the terminal lookup
        ' succeeds, and a clean analysis enables restoring.
        btnAnalyseRestorableData.Enabled = False
        btnRestorePOSDataSelected.Enabled = False
        btnRestorePOSDataAll.Enabled = False

    End Sub

    ''' <summary>
    ''' Runs on Load and again after a new restore task is created, so it must be repeatable: each
    ''' dsMaster table is cleared before its fresh query result is merged in.
    ''' </summary>
    Private Sub DoInitData()

        FAcClientSocketID = SmartClientEmbeddedDB.Instance.AcClientSocketID
        FIsValidToProceed = SmartSQLClient.Instance().GetCompanyLocationTerminalByClientSocketID(FAcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID)

        txtAcClientSocketID.Text = FAcClientSocketID
        txtAcLocationID.Text = FAcLocationID
        txtAcTerminalID.Text = FAcTerminalID

        ' Analysis sends the location and terminal IDs, so it is only offered when the lookup by
        ' client socket ID reports success.
        If FIsValidToProceed Then
            btnAnalyseRestorableData.Enabled = True
        Else
            btnAnalyseRestorableData.Enabled = False
        End If

        txtAcServerIPHost.Text = SmartClientEmbeddedDB.Instance.AcServerIPHost
        txtAcServerPort.Text = SmartClientEmbeddedDB.Instance.AcServerPort
        txtServerDatabase.Text = SmartClientEmbeddedDB.Instance.LastDatabaseName
        txtPOSSQLServerInstanceName.Text = SmartClientEmbeddedDB.Instance.POSDatabaseInstance
        txtPOSDatabaseName.Text = SmartClientEmbeddedDB.Instance.POSDatabaseName

        'Step 02 and Step 03
        Dim lcSQLScriptD As StringBuilder = New StringBuilder
        lcSQLScriptD.Append("SELECT * FROM AcRestoreRuleD ORDER BY ItemDisplaySeq")

        Dim lcCmdD As SmartSQLClientCommand = New SmartSQLClientCommand(lcSQLScriptD.ToString())
        Dim lcDtResultD As DataTable = lcCmdD.ExecuteDataTable()

        dsMaster.Tables(FTableAcRestoreRuleD).Clear()
        dsMaster.Tables(FTableAcRestoreRuleD).Merge(lcDtResultD)
        gvAcRestoreRuleD.RefreshData()

        'Create AcRestoreProcessM if not exists!
        Dim lcSQLScriptMCreate As StringBuilder = New StringBuilder
        lcSQLScriptMCreate.Append("EXEC pfAcRestoreProcessMCreateIfNotExists")

        Dim lcCmdMCreate As SmartSQLClientCommand = New SmartSQLClientCommand(lcSQLScriptMCreate.ToString())
        lcCmdMCreate.ExecuteNonQueryCommand()

        Dim lcSQLScriptM As StringBuilder = New StringBuilder
        lcSQLScriptM.Append("SELECT * FROM AcRestoreProcessM")

        Dim lcCmdM As SmartSQLClientCommand = New SmartSQLClientCommand(lcSQLScriptM.ToString())
        Dim lcDtResultM As DataTable = lcCmdM.ExecuteDataTable()

        dsMaster.Tables(FTableAcRestoreProcessM).Clear()
        dsMaster.Tables(FTableAcRestoreProcessM).Merge(lcDtResultM)
        dsMaster.Tables(FTableAcRestoreProcessD).Merge(lcDtResultM)

        Dim lcSQLScriptDProcess As StringBuilder = New StringBuilder
        lcSQLScriptDProcess.Append("SELECT * FROM AcRestoreProcessD ORDER BY ItemDisplaySeq")

        Dim lcCmdDProcess As SmartSQLClientCommand = New SmartSQLClientCommand(lcSQLScriptDProcess.ToString())
        Dim lcDtResultDProcess As DataTable = lcCmdDProcess.ExecuteDataTable()

        ' Clearing here means only rows from the AcRestoreProcessD query remain in the detail
        ' table, whatever was merged into it above.
        dsMaster.Tables(FTableAcRestoreProcessD).Clear()
        dsMaster.Tables(FTableAcRestoreProcessD).Merge(lcDtResultDProcess)
        gvAcRestoreProcessD.RefreshData()

    End Sub

    Private Sub cli20060RestoreWizard_Load(sender As Object, e As EventArgs) Handles Me.Load

        DoInitData()

    End Sub

    ''' <summary>
    ''' Disabling the button stops a second click while Application.DoEvents inside the analysis
    ''' loop processes input; Finally re-enables it even if a query throws.
    ''' </summary>
    Private Sub btnAnalyseRestorableData_Click(sender As Object, e As EventArgs) Handles btnAnalyseRestorableData.Click
        Try
            btnAnalyseRestorableData.Enabled = False
            DoAnalyseRestorableData()
        Finally
            btnAnalyseRestorableData.Enabled = True
        End Try
    End Sub

    Private Sub DoAnalyseRestorableData()

        ' Dropping earlier results means a table that fails this time has no entry, so
        ' DoRestore_Table will skip it.
        FdsRestorable.Tables.Clear()

        Dim lcIndex As Integer = 1
        ' One progress step per process row; for example 12 rows give a maximum of 12, and the
        ' position reaches 12 after the last table.
        pbarMaster.Properties.Maximum = dsMaster.Tables(FTableAcRestoreProcessD).Rows.Count
        pbarMaster.Position = 0

        FIsValidToRestore = True

        For Each lcRowProcessD As DataRow In dsMaster.Tables(FTableAcRestoreProcessD).Rows

            Dim lcTargetTableName As String = lcRowProcessD("TargetTableName").ToString()

            lblStatus.Text = String.Format("Status: Retrieving recods from server: SyncPOS_{0}", lcTargetTableName)
            pbarMaster.Position += 1
            ' Lets the label and progress bar repaint while the UI thread is busy with the
            ' synchronous queries.
            Application.DoEvents()

            Dim lcErrList As SmartAccErrMsgList = New SmartAccErrMsgList()

            Dim lcCmd As SmartCommand = New SmartCommand("EXEC pfSyncPOS_GetRestorableRecordsByTable @AcClientSocketIDSyncPOS#s, @AcLocationIDSyncPOS#s, @AcTerminalIDSyncPOS#s, @TableName#s")
            lcCmd.SetParameter("AcClientSocketIDSyncPOS", FAcClientSocketID)
            lcCmd.SetParameter("AcLocationIDSyncPOS", FAcLocationID)
            lcCmd.SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
            lcCmd.SetParameter("TableName", lcTargetTableName)

            Dim lcDtResult As DataTable = lcCmd.ExecuteDataTable(lcErrList)
            ' Naming the result after the target table is what lets DoRestore_Table find it;
            ' target table names must be unique across process rows, because DataSet table names
            ' must be distinct and Tables.Add throws on a repeat.
            lcDtResult.TableName = lcTargetTableName

            ' A failed table stores no data and clears FIsValidToRestore, so one failure disables
            ' both restore buttons even though other tables were fetched.
            If lcErrList.Count() = 0 Then
                lcRowProcessD("RecordPresented") = lcDtResult.Rows.Count()
                FdsRestorable.Tables.Add(lcDtResult)
            Else
                lcRowProcessD("RecordLog") = lcErrList.Text
                FIsValidToRestore = False
            End If

            lcIndex += 1
        Next

        lblStatus.Text = String.Format("Status: Done analysed")

        If FIsValidToRestore = True Then
            btnRestorePOSDataSelected.Enabled = True
            btnRestorePOSDataAll.Enabled = True
        Else
            btnRestorePOSDataSelected.Enabled = False
            btnRestorePOSDataAll.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' All three buttons are off during the restore for the same DoEvents reason as analysis;
    ''' Finally turns all three back on whatever the outcome.
    ''' </summary>
    Private Sub btnRestorePOSDataSelected_Click(sender As Object, e As EventArgs) Handles btnRestorePOSDataSelected.Click

        Try
            btnAnalyseRestorableData.Enabled = False
            btnRestorePOSDataSelected.Enabled = False
            btnRestorePOSDataAll.Enabled = False
            DoRestoreCurrentSelected()
        Finally
            btnAnalyseRestorableData.Enabled = True
            btnRestorePOSDataSelected.Enabled = True
            btnRestorePOSDataAll.Enabled = True
        End Try

    End Sub

    Private Sub btnRestorePOSDataAll_Click(sender As Object, e As EventArgs) Handles btnRestorePOSDataAll.Click

        Try
            btnAnalyseRestorableData.Enabled = False
            btnRestorePOSDataSelected.Enabled = False
            btnRestorePOSDataAll.Enabled = False
            DoRestoreAll()
        Finally
            btnAnalyseRestorableData.Enabled = True
            btnRestorePOSDataSelected.Enabled = True
            btnRestorePOSDataAll.Enabled = True
        End Try

    End Sub

    Private Sub DoRestoreCurrentSelected()

        Dim lcRowProcess As DataRow
        If bsAcRestoreProcessD.Count > 0 Then

            ' Restores only the row that is current in the grid's binding source.
            lcRowProcess = CType(bsAcRestoreProcessD.Current, DataRowView).Row()

            Dim lcTargetTableName As String = lcRowProcess("TargetTableName").ToString()

            ' Button2 makes No the default, so pressing Enter does not start a restore that
            ' empties the table.
            Dim lcConfirm As MsgBoxResult = MessageBox.Show(String.Format("Are you sure you want to restore [{0}]?", lcTargetTableName), "Restore Selected", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If lcConfirm = Windows.Forms.DialogResult.Yes Then
                DoRestore_Table(lcRowProcess)
            End If

        Else
            MessageBox.Show(String.Format("No restore process available."), "Restore Selected", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub DoRestoreAll()

        Dim lcConfirm As MsgBoxResult = MessageBox.Show(String.Format("Are you sure you want to perform restore now?"), "Restore", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If lcConfirm = Windows.Forms.DialogResult.Yes Then

            If bsAcRestoreProcessD.Count > 0 Then

                ' Sorting by ItemDisplaySeq restores tables in display order however the rows sit
                ' in the table; an exception from one table, such as from the parameter lookup,
                ' stops the remaining ones.
                Dim lcRowProcesses() As DataRow = dsMaster.Tables(FTableAcRestoreProcessD).Select("", "ItemDisplaySeq")

                For Each lcRowProcess In lcRowProcesses
                    DoRestore_Table(lcRowProcess)
                Next

            Else
                MessageBox.Show(String.Format("No restore process available."), "Restore Selected", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The process row's TargetTableName picks both the table to empty and the restore procedure;
    ''' for example "Item" gives pfSyncRestore_ItemAddNewUpdateExists and TRUNCATE TABLE [Item].
    ''' </summary>
    Private Sub DoRestore_Table(oRowProcess As DataRow)

        Dim lcTargetTableName As String = oRowProcess("TargetTableName").ToString()

        Dim lcStoredProcName As String = String.Format("pfSyncRestore_{0}AddNewUpdateExists", lcTargetTableName)
        ' Doubling any "]" keeps the name inside the brackets; for example a]b becomes [a]]b].
        Dim lcTruncSQL As String = String.Format("TRUNCATE TABLE [{0}]", lcTargetTableName.Replace("]", "]]"))

        ' This one table, matched case-insensitively, is emptied with DELETE instead of TRUNCATE.
        If lcTargetTableName.ToUpper().Equals("ACCSM") Then
            lcTruncSQL = String.Format("DELETE FROM [{0}]", lcTargetTableName.Replace("]", "]]"))
        End If

        ' Checked before anything is emptied, so a table without analysed data keeps its current
        ' rows.
        If Not FdsRestorable.Tables.Contains(lcTargetTableName) Then
            lblStatus.Text = String.Format("Status: No analysed data for [{0}]", lcTargetTableName)
            Exit Sub
        End If

        'Get Stored Proc Parameters
        Dim lcDMSParamList As DataTable = GetPOSStoredProcParameters(lcStoredProcName)

        Dim lcCmdTrunc As SmartSQLClientCommand = New SmartSQLClientCommand(lcTruncSQL)
        lcCmdTrunc.ExecuteNonQueryCommand()

        Dim lcIndex As Integer = 0
        ' This needs a table of this name added by DoAnalyseRestorableData. A missing table is
        ' caught above, before the local table is emptied.
        Dim lcRecordCount As Integer = FdsRestorable.Tables(lcTargetTableName).Rows.Count()
        pbarMaster.Properties.Maximum = lcRecordCount
        pbarMaster.Position = 0

        Dim lcRecordsProcessed As Integer = 0
        Dim lcRecordsIsError As Integer = 0

        ' Resets the progress fields on the process row before the loop starts counting.
        oRowProcess("ProcessDate") = Today()
        oRowProcess("ProcessStartTime") = Now()
        oRowProcess("ProcessStatus") = "Processing"
        oRowProcess("RecordLog") = String.Empty
        oRowProcess("RecordProcessed") = 0
        oRowProcess("RecordRejected") = 0

        For Each lcDRestorable As DataRow In FdsRestorable.Tables(lcTargetTableName).Rows

            lcIndex = lcIndex + 1

            pbarMaster.Position += 1
            lblStatus.Text = String.Format("Status: Restoring [{0}]...[{1}/{2}]", lcTargetTableName, lcIndex.ToString(), lcRecordCount.ToString())
            oRowProcess("RecordLog") = lblStatus.Text
            Application.DoEvents()

            'Generate Sql Script
            Dim lcSQLScript As StringBuilder = New StringBuilder
            ' The text is the same for every row: the procedure name on one line, then the
            ' SmartCommandParam values joined by commas in ORDINAL_POSITION order; for example
            ' values P1, P2 and P3 give "P1,P2,P3".
            With lcSQLScript
                .AppendLine(String.Format("Exec [{0}] ", lcStoredProcName.Replace("]", "]]")))

                Dim lcIdxParam As Integer = 1
                For Each rowParam As DataRow In lcDMSParamList.Select("", "ORDINAL_POSITION")

                    If lcIdxParam = 1 Then
                        .Append(String.Format("{0}", rowParam("SmartCommandParam").ToString()))
                    Else
                        .Append(String.Format(",{0}", rowParam("SmartCommandParam").ToString()))
                    End If

                    lcIdxParam = lcIdxParam + 1
                Next
            End With

            Dim lcScript As StringBuilder = New StringBuilder
            Dim lcCmd As SmartCommand = New SmartCommand(lcSQLScript.ToString())
            With lcCmd

                ' Only parameters that match a column of the fetched table get values; the others
                ' are left unset on the command.
                For Each rowParam As DataRow In lcDMSParamList.Select("", "ORDINAL_POSITION")

                    Dim lcParamName As String = rowParam("PARAMETER_NAME_ONLY").ToString()
                    If lcDRestorable.Table.Columns.IndexOf(rowParam("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                        ' For this table and column, the photo is sent as DBNull instead of the
                        ' fetched value.
                        If lcParamName = "DriverPhotoBinary" And lcTargetTableName = "AcLalamoveDriver" Then
                            .SetParameter(lcParamName, DBNull.Value)
                        Else
                            .SetParameter(lcParamName, lcDRestorable(lcParamName))
                        End If
                    End If

                Next

                ' The SmartCommand only renders the script with its parameter values; the script
                ' is run through SmartSQLClientCommand below.
                lcScript.AppendLine(.GenerateScript(False))

                Dim lcErrList As SmartAccErrMsgList = New SmartAccErrMsgList()
                Try
                    Dim lcSQLCmd As SmartSQLClientCommand = New SmartSQLClientCommand(lcScript.ToString())
                    lcSQLCmd.ExecuteNonQueryCommand(lcErrList)

                    ' Each row that reaches the Try adds one to exactly one of RecordProcessed or
                    ' RecordRejected; for example 100 rows with 3 failures give 97 and 3.
                    If lcErrList.Count() = 0 Then
                        oRowProcess("RecordProcessed") = Convert.ToInt32(oRowProcess("RecordProcessed")) + 1
                        lcRecordsProcessed = lcRecordsProcessed + 1
                    Else
                        oRowProcess("RecordRejected") = Convert.ToInt32(oRowProcess("RecordRejected")) + 1
                        oRowProcess("RecordLog") = lcErrList.Text
                        lcRecordsIsError = lcRecordsIsError + 1
                    End If

                Catch ex As Exception
                    ' An exception counts as a rejection for this row only, and the loop goes on
                    ' with the next row.
                    lcErrList.Add(ex.ToString)
                    oRowProcess("RecordRejected") = Convert.ToInt32(oRowProcess("RecordRejected")) + 1
                    oRowProcess("RecordLog") = lcErrList.Text
                    lcRecordsIsError = lcRecordsIsError + 1
                End Try

            End With

        Next

        oRowProcess("ProcessEndTime") = Now()
        ' The final status depends only on whether any row was rejected.
        If lcRecordsIsError = 0 Then
            oRowProcess("ProcessStatus") = "Completed"
            lblStatus.Text = String.Format("Status: Restored [{0}] completed...[{1}/{2}]", lcTargetTableName, lcIndex.ToString(), lcRecordCount.ToString())
            oRowProcess("RecordLog") = lblStatus.Text
        Else
            oRowProcess("ProcessStatus") = "Completed with Errors"
            lblStatus.Text = String.Format("Status: Restored [{0}] completed with errors...[{1}/{2}]", lcTargetTableName, lcIndex.ToString(), lcRecordCount.ToString())
            ' On errors the summary line is placed above whatever RecordLog held after the last
            ' row.
            oRowProcess("RecordLog") = String.Format("{0}{1}{2}", lblStatus.Text, vbCrLf, oRowProcess("RecordLog").ToString())
        End If

        ' AcceptChanges marks the in-memory rows unchanged; the results are saved by the explicit
        ' UPDATE statements that follow.
        dsMaster.Tables(FTableAcRestoreProcessD).AcceptChanges()
        DoUpdate_AcRestoreProcessD(oRowProcess)

        DoUpdate_AcRestoreProcessM(oRowProcess)

    End Sub

    ''' <summary>
    ''' Writes the process row's outcome back to AcRestoreProcessD by AcRestoreProcessDID.
    ''' Convert.ToInt32 needs RecordPresented set, and DoRestore_Table only gets here for tables
    ''' analysed without error, where analysis filled it.
    ''' </summary>
    Private Sub DoUpdate_AcRestoreProcessD(oRowProcess As DataRow)

        Dim lcErrList As SmartAccErrMsgList = New SmartAccErrMsgList

        Dim lcSqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand()
        lcSqlCommand.CommandType = CommandType.Text
        lcSqlCommand.CommandText = "UPDATE AcRestoreProcessD SET ProcessStatus = @ProcessStatus, ProcessDate = @ProcessDate, ProcessStartTime = @ProcessStartTime, ProcessEndTime = @ProcessEndTime, RecordPresented = @RecordPresented, RecordProcessed = @RecordProcessed, RecordRejected = @RecordRejected, RecordLog = @RecordLog WHERE AcRestoreProcessDID = @AcRestoreProcessDID"

        Using lcSqlCommand
            lcSqlCommand.Parameters.Add("@AcRestoreProcessDID", SqlDbType.NVarChar).Value = oRowProcess("AcRestoreProcessDID").ToString()
            lcSqlCommand.Parameters.Add("@ProcessStatus", SqlDbType.NVarChar).Value = oRowProcess("ProcessStatus").ToString()
            lcSqlCommand.Parameters.Add("@ProcessDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess("ProcessDate"))
            lcSqlCommand.Parameters.Add("@ProcessStartTime", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess("ProcessStartTime"))
            lcSqlCommand.Parameters.Add("@ProcessEndTime", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess("ProcessEndTime"))
            lcSqlCommand.Parameters.Add("@RecordPresented", SqlDbType.Int).Value = Convert.ToInt32(oRowProcess("RecordPresented"))
            lcSqlCommand.Parameters.Add("@RecordProcessed", SqlDbType.Int).Value = Convert.ToInt32(oRowProcess("RecordProcessed"))
            lcSqlCommand.Parameters.Add("@RecordRejected", SqlDbType.Int).Value = Convert.ToInt32(oRowProcess("RecordRejected"))
            lcSqlCommand.Parameters.Add("@RecordLog", SqlDbType.NVarChar).Value = oRowProcess("RecordLog").ToString()

            ' .Result blocks the UI thread until the update finishes; an error is kept only in the
            ' in-memory RecordLog.
            lcErrList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lcSqlCommand).Result

            If lcErrList.Count() > 0 Then
                oRowProcess("RecordLog") = lcErrList.Text
            End If

        End Using

    End Sub

    ''' <summary>
    ''' The detail row must also carry AcRestoreProcessMID, ProcessMessage and ProcessLog; these are
    ''' read as the row holds them, and a DBNull value goes out as an empty string because
    ''' DBNull.ToString returns one.
    ''' </summary>
    Private Sub DoUpdate_AcRestoreProcessM(lcRowProcess As DataRow)

        ' The header values come from the detail row restored last.

        Dim lcErrList As SmartAccErrMsgList = New SmartAccErrMsgList

        Dim lcSqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand()
        lcSqlCommand.CommandType = CommandType.Text
        lcSqlCommand.CommandText = "UPDATE AcRestoreProcessM SET ProcessMessage = @ProcessMessage, ProcessStatus = @ProcessStatus, ProcessDate = @ProcessDate, ProcessStartTime = @ProcessStartTime, ProcessEndTime = @ProcessEndTime, ProcessLog = @ProcessLog WHERE AcRestoreProcessMID = @AcRestoreProcessMID"

        Using lcSqlCommand
            lcSqlCommand.Parameters.Add("@AcRestoreProcessMID", SqlDbType.NVarChar).Value = lcRowProcess("AcRestoreProcessMID").ToString()
            lcSqlCommand.Parameters.Add("@ProcessMessage", SqlDbType.NVarChar).Value = lcRowProcess("ProcessMessage").ToString()
            lcSqlCommand.Parameters.Add("@ProcessStatus", SqlDbType.NVarChar).Value = lcRowProcess("ProcessStatus").ToString()
            lcSqlCommand.Parameters.Add("@ProcessDate", SqlDbType.DateTime).Value = Convert.ToDateTime(lcRowProcess("ProcessDate"))
            lcSqlCommand.Parameters.Add("@ProcessStartTime", SqlDbType.DateTime).Value = Convert.ToDateTime(lcRowProcess("ProcessStartTime"))
            lcSqlCommand.Parameters.Add("@ProcessEndTime", SqlDbType.DateTime).Value = Convert.ToDateTime(lcRowProcess("ProcessEndTime"))
            lcSqlCommand.Parameters.Add("@ProcessLog", SqlDbType.NVarChar).Value = lcRowProcess("ProcessLog").ToString()

            lcErrList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lcSqlCommand).Result

            ' Header update errors are written to the detail row's RecordLog, not to the header.
            If lcErrList.Count() > 0 Then
                lcRowProcess("RecordLog") = lcErrList.Text
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Returns the parameter list of the named procedure; callers read ORDINAL_POSITION,
    ''' SmartCommandParam and PARAMETER_NAME_ONLY from it. Errors are thrown rather than returned,
    ''' so a restore stops before its target table is emptied.
    ''' </summary>
    Private Function GetPOSStoredProcParameters(ByVal paramStoredProcName As String) As DataTable

        Dim errList As SmartAccErrMsgList = New SmartAccErrMsgList

        Dim command As SmartSQLClientCommand = New SmartSQLClientCommand("EXEC pfUtilGetStoredProcParameters @StoredProcName#s")
        command.SetParameter("StoredProcName", paramStoredProcName)

        Dim lcDtResult As DataTable = command.ExecuteDataTable(errList)
        If errList.Count() > 0 Then
            Throw New Exception(errList.Text)
        End If

        Return lcDtResult

    End Function

    Private Sub btnCreateNewRestoreTask_Click(sender As Object, e As EventArgs) Handles btnCreateNewRestoreTask.Click
        DoCreateNewRestoreTask()
    End Sub

    ''' <summary>
    ''' After creating the task it reloads all data and switches the restore buttons off, so the new
    ''' task must be analysed before anything is restored; the wizard then moves to its next page.
    ''' </summary>
    Private Sub DoCreateNewRestoreTask()

        Dim lcConfirm As MsgBoxResult = MessageBox.Show("Are you sure you want to create a new restore task?", "Create New Restore Task", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If lcConfirm = Windows.Forms.DialogResult.Yes Then

            Dim lcSQLScript As StringBuilder = New StringBuilder
            lcSQLScript.Append("EXEC pfAcRestoreProcessMCreate")
            Dim lcCmd As SmartSQLClientCommand = New SmartSQLClientCommand(lcSQLScript.ToString())
            lcCmd.ExecuteNonQueryCommand()

            DoInitData()
            FIsValidToRestore = False
            btnRestorePOSDataSelected.Enabled = False
            btnRestorePOSDataAll.Enabled = False
            wzMain.SetNextPage()

            MessageBox.Show(String.Format("New restore task created."), "Create New Restore Task", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

End Class
