' Copies pending rows from five tables (terminal counter history, counter shift history, user
' login log, credit card terminal log and SysLogRMSTNGTerminal) into matching
' pfSyncPOS_…AddNewUpdateExists procedures, then flags each copied row as backed up. Every
' DoBackup_ method follows the same path: a select procedure returns the pending rows, and the
' target procedure's parameter list is read once. For each row, an Exec statement is built, filled
' from the row's matching columns plus seven fixed sync values, turned into script text and
' executed. Only when that execution reports no error does an UPDATE set IsBackupSync and
' BackupSyncDate on that row. All five methods share the caller's erscMaster list, which collects
' their errors; if it already holds errors on entry, a method stops after its select.
Imports System.Data.SqlClient
Imports System.Text
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports SmartAccLibrary.General
Imports SmartAccLibrary.SmartSQLClientLib
Imports Atp.FileSystem

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "Sync POS to Web"


    ''' <summary>
    ''' Backs up pending SysTerminalCounterHist rows one at a time. erscMaster is both input and
    ''' output: errors already in it on entry skip the row loop, and every error found here is
    ''' appended for the caller.
    ''' </summary>
    Private Sub DoBackup_SysTerminalCounterHist(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysTerminalCounterHist...")
        Dim esc As New SmartAccErrMsgList
        ' Which rows count as pending is decided entirely by this select procedure; the method
        ' sends every row it returns.
        Dim scBackup As New SmartSQLClientCommand("EXEC pfSyncBackupSysTerminalCounterHistSelect ")
        Dim dtSysTerminalCounterHist As DataTable = scBackup.ExecuteDataTable(esc)
        ' Errors go into a local list first and are copied into erscMaster as one text entry, so a
        ' failed select makes the check below false.
        If esc.Count > 0 Then erscMaster.Add(esc.Text)

        ' This tests the shared list rather than esc, so an error left in erscMaster by an earlier
        ' table also skips this whole table.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum equals the row count, and the position rises by one per row, so after
            ' the last row the bar is full; with no rows it stays at 0 of 0.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSysTerminalCounterHist.Rows.Count)
            Dim iCounter As Integer = 0
            Dim iCount As Integer = dtSysTerminalCounterHist.Rows.Count
            Dim dtSPParameters As DataTable
            ' Returning on an empty result skips the parameter lookup below, so an empty table
            ' costs only the select.
            If iCount = 0 Then
                Return
            End If


            ' The parameter metadata is read once per table, not per row. The loops below use its
            ' ORDINAL_POSITION, SmartCommandParam and PARAMETER_NAME_ONLY columns, and a lookup
            ' error is written straight into erscMaster.
            dtSPParameters = GetServerStoredProcParameters("pfSyncPOS_SysTerminalCounterHistAddNewUpdateExists", erscMaster)
            ' A failed lookup ends the method before any row is sent, so no row of this table is
            ' flagged.
            If erscMaster.Count > 0 Then Exit Sub
            ' Rows are handled independently. An error on one row is recorded and the loop goes on
            ' with the next, so one run may back up some rows and report errors for others.
            For Each drData As DataRow In dtSysTerminalCounterHist.Rows
                iCounter = iCounter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysTerminalCounterHist [{iCounter.ToString}/{iCount.ToString}]...")
                ' DoEvents processes pending window messages, so the bar and label changes can be
                ' painted while this loop keeps running.
                Application.DoEvents()

                Dim sbSQL As New Text.StringBuilder

                ' Builds the call in ordinal order, with a comma only before the second and later
                ' entries. For example, parameter rows whose SmartCommandParam values are p1, p2
                ' and p3 give the Exec line followed by p1,p2,p3, with no comma at either end.
                With sbSQL
                    .AppendLine("Exec pfSyncPOS_SysTerminalCounterHistAddNewUpdateExists ")
                    Dim xLine = 1
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        If xLine = 1 Then
                            .Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If
                        xLine += 1
                    Next
                End With
                Dim sbExecute As New StringBuilder
                ' The command is created from the built text, and values are then bound to it by
                ' parameter name.
                Dim myCmd As New SmartCommand(sbSQL.ToString)
                With myCmd
                    'populate Store Proc Param
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        Dim sName As String = row("PARAMETER_NAME_ONLY").ToString()
                        ' Only procedure parameters that also exist as columns in the source row
                        ' take a value from it. A parameter with no matching column gets nothing
                        ' from the row, and row columns with no matching parameter are ignored.
                        If drData.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sName, drData(sName))
                        End If
                    Next

                    ' These seven values are set for every row, whatever its columns. They tag the
                    ' record with the sync date and time, this client's socket, location and
                    ' terminal, and a backup flag of Y.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    ' GenerateScript(False) turns the command and its bound values into script
                    ' text; that text, not myCmd itself, is what gets executed below.
                    sbExecute.AppendLine(myCmd.GenerateScript(False))
                End With

                Dim esc1 As New SmartAccErrMsgList
                Try
                    Dim scInner As New SmartCommand(sbExecute.ToString)
                    ' Server errors for this row go into esc1 first, which is why the check
                    ' below reads that list.
                    scInner.ExecuteNonQueryCommand(esc1)
                    If esc1.Count > 0 Then erscMaster.Add(esc1.Text)
                    ' This checks this row's result only, so an error from an earlier row does
                    ' not stop this row from being marked as backed up locally.
                    If esc1.Count = 0 Then
                        ' Flagging uses its own SqlCommand through SmartSQLClient. It sets
                        ' BackupSyncDate from the database clock with GETDATE(), not from the Now
                        ' value sent in the script.
                        Dim myCmd1 As New SqlCommand()
                        myCmd1.CommandType = CommandType.Text
                        myCmd1.CommandText = "UPDATE SysTerminalCounterHist SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"
                        Using (myCmd1)
                            ' Convert.ToInt64 throws if RecordID is null or not numeric. The Catch
                            ' below then records that error for this row, and the loop continues.
                            myCmd1.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(drData("RecordID"))
                            ' Reading .Result waits for the UPDATE to finish, so each row is
                            ' flagged before the next row is sent. The returned list replaces
                            ' esc1, which was known to be empty at this point.
                            esc1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(myCmd1).Result
                            If esc1.Count > 0 Then
                                erscMaster.Add(esc1.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    esc1.Add(ex.ToString)
                    erscMaster.Add(esc1.Text)
                End Try


            Next
        End If
    End Sub

    ''' <summary>
    ''' Backs up SysTerminalCounterShiftHist rows with the same select, parameter lookup, per-row
    ''' send and flag sequence as the counter history step. Its own select and AddNewUpdateExists
    ''' procedures are used.
    ''' </summary>
    Private Sub DoBackup_SysTerminalCounterShiftHist(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysTerminalCounterShiftHist...")
        Dim esc As New SmartAccErrMsgList
        Dim scBackup As New SmartSQLClientCommand("EXEC pfSyncBackupSysTerminalCounterShiftHistSelect ")
        Dim dtSysTerminalCounterShiftHist As DataTable = scBackup.ExecuteDataTable(esc)
        If esc.Count > 0 Then erscMaster.Add(esc.Text)

        ' An error already in erscMaster, including one from another table's step, skips this
        ' table's rows.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSysTerminalCounterShiftHist.Rows.Count)
            Dim iCounter As Integer = 0
            Dim iCount As Integer = dtSysTerminalCounterShiftHist.Rows.Count
            Dim dtSPParameters As DataTable
            ' With no rows, there is no parameter lookup, and the bar stays at 0 of 0.
            If iCount = 0 Then
                Return
            End If


            ' Parameter metadata for this table's procedure is read once; a failure ends the
            ' method before any row is sent.
            dtSPParameters = GetServerStoredProcParameters("pfSyncPOS_SysTerminalCounterShiftHistAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            ' Each shift row is sent and flagged on its own; a failure on one row does not stop
            ' the rest.
            For Each drData As DataRow In dtSysTerminalCounterShiftHist.Rows
                iCounter = iCounter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysTerminalCounterShiftHist [{iCounter.ToString}/{iCount.ToString}]...")
                Application.DoEvents()

                Dim sbSQL As New Text.StringBuilder

                With sbSQL
                    .AppendLine("Exec pfSyncPOS_SysTerminalCounterShiftHistAddNewUpdateExists ")
                    Dim xLine = 1
                    ' xLine starts at 1, so only the first entry is written without a leading
                    ' comma.
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        If xLine = 1 Then
                            .Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If
                        xLine += 1
                    Next
                End With
                Dim sbExecute As New StringBuilder
                Dim myCmd As New SmartCommand(sbSQL.ToString)
                With myCmd
                    'populate Store Proc Param
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        Dim sName As String = row("PARAMETER_NAME_ONLY").ToString()
                        ' Row columns that match a PARAMETER_NAME_ONLY value supply that
                        ' parameter; other parameters get nothing from the row.
                        If drData.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sName, drData(sName))
                        End If
                    Next

                    ' The same seven sync values as in every step are bound here, regardless of
                    ' which columns the shift row has.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    sbExecute.AppendLine(myCmd.GenerateScript(False))
                End With

                Dim esc1 As New SmartAccErrMsgList
                Try
                    Dim scInner As New SmartCommand(sbExecute.ToString)
                    scInner.ExecuteNonQueryCommand(esc1)
                    If esc1.Count > 0 Then erscMaster.Add(esc1.Text)
                    ' As in the other steps, only an error from this row's send stops its local
                    ' mark.
                    If esc1.Count = 0 Then
                        Dim myCmd1 As New SqlCommand()
                        myCmd1.CommandType = CommandType.Text
                        ' Unlike the other tables, shift rows are flagged by ShiftNo, passed as
                        ' NVarChar text. Every row with that ShiftNo gets the flag, not just the
                        ' one sent.
                        myCmd1.CommandText = "UPDATE SysTerminalCounterShiftHist SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE ShiftNo = @ShiftNo"
                        Using (myCmd1)
                            myCmd1.Parameters.Add("@ShiftNo", SqlDbType.NVarChar).Value = drData("ShiftNo").ToString()
                            ' Waiting on .Result means the flag is written before the next shift
                            ' row is processed.
                            esc1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(myCmd1).Result
                            If esc1.Count > 0 Then
                                erscMaster.Add(esc1.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    esc1.Add(ex.ToString)
                    erscMaster.Add(esc1.Text)
                End Try


            Next
        End If
    End Sub

    ''' <summary>
    ''' Backs up SysLogUserLogin rows with the same select, parameter lookup, per-row send and
    ''' RecordID flag sequence used for the counter history table.
    ''' </summary>
    Private Sub DoBackup_SysLogUserLogin(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysLogUserLogin...")
        Dim esc As New SmartAccErrMsgList
        Dim scBackup As New SmartSQLClientCommand("EXEC pfSyncBackupSysLogUserLoginSelect ")
        Dim dtSysLogUserLogin As DataTable = scBackup.ExecuteDataTable(esc)
        If esc.Count > 0 Then erscMaster.Add(esc.Text)

        ' As in each step, any error already in erscMaster means this table's rows are not sent.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSysLogUserLogin.Rows.Count)
            Dim iCounter As Integer = 0
            Dim iCount As Integer = dtSysLogUserLogin.Rows.Count
            Dim dtSPParameters As DataTable
            ' An empty login log ends the method before the parameter lookup.
            If iCount = 0 Then
                Return
            End If


            ' The login procedure's parameter list is read once and reused for every row below.
            dtSPParameters = GetServerStoredProcParameters("pfSyncPOS_SysLogUserLoginAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each drData As DataRow In dtSysLogUserLogin.Rows
                iCounter = iCounter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysLogUserLogin [{iCounter.ToString}/{iCount.ToString}]...")
                Application.DoEvents()

                Dim sbSQL As New Text.StringBuilder

                With sbSQL
                    .AppendLine("Exec pfSyncPOS_SysLogUserLoginAddNewUpdateExists ")
                    Dim xLine = 1
                    ' Entries are joined in ORDINAL_POSITION order, with commas only between them.
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        If xLine = 1 Then
                            .Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If
                        xLine += 1
                    Next
                End With
                Dim sbExecute As New StringBuilder
                Dim myCmd As New SmartCommand(sbSQL.ToString)
                With myCmd
                    'populate Store Proc Param
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        Dim sName As String = row("PARAMETER_NAME_ONLY").ToString()
                        ' Only login row columns whose names match a procedure parameter are
                        ' bound.
                        If drData.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sName, drData(sName))
                        End If
                    Next

                    ' The fixed sync values are bound after the row's values and are the same for
                    ' every row in this run except the time values.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    sbExecute.AppendLine(myCmd.GenerateScript(False))
                End With

                Dim esc1 As New SmartAccErrMsgList
                Try
                    Dim scInner As New SmartCommand(sbExecute.ToString)
                    scInner.ExecuteNonQueryCommand(esc1)
                    If esc1.Count > 0 Then erscMaster.Add(esc1.Text)
                    ' As in the other steps, only an error from this row's send stops its local
                    ' mark.
                    If esc1.Count = 0 Then
                        Dim myCmd1 As New SqlCommand()
                        myCmd1.CommandType = CommandType.Text
                        ' Login rows are matched for flagging by their RecordID.
                        myCmd1.CommandText = "UPDATE SysLogUserLogin SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"
                        Using (myCmd1)
                            ' A null or non-numeric RecordID throws here and is recorded by the
                            ' Catch below.
                            myCmd1.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(drData("RecordID"))
                            esc1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(myCmd1).Result
                            If esc1.Count > 0 Then
                                erscMaster.Add(esc1.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    esc1.Add(ex.ToString)
                    erscMaster.Add(esc1.Text)
                End Try


            Next
        End If
    End Sub

    ''' <summary>
    ''' Backs up SysLogCreditCardTerminal rows through the same steps as the other tables, using its
    ''' own select and AddNewUpdateExists procedures.
    ''' </summary>
    Private Sub DoBackup_SysLogCreditCardTerminal(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysLogCreditCardTerminal...")
        Dim esc As New SmartAccErrMsgList
        Dim scBackup As New SmartSQLClientCommand("EXEC pfSyncBackupSysLogCreditCardTerminalSelect ")
        Dim dtSysLogCreditCardTerminal As DataTable = scBackup.ExecuteDataTable(esc)
        If esc.Count > 0 Then erscMaster.Add(esc.Text)

        ' Any error already in erscMaster skips the credit card log rows entirely.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSysLogCreditCardTerminal.Rows.Count)
            Dim iCounter As Integer = 0
            Dim iCount As Integer = dtSysLogCreditCardTerminal.Rows.Count
            Dim dtSPParameters As DataTable
            ' Returns early when the select finds no pending credit card log rows.
            If iCount = 0 Then
                Return
            End If


            ' The credit card procedure's parameters are read once; a lookup error stops the
            ' method before any send.
            dtSPParameters = GetServerStoredProcParameters("pfSyncPOS_SysLogCreditCardTerminalAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each drData As DataRow In dtSysLogCreditCardTerminal.Rows
                iCounter = iCounter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysLogCreditCardTerminal [{iCounter.ToString}/{iCount.ToString}]...")
                Application.DoEvents()

                Dim sbSQL As New Text.StringBuilder

                With sbSQL
                    .AppendLine("Exec pfSyncPOS_SysLogCreditCardTerminalAddNewUpdateExists ")
                    Dim xLine = 1
                    ' The comma-joined call text depends only on the parameter list, so it is the
                    ' same for every row; only the bound values differ.
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        If xLine = 1 Then
                            .Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If
                        xLine += 1
                    Next
                End With
                Dim sbExecute As New StringBuilder
                Dim myCmd As New SmartCommand(sbSQL.ToString)
                With myCmd
                    'populate Store Proc Param
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        Dim sName As String = row("PARAMETER_NAME_ONLY").ToString()
                        ' A procedure parameter with no column of the same name in the credit card
                        ' row takes no value from the row.
                        If drData.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sName, drData(sName))
                        End If
                    Next

                    ' The seven fixed sync values are bound for every credit card row.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    sbExecute.AppendLine(myCmd.GenerateScript(False))
                End With

                Dim esc1 As New SmartAccErrMsgList
                Try
                    Dim scInner As New SmartCommand(sbExecute.ToString)
                    scInner.ExecuteNonQueryCommand(esc1)
                    If esc1.Count > 0 Then erscMaster.Add(esc1.Text)
                    ' As in the other steps, only an error from this row's send stops its local
                    ' mark.
                    If esc1.Count = 0 Then
                        Dim myCmd1 As New SqlCommand()
                        myCmd1.CommandType = CommandType.Text
                        ' Only a row whose send reported no error is flagged, matched by RecordID.
                        myCmd1.CommandText = "UPDATE SysLogCreditCardTerminal SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"
                        Using (myCmd1)
                            myCmd1.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(drData("RecordID"))
                            ' Waiting on .Result keeps the flags in step with the sends, one row
                            ' at a time.
                            esc1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(myCmd1).Result
                            If esc1.Count > 0 Then
                                erscMaster.Add(esc1.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' An exception is added to erscMaster, and the loop continues with the next
                    ' credit card row.
                    esc1.Add(ex.ToString)
                    erscMaster.Add(esc1.Text)
                End Try


            Next
        End If
    End Sub

    ''' <summary>
    ''' Backs up SysLogRMSTNGTerminal rows through the same sequence as the other tables, with its
    ''' own select and AddNewUpdateExists procedures.
    ''' </summary>
    Private Sub DoBackup_SysLogRMSTNGTerminal(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysLogRMSTNGTerminal...")
        Dim esc As New SmartAccErrMsgList
        Dim scBackup As New SmartSQLClientCommand("EXEC pfSyncBackupSysLogRMSTNGTerminalSelect ")
        Dim dtSysLogRMSTNGTerminal As DataTable = scBackup.ExecuteDataTable(esc)
        If esc.Count > 0 Then erscMaster.Add(esc.Text)

        ' Errors already in erscMaster, from this step's select or an earlier step, skip the row
        ' loop.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSysLogRMSTNGTerminal.Rows.Count)
            Dim iCounter As Integer = 0
            Dim iCount As Integer = dtSysLogRMSTNGTerminal.Rows.Count
            Dim dtSPParameters As DataTable
            ' With no rows, the method returns before any parameter lookup.
            If iCount = 0 Then
                Return
            End If


            ' The procedure's parameter list is read once here; a failure ends the method before
            ' any row is sent.
            dtSPParameters = GetServerStoredProcParameters("pfSyncPOS_SysLogRMSTNGTerminalAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each drData As DataRow In dtSysLogRMSTNGTerminal.Rows
                iCounter = iCounter + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysLogRMSTNGTerminal [{iCounter.ToString}/{iCount.ToString}]...")
                ' DoEvents processes pending window messages, so the progress updates can be
                ' painted between rows.
                Application.DoEvents()

                Dim sbSQL As New Text.StringBuilder

                With sbSQL
                    .AppendLine("Exec pfSyncPOS_SysLogRMSTNGTerminalAddNewUpdateExists ")
                    Dim xLine = 1
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        If xLine = 1 Then
                            .Append(String.Format("{0}", row("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", row("SmartCommandParam").ToString()))
                        End If
                        xLine += 1
                    Next
                End With
                Dim sbExecute As New StringBuilder
                Dim myCmd As New SmartCommand(sbSQL.ToString)
                With myCmd
                    'populate Store Proc Param
                    For Each row As DataRow In dtSPParameters.Select("", "ORDINAL_POSITION")
                        Dim sName As String = row("PARAMETER_NAME_ONLY").ToString()
                        ' Only parameters that have a column of the same name in the row take the
                        ' row's value.
                        If drData.Table.Columns.IndexOf(row("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sName, drData(sName))
                        End If
                    Next

                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    ' The script text generated from the command and its bound values is what gets
                    ' executed for this row.
                    sbExecute.AppendLine(myCmd.GenerateScript(False))
                End With

                Dim esc1 As New SmartAccErrMsgList
                Try
                    Dim scInner As New SmartCommand(sbExecute.ToString)
                    scInner.ExecuteNonQueryCommand(esc1)
                    If esc1.Count > 0 Then erscMaster.Add(esc1.Text)
                    ' As in the other steps, only an error from this row's send stops its local
                    ' mark.
                    If esc1.Count = 0 Then
                        Dim myCmd1 As New SqlCommand()
                        myCmd1.CommandType = CommandType.Text
                        ' The row is flagged by RecordID only after its send reported no errors.
                        myCmd1.CommandText = "UPDATE SysLogRMSTNGTerminal SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"
                        Using (myCmd1)
                            myCmd1.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(drData("RecordID"))
                            esc1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(myCmd1).Result
                            If esc1.Count > 0 Then
                                erscMaster.Add(esc1.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' Exceptions are recorded per row, so the loop goes on until every returned
                    ' row has been tried.
                    esc1.Add(ex.ToString)
                    erscMaster.Add(esc1.Text)
                End Try


            Next
        End If
    End Sub

#End Region


End Class
