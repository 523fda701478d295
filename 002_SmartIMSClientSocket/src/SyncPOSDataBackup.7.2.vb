' Copies local rows of five tables to the server and then marks each row that was sent as backed
' up. Each routine first reads candidate rows through a select procedure. It then looks up the
' target procedure's parameter list once. For each row it builds an EXEC header, binds values by
' column name, adds sync stamps, and renders and runs the script. On success it runs a keyed
' UPDATE that sets IsBackupSync to 'Y'. All errors go into the caller's ByRef erscMaster, and the
' progress bar and label are updated through the InvokeIfRequired helpers.
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartAcc

Imports System.Text
Imports Newtonsoft.Json
Imports System.Security.Cryptography

Imports Atp.FileSystem

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "Backup_Process"

    ''' <summary>
    ''' Sends each row returned by pfSyncBackupAcMagentoOrderMSelect to
    ''' pfSyncPOS_AcMagentoOrderMAddNewUpdateExists, then marks it locally. The other four routines
    ''' follow the same steps with a different table, procedure pair and key.
    ''' </summary>
    Private Sub DoBackup_AcMagentoOrderM(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderM..."))

        ' lErrMsgList holds only the select's errors. They are copied into erscMaster as one text
        ' entry so that the check below stops the routine.
        Dim lErrMsgList As New SmartAccErrMsgList

        Dim sqlCmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcMagentoOrderMSelect ")
        Dim dtAcMagentoOrderM As DataTable
        dtAcMagentoOrderM = sqlCmd.ExecuteDataTable(lErrMsgList)
        If lErrMsgList.Count > 0 Then erscMaster.Add(lErrMsgList.Text)

        ' The test is on erscMaster, not on the select's own list. Errors already in the caller's
        ' list from earlier work therefore also skip this whole routine.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum equals the row count, so the one-step advance per row ends exactly at
            ' full. For example, 3 rows give a maximum of 3 and positions 1, 2 and 3.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcMagentoOrderM.Rows.Count)
            Dim lCount As Integer = 0
            Dim iMax As Integer = dtAcMagentoOrderM.Rows.Count
            ' With no rows, the parameter lookup is skipped and the bar stays at 0 of 0.
            If iMax <> 0 Then
                ' The parameter list is fetched once and reused for every row. A lookup error
                ' lands in erscMaster and ends the routine before any row is sent or marked.
                Dim dtObjectFields As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcMagentoOrderMAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub

                For Each row As DataRow In dtAcMagentoOrderM.Rows
                    lCount += 1
                    ' The new position is read back from the bar and advanced by one, so it relies
                    ' on the position having been reset to 0 above.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' For the second of three rows, the label reads "Backup AcMagentoOrderM
                    ' [2/3]...".
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderM [{0}/{1}]...", lCount.ToString, iMax.ToString))
                    ' DoEvents lets the form repaint and handle input between rows, because the
                    ' loop runs on the calling thread and waits on each server call.
                    Application.DoEvents()

                    ' Builds the EXEC header: the procedure name on its own line, then each
                    ' parameter's SmartCommandParam text in ORDINAL_POSITION order. lIndex only
                    ' drops the comma before the first item, so entries A, B and C give "A,B,C".
                    ' The text depends only on dtObjectFields, so it is the same for every row.
                    Dim lStringScript As New StringBuilder
                    With lStringScript
                        .AppendLine("Exec pfSyncPOS_AcMagentoOrderMAddNewUpdateExists ")
                        Dim lIndex As Integer = 1
                        For Each currow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            If lIndex = 1 Then
                                .Append(String.Format("{0}", currow("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", currow("SmartCommandParam").ToString))
                            End If
                            lIndex += 1
                        Next
                    End With

                    Dim lString As New StringBuilder

                    ' The header becomes a SmartCommand whose parameters are filled by name and
                    ' then rendered to script text. A second SmartCommand executes that text
                    ' below.
                    Dim lSmartCmd As New SmartCommand(lStringScript.ToString)
                    With lSmartCmd
                        For Each curRow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            Dim strFieldName As String = curRow("PARAMETER_NAME_ONLY").ToString()

                            ' A parameter gets a row value only when the selected table has a
                            ' column with the same name. Parameters the select does not return are
                            ' not set in this loop.
                            If row.Table.Columns.IndexOf(curRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                .SetParameter(strFieldName, row(strFieldName))
                            End If
                        Next
                        ' These stamps come from this terminal's state, not from the row. Today is
                        ' the date at midnight and Now is the full local time. They are set after
                        ' the column loop.
                        .SetParameter("SyncPOSDate", DateTime.Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                        ' These stamp the server copy as backed up. The local row is stamped
                        ' separately below, after a clean send, using the database's GETDATE()
                        ' rather than this machine's clock.
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)

                        lString.AppendLine(.GenerateScript(False))
                    End With

                    Dim lErrLogList As New SmartAccErrMsgList
                    Try
                        Dim lExecuteCmd As New SmartCommand(lString.ToString)
                        ' Server errors go into lErrLogList, and that count decides whether the
                        ' row is marked.
                        lExecuteCmd.ExecuteNonQueryCommand(lErrLogList)
                        If lErrLogList.Count > 0 Then erscMaster.Add(lErrLogList.Text)

                        ' The local row is marked only after a clean send, so a failed send leaves
                        ' it unmarked. A failure does not stop later rows in this loop from being
                        ' marked.
                        If (lErrLogList.Count = 0) Then
                            ' The mark uses a plain SqlCommand with a typed parameter, so the key
                            ' value travels as a parameter rather than inside the SQL text.
                            Dim updateCmd As New SqlClient.SqlCommand
                            updateCmd.CommandType = CommandType.Text
                            updateCmd.CommandText = "UPDATE AcMagentoOrderM SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcMagentoOrderMID = @AcMagentoOrderMID"

                            Using updateCmd
                                ' AcMagentoOrderMID is sent as NVarChar, taken from the column's
                                ' string form.
                                updateCmd.Parameters.Add("@AcMagentoOrderMID", SqlDbType.NVarChar).Value = row("AcMagentoOrderMID").ToString()

                                ' .Result blocks until the asynchronous update finishes. The
                                ' returned list replaces lErrLogList, which was empty at this
                                ' point, so no send error is lost. If the task faults, .Result
                                ' throws an AggregateException, which the Catch below logs.
                                lErrLogList = SmartSQLClient.Instance().ExecuteNonQueryAsync(updateCmd).Result

                                If lErrLogList.Count > 0 Then
                                    erscMaster.Add(lErrLogList.Text)
                                End If
                            End Using
                        End If

                    Catch ex As Exception
                        ' An exception in the send or the mark adds its full text, stack trace
                        ' included, to erscMaster. The loop then moves on to the next row, and a
                        ' row whose update did not complete stays unmarked.
                        lErrLogList.Add(ex.ToString())
                        erscMaster.Add(lErrLogList.Text)
                    End Try

                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Same steps as DoBackup_AcMagentoOrderM, for AcRazerRMSExceptionalTrxRecords rows keyed by
    ''' the numeric RecordID.
    ''' </summary>
    Private Sub DoBackup_AcRazerRMSExceptionalTrxRecords(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcRazerRMSExceptionalTrxRecords..."))

        Dim lErrMsgList As New SmartAccErrMsgList

        Dim sqlCmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcRazerRMSExceptionalTrxRecordsSelect ")
        Dim dt As DataTable
        dt = sqlCmd.ExecuteDataTable(lErrMsgList)
        ' Select errors are copied to erscMaster, and the check on the next step then skips the
        ' loop.
        If lErrMsgList.Count > 0 Then erscMaster.Add(lErrMsgList.Text)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar maximum is this table's row count, so the bar restarts at 0 for each
            ' routine.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
            Dim lCount As Integer = 0
            Dim iMax As Integer = dt.Rows.Count
            If iMax <> 0 Then
                ' A lookup failure ends the routine before any row of this table is sent.
                Dim dtObjectFields As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcRazerRMSExceptionalTrxRecordsAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub

                For Each row As DataRow In dt.Rows
                    lCount += 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcRazerRMSExceptionalTrxRecords [{0}/{1}]...", lCount.ToString, iMax.ToString))
                    Application.DoEvents()

                    Dim lStringScript As New StringBuilder
                    With lStringScript
                        .AppendLine("Exec pfSyncPOS_AcRazerRMSExceptionalTrxRecordsAddNewUpdateExists ")
                        Dim lIndex As Integer = 1
                        ' Same comma-joined header as above, ordered by ORDINAL_POSITION,
                        ' identical for each row.
                        For Each currow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            If lIndex = 1 Then
                                .Append(String.Format("{0}", currow("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", currow("SmartCommandParam").ToString))
                            End If
                            lIndex += 1
                        Next
                    End With

                    Dim lString As New StringBuilder

                    Dim lSmartCmd As New SmartCommand(lStringScript.ToString)
                    With lSmartCmd
                        For Each curRow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            Dim strFieldName As String = curRow("PARAMETER_NAME_ONLY").ToString()

                            ' Only parameters whose name matches a selected column receive a row
                            ' value.
                            If row.Table.Columns.IndexOf(curRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                .SetParameter(strFieldName, row(strFieldName))
                            End If
                        Next
                        ' Terminal and time stamps are added after the row values and are the same
                        ' for every parameter list.
                        .SetParameter("SyncPOSDate", DateTime.Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)

                        lString.AppendLine(.GenerateScript(False))
                    End With

                    Dim lErrLogList As New SmartAccErrMsgList
                    Try
                        Dim lExecuteCmd As New SmartCommand(lString.ToString)
                        lExecuteCmd.ExecuteNonQueryCommand(lErrLogList)
                        If lErrLogList.Count > 0 Then erscMaster.Add(lErrLogList.Text)

                        ' As in DoBackup_AcMagentoOrderM, a row is marked only after a clean send.
                        If (lErrLogList.Count = 0) Then
                            Dim updateCmd As New SqlClient.SqlCommand
                            updateCmd.CommandType = CommandType.Text
                            updateCmd.CommandText = "UPDATE AcRazerRMSExceptionalTrxRecords SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"

                            Using updateCmd
                                ' Convert.ToInt64 turns RecordID into the BigInt the parameter
                                ' expects. A DBNull or non-numeric value throws here, after the
                                ' server send has already succeeded. The Catch logs it, the row
                                ' stays unmarked, and the loop continues.
                                updateCmd.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(row("RecordID"))

                                ' Blocks on the update task. Its error list replaces the empty
                                ' send list, and any entries are copied to erscMaster.
                                lErrLogList = SmartSQLClient.Instance().ExecuteNonQueryAsync(updateCmd).Result

                                If lErrLogList.Count > 0 Then
                                    erscMaster.Add(lErrLogList.Text)
                                End If
                            End Using
                        End If

                    Catch ex As Exception
                        ' Logs the exception text, and the loop continues with the next record.
                        lErrLogList.Add(ex.ToString())
                        erscMaster.Add(lErrLogList.Text)
                    End Try

                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Same steps for AcRazerRMSUploadTNGTrxRecords, sent through
    ''' pfSyncPOS_AcRazerRMSUploadTNGTrxRecordsAddNewUpdateExists and keyed by RecordID.
    ''' </summary>
    Private Sub DoBackup_AcRazerRMSUploadTNGTrxRecords(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcRazerRMSUploadTNGTrxRecords..."))

        Dim lErrMsgList As New SmartAccErrMsgList

        Dim sqlCmd As New SmartSQLClientCommand("EXEC pfSyncBackupAcRazerRMSUploadTNGTrxRecordsSelect ")
        Dim dt As DataTable
        dt = sqlCmd.ExecuteDataTable(lErrMsgList)
        If lErrMsgList.Count > 0 Then erscMaster.Add(lErrMsgList.Text)

        ' Prior errors in erscMaster, including ones from earlier routines, skip this table
        ' entirely.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
            Dim lCount As Integer = 0
            Dim iMax As Integer = dt.Rows.Count
            If iMax <> 0 Then
                ' One parameter lookup serves all rows. An error here exits before anything is
                ' sent.
                Dim dtObjectFields As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcRazerRMSUploadTNGTrxRecordsAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub

                For Each row As DataRow In dt.Rows
                    lCount += 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcRazerRMSUploadTNGTrxRecords [{0}/{1}]...", lCount.ToString, iMax.ToString))
                    Application.DoEvents()

                    Dim lStringScript As New StringBuilder
                    With lStringScript
                        .AppendLine("Exec pfSyncPOS_AcRazerRMSUploadTNGTrxRecordsAddNewUpdateExists ")
                        Dim lIndex As Integer = 1
                        ' Rebuilds the same header for each row, joining SmartCommandParam values
                        ' with commas after the first.
                        For Each currow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            If lIndex = 1 Then
                                .Append(String.Format("{0}", currow("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", currow("SmartCommandParam").ToString))
                            End If
                            lIndex += 1
                        Next
                    End With

                    Dim lString As New StringBuilder

                    Dim lSmartCmd As New SmartCommand(lStringScript.ToString)
                    With lSmartCmd
                        For Each curRow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            Dim strFieldName As String = curRow("PARAMETER_NAME_ONLY").ToString()

                            ' Row values bind by matching column name. Unmatched parameters get no
                            ' value from the row.
                            If row.Table.Columns.IndexOf(curRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                .SetParameter(strFieldName, row(strFieldName))
                            End If
                        Next
                        ' Sync stamps come from the terminal, not the row, and are set after the
                        ' column values.
                        .SetParameter("SyncPOSDate", DateTime.Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)

                        ' The rendered script text is what gets executed, wrapped in a fresh
                        ' SmartCommand.
                        lString.AppendLine(.GenerateScript(False))
                    End With

                    Dim lErrLogList As New SmartAccErrMsgList
                    Try
                        Dim lExecuteCmd As New SmartCommand(lString.ToString)
                        lExecuteCmd.ExecuteNonQueryCommand(lErrLogList)
                        If lErrLogList.Count > 0 Then erscMaster.Add(lErrLogList.Text)

                        ' A row is marked only after a clean send of that row.
                        If (lErrLogList.Count = 0) Then
                            Dim updateCmd As New SqlClient.SqlCommand
                            updateCmd.CommandType = CommandType.Text
                            updateCmd.CommandText = "UPDATE AcRazerRMSUploadTNGTrxRecords SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"

                            Using updateCmd
                                ' The RecordID conversion can throw for a missing or non-numeric
                                ' value. That is caught below, leaving this record unmarked.
                                updateCmd.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(row("RecordID"))

                                ' Waits synchronously on the update. A faulted task surfaces as an
                                ' exception handled by the Catch.
                                lErrLogList = SmartSQLClient.Instance().ExecuteNonQueryAsync(updateCmd).Result

                                If lErrLogList.Count > 0 Then
                                    erscMaster.Add(lErrLogList.Text)
                                End If
                            End Using
                        End If

                    Catch ex As Exception
                        ' The exception text is recorded, and later records are still processed.
                        lErrLogList.Add(ex.ToString())
                        erscMaster.Add(lErrLogList.Text)
                    End Try

                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Same steps for SysDocNo rows, sent through pfSyncPOS_SysDocNoAddNewUpdateExists. Unlike the
    ''' other tables, the local mark uses a three-column key.
    ''' </summary>
    Private Sub DoBackup_SysDocNo(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysDocNo..."))

        Dim lErrMsgList As New SmartAccErrMsgList

        Dim sqlCmd As New SmartSQLClientCommand("EXEC pfSyncBackupSysDocNoSelect ")
        Dim dtSysDocNo As DataTable
        dtSysDocNo = sqlCmd.ExecuteDataTable(lErrMsgList)
        If lErrMsgList.Count > 0 Then erscMaster.Add(lErrMsgList.Text)

        ' Runs only if neither the select nor any earlier step put an error into erscMaster.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSysDocNo.Rows.Count)
            Dim lCount As Integer = 0
            Dim iMax As Integer = dtSysDocNo.Rows.Count
            If iMax <> 0 Then
                ' The parameter lookup happens once and only when there are rows. An error exits
                ' before the loop.
                Dim dtObjectFields As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysDocNoAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub

                For Each row As DataRow In dtSysDocNo.Rows
                    lCount += 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysDocNo [{0}/{1}]...", lCount.ToString, iMax.ToString))
                    Application.DoEvents()

                    Dim lStringScript As New StringBuilder
                    With lStringScript
                        .AppendLine("Exec pfSyncPOS_SysDocNoAddNewUpdateExists ")
                        Dim lIndex As Integer = 1
                        ' Comma-joins each parameter's SmartCommandParam text in ORDINAL_POSITION
                        ' order, for example "A,B,C" for three entries.
                        For Each currow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            If lIndex = 1 Then
                                .Append(String.Format("{0}", currow("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", currow("SmartCommandParam").ToString))
                            End If
                            lIndex += 1
                        Next
                    End With

                    Dim lString As New StringBuilder

                    Dim lSmartCmd As New SmartCommand(lStringScript.ToString)
                    With lSmartCmd
                        For Each curRow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            Dim strFieldName As String = curRow("PARAMETER_NAME_ONLY").ToString()

                            ' Only parameters that share a name with a selected SysDocNo column
                            ' get a row value.
                            If row.Table.Columns.IndexOf(curRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                .SetParameter(strFieldName, row(strFieldName))
                            End If
                        Next
                        ' Terminal and time stamps are added after the row values.
                        .SetParameter("SyncPOSDate", DateTime.Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)

                        lString.AppendLine(.GenerateScript(False))
                    End With

                    Dim lErrLogList As New SmartAccErrMsgList
                    Try
                        Dim lExecuteCmd As New SmartCommand(lString.ToString)
                        lExecuteCmd.ExecuteNonQueryCommand(lErrLogList)
                        If lErrLogList.Count > 0 Then erscMaster.Add(lErrLogList.Text)

                        ' A row is marked only after a clean send of that row.
                        If (lErrLogList.Count = 0) Then
                            Dim updateCmd As New SqlClient.SqlCommand
                            updateCmd.CommandType = CommandType.Text
                            ' A row is matched only when Terminal, DocumentGroup and DocumentType
                            ' all equal the sent row's values, so only that exact combination is
                            ' marked.
                            updateCmd.CommandText = "UPDATE SysDocNo SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE Terminal = @Terminal AND DocumentGroup = @DocumentGroup AND DocumentType = @DocumentType"

                            Using updateCmd
                                ' All three key values are sent as NVarChar from each column's
                                ' string form.
                                updateCmd.Parameters.Add("@Terminal", SqlDbType.NVarChar).Value = row("Terminal").ToString()
                                updateCmd.Parameters.Add("@DocumentGroup", SqlDbType.NVarChar).Value = row("DocumentGroup").ToString()
                                updateCmd.Parameters.Add("@DocumentType", SqlDbType.NVarChar).Value = row("DocumentType").ToString()

                                ' Blocks on the update task. Its errors, if any, replace the empty
                                ' send list and are copied to erscMaster.
                                lErrLogList = SmartSQLClient.Instance().ExecuteNonQueryAsync(updateCmd).Result

                                If lErrLogList.Count > 0 Then
                                    erscMaster.Add(lErrLogList.Text)
                                End If
                            End Using
                        End If

                    Catch ex As Exception
                        ' Records the exception, and the loop continues with the next SysDocNo
                        ' row.
                        lErrLogList.Add(ex.ToString())
                        erscMaster.Add(lErrLogList.Text)
                    End Try

                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Same steps for SysLogAPITrxRow, sent through pfSyncPOS_SysLogAPITrxRowAddNewUpdateExists and
    ''' keyed by the numeric RecordID.
    ''' </summary>
    Private Sub DoBackup_SysLogAPITrxRow(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogAPITrxRow..."))

        Dim lErrMsgList As New SmartAccErrMsgList

        Dim sqlCmd As New SmartSQLClientCommand("EXEC pfSyncBackupSysLogAPITrxRowSelect ")
        Dim dt As DataTable
        dt = sqlCmd.ExecuteDataTable(lErrMsgList)
        If lErrMsgList.Count > 0 Then erscMaster.Add(lErrMsgList.Text)

        ' Existing errors in erscMaster, from the select or from earlier routines, skip the whole
        ' loop.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
            Dim lCount As Integer = 0
            Dim iMax As Integer = dt.Rows.Count
            If iMax <> 0 Then
                ' Fetched once per run. A failure stops the routine before any log row is sent.
                Dim dtObjectFields As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysLogAPITrxRowAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub

                For Each row As DataRow In dt.Rows
                    lCount += 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogAPITrxRow [{0}/{1}]...", lCount.ToString, iMax.ToString))
                    Application.DoEvents()

                    Dim lStringScript As New StringBuilder
                    With lStringScript
                        .AppendLine("Exec pfSyncPOS_SysLogAPITrxRowAddNewUpdateExists ")
                        Dim lIndex As Integer = 1
                        ' Builds the comma-joined parameter header in ORDINAL_POSITION order, the
                        ' same for every row.
                        For Each currow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            If lIndex = 1 Then
                                .Append(String.Format("{0}", currow("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", currow("SmartCommandParam").ToString))
                            End If
                            lIndex += 1
                        Next
                    End With

                    Dim lString As New StringBuilder

                    Dim lSmartCmd As New SmartCommand(lStringScript.ToString)
                    With lSmartCmd
                        For Each curRow In dtObjectFields.Select("", "ORDINAL_POSITION")
                            Dim strFieldName As String = curRow("PARAMETER_NAME_ONLY").ToString()

                            ' Binds row values only for parameters whose names match selected
                            ' columns.
                            If row.Table.Columns.IndexOf(curRow("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                                .SetParameter(strFieldName, row(strFieldName))
                            End If
                        Next
                        ' Sync stamps from this terminal are set after the row values, as in the
                        ' other routines.
                        .SetParameter("SyncPOSDate", DateTime.Today)
                        .SetParameter("SyncPOSDateTime", DateTime.Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", DateTime.Now)

                        lString.AppendLine(.GenerateScript(False))
                    End With

                    Dim lErrLogList As New SmartAccErrMsgList
                    Try
                        Dim lExecuteCmd As New SmartCommand(lString.ToString)
                        lExecuteCmd.ExecuteNonQueryCommand(lErrLogList)
                        If lErrLogList.Count > 0 Then erscMaster.Add(lErrLogList.Text)

                        ' A row is marked only after a clean send of that row.
                        If (lErrLogList.Count = 0) Then
                            Dim updateCmd As New SqlClient.SqlCommand
                            updateCmd.CommandType = CommandType.Text
                            updateCmd.CommandText = "UPDATE SysLogAPITrxRow SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"

                            Using updateCmd
                                ' A null or non-numeric RecordID throws on conversion. The row has
                                ' already been sent but stays unmarked, and the Catch logs it.
                                updateCmd.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(row("RecordID"))

                                ' Waits on the update. Its error list is copied to erscMaster when
                                ' not empty.
                                lErrLogList = SmartSQLClient.Instance().ExecuteNonQueryAsync(updateCmd).Result

                                If lErrLogList.Count > 0 Then
                                    erscMaster.Add(lErrLogList.Text)
                                End If
                            End Using
                        End If

                    Catch ex As Exception
                        ' Logs the exception text. The remaining log rows are still processed.
                        lErrLogList.Add(ex.ToString())
                        erscMaster.Add(lErrLogList.Text)
                    End Try

                Next

            End If

        End If
    End Sub

#End Region

End Class
