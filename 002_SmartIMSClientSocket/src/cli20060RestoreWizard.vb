' Drives a wizard that reloads target tables from restorable records fetched for this client
' socket, location and terminal. On load, DoInitData resolves the IDs, loads restore rules and the
' process header and detail rows into dsMaster, and enables analysis only when the IDs resolve.
' Analysis walks each detail row, fetches that table's records into FdsRestorable under the target
' table name, and enables the restore buttons only if every fetch returned no errors. Restoring a
' table empties it through SmartSQLClientCommand and replays each fetched record through a
' per-table stored procedure. It then writes status and counters back through
' DoUpdate_AcRestoreProcessD and DoUpdate_AcRestoreProcessM, so analysis must run before any
' restore.
Imports IMSModel
Imports RemObjects.DataAbstract
Imports RemObjects.SDK
Imports System.Net.Mail
Imports RemoteFileObjects
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports System.Text
Imports System.Data.SqlClient
Public Class cli20060RestoreWizard
#Region "Constant"
    ''' <summary>
    ''' Names of the tables inside dsMaster that the grids and binding sources read; the same
    ''' strings also name the server tables queried in DoInitData.
    ''' </summary>
    Private Const FTableAcRestoreRuleD = "AcRestoreRuleD"
    Private Const FTableAcRestoreProcessM = "AcRestoreProcessM"
    Private Const FTableAcRestoreProcessD = "AcRestoreProcessD"
#End Region
#Region "Global Variable"
    ''' <summary>
    ''' Result of resolving company, location and terminal for the socket; only it decides whether
    ''' the analyse button is enabled after init.
    ''' </summary>
    Private FIsValidToProceed As Boolean = False
    Private FAcClientSocketID As String = String.Empty
    Private FAcCompanyID As String = String.Empty
    Private FAcLocationID As String = String.Empty
    Private FAcTerminalID As String = String.Empty
    ''' <summary>
    ''' Holds one DataTable per successfully analysed target table, keyed by the target table name,
    ''' which is how DoRestore_Table finds its records.
    ''' </summary>
    Private FdsRestorable As DataSet = Nothing
    ''' <summary>
    ''' Starts True on each analysis and drops to False on the first table whose fetch reports
    ''' errors, keeping both restore buttons disabled.
    ''' </summary>
    Private FIsValidToRestore As Boolean = False
