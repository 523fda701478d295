Imports DevExpress.XtraWizard
Imports SmartAccLibrary
Imports System.Data.SqlClient
Imports System.Text
Imports DevExpress.XtraEditors

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "Backup AcCshInOut"
    '=======================================================================================================
    Private Sub DoBackup_AcCshInOut(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' The label is set before the select runs, so a slow or failing select still shows which
        ' table the run is working on.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCshInOut..."))

        ' The select gets its own error list, so a select failure can be told apart from messages
        ' that earlier tables already put into erscMaster.
        Dim erscTmp1 As New SmartAccErrMsgList

        'Select
        Dim scSelect1 As New SmartSQLClientCommand("EXEC pfSyncBackupAcCshInOutSelect ")
        ' Each returned row is sent once to the AddNewUpdateExists procedure below. Its column
        ' names decide which procedure parameters get values from the row.
        Dim dtSelectMaster1 As DataTable = scSelect1.ExecuteDataTable(erscTmp1)
        ' A failed select ends the method before the progress bar is reset, so the bar keeps
        ' whatever position and maximum the previous step left.
        If erscTmp1.Count > 0 Then
            erscMaster.Add(erscTmp1.Text)
            Exit Sub
        End If

        ' The gate reads erscMaster, not erscTmp1. If a message is already recorded when this
        ' method is called, the whole table is skipped.
        If erscMaster.Count = 0 Then
            ' The bar is reset to zero before its maximum is set, so the per-row increments below
            ' count from the start of this table and not from the last table's position.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum equals the row count and the position rises by one per row, so the bar
            ' is full after the last row.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSelectMaster1.Rows.Count)
            ' nRec counts the rows handled so far for the label. With 250 rows the third pass
            ' shows "Backup AcCshInOut [3/250]...".
            Dim nRec As Integer = 0
            Dim nTotRec As Integer = dtSelectMaster1.Rows.Count

            ' With no rows this returns before the parameter lookup, so an empty table costs only
            ' the select.
            If nTotRec = 0 Then
                Exit Sub
            End If

            ' Parameter metadata is read once per table and reused for every row.
            Dim dtCallStoredProc As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCshInOutAddNewUpdateExists", erscMaster)
            ' erscMaster was empty at the gate, so any message now comes from the parameter
            ' lookup. Without the metadata no EXEC text could be built, so the table is abandoned
            ' before any row is touched.
            If erscMaster.Count > 0 Then Exit Sub
            ' Rows are independent. A failure on one row is recorded, and the loop goes on to the
            ' next row without leaving.
            For Each drMaster As DataRow In dtSelectMaster1.Rows
                nRec = nRec + 1
                ' The new position is the current Position read here plus one. After the tenth row
                ' it reads 10, which matches nRec.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCshInOut [{0}/{1}]...", nRec.ToString, nTotRec.ToString))
                ' Lets pending window messages run, so the label and bar repaint between rows.
                Application.DoEvents()

                ' The EXEC text depends only on dtCallStoredProc, so every row produces the same
                ' text. Only the parameter values set on scUpdate differ between rows.
                Dim sb As New StringBuilder

                With sb
                    ' AppendLine ends the procedure name with a line break, so the argument list
                    ' starts on the next line of the command text.
                    .AppendLine("Exec pfSyncPOS_AcCshInOutAddNewUpdateExists ")
                    Dim NParamIdx As Integer = 1
                    ' Arguments follow ORDINAL_POSITION so they line up with the procedure's
                    ' declared order. Three parameters give "a,b,c", where the letters are the
                    ' SmartCommandParam values, with no leading comma.
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        ' NParamIdx only tells the first argument apart from the rest. Every later
                        ' argument is prefixed with a comma.
                        If NParamIdx = 1 Then
                            .Append(String.Format("{0}", drParamEntity("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drParamEntity("SmartCommandParam").ToString))
                        End If
                        NParamIdx = NParamIdx + 1
                    Next
                End With

                ' This builder receives the script that scUpdate generates. That script, not sb,
                ' is the text that gets executed.
                Dim sbUpdateIsBackupSync As New StringBuilder
                ' scUpdate is only a carrier for the EXEC text and its parameter values. It is
                ' never executed itself.
                Dim scUpdate As New SmartCommand(sb.ToString)
                With scUpdate
                    ' A row column supplies a value only when its name equals a parameter name.
                    ' Parameters with no matching column are not taken from the row.
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        Dim cParamName As String
                        ' The name is read from PARAMETER_NAME_ONLY. The same string is used both
                        ' to look up the row column and to name the parameter.
                        cParamName = drParamEntity("PARAMETER_NAME_ONLY").ToString
                        If drMaster.Table.Columns.IndexOf(drParamEntity("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(cParamName, drMaster(cParamName))
                        End If
                    Next
                    ' Today gives the date only and Now the full date and time of this run.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    ' These three values come from the instance, not from the row. Every record in
                    ' this run is stamped with the same socket, location and terminal.
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    ' The central copy is written already flagged as backed up, with the same
                    ' values the source row gets below.
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' What runs below is this generated script text, not scUpdate itself.
                    sbUpdateIsBackupSync.AppendLine(.GenerateScript(False))
                End With

                ' A fresh list is made for each row, so an error on one row does not stop the
                ' marking of the next one.
                Dim erscTmp As New SmartAccErrMsgList
                Try
                    ' The script text is wrapped in a new SmartCommand and run with
                    ' ExecuteNonQueryCommand, which writes the backup copy.
                    Dim scUpdateIsBackupSync As New SmartCommand(sbUpdateIsBackupSync.ToString)
                    ' Copy errors go into erscTmp, which the next check reads, and into erscMaster.
                    scUpdateIsBackupSync.ExecuteNonQueryCommand(erscTmp)
                    If erscTmp.Count > 0 Then erscMaster.Add(erscTmp.Text)
                    ' The source is marked only after its own copy reported no error, so a record
                    ' whose copy failed stays unmarked and one failure does not stop the marking
                    ' of later rows.
                    If erscTmp.Count = 0 Then
                        ' This runs through SmartSQLClient, the client the rows were selected
                        ' with, not through SmartCommand. It is keyed by DocumentNo alone, so
                        ' every row sharing that number is marked together.
                        Using scmdUpdateIsBackupSyncInServer As New SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCshInOut SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "}
                            ' ToString turns a DBNull DocumentNo into an empty string, so such a
                            ' row would match only records whose DocumentNo is empty.
                            scmdUpdateIsBackupSyncInServer.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drMaster("DocumentNo").ToString
                            ' .Result blocks this thread until the update finishes.
                            erscTmp = SmartSQLClient.Instance().ExecuteNonQueryAsync(scmdUpdateIsBackupSyncInServer).Result
                            ' Here erscTmp holds only the marking result. The copy already
                            ' succeeded, so a message here means a copied record whose source row
                            ' is still unmarked.
                            If erscTmp.Count > 0 Then
                                erscMaster.Add(erscTmp.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' Exceptions from the copy or the marking are recorded, not rethrown, and the
                    ' loop goes on to the next row.
                    erscTmp.Add(ex.ToString)
                    ' Every error, whether from the select, the copy, the marking or an exception,
                    ' ends up in erscMaster. A later DoBackup_ method given this same list
                    ' therefore skips its rows at its gate.
                    erscMaster.Add(erscTmp.Text)
                End Try

            Next

        End If

    End Sub

#End Region

#Region "Backup AcCSMCouponAward"
    '=======================================================================================================
    Private Sub DoBackup_AcCSMCouponAward(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' The coupon table follows the same select, copy and mark steps as AcCshInOut. It differs
        ' in the procedure names and in the key used for marking.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMCouponAward..."))

        Dim erscTmp1 As New SmartAccErrMsgList

        'Select
        Dim scSelect1 As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMCouponAwardSelect ")
        ' A select failure returns here, before the gate and before the progress bar is reset for
        ' this table.
        Dim dtSelectMaster1 As DataTable = scSelect1.ExecuteDataTable(erscTmp1)
        If erscTmp1.Count > 0 Then
            erscMaster.Add(erscTmp1.Text)
            Exit Sub
        End If

        ' Skipped entirely when an earlier table has already recorded an error in erscMaster.
        If erscMaster.Count = 0 Then
            ' The bar restarts at zero and its maximum becomes this table's row count, so the
            ' coupon progress does not continue from the previous table's count.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSelectMaster1.Rows.Count)
            Dim nRec As Integer = 0
            Dim nTotRec As Integer = dtSelectMaster1.Rows.Count

            ' With no coupon rows, the bar is left at position 0 with maximum 0, and no parameter
            ' lookup is made.
            If nTotRec = 0 Then
                Exit Sub
            End If

            ' Read once before the loop and shared by all coupon rows.
            Dim dtCallStoredProc As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMCouponAwardAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            ' Each coupon row is copied and then marked on its own. Errors are collected in
            ' erscMaster and the loop does not stop.
            For Each drMaster As DataRow In dtSelectMaster1.Rows
                nRec = nRec + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMCouponAward [{0}/{1}]...", nRec.ToString, nTotRec.ToString))
                ' This runs after the bar and label are updated for the row, so the values painted
                ' are the ones for the row about to be copied.
                Application.DoEvents()

                Dim sb As New StringBuilder

                With sb
                    ' The arguments are joined in ORDINAL_POSITION order. They come from the
                    ' SmartCommandParam column of the metadata, as in the AcCshInOut loop.
                    .AppendLine("Exec pfSyncPOS_AcCSMCouponAwardAddNewUpdateExists ")
                    Dim NParamIdx As Integer = 1
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        If NParamIdx = 1 Then
                            .Append(String.Format("{0}", drParamEntity("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drParamEntity("SmartCommandParam").ToString))
                        End If
                        NParamIdx = NParamIdx + 1
                    Next
                End With

                Dim sbUpdateIsBackupSync As New StringBuilder
                Dim scUpdate As New SmartCommand(sb.ToString)
                With scUpdate
                    ' Only procedure parameters whose names match a coupon row column receive a
                    ' value from the row.
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        Dim cParamName As String
                        cParamName = drParamEntity("PARAMETER_NAME_ONLY").ToString
                        If drMaster.Table.Columns.IndexOf(drParamEntity("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(cParamName, drMaster(cParamName))
                        End If
                    Next
                    ' SyncPOSDate gets the date only and SyncPOSDateTime gets the full time of
                    ' this row's pass.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    ' The copy is written with IsBackupSync = 'Y' and the current time. This
                    ' matches the flag and date that the source row receives after the marking
                    ' below.
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' GenerateScript(False) turns the EXEC text and its parameter values into the
                    ' script that is run next.
                    sbUpdateIsBackupSync.AppendLine(.GenerateScript(False))
                End With

                Dim erscTmp As New SmartAccErrMsgList
                Try
                    ' The copy runs through SmartCommand, while the marking below goes through
                    ' SmartSQLClient. The two are separate calls, and each records its own errors.
                    Dim scUpdateIsBackupSync As New SmartCommand(sbUpdateIsBackupSync.ToString)
                    scUpdateIsBackupSync.ExecuteNonQueryCommand(erscTmp)
                    If erscTmp.Count > 0 Then erscMaster.Add(erscTmp.Text)
                    ' A copy error for this row leaves it unmarked.
                    If erscTmp.Count = 0 Then
                        ' The coupon marking is keyed by DocumentNo and ItemNo together. Only the
                        ' one line item just copied is flagged, not every coupon under the same
                        ' document.
                        Using scmdUpdateIsBackupSyncInServer As New SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMCouponAward SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND ItemNo = @ItemNo "}
                            scmdUpdateIsBackupSyncInServer.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drMaster("DocumentNo").ToString
                            ' Convert.ToInt32 throws on a DBNull ItemNo. The catch records it and
                            ' the row stays unmarked.
                            scmdUpdateIsBackupSyncInServer.Parameters.Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(drMaster("ItemNo"))
                            ' Task.Result raises an AggregateException if the task faults. The
                            ' catch below records it like any other exception.
                            erscTmp = SmartSQLClient.Instance().ExecuteNonQueryAsync(scmdUpdateIsBackupSyncInServer).Result
                            If erscTmp.Count > 0 Then
                                erscMaster.Add(erscTmp.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' The exception text joins whatever erscTmp already holds before it goes to
                    ' erscMaster.
                    erscTmp.Add(ex.ToString)
                    erscMaster.Add(erscTmp.Text)
                End Try
            Next

        End If

    End Sub

#End Region

#Region "Backup AcCSMFullTaxInv"
    '=======================================================================================================
    Private Sub DoBackup_AcCSMFullTaxInv(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' The full tax invoice table is backed up the same way: select pending rows, then copy
        ' each one and mark it.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMFullTaxInv..."))

        Dim erscTmp1 As New SmartAccErrMsgList

        'Select
        Dim scSelect1 As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMFullTaxInvSelect ")
        ' If this select fails, the invoice table is left untouched and the method returns with
        ' the error in erscMaster.
        Dim dtSelectMaster1 As DataTable = scSelect1.ExecuteDataTable(erscTmp1)
        If erscTmp1.Count > 0 Then
            erscMaster.Add(erscTmp1.Text)
            Exit Sub
        End If

        ' Skipped entirely when an earlier table has already recorded an error in erscMaster.
        If erscMaster.Count = 0 Then
            ' The bar restarts at zero and takes the invoice row count as its maximum.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSelectMaster1.Rows.Count)
            Dim nRec As Integer = 0
            Dim nTotRec As Integer = dtSelectMaster1.Rows.Count

            ' An empty result ends the method without a parameter lookup and without copying or
            ' marking anything.
            If nTotRec = 0 Then
                Exit Sub
            End If

            ' Read once before the loop and shared by all invoice rows.
            Dim dtCallStoredProc As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMFullTaxInvAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            ' Each invoice row is handled on its own, and errors do not break the loop.
            For Each drMaster As DataRow In dtSelectMaster1.Rows
                nRec = nRec + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMFullTaxInv [{0}/{1}]...", nRec.ToString, nTotRec.ToString))
                ' Lets the label text and bar position just set be painted before this row's
                ' database calls.
                Application.DoEvents()

                Dim sb As New StringBuilder

                With sb
                    ' The invoice procedure's arguments are built from the same
                    ' ORDINAL_POSITION-ordered metadata that supplies the parameter values below.
                    .AppendLine("Exec pfSyncPOS_AcCSMFullTaxInvAddNewUpdateExists ")
                    Dim NParamIdx As Integer = 1
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        If NParamIdx = 1 Then
                            .Append(String.Format("{0}", drParamEntity("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drParamEntity("SmartCommandParam").ToString))
                        End If
                        NParamIdx = NParamIdx + 1
                    Next
                End With

                Dim sbUpdateIsBackupSync As New StringBuilder
                Dim scUpdate As New SmartCommand(sb.ToString)
                With scUpdate
                    ' Invoice columns supply values only where their names equal a parameter name
                    ' from PARAMETER_NAME_ONLY.
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        Dim cParamName As String
                        cParamName = drParamEntity("PARAMETER_NAME_ONLY").ToString
                        If drMaster.Table.Columns.IndexOf(drParamEntity("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(cParamName, drMaster(cParamName))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    ' The instance's socket, location and terminal identifiers are attached to
                    ' every invoice copy.
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' The generated script, with its parameter values, is what gets executed, not
                    ' the bare EXEC text in sb.
                    sbUpdateIsBackupSync.AppendLine(.GenerateScript(False))
                End With

                Dim erscTmp As New SmartAccErrMsgList
                Try
                    ' The copy errors go into erscTmp, and the marking check right after reads
                    ' that same list.
                    Dim scUpdateIsBackupSync As New SmartCommand(sbUpdateIsBackupSync.ToString)
                    scUpdateIsBackupSync.ExecuteNonQueryCommand(erscTmp)
                    If erscTmp.Count > 0 Then erscMaster.Add(erscTmp.Text)
                    ' Marking waits for a clean erscTmp, so a failed copy stays unmarked.
                    If erscTmp.Count = 0 Then
                        ' Every invoice row with this DocumentNo is flagged at once.
                        Using scmdUpdateIsBackupSyncInServer As New SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMFullTaxInv SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "}
                            ' Unlike the coupon table, the marking here uses DocumentNo alone,
                            ' with no line key.
                            scmdUpdateIsBackupSyncInServer.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drMaster("DocumentNo").ToString
                            ' The thread waits on the task here. A faulted task surfaces as an
                            ' exception that the catch records.
                            erscTmp = SmartSQLClient.Instance().ExecuteNonQueryAsync(scmdUpdateIsBackupSyncInServer).Result
                            If erscTmp.Count > 0 Then
                                erscMaster.Add(erscTmp.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    erscTmp.Add(ex.ToString)
                    erscMaster.Add(erscTmp.Text)
                End Try

            Next

        End If

    End Sub

#End Region

#Region "Backup AcCSMInCardPrePaidTrx"
    '=======================================================================================================
    Private Sub DoBackup_AcCSMInCardPrePaidTrx(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' The prepaid card transactions are backed up with the same select, copy and mark steps as
        ' the tables above.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMInCardPrePaidTrx..."))

        Dim erscTmp1 As New SmartAccErrMsgList

        'Select
        Dim scSelect1 As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMInCardPrePaidTrxSelect ")
        ' Rows are fetched by the pfSyncBackupAcCSMInCardPrePaidTrxSelect procedure. A failure
        ' returns before any progress is reset.
        Dim dtSelectMaster1 As DataTable = scSelect1.ExecuteDataTable(erscTmp1)
        If erscTmp1.Count > 0 Then
            erscMaster.Add(erscTmp1.Text)
            Exit Sub
        End If

        ' Skipped entirely when an earlier table has already recorded an error in erscMaster.
        If erscMaster.Count = 0 Then
            ' The bar restarts at zero with the prepaid row count as its maximum.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSelectMaster1.Rows.Count)
            Dim nRec As Integer = 0
            Dim nTotRec As Integer = dtSelectMaster1.Rows.Count

            ' With no prepaid rows the method ends here and skips the parameter lookup.
            If nTotRec = 0 Then
                Exit Sub
            End If

            ' Read once before the loop and shared by all prepaid rows.
            Dim dtCallStoredProc As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMInCardPrePaidTrxAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            ' Each prepaid row is copied and marked on its own. A failure is recorded and the loop
            ' moves on.
            For Each drMaster As DataRow In dtSelectMaster1.Rows
                nRec = nRec + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMInCardPrePaidTrx [{0}/{1}]...", nRec.ToString, nTotRec.ToString))
                Application.DoEvents()

                Dim sb As New StringBuilder

                With sb
                    ' The prepaid procedure's arguments are joined in ORDINAL_POSITION order with
                    ' commas between them.
                    .AppendLine("Exec pfSyncPOS_AcCSMInCardPrePaidTrxAddNewUpdateExists ")
                    Dim NParamIdx As Integer = 1
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        If NParamIdx = 1 Then
                            .Append(String.Format("{0}", drParamEntity("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drParamEntity("SmartCommandParam").ToString))
                        End If
                        NParamIdx = NParamIdx + 1
                    Next
                End With

                Dim sbUpdateIsBackupSync As New StringBuilder
                Dim scUpdate As New SmartCommand(sb.ToString)
                With scUpdate
                    ' Only parameters that match a prepaid row column by name take a value from
                    ' the row.
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        Dim cParamName As String
                        cParamName = drParamEntity("PARAMETER_NAME_ONLY").ToString
                        If drMaster.Table.Columns.IndexOf(drParamEntity("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(cParamName, drMaster(cParamName))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    ' The copy is flagged as backed up with the current time, the same as the
                    ' source row after marking.
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    sbUpdateIsBackupSync.AppendLine(.GenerateScript(False))
                End With

                Dim erscTmp As New SmartAccErrMsgList
                Try
                    ' The copy runs from the generated script through SmartCommand, and its errors
                    ' go into erscTmp.
                    Dim scUpdateIsBackupSync As New SmartCommand(sbUpdateIsBackupSync.ToString)
                    scUpdateIsBackupSync.ExecuteNonQueryCommand(erscTmp)
                    If erscTmp.Count > 0 Then erscMaster.Add(erscTmp.Text)
                    ' Marking waits for a clean erscTmp, so a failed copy stays unmarked.
                    If erscTmp.Count = 0 Then
                        ' The prepaid marking is keyed by DocumentNo only, so every prepaid row
                        ' under that document number is flagged together.
                        Using scmdUpdateIsBackupSyncInServer As New SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMInCardPrePaidTrx SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo "}
                            scmdUpdateIsBackupSyncInServer.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drMaster("DocumentNo").ToString
                            ' The thread blocks on .Result until the update completes. The
                            ' returned list then replaces erscTmp.
                            erscTmp = SmartSQLClient.Instance().ExecuteNonQueryAsync(scmdUpdateIsBackupSyncInServer).Result
                            If erscTmp.Count > 0 Then
                                erscMaster.Add(erscTmp.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    erscTmp.Add(ex.ToString)
                    erscMaster.Add(erscTmp.Text)
                End Try

            Next

        End If

    End Sub

#End Region

#Region "Backup AcCSMInCardStampTrx"
    '=======================================================================================================
    Private Sub DoBackup_AcCSMInCardStampTrx(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' The stamp transactions are backed up with the same select, copy and mark steps. The
        ' marking here is keyed by document and stamp id.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMInCardStampTrx..."))

        Dim erscTmp1 As New SmartAccErrMsgList

        'Select
        Dim scSelect1 As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMInCardStampTrxSelect ")
        ' A failure of the pfSyncBackupAcCSMInCardStampTrxSelect call is passed to erscMaster, and
        ' the method returns before its gate.
        Dim dtSelectMaster1 As DataTable = scSelect1.ExecuteDataTable(erscTmp1)
        If erscTmp1.Count > 0 Then
            erscMaster.Add(erscTmp1.Text)
            Exit Sub
        End If

        ' Skipped entirely when an earlier table has already recorded an error in erscMaster.
        If erscMaster.Count = 0 Then
            ' The bar restarts at zero with the stamp row count as its maximum.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSelectMaster1.Rows.Count)
            Dim nRec As Integer = 0
            Dim nTotRec As Integer = dtSelectMaster1.Rows.Count

            ' Zero stamp rows end the method before any parameter metadata is read.
            If nTotRec = 0 Then
                Exit Sub
            End If

            ' Read once before the loop and shared by all stamp rows.
            Dim dtCallStoredProc As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMInCardStampTrxAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            ' Each stamp row is copied and marked on its own, and errors do not stop the loop.
            For Each drMaster As DataRow In dtSelectMaster1.Rows
                nRec = nRec + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcCSMInCardStampTrx [{0}/{1}]...", nRec.ToString, nTotRec.ToString))
                Application.DoEvents()

                Dim sb As New StringBuilder

                With sb
                    ' The stamp procedure's argument list follows ORDINAL_POSITION, so the
                    ' arguments line up with its declared parameters.
                    .AppendLine("Exec pfSyncPOS_AcCSMInCardStampTrxAddNewUpdateExists ")
                    Dim NParamIdx As Integer = 1
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        If NParamIdx = 1 Then
                            .Append(String.Format("{0}", drParamEntity("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drParamEntity("SmartCommandParam").ToString))
                        End If
                        NParamIdx = NParamIdx + 1
                    Next
                End With

                Dim sbUpdateIsBackupSync As New StringBuilder
                Dim scUpdate As New SmartCommand(sb.ToString)
                With scUpdate
                    ' Stamp row columns feed only the parameters whose names they share.
                    For Each drParamEntity As DataRow In dtCallStoredProc.Select("", "ORDINAL_POSITION")
                        Dim cParamName As String
                        cParamName = drParamEntity("PARAMETER_NAME_ONLY").ToString
                        If drMaster.Table.Columns.IndexOf(drParamEntity("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                            .SetParameter(cParamName, drMaster(cParamName))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", Me.FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", Me.FAcTerminalID)
                    ' The copy is flagged as backed up with the current time, the same as the
                    ' source row after marking.
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    sbUpdateIsBackupSync.AppendLine(.GenerateScript(False))
                End With

                Dim erscTmp As New SmartAccErrMsgList
                Try
                    ' The copy's errors land in erscTmp, and the marking check below reads them.
                    Dim scUpdateIsBackupSync As New SmartCommand(sbUpdateIsBackupSync.ToString)
                    scUpdateIsBackupSync.ExecuteNonQueryCommand(erscTmp)
                    If erscTmp.Count > 0 Then erscMaster.Add(erscTmp.Text)
                    ' Marking waits for a clean erscTmp, so a failed copy stays unmarked.
                    If erscTmp.Count = 0 Then
                        ' The stamp marking is keyed by DocumentNo and AcIncardStampId, so only
                        ' the stamp record just copied is flagged.
                        Using scmdUpdateIsBackupSyncInServer As New SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE AcCSMInCardStampTrx SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DocumentNo = @DocumentNo AND AcIncardStampId = @AcIncardStampId "}
                            ' ToString turns a DBNull DocumentNo into an empty string before it is
                            ' bound as NVarChar.
                            scmdUpdateIsBackupSyncInServer.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drMaster("DocumentNo").ToString
                            ' AcIncardStampId is sent as text through ToString, so a DBNull value
                            ' becomes an empty string and matches only rows whose key is empty.
                            scmdUpdateIsBackupSyncInServer.Parameters.Add("@AcIncardStampId", SqlDbType.NVarChar).Value = drMaster("AcIncardStampId").ToString
                            ' The thread waits on the task. A faulted task surfaces as an
                            ' exception that the catch records, and this row stays unmarked.
                            erscTmp = SmartSQLClient.Instance().ExecuteNonQueryAsync(scmdUpdateIsBackupSyncInServer).Result
                            If erscTmp.Count > 0 Then
                                erscMaster.Add(erscTmp.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    erscTmp.Add(ex.ToString)
                    erscMaster.Add(erscTmp.Text)
                End Try

            Next

        End If

    End Sub

#End Region

End Class
