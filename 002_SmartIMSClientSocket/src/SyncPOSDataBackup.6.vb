' Copies pending local rows from five tables to a backup target: Lalamove quotations and drivers,
' and Magento order vouchers, lines and headers, one table per method. Each method first runs its
' pfSyncBackup...Select procedure to get the pending rows. It then reads the parameter list of the
' matching pfSyncPOS_...AddNewUpdateExists procedure once, and for each row builds an EXEC call,
' fills its parameters from same-named columns plus client and sync values, and runs the script
' that GenerateScript produces. A local UPDATE then sets IsBackupSync to 'Y' and BackupSyncDate on
' that row, keyed by the table's ID column, but only when the run added no error. All five methods
' share the progress bar, the status label and the erscMaster error list passed by reference, so
' the order in which a caller runs them decides which tables an earlier failure skips.
Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

    ''' <summary>
    ''' Backs up pending AcLalamoveDoQuotation rows one at a time and marks each sent row by
    ''' AcLalamoveGUID. Errors from the per-row sends and marks are caught and collected in
    ''' erscMaster rather than thrown, so the caller has to inspect erscMaster afterwards. The other
    ''' four methods repeat these steps almost line for line, so a change here usually belongs in
    ''' all five.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDoQuotation(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDoQuotation..."))

        Dim ers As New SmartAccErrMsgList
        ' The select takes no arguments, so which rows count as pending is decided entirely inside
        ' pfSyncBackupAcLalamoveDoQuotationSelect.
        Dim dcSQL As New SmartSQLClientCommand("EXEC pfSyncBackupAcLalamoveDoQuotationSelect ")
        Dim dtData As DataTable = dcSQL.ExecuteDataTable(ers)
        ' ers is a fresh list, so only this select's errors reach erscMaster, and they are added
        ' through one Add call of its Text.
        If ers.Count > 0 Then erscMaster.Add(ers.Text)

        ' This gate tests erscMaster. Errors from the select above are copied into it, and an
        ' error left by an earlier backup step makes this whole table skip.
        If erscMaster.Count = 0 Then
            ' The bar is reset for each table, with position 0 and a maximum equal to the pending
            ' row count. With 12 rows it ends at 12 of 12, so it shows progress within this table
            ' only.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

            Dim intCount As Integer = 0
            Dim intTot As Integer = dtData.Rows.Count
            ' With no pending rows the method returns here, before the parameter lookup, leaving
            ' the bar at 0 of 0 and erscMaster unchanged.
            If intTot = 0 Then Exit Sub
            ' The parameter table is fetched once per table and reused for every row. Its
            ' ORDINAL_POSITION, SmartCommandParam and PARAMETER_NAME_ONLY columns drive both the
            ' EXEC text and which values are set.
            Dim dt As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDoQuotationAddNewUpdateExists", erscMaster)
            ' The gate above required erscMaster to be empty, so any error here comes from the
            ' lookup itself, and then no row is sent or marked.
            If erscMaster.Count > 0 Then Exit Sub

            For Each drw As DataRow In dtData.Rows
                ' intCount is the 1-based row number shown in the status text; the third of twelve
                ' rows shows [3/12].
                intCount += 1

                ' Position is read back from the control and raised by one. It stays in step with
                ' intCount only because it was reset to 0 above.
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDoQuotation [{0}/{1}]...", intCount.ToString, intTot.ToString))
                ' DoEvents lets the window repaint the bar and label between rows, because this
                ' loop runs on the calling thread and waits on each database call.
                Application.DoEvents()


                ' The EXEC text lists the procedure's parameters in ORDINAL_POSITION order, using
                ' each entry's SmartCommandParam text, and intRec only keeps the comma off the
                ' first entry. Entries at positions 1, 2 and 3 give the procedure name, a line
                ' break, then first,second,third. This text is identical for every row.
                Dim sb As New System.Text.StringBuilder
                With sb
                    .AppendLine("Exec pfSyncPOS_AcLalamoveDoQuotationAddNewUpdateExists ")
                    Dim intRec As Integer = 1
                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        If intRec = 1 Then
                            .Append(String.Format("{0}", drwTemp("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drwTemp("SmartCommandParam").ToString))
                        End If
                        intRec += 1
                    Next
                End With

                ' sbSQL is created anew for each row, so each send carries only this row's script.
                Dim sbSQL As New System.Text.StringBuilder
                Dim dcCmd As SmartCommand = New SmartCommand(sb.ToString)
                With dcCmd

                    ' Values are set only for parameters whose PARAMETER_NAME_ONLY matches a
                    ' column of the selected row. A parameter without a matching column is not set
                    ' by this loop, though its placeholder is still in the EXEC text.
                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim strProcParamName As String = drwTemp("PARAMETER_NAME_ONLY").ToString
                        If drw.Table.Columns.IndexOf(drwTemp("PARAMETER_NAME_ONLY").ToString) < 0 Then
                        Else
                            ' A Select Case with only Case Else sends every matching column
                            ' unchanged; the driver backup shows where a per-column override goes.
                            Select Case strProcParamName
                                Case Else
                                    .SetParameter(strProcParamName, drw(strProcParamName))
                            End Select
                        End If
                    Next

                    ' These values come from the client, not the row: the local date and time,
                    ' this instance's AcClientSocketID, and the FAcLocationID and FAcTerminalID
                    ' fields.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                    ' IsBackupSync and BackupSyncDate are sent as 'Y' and the client's clock. The
                    ' local mark below uses GETDATE() from the database instead, so the two
                    ' timestamps can differ slightly.
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    ' GenerateScript(False) turns the prepared command into script text. That
                    ' text, wrapped in a new SmartCommand below, is what runs; dcCmd itself is
                    ' never executed.
                    sbSQL.AppendLine(dcCmd.GenerateScript(False))

                    ' ersUpdItem is new for each row, so the Count checks below see only this
                    ' row's errors.
                    Dim ersUpdItem As New SmartAccErrMsgList
                    Try
                        Dim dcCmdItem As SmartCommand = New SmartCommand(sbSQL.ToString)
                        ' Errors from the send go into ersUpdItem and are copied into erscMaster,
                        ' which the caller receives by reference.
                        dcCmdItem.ExecuteNonQueryCommand(ersUpdItem)
                        If ersUpdItem.Count > 0 Then erscMaster.Add(ersUpdItem.Text)
                        ' The row is marked locally only if its own send added no error, so one
                        ' failed row does not stop later rows in this table from being marked.
                        If ersUpdItem.Count = 0 Then
                            Dim sqlcomd As New SqlClient.SqlCommand()
                            With sqlcomd
                                .CommandType = CommandType.Text
                                ' The mark is a parameterised UPDATE whose WHERE clause matches on
                                ' AcLalamoveGUID, so only the row just sent is flagged.
                                .CommandText = "UPDATE AcLalamoveDoQuotation SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcLalamoveGUID = @AcLalamoveGUID"
                                Using (sqlcomd)
                                    .Parameters.Add("@AcLalamoveGUID", SqlDbType.NVarChar).Value = drw("AcLalamoveGUID").ToString
                                    ' Reading .Result blocks until ExecuteNonQueryAsync finishes,
                                    ' and a faulted task surfaces as an exception caught below.
                                    ' The returned list replaces ersUpdItem.
                                    ersUpdItem = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcomd).Result
                                    If ersUpdItem.Count > 0 Then
                                        erscMaster.Add(ersUpdItem.Text)
                                    End If
                                End Using
                            End With
                        End If
                    Catch ex As Exception
                        ' An exception from the send or the mark is added to this row's list and
                        ' copied to erscMaster. The loop then goes on with the next row, which is
                        ' still sent and can still be marked.
                        ersUpdItem.Add(ex.ToString)
                        erscMaster.Add(ersUpdItem.Text)
                    End Try
                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Backs up pending AcLalamoveDriver rows in the same way as the quotation backup, marking each
    ''' sent row by DriverID. The one difference is that the driver photo column is never sent.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDriver(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDriver..."))

        Dim ers As New SmartAccErrMsgList
        Dim dcSQL As New SmartSQLClientCommand("EXEC pfSyncBackupAcLalamoveDriverSelect ")
        Dim dtData As DataTable = dcSQL.ExecuteDataTable(ers)
        If ers.Count > 0 Then erscMaster.Add(ers.Text)

        ' An error left by an earlier step or by this select skips the drivers entirely.
        If erscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

            Dim intCount As Integer = 0
            Dim intTot As Integer = dtData.Rows.Count
            If intTot = 0 Then Exit Sub
            ' The parameter list is read from the procedure at run time. A new parameter there is
            ' picked up without code changes whenever the selected rows carry a column of the same
            ' name.
            Dim dt As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDriverAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub

            For Each drw As DataRow In dtData.Rows
                intCount += 1

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDriver [{0}/{1}]...", intCount.ToString, intTot.ToString))
                Application.DoEvents()


                Dim sb As New System.Text.StringBuilder
                With sb
                    .AppendLine("Exec pfSyncPOS_AcLalamoveDriverAddNewUpdateExists ")
                    Dim intRec As Integer = 1
                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        If intRec = 1 Then
                            .Append(String.Format("{0}", drwTemp("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drwTemp("SmartCommandParam").ToString))
                        End If
                        intRec += 1
                    Next
                End With

                Dim sbSQL As New System.Text.StringBuilder
                Dim dcCmd As SmartCommand = New SmartCommand(sb.ToString)
                With dcCmd

                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim strProcParamName As String = drwTemp("PARAMETER_NAME_ONLY").ToString
                        ' IndexOf gives -1 for a name with no column, and the empty Then branch
                        ' skips that parameter.
                        If drw.Table.Columns.IndexOf(drwTemp("PARAMETER_NAME_ONLY").ToString) < 0 Then
                        Else
                            Select Case strProcParamName
                                ' DriverPhotoBinary is sent as DBNull whatever the row holds, so
                                ' the backup copy gets no photo bytes from this method. Every
                                ' other name falls through to Case Else.
                                Case "DriverPhotoBinary"
                                    .SetParameter(strProcParamName, DBNull.Value)
                                Case Else
                                    .SetParameter(strProcParamName, drw(strProcParamName))
                            End Select
                        End If
                    Next

                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    sbSQL.AppendLine(dcCmd.GenerateScript(False))

                    Dim ersUpdItem As New SmartAccErrMsgList
                    Try
                        Dim dcCmdItem As SmartCommand = New SmartCommand(sbSQL.ToString)
                        dcCmdItem.ExecuteNonQueryCommand(ersUpdItem)
                        If ersUpdItem.Count > 0 Then erscMaster.Add(ersUpdItem.Text)
                        ' As with quotations, a driver row is marked locally only if its own send
                        ' added no error.
                        If ersUpdItem.Count = 0 Then
                            Dim sqlcomd As New SqlClient.SqlCommand()
                            With sqlcomd
                                .CommandType = CommandType.Text
                                .CommandText = "UPDATE AcLalamoveDriver SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DriverID = @DriverID"
                                Using (sqlcomd)
                                    ' The key is bound as the NVarChar text of the row's DriverID
                                    ' value.
                                    .Parameters.Add("@DriverID", SqlDbType.NVarChar).Value = drw("DriverID").ToString
                                    ersUpdItem = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcomd).Result
                                    If ersUpdItem.Count > 0 Then
                                        erscMaster.Add(ersUpdItem.Text)
                                    End If
                                End Using
                            End With
                        End If
                    Catch ex As Exception
                        ' A faulted driver row is recorded but does not end the loop. The next
                        ' table's method will see the error in erscMaster and skip its rows.
                        ersUpdItem.Add(ex.ToString)
                        erscMaster.Add(ersUpdItem.Text)
                    End Try
                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Backs up pending AcMagentoOrderVoucher rows, sending every matching column unchanged and
    ''' marking each sent row by AcMagentoOrderVoucherID.
    ''' </summary>
    Private Sub DoBackup_AcMagentoOrderVoucher(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderVoucher..."))

        Dim ers As New SmartAccErrMsgList
        Dim dcSQL As New SmartSQLClientCommand("EXEC pfSyncBackupAcMagentoOrderVoucherSelect ")
        Dim dtData As DataTable = dcSQL.ExecuteDataTable(ers)
        If ers.Count > 0 Then erscMaster.Add(ers.Text)

        ' Any error already in erscMaster, including one from the select just above, skips every
        ' voucher row, so none is sent or marked.
        If erscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

            Dim intCount As Integer = 0
            Dim intTot As Integer = dtData.Rows.Count
            ' When no vouchers are pending, the method returns before
            ' GetServerStoredProcParameters is called. A lookup failure for this procedure
            ' therefore shows only when there is something to send.
            If intTot = 0 Then Exit Sub
            Dim dt As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcMagentoOrderVoucherAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub

            For Each drw As DataRow In dtData.Rows
                intCount += 1

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderVoucher [{0}/{1}]...", intCount.ToString, intTot.ToString))
                ' The status text reads e.g. Backup AcMagentoOrderVoucher [1/4]... for the first
                ' of four rows, matching the bar position set just above.
                Application.DoEvents()


                Dim sb As New System.Text.StringBuilder
                With sb
                    .AppendLine("Exec pfSyncPOS_AcMagentoOrderVoucherAddNewUpdateExists ")
                    Dim intRec As Integer = 1
                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        If intRec = 1 Then
                            .Append(String.Format("{0}", drwTemp("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drwTemp("SmartCommandParam").ToString))
                        End If
                        intRec += 1
                    Next
                End With

                Dim sbSQL As New System.Text.StringBuilder
                Dim dcCmd As SmartCommand = New SmartCommand(sb.ToString)
                With dcCmd

                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim strProcParamName As String = drwTemp("PARAMETER_NAME_ONLY").ToString
                        If drw.Table.Columns.IndexOf(drwTemp("PARAMETER_NAME_ONLY").ToString) < 0 Then
                        Else
                            Select Case strProcParamName
                                Case Else
                                    .SetParameter(strProcParamName, drw(strProcParamName))
                            End Select
                        End If
                    Next

                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    ' Each voucher row goes as its own script in its own execute call; rows are
                    ' not batched together.
                    sbSQL.AppendLine(dcCmd.GenerateScript(False))

                    Dim ersUpdItem As New SmartAccErrMsgList
                    Try
                        Dim dcCmdItem As SmartCommand = New SmartCommand(sbSQL.ToString)
                        dcCmdItem.ExecuteNonQueryCommand(ersUpdItem)
                        If ersUpdItem.Count > 0 Then erscMaster.Add(ersUpdItem.Text)
                        ' A voucher row is marked locally only if its own send added no error.
                        If ersUpdItem.Count = 0 Then
                            Dim sqlcomd As New SqlClient.SqlCommand()
                            With sqlcomd
                                .CommandType = CommandType.Text
                                ' Only the voucher row whose AcMagentoOrderVoucherID matches the
                                ' row just sent is flagged, using the database clock for
                                ' BackupSyncDate.
                                .CommandText = "UPDATE AcMagentoOrderVoucher SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcMagentoOrderVoucherID = @AcMagentoOrderVoucherID"
                                Using (sqlcomd)
                                    .Parameters.Add("@AcMagentoOrderVoucherID", SqlDbType.NVarChar).Value = drw("AcMagentoOrderVoucherID").ToString
                                    ersUpdItem = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcomd).Result
                                    If ersUpdItem.Count > 0 Then
                                        erscMaster.Add(ersUpdItem.Text)
                                    End If
                                End Using
                            End With
                        End If
                    Catch ex As Exception
                        ' The exception's ToString, with its type, message and stack trace,
                        ' becomes the erscMaster entry for this row.
                        ersUpdItem.Add(ex.ToString)
                        erscMaster.Add(ersUpdItem.Text)
                    End Try
                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Backs up pending AcMagentoOrderD rows and marks each sent row by AcMagentoOrderDID. If a
    ''' caller runs this next to DoBackup_AcMagentoOrderM, an error from whichever runs first leaves
    ''' erscMaster non-empty, and the other then skips its rows.
    ''' </summary>
    Private Sub DoBackup_AcMagentoOrderD(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderD..."))

        Dim ers As New SmartAccErrMsgList
        Dim dcSQL As New SmartSQLClientCommand("EXEC pfSyncBackupAcMagentoOrderDSelect ")
        Dim dtData As DataTable = dcSQL.ExecuteDataTable(ers)
        ' A failed select still leaves dtData to the gate below. Because the error is now in
        ' erscMaster, the rows are never read.
        If ers.Count > 0 Then erscMaster.Add(ers.Text)

        If erscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

            Dim intCount As Integer = 0
            Dim intTot As Integer = dtData.Rows.Count
            If intTot = 0 Then Exit Sub
            Dim dt As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcMagentoOrderDAddNewUpdateExists", erscMaster)
            ' This exit also applies when the select returned rows, so pending lines stay unmarked
            ' and are selected again on a later run.
            If erscMaster.Count > 0 Then Exit Sub

            For Each drw As DataRow In dtData.Rows
                intCount += 1

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderD [{0}/{1}]...", intCount.ToString, intTot.ToString))
                ' The label updates once per line, so a table with thousands of lines refreshes
                ' the window that many times.
                Application.DoEvents()


                Dim sb As New System.Text.StringBuilder
                With sb
                    .AppendLine("Exec pfSyncPOS_AcMagentoOrderDAddNewUpdateExists ")
                    Dim intRec As Integer = 1
                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        If intRec = 1 Then
                            .Append(String.Format("{0}", drwTemp("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drwTemp("SmartCommandParam").ToString))
                        End If
                        intRec += 1
                    Next
                End With

                Dim sbSQL As New System.Text.StringBuilder
                Dim dcCmd As SmartCommand = New SmartCommand(sb.ToString)
                With dcCmd

                    ' The parameter list is walked again in the same ORDINAL_POSITION order used
                    ' for the EXEC text, though SetParameter binds each value by name.
                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim strProcParamName As String = drwTemp("PARAMETER_NAME_ONLY").ToString
                        If drw.Table.Columns.IndexOf(drwTemp("PARAMETER_NAME_ONLY").ToString) < 0 Then
                        Else
                            Select Case strProcParamName
                                Case Else
                                    .SetParameter(strProcParamName, drw(strProcParamName))
                            End Select
                        End If
                    Next

                    ' Today carries the date at midnight and Now the full time. They are read
                    ' separately, so a run across midnight can send a SyncPOSDate a day earlier
                    ' than SyncPOSDateTime.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    sbSQL.AppendLine(dcCmd.GenerateScript(False))

                    Dim ersUpdItem As New SmartAccErrMsgList
                    Try
                        Dim dcCmdItem As SmartCommand = New SmartCommand(sbSQL.ToString)
                        dcCmdItem.ExecuteNonQueryCommand(ersUpdItem)
                        If ersUpdItem.Count > 0 Then erscMaster.Add(ersUpdItem.Text)
                        ' A order line is marked locally only if its own send added no error.
                        If ersUpdItem.Count = 0 Then
                            Dim sqlcomd As New SqlClient.SqlCommand()
                            With sqlcomd
                                .CommandType = CommandType.Text
                                .CommandText = "UPDATE AcMagentoOrderD SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcMagentoOrderDID = @AcMagentoOrderDID"
                                Using (sqlcomd)
                                    ' The key is bound as the NVarChar text of the row's
                                    ' AcMagentoOrderDID value.
                                    .Parameters.Add("@AcMagentoOrderDID", SqlDbType.NVarChar).Value = drw("AcMagentoOrderDID").ToString
                                    ersUpdItem = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcomd).Result
                                    If ersUpdItem.Count > 0 Then
                                        erscMaster.Add(ersUpdItem.Text)
                                    End If
                                End Using
                            End With
                        End If
                    Catch ex As Exception
                        ' The row stays unmarked here, so the pending select can return it again
                        ' on a later run.
                        ersUpdItem.Add(ex.ToString)
                        erscMaster.Add(ersUpdItem.Text)
                    End Try
                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Backs up pending AcMagentoOrderM rows and marks each sent row by AcMagentoOrderMID, with the
    ''' same error gate and per-row handling as the other methods.
    ''' </summary>
    Private Sub DoBackup_AcMagentoOrderM(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderM..."))

        Dim ers As New SmartAccErrMsgList
        Dim dcSQL As New SmartSQLClientCommand("EXEC pfSyncBackupAcMagentoOrderMSelect ")
        Dim dtData As DataTable = dcSQL.ExecuteDataTable(ers)
        If ers.Count > 0 Then erscMaster.Add(ers.Text)

        If erscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

            Dim intCount As Integer = 0
            Dim intTot As Integer = dtData.Rows.Count
            ' An empty header table returns here with the bar left at 0 of 0 from the reset above.
            If intTot = 0 Then Exit Sub
            Dim dt As DataTable = Me.GetServerStoredProcParameters("pfSyncPOS_AcMagentoOrderMAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub

            For Each drw As DataRow In dtData.Rows
                intCount += 1

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderM [{0}/{1}]...", intCount.ToString, intTot.ToString))
                ' DoEvents also processes other window messages here, so other UI actions can run
                ' between two header rows.
                Application.DoEvents()


                Dim sb As New System.Text.StringBuilder
                With sb
                    .AppendLine("Exec pfSyncPOS_AcMagentoOrderMAddNewUpdateExists ")
                    Dim intRec As Integer = 1
                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        If intRec = 1 Then
                            .Append(String.Format("{0}", drwTemp("SmartCommandParam").ToString))
                        Else
                            .Append(String.Format(",{0}", drwTemp("SmartCommandParam").ToString))
                        End If
                        intRec += 1
                    Next
                End With

                Dim sbSQL As New System.Text.StringBuilder
                Dim dcCmd As SmartCommand = New SmartCommand(sb.ToString)
                With dcCmd

                    For Each drwTemp As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim strProcParamName As String = drwTemp("PARAMETER_NAME_ONLY").ToString
                        If drw.Table.Columns.IndexOf(drwTemp("PARAMETER_NAME_ONLY").ToString) < 0 Then
                        Else
                            Select Case strProcParamName
                                Case Else
                                    ' Every header column whose name matches a procedure parameter
                                    ' is sent as stored, including DBNull values.
                                    .SetParameter(strProcParamName, drw(strProcParamName))
                            End Select
                        End If
                    Next

                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", Me.AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)

                    ' The sent IsBackupSync is always 'Y', whatever the local row held before this
                    ' run.
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)

                    sbSQL.AppendLine(dcCmd.GenerateScript(False))

                    Dim ersUpdItem As New SmartAccErrMsgList
                    Try
                        ' A send that returns errors without throwing is copied to erscMaster just
                        ' below, and the header is then left unmarked.
                        Dim dcCmdItem As SmartCommand = New SmartCommand(sbSQL.ToString)
                        dcCmdItem.ExecuteNonQueryCommand(ersUpdItem)
                        If ersUpdItem.Count > 0 Then erscMaster.Add(ersUpdItem.Text)
                        ' A order header is marked locally only if its own send added no error.
                        If ersUpdItem.Count = 0 Then
                            Dim sqlcomd As New SqlClient.SqlCommand()
                            With sqlcomd
                                .CommandType = CommandType.Text
                                ' The UPDATE matches only on AcMagentoOrderMID, so the flag is set
                                ' on every local header row carrying that ID.
                                .CommandText = "UPDATE AcMagentoOrderM SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcMagentoOrderMID = @AcMagentoOrderMID"
                                Using (sqlcomd)
                                    .Parameters.Add("@AcMagentoOrderMID", SqlDbType.NVarChar).Value = drw("AcMagentoOrderMID").ToString
                                    ersUpdItem = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcomd).Result
                                    If ersUpdItem.Count > 0 Then
                                        erscMaster.Add(ersUpdItem.Text)
                                    End If
                                End Using
                            End With
                        End If
                    Catch ex As Exception
                        ' After this row's error is recorded, the loop moves on to the next
                        ' header; the caller learns of the failure only from erscMaster.
                        ersUpdItem.Add(ex.ToString)
                        erscMaster.Add(ersUpdItem.Text)
                    End Try
                End With
            Next
        End If
    End Sub
End Class