#End Region

    Public Sub New()
        ' This call is required by the designer.
        Me.InitializeComponent()
        ' Binds the header binding source to the process header table by name before any data is
        ' loaded.
        bsAcRestoreProcessM.DataMember = FTableAcRestoreProcessM
        FdsRestorable = New DataSet("Restorable")
        ' All action buttons start disabled; DoInitData enables analysis and a successful analysis
        ' enables the two restore buttons.
        btnAnalyseRestorableData.Enabled = False
        btnRestorePOSDataSelected.Enabled = False
        btnRestorePOSDataAll.Enabled = False
    End Sub

    Private Sub DoInitData()

        FAcClientSocketID = SmartClientEmbeddedDB.Instance.AcClientSocketID

        ' The Boolean result alone gates analysis; the three IDs are shown in the text boxes
        ' whether or not it succeeded.
        FIsValidToProceed = SmartSQLClient.Instance.GetCompanyLocationTerminalByClientSocketID(FAcClientSocketID,
                                                                                              FAcCompanyID,
                                                                                              FAcLocationID,
                                                                                              FAcTerminalID)

        txtAcClientSocketID.Text = FAcClientSocketID
        txtAcLocationID.Text = FAcLocationID
        txtAcTerminalID.Text = FAcTerminalID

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

        'Get restore rule.
        Dim StrSQL As New StringBuilder()
        StrSQL.Append(String.Format("SELECT * FROM AcRestoreRuleD ORDER BY ItemDisplaySeq"))

        Dim oCmd As SmartSQLClientCommand

        oCmd = New SmartSQLClientCommand(StrSQL.ToString())

        Dim dtAcRestoreRuleD As DataTable = oCmd.ExecuteDataTable

        ' Clearing before Merge keeps rows from an earlier load from lingering when DoInitData
        ' runs again after a new restore task is created.
        dsMaster.Tables(FTableAcRestoreRuleD).Clear()

        Me.dsMaster.Tables(FTableAcRestoreRuleD).Merge(dtAcRestoreRuleD)

        gvAcRestoreRuleD.RefreshData()

        'Get process restore.
        Dim StrSQLAcRestoreProcess As New StringBuilder()
        ' Runs before the header and detail SELECTs below, so those reads see whatever rows the
        ' procedure creates.
        StrSQLAcRestoreProcess.Append(String.Format("EXEC pfAcRestoreProcessMCreateIfNotExists"))

        Dim oCmdAcRestoreProcess As SmartSQLClientCommand
        oCmdAcRestoreProcess = New SmartSQLClientCommand(StrSQLAcRestoreProcess.ToString())
        oCmdAcRestoreProcess.ExecuteNonQueryCommand()

        'Get last process restore.
        Dim StrSQLAcRestoreProcessM As New StringBuilder()
        StrSQLAcRestoreProcessM.Append(String.Format("SELECT * FROM AcRestoreProcessM"))

        Dim oCmdAcRestoreProcessM As SmartSQLClientCommand
        oCmdAcRestoreProcessM = New SmartSQLClientCommand(StrSQLAcRestoreProcessM.ToString())

        Dim dtAcRestoreProcessM As DataTable = oCmdAcRestoreProcessM.ExecuteDataTable

        dsMaster.Tables(FTableAcRestoreProcessM).Clear()
        Me.dsMaster.Tables(FTableAcRestoreProcessM).Merge(dtAcRestoreProcessM)

        Me.dsMaster.Tables(FTableAcRestoreProcessD).Merge(dtAcRestoreProcessM)

        'Get process restore.
        Dim StrSQLACRestoreProcessD As New StringBuilder()
        StrSQLACRestoreProcessD.Append(String.Format("SELECT * FROM AcRestoreProcessD ORDER BY ItemDisplaySeq"))

        Dim oCmdAcRestoreProcessD As SmartSQLClientCommand
        oCmdAcRestoreProcessD = New SmartSQLClientCommand(StrSQLACRestoreProcessD.ToString())

        Dim dtACRestoreProcessD As DataTable = oCmdAcRestoreProcessD.ExecuteDataTable

        ' Clearing discards the rows merged a few lines above, so the detail table ends up holding
        ' only the SELECT result ordered by ItemDisplaySeq.
        dsMaster.Tables(FTableAcRestoreProcessD).Clear()

        Me.dsMaster.Tables(FTableAcRestoreProcessD).Merge(dtACRestoreProcessD)

        gvAcRestoreProcessD.RefreshData()
    End Sub

    Private Sub cli20060RestoreWizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Perform init the data.
        DoInitData()
    End Sub

    Private Sub btnAnalyseRestorableData_Click(sender As Object, e As EventArgs) Handles btnAnalyseRestorableData.Click
        Try
            ' Disabling during analysis blocks a second click while Application.DoEvents in the
            ' loop lets the form process input; Finally re-enables it even if analysis throws.
            btnAnalyseRestorableData.Enabled = False
            'Analyse the restorable data.
            DoAnalyseRestorableData()
        Finally
            btnAnalyseRestorableData.Enabled = True
        End Try
    End Sub

    Private Sub DoAnalyseRestorableData()
        'Prepare restore data.
        FdsRestorable.Tables.Clear()

        'Setup process bar.
        Dim oCounter As Integer = 1

        ' One progress step per detail row; e.g. with 6 process rows the bar runs from 0 to 6, one
        ' step per table.
        pbarMaster.Properties.Maximum = dsMaster.Tables(FTableAcRestoreProcessD).Rows.Count
        pbarMaster.Position = 0
        FIsValidToRestore = True

        ' Tables are fetched in the detail table's current row order, which after DoInitData is
        ' ItemDisplaySeq order.
        For Each oRowProcess As DataRow In dsMaster.Tables(FTableAcRestoreProcessD).Rows

            'Update Status Bar
            Dim strTargetTableName As String = oRowProcess.Item("TargetTableName").ToString
            lblStatus.Text = String.Format("Status: Retrieving recods from server: SyncPOS_{0}", strTargetTableName)
            pbarMaster.Position += 1
            ' Lets the label and progress bar repaint between server calls, since the loop runs on
            ' the UI thread.
            Application.DoEvents()
            '========================================
            Dim oAcc As New SmartAccErrMsgList
            Dim oCmdGetRestorableRecords As New SmartCommand("EXEC pfSyncPOS_GetRestorableRecordsByTable @AcClientSocketIDSyncPOS#s, @AcLocationIDSyncPOS#s, @AcTerminalIDSyncPOS#s, @TableName#s")
            oCmdGetRestorableRecords.SetParameter("AcClientSocketIDSyncPOS", FAcClientSocketID)
            oCmdGetRestorableRecords.SetParameter("AcLocationIDSyncPOS", FAcLocationID)
            oCmdGetRestorableRecords.SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
            oCmdGetRestorableRecords.SetParameter("TableName", strTargetTableName)
            Dim dt As DataTable = oCmdGetRestorableRecords.ExecuteDataTable(oAcc)


            'Check error
            dt.TableName = strTargetTableName
            If oAcc.Count = 0 Then
                oRowProcess.Item("RecordPresented") = dt.Rows.Count
                ' DataSet table names must be unique, so two detail rows with the same
                ' TargetTableName would make Add throw; the Clear at the start of this method is
                ' what allows re-analysis.
                FdsRestorable.Tables.Add(dt)
            Else
                'Error message reject.
                oRowProcess.Item("RecordLog") = oAcc.Text
                ' A failed table is not added to FdsRestorable; e.g. if 1 of 5 tables fails, 4
                ' tables are held but both restore buttons stay disabled.
                FIsValidToRestore = False
            End If
            '========================================
            oCounter = oCounter + 1
        Next

        'Update Status Bar
        lblStatus.Text = String.Format("Status: Done analysed")

        If FIsValidToRestore Then
            btnRestorePOSDataSelected.Enabled = True
            btnRestorePOSDataAll.Enabled = True
        Else
            btnRestorePOSDataSelected.Enabled = False
            btnRestorePOSDataAll.Enabled = False
        End If

    End Sub

    Private Sub btnRestorePOSDataSelected_Click(sender As Object, e As EventArgs) Handles btnRestorePOSDataSelected.Click
        Try
            btnAnalyseRestorableData.Enabled = False
            btnRestorePOSDataSelected.Enabled = False
            btnRestorePOSDataAll.Enabled = False
            'Perform restore only process table selected.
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
            'Perform restore of all process tables.
            DoRestoreAll()
        Finally
            btnAnalyseRestorableData.Enabled = True
            btnRestorePOSDataSelected.Enabled = True
            btnRestorePOSDataAll.Enabled = True
        End Try
    End Sub

    Private Sub DoRestoreCurrentSelected()
        If bsAcRestoreProcessD.Count > 0 Then
            ' Current is the detail row under the grid cursor; only that one table is restored.
            Dim oRowProcess = DirectCast(bsAcRestoreProcessD.Current, DataRowView).Row
            Dim strTargetTableName As String = oRowProcess.Item("TargetTableName").ToString
            ' Button2 (No) is the default, so pressing Enter cancels.
            If Not MessageBox.Show(String.Format("Are you sure you want to restore [{0}]?", strTargetTableName), "Restore Selected", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If
            'Restore current table selected.
            DoRestore_Table(oRowProcess)
        Else
            MessageBox.Show("No restore process available.", "Restore Selected", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub DoRestoreAll()
        If Not MessageBox.Show(String.Format("Are you sure you want to perform restore now?"), "Restore", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        If bsAcRestoreProcessD.Count > 0 Then
            ' Select with a sort returns rows ordered by ItemDisplaySeq regardless of how the grid
            ' is sorted, and each table is restored in turn without further prompts.
            For Each oRowProcess In dsMaster.Tables(FTableAcRestoreProcessD).Select("", "ItemDisplaySeq")
                DoRestore_Table(oRowProcess)
            Next
        Else
            MessageBox.Show("No restore process available.", "Restore Selected", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Empties the local table, then calls the restore procedure once per fetched record. Analysis
    ''' must already have added a table of this name to FdsRestorable, otherwise the local table
    ''' is left untouched.
    ''' </summary>
    Private Sub DoRestore_Table(oRowProcess As DataRow)
        Dim TableName As String = oRowProcess.Item("TargetTableName").ToString
        Dim strSP = String.Format("pfSyncRestore_{0}AddNewUpdateExists", TableName)
        ' Doubling any closing bracket keeps the name inside one bracket-quoted identifier, e.g.
        ' a]b becomes [a]]b].
        Dim strDeleteSQL = String.Format("TRUNCATE TABLE [{0}]", TableName.Replace("]", "]]"))
        ' The comparison ignores letter case, so AcCSM and accsm alike are emptied with DELETE
        ' instead of TRUNCATE.
        If TableName.ToUpper.Equals("ACCSM") Then
            strDeleteSQL = String.Format("DELETE FROM [{0}]", TableName.Replace("]", "]]"))
        End If
        If Not FdsRestorable.Tables.Contains(TableName) Then
            lblStatus.Text = String.Format("Status: No analysed data for [{0}]", TableName)
            Exit Sub
        End If
        ' Parameters are fetched before the delete, so if the lookup throws the target table is
        ' not emptied.
        Dim dtStoredProcParameters = GetPOSStoredProcParameters(strSP)
        Dim oCmdDelete As New SmartSQLClientCommand(strDeleteSQL)
        oCmdDelete.ExecuteNonQueryCommand()

        Dim i As Integer = 0
        Dim TotalCount As Integer = FdsRestorable.Tables(TableName).Rows.Count
        pbarMaster.Properties.Maximum = TotalCount

        pbarMaster.Position = 0

        Dim iCountProcessed As Integer = 0
        Dim iCountRejected As Integer = 0

        ' ProcessDate, ProcessStartTime and the zeroed counters are set here so the later Convert
        ' calls in the update methods never see DBNull.
        oRowProcess.Item("ProcessDate") = DateAndTime.Today
        oRowProcess.Item("ProcessStartTime") = DateAndTime.Now
        oRowProcess.Item("ProcessStatus") = "Processing"
        oRowProcess.Item("RecordLog") = String.Empty
        oRowProcess.Item("RecordProcessed") = 0
        oRowProcess.Item("RecordRejected") = 0


        For Each oRow As DataRow In FdsRestorable.Tables(TableName).Rows
            i = i + 1

            pbarMaster.Position += 1

            lblStatus.Text = String.Format("Status: Restoring [{0}]...[{1}/{2}]", TableName, i.ToString, TotalCount.ToString)
            ' RecordLog is overwritten on each record, so after the loop it holds the last
            ' record's progress line, or its error text if that last record was rejected.
            oRowProcess.Item("RecordLog") = lblStatus.Text
            Application.DoEvents()

            Dim strSPSQL As New Text.StringBuilder()
            ' The EXEC text lists each parameter's SmartCommandParam value in ORDINAL_POSITION
            ' order, comma-separated; with parameters A, B, C it reads Exec
            ' [pfSyncRestore_<table>AddNewUpdateExists] followed by A,B,C.
            strSPSQL.AppendLine(String.Format("Exec [{0}] ", strSP.Replace("]", "]]")))
            Dim counterSQL As Integer = 1
            For Each oRowParameter As DataRow In dtStoredProcParameters.Select("", "ORDINAL_POSITION")
                If counterSQL = 1 Then
                    strSPSQL.Append(String.Format("{0}", oRowParameter.Item("SmartCommandParam").ToString))
                Else
                    strSPSQL.Append(String.Format(",{0}", oRowParameter.Item("SmartCommandParam").ToString))
                End If
                counterSQL = counterSQL + 1
            Next
            Dim strSQLScript As New Text.StringBuilder()
            Dim oCmdSP As New SmartCommand(strSPSQL.ToString)
            For Each oRowParameter As DataRow In dtStoredProcParameters.Select("", "ORDINAL_POSITION")
                Dim strParName As String = oRowParameter.Item("PARAMETER_NAME_ONLY").ToString

                ' Only parameters whose name matches a column of the fetched record get a value;
                ' parameters without a matching column are left unset.
                If oRow.Table.Columns.IndexOf(oRowParameter.Item("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                    'Parameter value from restorable data table.
                    If strParName = "DriverPhotoBinary" And TableName = "AcLalamoveDriver" Then
                        oCmdSP.SetParameter(strParName, DBNull.Value)
                    Else
                        oCmdSP.SetParameter(strParName, oRow.Item(strParName))
                    End If
                End If
            Next
            ' The parameterised command is turned into script text, which is then run on its own
            ' through SmartSQLClientCommand below.
            strSQLScript.AppendLine(oCmdSP.GenerateScript(False))

            Dim oAcc = New SmartAccErrMsgList
            Try
                Dim oCmd As New SmartSQLClientCommand(strSQLScript.ToString)
                oCmd.ExecuteNonQueryCommand(oAcc)

                ' An empty error list counts as success; each record adds one to exactly one of
                ' processed or rejected, so e.g. 10 records give processed plus rejected equal to
                ' 10.
                If oAcc.Count = 0 Then
                    oRowProcess.Item("RecordProcessed") = Convert.ToInt32(oRowProcess.Item("RecordProcessed")) + 1
                    iCountProcessed = iCountProcessed + 1
                Else
                    oRowProcess.Item("RecordRejected") = Convert.ToInt32(oRowProcess.Item("RecordRejected")) + 1
                    oRowProcess.Item("RecordLog") = oAcc.Text
                    iCountRejected = iCountRejected + 1
                End If

            Catch ex As Exception
                ' An exception counts the record as rejected and updates RecordLog.
                oAcc.Add(ex.ToString)
                oRowProcess.Item("RecordRejected") = Convert.ToInt32(oRowProcess.Item("RecordRejected")) + 1
                oRowProcess.Item("RecordLog") = oAcc.Text
                iCountRejected = iCountRejected + 1
            End Try
        Next

        oRowProcess.Item("ProcessEndTime") = DateAndTime.Now

        ' Any rejection marks the run Completed with Errors; e.g. 10 records with 2 rejected give
        ' the summary line ending [10/10] followed by the last RecordLog text.
        If iCountRejected = 0 Then
            oRowProcess.Item("ProcessStatus") = "Completed"
            lblStatus.Text = String.Format("Status: Restored [{0}] completed...[{1}/{2}]", TableName, i.ToString, TotalCount.ToString)
            oRowProcess.Item("RecordLog") = lblStatus.Text
        Else
            oRowProcess.Item("ProcessStatus") = "Completed with Errors"
            lblStatus.Text = String.Format("Status: Restored [{0}] completed with errors...[{1}/{2}]", TableName, i.ToString, TotalCount.ToString)
            oRowProcess.Item("RecordLog") = String.Format("{0}{1}{2}", lblStatus.Text, vbNewLine, oRowProcess.Item("RecordLog").ToString)
        End If

        ' Marks the local detail rows unchanged; the server copy is written by the explicit UPDATE
        ' statements that follow, not by a data adapter.
        dsMaster.Tables(FTableAcRestoreProcessD).AcceptChanges()
        'Update to server
        DoUpdate_AcRestoreProcessD(oRowProcess)
        'Update Last Process
        DoUpdate_AcRestoreProcessM(oRowProcess)
    End Sub

    ''' <summary>
    ''' Writes the detail row's status, times and counters back to the server row with the same
    ''' AcRestoreProcessDID.
    ''' </summary>
    Private Sub DoUpdate_AcRestoreProcessD(oRowProcess As DataRow)
        Dim oAcc As New SmartAccErrMsgList
        Dim oCmd As New SqlClient.SqlCommand
        oCmd.CommandType = CommandType.Text
        oCmd.CommandText = "UPDATE AcRestoreProcessD SET ProcessStatus = @ProcessStatus, ProcessDate = @ProcessDate, ProcessStartTime = @ProcessStartTime, ProcessEndTime = @ProcessEndTime, RecordPresented = @RecordPresented, RecordProcessed = @RecordProcessed, RecordRejected = @RecordRejected, RecordLog = @RecordLog WHERE AcRestoreProcessDID = @AcRestoreProcessDID"
        Using oCmd
            oCmd.Parameters.Add("@AcRestoreProcessDID", SqlDbType.NVarChar).Value = oRowProcess.Item("AcRestoreProcessDID").ToString
            oCmd.Parameters.Add("@ProcessStatus", SqlDbType.NVarChar).Value = oRowProcess.Item("ProcessStatus").ToString
            ' Convert.ToDateTime and Convert.ToInt32 throw on DBNull, so every date and count
            ' column must hold a value; DoRestore_Table fills them before calling.
            oCmd.Parameters.Add("@ProcessDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess.Item("ProcessDate"))
            oCmd.Parameters.Add("@ProcessStartTime", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess.Item("ProcessStartTime"))
            oCmd.Parameters.Add("@ProcessEndTime", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess.Item("ProcessEndTime"))
            oCmd.Parameters.Add("@RecordPresented", SqlDbType.Int).Value = Convert.ToInt32(oRowProcess.Item("RecordPresented"))
            oCmd.Parameters.Add("@RecordProcessed", SqlDbType.Int).Value = Convert.ToInt32(oRowProcess.Item("RecordProcessed"))
            oCmd.Parameters.Add("@RecordRejected", SqlDbType.Int).Value = Convert.ToInt32(oRowProcess.Item("RecordRejected"))
            oCmd.Parameters.Add("@RecordLog", SqlDbType.NVarChar).Value = oRowProcess.Item("RecordLog").ToString

            ' Result blocks the UI thread until the call completes and returns its error list.
            oAcc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmd).Result
            If oAcc.Count > 0 Then
                ' The error text lands only in the local row, which AcceptChanges has already
                ' cleared, so that row becomes modified again.
                oRowProcess.Item("RecordLog") = oAcc.Text
            End If
        End Using
    End Sub

    Private Sub DoUpdate_AcRestoreProcessM(oRowProcess As DataRow)
        ' Header values come from the detail row just restored.
        Dim oAcc As New SmartAccErrMsgList
        Dim oCmd As New SqlClient.SqlCommand
        oCmd.CommandType = CommandType.Text
        oCmd.CommandText = "UPDATE AcRestoreProcessM SET ProcessMessage = @ProcessMessage, ProcessStatus = @ProcessStatus, ProcessDate = @ProcessDate, ProcessStartTime = @ProcessStartTime, ProcessEndTime = @ProcessEndTime, ProcessLog = @ProcessLog WHERE AcRestoreProcessMID = @AcRestoreProcessMID"
        Using oCmd
            ' The detail row must carry AcRestoreProcessMID, ProcessMessage and ProcessLog
            ' columns, all read by name; any error goes to that row's RecordLog.
            oCmd.Parameters.Add("@AcRestoreProcessMID", SqlDbType.NVarChar).Value = oRowProcess.Item("AcRestoreProcessMID").ToString
            oCmd.Parameters.Add("@ProcessMessage", SqlDbType.NVarChar).Value = oRowProcess.Item("ProcessMessage").ToString
            oCmd.Parameters.Add("@ProcessStatus", SqlDbType.NVarChar).Value = oRowProcess.Item("ProcessStatus").ToString
            oCmd.Parameters.Add("@ProcessDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess.Item("ProcessDate"))
            oCmd.Parameters.Add("@ProcessStartTime", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess.Item("ProcessStartTime"))
            oCmd.Parameters.Add("@ProcessEndTime", SqlDbType.DateTime).Value = Convert.ToDateTime(oRowProcess.Item("ProcessEndTime"))
            oCmd.Parameters.Add("@ProcessLog", SqlDbType.NVarChar).Value = oRowProcess.Item("ProcessLog").ToString

            oAcc = SmartSQLClient.Instance.ExecuteNonQueryAsync(oCmd).Result
            If oAcc.Count > 0 Then
                oRowProcess.Item("RecordLog") = oAcc.Text
            End If
        End Using
    End Sub


    ''' <summary>
    ''' The caller relies on the ORDINAL_POSITION, PARAMETER_NAME_ONLY and SmartCommandParam
    ''' columns. Errors collected in oAcc are thrown.
    ''' </summary>
    Private Function GetPOSStoredProcParameters(paramStoredProcName As String) As DataTable
        Dim oAcc As New SmartAccErrMsgList
        Dim oCmd As New SmartSQLClientCommand("EXEC pfUtilGetStoredProcParameters @StoredProcName#s")
        oCmd.SetParameter("StoredProcName", paramStoredProcName)
        Dim dt As DataTable = oCmd.ExecuteDataTable(oAcc)
        If oAcc.Count > 0 Then
            ' Thrown as a plain Exception carrying the collected error text, which aborts
            ' DoRestore_Table before anything is deleted.
            Throw New Exception(oAcc.Text)
        End If

        Return dt

    End Function

    Private Sub btnCreateNewRestoreTask_Click(sender As Object, e As EventArgs) Handles btnCreateNewRestoreTask.Click
        'Create new restore task again.
        DoCreateNewRestoreTask()
    End Sub

    Private Sub DoCreateNewRestoreTask()
        ' No default button is given here, so unlike the restore prompts the first button (Yes) is
        ' the default.
        If Not MessageBox.Show("Are you sure you want to create a new restore task?", "Create New Restore Task", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If


        'Get process restore.
        Dim StrSQLAcRestoreProcess As New StringBuilder()
        StrSQLAcRestoreProcess.Append(String.Format("EXEC pfAcRestoreProcessMCreate"))

        Dim oCmdAcRestoreProcess As SmartSQLClientCommand
        oCmdAcRestoreProcess = New SmartSQLClientCommand(StrSQLAcRestoreProcess.ToString())
        oCmdAcRestoreProcess.ExecuteNonQueryCommand()

        ' Reloads IDs, rules and process rows so the grids show the task just created.
        DoInitData()
        ' The new task needs a fresh analysis; FdsRestorable is not cleared, but the restore
        ' buttons stay disabled until analysis re-enables them.
        FIsValidToRestore = False
        btnRestorePOSDataSelected.Enabled = False
        btnRestorePOSDataAll.Enabled = False
        ' Moves the wizard on to its next page before showing the confirmation.
        wzMain.SetNextPage()
        MessageBox.Show("New restore task created.", "Create New Restore Task", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
