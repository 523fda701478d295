' Copies rows from five local system tables to the server during a backup sync, one row per server
' call, and flags each copied row in the local table. Each method runs its table's local select
' procedure and reads the parameter list of the matching server upsert procedure. It then builds
' an Exec statement from that list, binds the row's columns plus sync stamp values, runs the
' script, and on success sets IsBackupSync and BackupSyncDate on the local row. All five methods
' share erscMaster, passed ByRef, as the error list. A method does nothing if that list already
' holds errors on entry, while per-row failures are recorded and the loop carries on. Progress
' goes to the bar and label through the InvokeIfRequired helpers, with Application.DoEvents
' between rows.
Imports System.Text
Imports SmartAccLibrary
Imports SmartIMSClientSocket.SmartSQLClient
Imports DevExpress.XtraEditors
Imports SmartIMSClientSocket.SmartIMSStoredProcedure
Imports Newtonsoft.Json

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "DoSync"

#Region "SyncMaster"    


#Region "Sys"

#Region "Backup sysSysLogRMSTNGTerminal"
    ''' <summary>
    ''' Backs up SysLogRMSTNGTerminal rows one at a time. The four methods below follow the same
    ''' steps and differ only in the table, the two procedure names, and the key used by the local
    ''' flag update.
    ''' </summary>
    Private Sub DoBackup_SysLogRMSTNGTerminal(pbarMaster As ProgressBarControl,
                                                                lblProgressStatus As LabelControl,
                                                                ByRef erscMaster As SmartAccErrMsgList)
        ' The label is set before the select runs, so it names this table while the rows are
        ' loading.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogRMSTNGTerminal..."))
        Dim oErrMsg As New SmartAccErrMsgList
        ' Rows to copy come from the select procedure on the local client connection; the
        ' procedure alone decides which rows are returned.
        Dim cmd As New SmartSQLClientCommand("EXEC pfSyncBackupSysLogRMSTNGTerminalSelect ")
        Dim tbl As DataTable = cmd.ExecuteDataTable(oErrMsg)
        ' A select error is copied into erscMaster as one entry, which makes the check below skip
        ' the whole table.
        If oErrMsg.Count > 0 Then
            erscMaster.Add(oErrMsg.Text)
        End If
        ' This tests the whole shared list, so an error left by an earlier step that used the same
        ' list also skips this table, not only a failed select here.
        If erscMaster.Count = 0 Then
            ' The bar is reset and its maximum set to the row count before the empty check, so
            ' with zero rows it ends at position 0 of maximum 0.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbl.Rows.Count)
            Dim counter As Integer = 0
            Dim rowTotal As Integer = tbl.Rows.Count
            If rowTotal = 0 Then
                Exit Sub
            End If
            ' The server procedure's parameter list is read once per table, not per row. Its rows
            ' are used below through their ORDINAL_POSITION, SmartCommandParam and
            ' PARAMETER_NAME_ONLY columns.
            Dim dtParam As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysLogRMSTNGTerminalAddNewUpdateExists", erscMaster)
            ' Without the parameter list no statement can be built, so an error here ends the
            ' method before any row is sent.
            If erscMaster.Count > 0 Then Exit Sub
            For Each row As DataRow In tbl.Rows
                counter = counter + 1
                ' Position rises by one per row and so reaches the maximum set above on the last
                ' row; for example, 3 rows give positions 1, 2 and 3.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogRMSTNGTerminal [{0}/{1}]...", counter.ToString, rowTotal.ToString))

                ' DoEvents lets the form handle pending messages between rows, so the bar and
                ' label repaint while this loop holds the calling thread.
                Application.DoEvents()

                ' The statement text is the same for every row but is rebuilt each time. It is the
                ' procedure name on its own line, then each parameter's SmartCommandParam text in
                ' ORDINAL_POSITION order, joined by commas. For parameters whose SmartCommandParam
                ' values are P1, P2 and P3, the second line reads P1,P2,P3.
                Dim myCommand As New StringBuilder
                With myCommand
                    .AppendLine("Exec pfSyncPOS_SysLogRMSTNGTerminalAddNewUpdateExists ")
                    Dim paramCounter As Integer = 1
                    ' Select with an empty filter returns every parameter row sorted by
                    ' ORDINAL_POSITION, and that sort sets the argument order.
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        ' paramCounter only keeps the comma off the first entry.
                        If paramCounter = 1 Then
                            .Append(String.Format("{0}", rowP("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowP("SmartCommandParam").ToString))
                        End If
                        paramCounter += 1
                    Next
                End With

                Dim myBuilder As New StringBuilder
                Dim sc As New SmartCommand(myCommand.ToString)
                With sc
                    ' The same sorted list is walked again to bind values. A parameter gets a
                    ' value only when its bare name matches a column of the selected row; any
                    ' other parameter is left unset by this loop.
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim prmName As String = rowP("PARAMETER_NAME_ONLY").ToString
                        If row.Table.Columns.IndexOf(rowP("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(prmName, row(prmName))
                        End If
                    Next
                    ' The sync stamp follows the row values. Today carries only the date, with the
                    ' time at midnight, while Now carries the full time. The client socket,
                    ' location and terminal IDs come from members of this class.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    ' IsBackupSync and BackupSyncDate travel to the server with the row as Y and
                    ' the current time.
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' GenerateScript turns the command and its bound values into script text;
                    ' myBuilder holds only this row's script, which the next SmartCommand runs.
                    myBuilder.AppendLine(.GenerateScript())
                End With
                ' erSC is created outside the Try so that the Catch can still add the exception
                ' text to it.
                Dim erSC As New SmartAccErrMsgList
                Try
                    Dim sccmd As New SmartCommand(myBuilder.ToString)
                    ' The count is taken just before the call because errors from earlier rows
                    ' stay in erscMaster. Testing for Count = 0 instead would stop flagging every
                    ' row after the first failure.
                    Dim vErrCountBefore As Integer = erscMaster.Count
                    ' Server errors are added straight to erscMaster, and this row's share of them
                    ' decides the next step.
                    sccmd.ExecuteNonQueryCommand(erscMaster)

                    ' The local flag is written only when this row's copy added no error to
                    ' erscMaster, so a row whose copy failed keeps its old flag.
                    If erscMaster.Count = vErrCountBefore Then
                        Using cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.Text,
                                                                          .CommandText = "UPDATE SysLogRMSTNGTerminal SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"}
                            ' The local update is parameterized and keyed by RecordID.
                            ' Convert.ToInt64 throws on a DBNull or non-numeric key, and that
                            ' exception lands in the Catch below.
                            cmdUpdate.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(row("RecordID"))
                            ' Result blocks until the update finishes, so rows are flagged
                            ' strictly in order, and a fault inside the task arrives as an
                            ' AggregateException caught below. The local BackupSyncDate comes from
                            ' GETDATE() on the database, so it can differ from the Now value sent
                            ' to the server.
                            erSC = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmdUpdate).Result
                            If erSC.Count > 0 Then
                                erscMaster.Add(erSC.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' The full exception text becomes one entry in erscMaster. The loop then moves
                    ' to the next row, so one failed row does not stop the rest of the table.
                    erSC.Add(ex.ToString)
                    erscMaster.Add(erSC.Text)
                End Try
                sc = Nothing
            Next
        End If
    End Sub
#End Region


#Region "Backup sysSysLogUserLogin"
    ''' <summary>
    ''' Same steps as DoBackup_SysLogRMSTNGTerminal for SysLogUserLogin, with the rows from
    ''' pfSyncBackupSysLogUserLoginSelect and each row sent to
    ''' pfSyncPOS_SysLogUserLoginAddNewUpdateExists.
    ''' </summary>
    Private Sub DoBackup_SysLogUserLogin(pbarMaster As ProgressBarControl,
                                                                lblProgressStatus As LabelControl,
                                                                ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogUserLogin..."))
        Dim oErrMsg As New SmartAccErrMsgList
        Dim cmd As New SmartSQLClientCommand("EXEC pfSyncBackupSysLogUserLoginSelect ")
        Dim tbl As DataTable = cmd.ExecuteDataTable(oErrMsg)
        If oErrMsg.Count > 0 Then
            erscMaster.Add(oErrMsg.Text)
        End If
        ' Skipped entirely when erscMaster holds any error, including one left by an earlier table
        ' in the same run.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbl.Rows.Count)
            Dim counter As Integer = 0
            Dim rowTotal As Integer = tbl.Rows.Count
            If rowTotal = 0 Then
                Exit Sub
            End If
            ' The parameter list must be read before the loop, because both the statement text and
            ' the value binding for every row depend on it.
            Dim dtParam As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysLogUserLoginAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each row As DataRow In tbl.Rows
                counter = counter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysLogUserLogin [{0}/{1}]...", counter.ToString, rowTotal.ToString))

                Application.DoEvents()

                Dim myCommand As New StringBuilder
                With myCommand
                    .AppendLine("Exec pfSyncPOS_SysLogUserLoginAddNewUpdateExists ")
                    Dim paramCounter As Integer = 1
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If paramCounter = 1 Then
                            .Append(String.Format("{0}", rowP("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowP("SmartCommandParam").ToString))
                        End If
                        paramCounter += 1
                    Next
                End With

                Dim myBuilder As New StringBuilder
                Dim sc As New SmartCommand(myCommand.ToString)
                With sc
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim prmName As String = rowP("PARAMETER_NAME_ONLY").ToString
                        ' Row columns with no matching procedure parameter are ignored; only names
                        ' found in both are bound.
                        If row.Table.Columns.IndexOf(rowP("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(prmName, row(prmName))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    myBuilder.AppendLine(.GenerateScript())
                End With
                Dim erSC As New SmartAccErrMsgList
                Try
                    Dim sccmd As New SmartCommand(myBuilder.ToString)
                    ' Snapshot taken so that only errors added by this row's server call block its
                    ' local flag.
                    Dim vErrCountBefore As Integer = erscMaster.Count
                    sccmd.ExecuteNonQueryCommand(erscMaster)

                    ' The row is flagged only if its own copy added no error to erscMaster.
                    If erscMaster.Count = vErrCountBefore Then
                        Using cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.Text,
                                                                          .CommandText = "UPDATE SysLogUserLogin SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"}
                            ' RecordID is the key here as well; each update touches only the row
                            ' just copied.
                            cmdUpdate.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(row("RecordID"))
                            ' The outcome of the local update lands in erSC, and any error it
                            ' reports is copied into the shared list.
                            erSC = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmdUpdate).Result
                            If erSC.Count > 0 Then
                                erscMaster.Add(erSC.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' The exception joins any update error already in erSC, so the text added to
                    ' erscMaster can hold both.
                    erSC.Add(ex.ToString)
                    erscMaster.Add(erSC.Text)
                End Try
                sc = Nothing
            Next
        End If
    End Sub
#End Region

#Region "Backup sysSysTerminalCounterHist"
    ''' <summary>
    ''' Same steps for SysTerminalCounterHist, using pfSyncBackupSysTerminalCounterHistSelect and
    ''' pfSyncPOS_SysTerminalCounterHistAddNewUpdateExists, with the local flag keyed by RecordID.
    ''' </summary>
    Private Sub DoBackup_SysTerminalCounterHist(pbarMaster As ProgressBarControl,
                                                                lblProgressStatus As LabelControl,
                                                                ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysTerminalCounterHist..."))
        Dim oErrMsg As New SmartAccErrMsgList
        Dim cmd As New SmartSQLClientCommand("EXEC pfSyncBackupSysTerminalCounterHistSelect ")
        Dim tbl As DataTable = cmd.ExecuteDataTable(oErrMsg)
        If oErrMsg.Count > 0 Then
            erscMaster.Add(oErrMsg.Text)
        End If
        ' A failed select leaves tbl unused; the table is skipped and the error stays in
        ' erscMaster for the caller.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbl.Rows.Count)
            Dim counter As Integer = 0
            Dim rowTotal As Integer = tbl.Rows.Count
            If rowTotal = 0 Then
                Exit Sub
            End If
            ' An error while reading the parameters ends this table only; the error stays in
            ' erscMaster for the caller.
            Dim dtParam As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysTerminalCounterHistAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each row As DataRow In tbl.Rows
                counter = counter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysTerminalCounterHist [{0}/{1}]...", counter.ToString, rowTotal.ToString))

                Application.DoEvents()

                Dim myCommand As New StringBuilder
                With myCommand
                    .AppendLine("Exec pfSyncPOS_SysTerminalCounterHistAddNewUpdateExists ")
                    Dim paramCounter As Integer = 1
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If paramCounter = 1 Then
                            .Append(String.Format("{0}", rowP("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowP("SmartCommandParam").ToString))
                        End If
                        paramCounter += 1
                    Next
                End With

                Dim myBuilder As New StringBuilder
                Dim sc As New SmartCommand(myCommand.ToString)
                With sc
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim prmName As String = rowP("PARAMETER_NAME_ONLY").ToString
                        ' The column check prevents an exception from row(prmName) when the
                        ' procedure expects a name that the selected row lacks.
                        If row.Table.Columns.IndexOf(rowP("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(prmName, row(prmName))
                        End If
                    Next
                    ' These stamp values are identical for every table, so the server procedure
                    ' receives the same sync context for each row.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    myBuilder.AppendLine(.GenerateScript())
                End With
                Dim erSC As New SmartAccErrMsgList
                Try
                    Dim sccmd As New SmartCommand(myBuilder.ToString)
                    Dim vErrCountBefore As Integer = erscMaster.Count
                    sccmd.ExecuteNonQueryCommand(erscMaster)

                    ' The row is flagged only if its own copy added no error to erscMaster.
                    If erscMaster.Count = vErrCountBefore Then
                        Using cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.Text,
                                                                          .CommandText = "UPDATE SysTerminalCounterHist SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"}
                            ' Convert.ToInt64 accepts any numeric RecordID type returned by the
                            ' select, and the value is bound as BigInt.
                            cmdUpdate.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(row("RecordID"))
                            erSC = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmdUpdate).Result
                            If erSC.Count > 0 Then
                                erscMaster.Add(erSC.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' Recorded here, the exception never reaches the caller; the caller sees it
                    ' only as text in erscMaster.
                    erSC.Add(ex.ToString)
                    erscMaster.Add(erSC.Text)
                End Try
                sc = Nothing
            Next
        End If
    End Sub
#End Region

#Region "Backup sysSysTerminalCounterShiftHist"
    ''' <summary>
    ''' Same steps for SysTerminalCounterShiftHist, except that the local flag is keyed by ShiftNo
    ''' instead of RecordID.
    ''' </summary>
    Private Sub DoBackup_SysTerminalCounterShiftHist(pbarMaster As ProgressBarControl,
                                                                lblProgressStatus As LabelControl,
                                                                ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysTerminalCounterShiftHist..."))
        Dim oErrMsg As New SmartAccErrMsgList
        Dim cmd As New SmartSQLClientCommand("EXEC pfSyncBackupSysTerminalCounterShiftHistSelect ")
        Dim tbl As DataTable = cmd.ExecuteDataTable(oErrMsg)
        If oErrMsg.Count > 0 Then
            erscMaster.Add(oErrMsg.Text)
        End If
        ' Per-table skip on any existing error, as in the methods above.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbl.Rows.Count)
            Dim counter As Integer = 0
            Dim rowTotal As Integer = tbl.Rows.Count
            If rowTotal = 0 Then
                Exit Sub
            End If
            ' Parameter list for pfSyncPOS_SysTerminalCounterShiftHistAddNewUpdateExists, read
            ' once and reused for every shift row.
            Dim dtParam As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysTerminalCounterShiftHistAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each row As DataRow In tbl.Rows
                counter = counter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysTerminalCounterShiftHist [{0}/{1}]...", counter.ToString, rowTotal.ToString))

                Application.DoEvents()

                Dim myCommand As New StringBuilder
                With myCommand
                    .AppendLine("Exec pfSyncPOS_SysTerminalCounterShiftHistAddNewUpdateExists ")
                    Dim paramCounter As Integer = 1
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If paramCounter = 1 Then
                            .Append(String.Format("{0}", rowP("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowP("SmartCommandParam").ToString))
                        End If
                        paramCounter += 1
                    Next
                End With

                Dim myBuilder As New StringBuilder
                Dim sc As New SmartCommand(myCommand.ToString)
                With sc
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim prmName As String = rowP("PARAMETER_NAME_ONLY").ToString
                        ' Binding follows the procedure's parameter names, so a column added to
                        ' the select but absent from the procedure is never sent.
                        If row.Table.Columns.IndexOf(rowP("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(prmName, row(prmName))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    myBuilder.AppendLine(.GenerateScript())
                End With
                Dim erSC As New SmartAccErrMsgList
                Try
                    Dim sccmd As New SmartCommand(myBuilder.ToString)
                    ' The per-row error comparison works the same way here, so a failed shift row
                    ' does not block the flag on later rows.
                    Dim vErrCountBefore As Integer = erscMaster.Count
                    sccmd.ExecuteNonQueryCommand(erscMaster)

                    ' The row is flagged only if its own copy added no error to erscMaster.
                    If erscMaster.Count = vErrCountBefore Then
                        Using cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.Text,
                                                                          .CommandText = "UPDATE SysTerminalCounterShiftHist SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE ShiftNo = @ShiftNo"}
                            ' The key is bound as NVarChar text without a size, so its length
                            ' comes from the value. Every local row sharing that ShiftNo is
                            ' flagged by this one update.
                            cmdUpdate.Parameters.Add("@ShiftNo", SqlDbType.NVarChar).Value = row("ShiftNo").ToString
                            erSC = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmdUpdate).Result
                            If erSC.Count > 0 Then
                                erscMaster.Add(erSC.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' Exceptions from building, sending or flagging this row all end up here.
                    erSC.Add(ex.ToString)
                    erscMaster.Add(erSC.Text)
                End Try
                sc = Nothing
            Next
        End If
    End Sub
#End Region

#Region "Backup sysSysTerminalSetting"
    ''' <summary>
    ''' Same steps for SysTerminalSetting, with the local flag keyed by the Terminal column.
    ''' </summary>
    Private Sub DoBackup_SysTerminalSetting(pbarMaster As ProgressBarControl,
                                                                lblProgressStatus As LabelControl,
                                                                ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysTerminalSetting..."))
        Dim oErrMsg As New SmartAccErrMsgList
        Dim cmd As New SmartSQLClientCommand("EXEC pfSyncBackupSysTerminalSettingSelect ")
        Dim tbl As DataTable = cmd.ExecuteDataTable(oErrMsg)
        If oErrMsg.Count > 0 Then
            erscMaster.Add(oErrMsg.Text)
        End If
        ' As in the other methods, an error already present from an earlier table skips this one.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tbl.Rows.Count)
            Dim counter As Integer = 0
            Dim rowTotal As Integer = tbl.Rows.Count
            If rowTotal = 0 Then
                Exit Sub
            End If
            ' The settings table uses its own upsert procedure, whose parameter list drives the
            ' statement built below.
            Dim dtParam As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysTerminalSettingAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each row As DataRow In tbl.Rows
                counter = counter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup SysTerminalSetting [{0}/{1}]...", counter.ToString, rowTotal.ToString))

                Application.DoEvents()

                Dim myCommand As New StringBuilder
                With myCommand
                    .AppendLine("Exec pfSyncPOS_SysTerminalSettingAddNewUpdateExists ")
                    Dim paramCounter As Integer = 1
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        If paramCounter = 1 Then
                            .Append(String.Format("{0}", rowP("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", rowP("SmartCommandParam").ToString))
                        End If
                        paramCounter += 1
                    Next
                End With

                Dim myBuilder As New StringBuilder
                Dim sc As New SmartCommand(myCommand.ToString)
                With sc
                    For Each rowP As DataRow In dtParam.Select("", "ORDINAL_POSITION")
                        Dim prmName As String = rowP("PARAMETER_NAME_ONLY").ToString
                        ' Only columns that the select returned and the procedure accepts are
                        ' passed on.
                        If row.Table.Columns.IndexOf(rowP("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(prmName, row(prmName))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    myBuilder.AppendLine(.GenerateScript())
                End With
                Dim erSC As New SmartAccErrMsgList
                Try
                    Dim sccmd As New SmartCommand(myBuilder.ToString)
                    ' The error count before the server call lets this row's failure be told apart
                    ' from earlier failures in the shared list.
                    Dim vErrCountBefore As Integer = erscMaster.Count
                    sccmd.ExecuteNonQueryCommand(erscMaster)

                    ' The row is flagged only if its own copy added no error to erscMaster.
                    If erscMaster.Count = vErrCountBefore Then
                        Using cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.Text,
                                                                          .CommandText = "UPDATE SysTerminalSetting SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE Terminal = @Terminal"}
                            ' The Terminal value is passed as NVarChar text taken from the copied
                            ' row, so the update matches local rows by that text.
                            cmdUpdate.Parameters.Add("@Terminal", SqlDbType.NVarChar).Value = row("Terminal").ToString
                            erSC = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmdUpdate).Result
                            If erSC.Count > 0 Then
                                erscMaster.Add(erSC.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' The error is recorded and the next setting row is still processed.
                    erSC.Add(ex.ToString)
                    erscMaster.Add(erSC.Text)
                End Try
                sc = Nothing
            Next
        End If
    End Sub
#End Region


#End Region


#End Region

#End Region


End Class
