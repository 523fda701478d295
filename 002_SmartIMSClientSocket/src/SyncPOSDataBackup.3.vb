' Copies rows picked by local selection procedures to a matching AddNewUpdateExists procedure, one
' row at a time, and marks each row that was sent without error with IsBackupSync = 'Y' in the
' local table. Each DoBackup_ method follows the same path. It runs its pfSyncBackup…Select
' procedure and sizes the caller's progress bar. It reads the target procedure's parameter list
' once with GetServerStoredProcParameters. Then, for each row, it builds an EXEC text, fills
' parameters from matching columns plus fixed sync fields, sends it through SmartCommand, and on
' success runs a keyed UPDATE. Every method shares the ByRef erscMaster list and the
' AcClientSocketID, FAcLocationID and FAcTerminalID values: an error already in the list stops a
' method before its loop, while errors inside the loop are collected and the loop carries on.
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports SmartAccLibrary
Imports System.Data
Imports UltimateZip
Imports System.Data.SqlClient

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

    ''' <summary>
    ''' Sends each AcAuditTrailD row that pfSyncBackupAcAuditTrailDSelect returns to
    ''' pfSyncPOS_AcAuditTrailDAddNewUpdateExists, one EXEC per row, then flags that RecordID
    ''' locally. Failures are added to erscMaster as text rather than thrown to the caller.
    ''' </summary>
    Private Sub DoBackup_AcAuditTrailD(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
            , ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcAuditTrailD...")
        Dim lerscTemp As New SmartAccErrMsgList
        Dim lcmmdTemp As New SmartSQLClientCommand("EXEC pfSyncBackupAcAuditTrailDSelect ")
        Dim ldtTemp As DataTable = lcmmdTemp.ExecuteDataTable(lerscTemp)
        ' The select's errors are copied into the shared list as one text entry, so the check
        ' below sees them.
        If lerscTemp.Count > 0 Then erscMaster.Add(lerscTemp.Text)

        ' This tests the whole of erscMaster, so an error left there by any earlier step also
        ' skips this table, not only a failed select.
        If erscMaster.Count > 0 Then Exit Sub

        'Update Progressbar Property
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the row count and the loop adds one per row, so with 40 rows the bar
        ' ends at 40 of 40.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, ldtTemp.Rows.Count)

        'Add Parameter
        Dim lintIdx As Integer = 0
        Dim lintCnt As Integer = ldtTemp.Rows.Count

        ' With no rows nothing is sent, not even the parameter lookup below, and the bar stays at
        ' 0 of 0.
        If lintCnt = 0 Then Exit Sub

        ' The parameter list is fetched once per table and reused for every row. Its errors go
        ' straight into erscMaster, so a failed lookup ends the method before any row is sent.
        Dim ldtParam As DataTable = GetServerStoredProcParameters($"pfSyncPOS_AcAuditTrailDAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        ' Inside this loop no error exits the method; each row is sent and flagged on its own, and
        ' failures only add text to erscMaster.
        For Each ldrTemp As DataRow In ldtTemp.Rows

            lintIdx += 1
            ' Position is read back from the control and raised by one, so the count depends on
            ' the reset to 0 above rather than on lintIdx.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcAuditTrailD [{lintIdx.ToString}/{lintCnt.ToString}]...")
            ' Pending window messages, such as the repaint of the bar and label, are processed
            ' here before the next row is sent.
            Application.DoEvents()

            Dim lstrSQL As New StringBuilder
            ' Created per row, so each send carries only the script for the current row.
            Dim lstrSQLParam As New StringBuilder
            With lstrSQL
                ' AppendLine puts a line break after the procedure name. The loop then writes the
                ' SmartCommandParam values in ORDINAL_POSITION order, joined by commas, so
                ' parameters A, B and C give the name, a break, then A,B,C.
                .AppendLine($"Exec pfSyncPOS_AcAuditTrailDAddNewUpdateExists ")
                Dim lintCountParam As Integer = 1
                For Each ldrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")
                    ' The counter only decides whether a leading comma is written; the first entry
                    ' has none.
                    If lintCountParam = 1 Then
                        .Append($"{ldrParam("SmartCommandParam").ToString}")
                    Else
                        .Append($",{ldrParam("SmartCommandParam").ToString}")
                    End If
                    lintCountParam += 1
                Next
            End With

            Dim lcmmdSQL As New SmartCommand(lstrSQL.ToString)
            With lcmmdSQL

                ' Row values are copied only for parameters whose PARAMETER_NAME_ONLY matches a
                ' column of the selected table. A parameter with no such column gets no value from
                ' the row.
                For Each lDrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")

                    Dim lstrParam As String = lDrParam("PARAMETER_NAME_ONLY").ToString
                    If ldrTemp.Table.Columns.IndexOf(lDrParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(lstrParam, ldrTemp(lstrParam))
                    End If

                Next
                ' These fields do not come from the row: the dates come from the clock and the IDs
                ' from shared values. Today and Now are read at separate calls, so SyncPOSDateTime
                ' and BackupSyncDate can differ slightly.
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                ' The text that GenerateScript returns is what gets sent; lcmmdSQL itself is never
                ' executed.
                lstrSQLParam.AppendLine(.GenerateScript(False))

                Dim lerscResult As New SmartAccErrMsgList
                Try
                    Dim RecCommand As New SmartCommand(lstrSQLParam.ToString)

                    ' The server call writes into lerscResult, which is copied into erscMaster.
                    ' The local flag below runs only while lerscResult is empty. So a row is flagged
                    ' as backed up only if its own send recorded no error.
                    RecCommand.ExecuteNonQueryCommand(lerscResult)
                    If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)

                    If lerscResult.Count = 0 Then
                        Dim lcmmdUpdate As New SqlClient.SqlCommand
                        With lcmmdUpdate
                            .CommandType = CommandType.Text
                            ' The local flag uses GETDATE(), so BackupSyncDate stored here is the
                            ' database's time, not the Now value sent above.
                            .CommandText = "UPDATE AcAuditTrailD SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID "
                            ' The Using disposes the command when the update ends, whether it
                            ' succeeds or throws.
                            Using sqlCmd As SqlClient.SqlCommand = lcmmdUpdate
                                ' Convert.ToInt64 throws on a DBNull or non-numeric RecordID; the
                                ' Catch then records it and the row stays unflagged.
                                sqlCmd.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(ldrTemp("RecordID"))
                                ' Result blocks until the update task finishes, and a fault inside
                                ' it surfaces as an AggregateException that the Catch also takes.
                                ' lerscResult is replaced by the list the update returns.
                                lerscResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
                                If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)
                            End Using
                        End With
                    End If
                Catch ex As Exception
                    ' The exception text goes into erscMaster, and the loop moves on to the next
                    ' row.
                    lerscResult.Add(ex.ToString)
                    erscMaster.Add(lerscResult.Text)
                End Try

            End With

        Next

    End Sub

    ''' <summary>
    ''' Same steps as the AcAuditTrailD backup, but for AcAuditTrailM rows through
    ''' pfSyncBackupAcAuditTrailMSelect and pfSyncPOS_AcAuditTrailMAddNewUpdateExists, with the
    ''' local flag keyed by RecordID.
    ''' </summary>
    Private Sub DoBackup_AcAuditTrailM(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
            , ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcAuditTrailM...")
        Dim lerscTemp As New SmartAccErrMsgList
        Dim lcmmdTemp As New SmartSQLClientCommand("EXEC pfSyncBackupAcAuditTrailMSelect ")
        Dim ldtTemp As DataTable = lcmmdTemp.ExecuteDataTable(lerscTemp)
        If lerscTemp.Count > 0 Then erscMaster.Add(lerscTemp.Text)

        ' Errors that an earlier table's pass added to a shared erscMaster also stop this table
        ' here.
        If erscMaster.Count > 0 Then Exit Sub

        'Update Progressbar Property
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, ldtTemp.Rows.Count)

        'Add Parameter
        Dim lintIdx As Integer = 0
        Dim lintCnt As Integer = ldtTemp.Rows.Count

        If lintCnt = 0 Then Exit Sub

        ' Looked up by procedure name, so the parameter list and EXEC text below follow whatever
        ' parameters that procedure currently declares.
        Dim ldtParam As DataTable = GetServerStoredProcParameters($"pfSyncPOS_AcAuditTrailMAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        ' A failure on one row does not stop the rows after it.
        For Each ldrTemp As DataRow In ldtTemp.Rows

            lintIdx += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcAuditTrailM [{lintIdx.ToString}/{lintCnt.ToString}]...")
            Application.DoEvents()

            Dim lstrSQL As New StringBuilder
            Dim lstrSQLParam As New StringBuilder
            With lstrSQL
                .AppendLine($"Exec pfSyncPOS_AcAuditTrailMAddNewUpdateExists ")
                Dim lintCountParam As Integer = 1
                For Each ldrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")
                    If lintCountParam = 1 Then
                        .Append($"{ldrParam("SmartCommandParam").ToString}")
                    Else
                        .Append($",{ldrParam("SmartCommandParam").ToString}")
                    End If
                    lintCountParam += 1
                Next
            End With

            Dim lcmmdSQL As New SmartCommand(lstrSQL.ToString)
            With lcmmdSQL

                For Each lDrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")

                    Dim lstrParam As String = lDrParam("PARAMETER_NAME_ONLY").ToString
                    ' IndexOf returns -1 for a parameter with no matching column in the selected
                    ' row's table, so that parameter is skipped.
                    If ldrTemp.Table.Columns.IndexOf(lDrParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(lstrParam, ldrTemp(lstrParam))
                    End If

                Next
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                lstrSQLParam.AppendLine(.GenerateScript(False))

                Dim lerscResult As New SmartAccErrMsgList
                Try
                    Dim RecCommand As New SmartCommand(lstrSQLParam.ToString)

                    ' As in the other tables, a row is flagged locally only if its own send
                    ' recorded no error.
                    RecCommand.ExecuteNonQueryCommand(lerscResult)
                    If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)

                    If lerscResult.Count = 0 Then
                        Dim lcmmdUpdate As New SqlClient.SqlCommand
                        With lcmmdUpdate
                            .CommandType = CommandType.Text
                            ' Keyed by RecordID as in AcAuditTrailD. The stored BackupSyncDate
                            ' comes from GETDATE(), not from the value sent to the procedure.
                            .CommandText = "UPDATE AcAuditTrailM SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID "
                            Using sqlCmd As SqlClient.SqlCommand = lcmmdUpdate
                                sqlCmd.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(ldrTemp("RecordID"))
                                ' As before, this waits on the task and replaces lerscResult with
                                ' the update's own result list.
                                lerscResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
                                If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)
                            End Using
                        End With
                    End If
                Catch ex As Exception
                    lerscResult.Add(ex.ToString)
                    erscMaster.Add(lerscResult.Text)
                End Try

            End With

        Next

    End Sub
    ''' <summary>
    ''' Backs up AcCshCnt rows the same way, through pfSyncBackupAcCshCntSelect and
    ''' pfSyncPOS_AcCshCntAddNewUpdateExists. Here the local flag is keyed by the text DocumentNo
    ''' rather than a numeric RecordID.
    ''' </summary>
    Private Sub DoBackup_AcCshCnt(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
            , ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcCshCnt...")
        Dim lerscTemp As New SmartAccErrMsgList
        Dim lcmmdTemp As New SmartSQLClientCommand("EXEC pfSyncBackupAcCshCntSelect ")
        Dim ldtTemp As DataTable = lcmmdTemp.ExecuteDataTable(lerscTemp)
        If lerscTemp.Count > 0 Then erscMaster.Add(lerscTemp.Text)

        If erscMaster.Count > 0 Then Exit Sub

        'Update Progressbar Property
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, ldtTemp.Rows.Count)

        'Add Parameter
        Dim lintIdx As Integer = 0
        Dim lintCnt As Integer = ldtTemp.Rows.Count

        ' An empty selection ends here, before any parameter metadata is requested.
        If lintCnt = 0 Then Exit Sub

        Dim ldtParam As DataTable = GetServerStoredProcParameters($"pfSyncPOS_AcCshCntAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        ' Each row yields one EXEC script and, when the send adds no error, one UPDATE.
        For Each ldrTemp As DataRow In ldtTemp.Rows

            lintIdx += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcCshCnt [{lintIdx.ToString}/{lintCnt.ToString}]...")
            Application.DoEvents()

            Dim lstrSQL As New StringBuilder
            Dim lstrSQLParam As New StringBuilder
            With lstrSQL
                .AppendLine($"Exec pfSyncPOS_AcCshCntAddNewUpdateExists ")
                Dim lintCountParam As Integer = 1
                For Each ldrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")
                    If lintCountParam = 1 Then
                        .Append($"{ldrParam("SmartCommandParam").ToString}")
                    Else
                        .Append($",{ldrParam("SmartCommandParam").ToString}")
                    End If
                    lintCountParam += 1
                Next
            End With

            Dim lcmmdSQL As New SmartCommand(lstrSQL.ToString)
            With lcmmdSQL

                For Each lDrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")

                    Dim lstrParam As String = lDrParam("PARAMETER_NAME_ONLY").ToString
                    If ldrTemp.Table.Columns.IndexOf(lDrParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(lstrParam, ldrTemp(lstrParam))
                    End If

                Next
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                ' One script per row; lstrSQLParam is new for each row, so earlier rows are not
                ' resent.
                lstrSQLParam.AppendLine(.GenerateScript(False))

                Dim lerscResult As New SmartAccErrMsgList
                Try
                    Dim RecCommand As New SmartCommand(lstrSQLParam.ToString)

                    ' As in the other tables, a row is flagged locally only if its own send
                    ' recorded no error.
                    RecCommand.ExecuteNonQueryCommand(lerscResult)
                    If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)

                    If lerscResult.Count = 0 Then
                        Dim lcmmdUpdate As New SqlClient.SqlCommand
                        With lcmmdUpdate
                            .CommandType = CommandType.Text
                            ' Every local row with this DocumentNo gets the flag. The value comes
                            ' from the row just sent.
                            .CommandText = "UPDATE AcCshCnt SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "
                            Using sqlCmd As SqlClient.SqlCommand = lcmmdUpdate
                                ' DocumentNo goes in as NVarChar through ToString, which unlike
                                ' Convert.ToInt64 does not throw on DBNull.
                                sqlCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = ldrTemp("DocumentNo").ToString
                                ' A failed flag update adds its text to erscMaster but does not
                                ' undo the send that already succeeded.
                                lerscResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
                                If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)
                            End Using
                        End With
                    End If
                Catch ex As Exception
                    lerscResult.Add(ex.ToString)
                    erscMaster.Add(lerscResult.Text)
                End Try

            End With

        Next

    End Sub

    ''' <summary>
    ''' Backs up AcCshCntD rows through pfSyncBackupAcCshCntDSelect and
    ''' pfSyncPOS_AcCshCntDAddNewUpdateExists. The local flag is keyed by the pair DocumentNo and
    ''' ItemNo.
    ''' </summary>
    Private Sub DoBackup_AcCshCntD(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
            , ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcCshCntD...")
        Dim lerscTemp As New SmartAccErrMsgList
        Dim lcmmdTemp As New SmartSQLClientCommand("EXEC pfSyncBackupAcCshCntDSelect ")
        Dim ldtTemp As DataTable = lcmmdTemp.ExecuteDataTable(lerscTemp)
        If lerscTemp.Count > 0 Then erscMaster.Add(lerscTemp.Text)

        If erscMaster.Count > 0 Then Exit Sub

        'Update Progressbar Property
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, ldtTemp.Rows.Count)

        'Add Parameter
        Dim lintIdx As Integer = 0
        Dim lintCnt As Integer = ldtTemp.Rows.Count

        If lintCnt = 0 Then Exit Sub

        ' Errors from this lookup end the method before the loop, leaving the bar at 0 of the row
        ' count.
        Dim ldtParam As DataTable = GetServerStoredProcParameters($"pfSyncPOS_AcCshCntDAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        ' Rows are processed in the order the select procedure returns them.
        For Each ldrTemp As DataRow In ldtTemp.Rows

            lintIdx += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcCshCntD [{lintIdx.ToString}/{lintCnt.ToString}]...")
            Application.DoEvents()

            Dim lstrSQL As New StringBuilder
            Dim lstrSQLParam As New StringBuilder
            With lstrSQL
                .AppendLine($"Exec pfSyncPOS_AcCshCntDAddNewUpdateExists ")
                Dim lintCountParam As Integer = 1
                For Each ldrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")
                    If lintCountParam = 1 Then
                        .Append($"{ldrParam("SmartCommandParam").ToString}")
                    Else
                        .Append($",{ldrParam("SmartCommandParam").ToString}")
                    End If
                    lintCountParam += 1
                Next
            End With

            Dim lcmmdSQL As New SmartCommand(lstrSQL.ToString)
            With lcmmdSQL

                For Each lDrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")

                    Dim lstrParam As String = lDrParam("PARAMETER_NAME_ONLY").ToString
                    If ldrTemp.Table.Columns.IndexOf(lDrParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(lstrParam, ldrTemp(lstrParam))
                    End If

                Next
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                lstrSQLParam.AppendLine(.GenerateScript(False))

                Dim lerscResult As New SmartAccErrMsgList
                Try
                    Dim RecCommand As New SmartCommand(lstrSQLParam.ToString)

                    ' As in the other tables, a row is flagged locally only if its own send
                    ' recorded no error.
                    RecCommand.ExecuteNonQueryCommand(lerscResult)
                    If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)

                    If lerscResult.Count = 0 Then
                        Dim lcmmdUpdate As New SqlClient.SqlCommand
                        With lcmmdUpdate
                            .CommandType = CommandType.Text
                            ' Both columns are required in the WHERE clause. Matching on
                            ' DocumentNo alone would flag every row with that number, including
                            ' rows whose own send failed.
                            .CommandText = "UPDATE AcCshCntD SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND ItemNo = @ItemNo "
                            Using sqlCmd As SqlClient.SqlCommand = lcmmdUpdate
                                sqlCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = ldrTemp("DocumentNo").ToString
                                ' Convert.ToInt32 throws on DBNull or a value outside Int32 range.
                                ' Control then goes to the Catch, and the row stays unflagged.
                                sqlCmd.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(ldrTemp("ItemNo"))
                                lerscResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
                                If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)
                            End Using
                        End With
                    End If
                Catch ex As Exception
                    lerscResult.Add(ex.ToString)
                    erscMaster.Add(lerscResult.Text)
                End Try

            End With

        Next

    End Sub
    ''' <summary>
    ''' Backs up AcCshInOut rows through pfSyncBackupAcCshInOutSelect and
    ''' pfSyncPOS_AcCshInOutAddNewUpdateExists. The local flag is keyed by DocumentNo, as in
    ''' AcCshCnt.
    ''' </summary>
    Private Sub DoBackup_AcCshInOut(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
            , ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
            ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcCshInOut...")
        Dim lerscTemp As New SmartAccErrMsgList
        Dim lcmmdTemp As New SmartSQLClientCommand("EXEC pfSyncBackupAcCshInOutSelect ")
        Dim ldtTemp As DataTable = lcmmdTemp.ExecuteDataTable(lerscTemp)
        If lerscTemp.Count > 0 Then erscMaster.Add(lerscTemp.Text)

        If erscMaster.Count > 0 Then Exit Sub

        'Update Progressbar Property
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, ldtTemp.Rows.Count)

        'Add Parameter
        Dim lintIdx As Integer = 0
        Dim lintCnt As Integer = ldtTemp.Rows.Count

        ' With no rows, erscMaster is left unchanged and nothing is sent.
        If lintCnt = 0 Then Exit Sub

        Dim ldtParam As DataTable = GetServerStoredProcParameters($"pfSyncPOS_AcCshInOutAddNewUpdateExists", erscMaster)
        If erscMaster.Count > 0 Then Exit Sub

        For Each ldrTemp As DataRow In ldtTemp.Rows

            lintIdx += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcCshInOut [{lintIdx.ToString}/{lintCnt.ToString}]...")
            Application.DoEvents()

            Dim lstrSQL As New StringBuilder
            Dim lstrSQLParam As New StringBuilder
            With lstrSQL
                .AppendLine($"Exec pfSyncPOS_AcCshInOutAddNewUpdateExists ")
                Dim lintCountParam As Integer = 1
                For Each ldrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")
                    If lintCountParam = 1 Then
                        .Append($"{ldrParam("SmartCommandParam").ToString}")
                    Else
                        .Append($",{ldrParam("SmartCommandParam").ToString}")
                    End If
                    lintCountParam += 1
                Next
            End With

            Dim lcmmdSQL As New SmartCommand(lstrSQL.ToString)
            With lcmmdSQL

                For Each lDrParam As DataRow In ldtParam.Select("", "ORDINAL_POSITION")

                    Dim lstrParam As String = lDrParam("PARAMETER_NAME_ONLY").ToString
                    If ldrTemp.Table.Columns.IndexOf(lDrParam("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        .SetParameter(lstrParam, ldrTemp(lstrParam))
                    End If

                Next
                ' The same fixed sync fields are set for every table, after the row's matching
                ' columns.
                .SetParameter("SyncPOSDate", Today)
                .SetParameter("SyncPOSDateTime", Now)
                .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                .SetParameter("IsBackupSync", "Y")
                .SetParameter("BackupSyncDate", Now)

                lstrSQLParam.AppendLine(.GenerateScript(False))

                Dim lerscResult As New SmartAccErrMsgList
                Try
                    Dim RecCommand As New SmartCommand(lstrSQLParam.ToString)

                    ' As in the other tables, a row is flagged locally only if its own send
                    ' recorded no error.
                    RecCommand.ExecuteNonQueryCommand(lerscResult)
                    If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)

                    If lerscResult.Count = 0 Then
                        Dim lcmmdUpdate As New SqlClient.SqlCommand
                        With lcmmdUpdate
                            .CommandType = CommandType.Text
                            ' Only rows whose send added nothing to lerscResult reach this UPDATE,
                            ' so failed rows stay unflagged and are picked again on a later run if
                            ' the select procedure still returns them.
                            .CommandText = "UPDATE AcCshInOut SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "
                            Using sqlCmd As SqlClient.SqlCommand = lcmmdUpdate
                                sqlCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = ldrTemp("DocumentNo").ToString
                                ' The blocking Result wait means each row's flag is written before
                                ' the next row's progress update and send.
                                lerscResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result
                                If lerscResult.Count > 0 Then erscMaster.Add(lerscResult.Text)
                            End Using
                        End With
                    End If
                Catch ex As Exception
                    ' If the exception came after lerscResult was replaced by the update's result
                    ' list, the exception text is added to that list before being copied into
                    ' erscMaster.
                    lerscResult.Add(ex.ToString)
                    erscMaster.Add(lerscResult.Text)
                End Try

            End With

        Next

    End Sub

End Class
