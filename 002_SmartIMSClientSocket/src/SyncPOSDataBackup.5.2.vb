' Copies locally stored POS records to the server as a backup and then flags each copied row in
' the local database. Each DoBackup_ method follows the same path. A local select procedure
' returns the rows still pending, and GetServerStoredProcParameters supplies the parameter list of
' the matching server procedure. For each row, a call script is built from that list and sent with
' SmartCommand, and only if the send succeeds does a local UPDATE set IsBackupSync and
' BackupSyncDate. All methods share the erscMaster list passed ByRef, and each method skips its
' table when that list already holds an error, so the calling order decides which tables still run
' after a failure.
Imports System.Text
Imports SmartAccLibrary
Imports RemObjects.SDK
Imports RemObjects.DataAbstract
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.CommonDialogs.Internal
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports Newtonsoft.Json

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "Sync Backup AcHomeDeliveryServiceDocNo"
    ''' <summary>
    ''' Backs up AcHomeDeliveryServiceDocNo rows. erscMaster is both input and output: every step
    ''' appends its errors to it, and its count decides whether this table runs at all.
    ''' </summary>
    Private Sub DoBackup_AcHomeDeliveryServiceDocNo(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcHomeDeliveryServiceDocNo..."))

        ' A separate list collects the select's errors so that they reach erscMaster as one Text
        ' entry.
        Dim erscMasterBackup As New SmartAccLibrary.SmartAccErrMsgList
        ' The select runs through SmartSQLClientCommand, the same local client used later for the
        ' flag update, so the pending rows come from the local database.
        Dim scmd As New SmartAccLibrary.SmartSQLClientCommand("EXEC pfSyncBackupAcHomeDeliveryServiceDocNoSelect ")
        Dim rsBackup As DataTable = scmd.ExecuteDataTable(erscMasterBackup)
        If erscMasterBackup.Count > 0 Then erscMaster.Add(erscMasterBackup.Text)
        ' This tests the shared list, not only this select's errors. An error left by an earlier
        ' backup step in the same run also makes this table skip, and the bar is left untouched.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar maximum equals the row count and each row adds one, so the bar ends full.
            ' With 40 rows, the position moves from 0 to 40.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, rsBackup.Rows.Count)
            Dim i As Integer = 0
            Dim istotal As Integer = rsBackup.Rows.Count
            ' With no pending rows, the method returns before asking the server for parameters, so
            ' an empty table costs one local query.
            If istotal = 0 Then Exit Sub

            ' rspo describes the server procedure's parameters. The code reads its
            ' SmartCommandParam, PARAMETER_NAME_ONLY and ORDINAL_POSITION columns.
            Dim rspo As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcHomeDeliveryServiceDocNoAddNewUpdateExists", erscMaster)
            ' No call can be built without the parameter list, so an error here ends the method
            ' before any row is sent.
            If erscMaster.Count > 0 Then Exit Sub
            For Each dr As DataRow In rsBackup.Rows
                i = i + 1
                ' The bar advances from its current Position, which relies on the reset to 0
                ' above. The counter i only feeds the label text.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcHomeDeliveryServiceDocNo [{0}/{1}]...", i.ToString(), istotal.ToString()))
                ' DoEvents pumps pending window messages so the bar and label repaint between rows
                ' of a long loop.
                Application.DoEvents()

                Dim sb As New StringBuilder
                With sb
                    ' The call text is this Exec line followed by the SmartCommandParam entries
                    ' joined with commas. For three entries A, B and C, j=1 writes A with no
                    ' comma, then j=2 and j=3 write ",B" and ",C", giving "A,B,C".
                    .AppendLine("Exec pfSyncPOS_AcHomeDeliveryServiceDocNoAddNewUpdateExists ")
                    Dim j As Integer = 1
                    ' An empty filter with a sort string returns every parameter row ordered by
                    ' ORDINAL_POSITION. This puts the list in the procedure's declared order
                    ' instead of rspo's stored row order.
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        If j = 1 Then
                            .Append(String.Format("{0}", drpo("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", drpo("SmartCommandParam").ToString()))
                        End If
                        j = j + 1
                    Next
                End With

                Dim sb2 As New StringBuilder
                Dim sscmd As New SmartAccLibrary.SmartCommand(sb.ToString())
                With sscmd
                    ' A parameter gets the row's value only when its bare name matches a column of
                    ' the backup row. A parameter with no such column receives no SetParameter
                    ' call in this loop.
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        Dim PARAMETER_NAME_ONLY As String = drpo("PARAMETER_NAME_ONLY").ToString()
                        If dr.Table.Columns.IndexOf(drpo("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(PARAMETER_NAME_ONLY, dr(PARAMETER_NAME_ONLY))
                        End If
                    Next
                    ' These values are set for every row after the column loop, whatever columns
                    ' the row has. They are the client's date and time, this terminal's socket,
                    ' location and terminal identifiers, and the backup flag "Y" with its time.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' The script returned by GenerateScript(False) is what gets sent. sb2 holds it
                    ' and becomes the text of a new SmartCommand below.
                    sb2.AppendLine(.GenerateScript(False))
                End With

                ' A fresh list for each row means one row's errors never block another row's flag
                ' update.
                Dim erscsync As New SmartAccLibrary.SmartAccErrMsgList
                Try
                    Dim scmdsync As New SmartCommand(sb2.ToString())
                    ' Errors from the server call go into this row's list and then into the shared
                    ' erscMaster list.
                    scmdsync.ExecuteNonQueryCommand(erscsync)
                    If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)

                    ' Only a row whose own send added no error is marked locally. A row whose send
                    ' failed stays unmarked, so the next run selects it again.
                    If erscsync.Count = 0 Then
                        Dim sqlStr As New System.Data.SqlClient.SqlCommand
                        With sqlStr
                            .CommandType = CommandType.Text

                            ' The WHERE clause matches one row by its order GUID together with its
                            ' document number. BackupSyncDate here comes from GETDATE() on the
                            ' database server, not from the client Now sent to the server.
                            .CommandText = "UPDATE AcHomeDeliveryServiceDocNo SET " & _
                                "IsBackupSync = 'Y', " & _
                                "BackupSyncDate = GETDATE() " & _
                                "WHERE AcHomeDeliveryServiceOrderMGUID = @AcHomeDeliveryServiceOrderMGUID AND DocumentNo = @DocumentNo "

                            ' Using disposes the SqlCommand when the update finishes, whether it
                            ' succeeds or throws.
                            Using sqlStr
                                .Parameters.Add("@AcHomeDeliveryServiceOrderMGUID", SqlDbType.NVarChar).Value = dr("AcHomeDeliveryServiceOrderMGUID").ToString()
                                .Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dr("DocumentNo").ToString()

                                ' .Result blocks until the asynchronous update completes, so rows
                                ' are processed strictly in sequence. The returned list replaces
                                ' erscsync, which is empty on this path anyway.
                                erscsync = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlStr).Result
                                If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)
                            End Using
                        End With
                    End If

                Catch ex As Exception
                    ' Any exception from the send or the update is recorded in both lists, and the
                    ' loop carries on with the next row.
                    erscsync.Add(ex.ToString())
                    erscMaster.Add(erscsync.Text)
                End Try
            Next

        End If

    End Sub
#End Region

#Region "Sync Backup AcHomeDeliveryServiceOrderM"
    ''' <summary>
    ''' Backs up AcHomeDeliveryServiceOrderM rows with the same select, send and flag sequence as
    ''' the DocNo step. Here the local flag update is keyed by the order GUID alone.
    ''' </summary>
    Private Sub DoBackup_AcHomeDeliveryServiceOrderM(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcHomeDeliveryServiceOrderM..."))

        Dim erscMasterBackup As New SmartAccLibrary.SmartAccErrMsgList
        ' This local procedure decides which order rows count as pending. The method itself
        ' applies no filter.
        Dim scmd As New SmartAccLibrary.SmartSQLClientCommand("EXEC pfSyncBackupAcHomeDeliveryServiceOrderMSelect ")
        Dim rsBackup As DataTable = scmd.ExecuteDataTable(erscMasterBackup)
        If erscMasterBackup.Count > 0 Then erscMaster.Add(erscMasterBackup.Text)
        ' This gate also trips on errors from earlier steps, because erscMaster is shared across
        ' the run.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, rsBackup.Rows.Count)
            Dim i As Integer = 0
            Dim istotal As Integer = rsBackup.Rows.Count
            ' The bar is already reset to 0 with maximum 0 when this early exit is taken.
            If istotal = 0 Then Exit Sub

            ' The parameter list is fetched once for the table and reused for every row in the
            ' loop.
            Dim rspo As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcHomeDeliveryServiceOrderMAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            ' Rows are processed in the order the select returned them. Errors never break this
            ' loop, so every row gets a send attempt.
            For Each dr As DataRow In rsBackup.Rows
                i = i + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcHomeDeliveryServiceOrderM [{0}/{1}]...", i.ToString(), istotal.ToString()))
                Application.DoEvents()

                Dim sb As New StringBuilder
                With sb
                    ' Only rspo shapes this text, so every row of the table produces the same call
                    ' text. The row values enter only through SetParameter.
                    .AppendLine("Exec pfSyncPOS_AcHomeDeliveryServiceOrderMAddNewUpdateExists ")
                    Dim j As Integer = 1
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        If j = 1 Then
                            .Append(String.Format("{0}", drpo("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", drpo("SmartCommandParam").ToString()))
                        End If
                        j = j + 1
                    Next
                End With

                Dim sb2 As New StringBuilder
                Dim sscmd As New SmartAccLibrary.SmartCommand(sb.ToString())
                With sscmd
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        Dim PARAMETER_NAME_ONLY As String = drpo("PARAMETER_NAME_ONLY").ToString()
                        ' IndexOf returns -1 for a missing column, and the >= 0 test screens that
                        ' out, so a row without a matching column raises no exception here.
                        If dr.Table.Columns.IndexOf(drpo("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(PARAMETER_NAME_ONLY, dr(PARAMETER_NAME_ONLY))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    ' The "Y" flag travels to the server with the row, while the local copy gets
                    ' the same flag only after the send succeeds.
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    sb2.AppendLine(.GenerateScript(False))
                End With

                Dim erscsync As New SmartAccLibrary.SmartAccErrMsgList
                Try
                    Dim scmdsync As New SmartCommand(sb2.ToString())
                    ' The send writes its errors into erscsync instead of throwing. That is why
                    ' the count is tested right after the call.
                    scmdsync.ExecuteNonQueryCommand(erscsync)
                    If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)

                    ' Also skipped for this row when its own send added an error.
                    If erscsync.Count = 0 Then
                        Dim sqlStr As New System.Data.SqlClient.SqlCommand
                        With sqlStr
                            .CommandType = CommandType.Text

                            ' A single GUID identifies the order row. If the local table held more
                            ' than one row with this GUID, all of them would be flagged.
                            .CommandText = "UPDATE AcHomeDeliveryServiceOrderM SET " & _
                                "IsBackupSync = 'Y', " & _
                                "BackupSyncDate = GETDATE() " & _
                                "WHERE AcHomeDeliveryServiceOrderMGUID = @AcHomeDeliveryServiceOrderMGUID "

                            Using sqlStr
                                .Parameters.Add("@AcHomeDeliveryServiceOrderMGUID", SqlDbType.NVarChar).Value = dr("AcHomeDeliveryServiceOrderMGUID").ToString()

                                ' The call waits on .Result, so the next row starts only after
                                ' this update returns.
                                erscsync = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlStr).Result
                                If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)
                            End Using
                        End With
                    End If

                Catch ex As Exception
                    ' The exception text is appended to this row's list, and then the whole list
                    ' text goes to erscMaster.
                    erscsync.Add(ex.ToString())
                    erscMaster.Add(erscsync.Text)
                End Try
            Next

        End If

    End Sub
#End Region

#Region "Sync Backup AcInCardRenew"
    ''' <summary>
    ''' Backs up AcInCardRenew rows in the same way as the steps above. Each row is flagged locally
    ''' by its card number and invoice number.
    ''' </summary>
    Private Sub DoBackup_AcInCardRenew(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcInCardRenew..."))

        Dim erscMasterBackup As New SmartAccLibrary.SmartAccErrMsgList
        Dim scmd As New SmartAccLibrary.SmartSQLClientCommand("EXEC pfSyncBackupAcInCardRenewSelect ")
        Dim rsBackup As DataTable = scmd.ExecuteDataTable(erscMasterBackup)
        ' The select's errors reach erscMaster before the gate below, so a failed select stops
        ' this table.
        If erscMasterBackup.Count > 0 Then erscMaster.Add(erscMasterBackup.Text)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, rsBackup.Rows.Count)
            Dim i As Integer = 0
            Dim istotal As Integer = rsBackup.Rows.Count
            ' No rows means no server round trip for parameters.
            If istotal = 0 Then Exit Sub

            ' If the server cannot return the parameter list, the error lands in erscMaster and
            ' the loop is skipped.
            Dim rspo As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcInCardRenewAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each dr As DataRow In rsBackup.Rows
                i = i + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcInCardRenew [{0}/{1}]...", i.ToString(), istotal.ToString()))
                Application.DoEvents()

                Dim sb As New StringBuilder
                With sb
                    .AppendLine("Exec pfSyncPOS_AcInCardRenewAddNewUpdateExists ")
                    Dim j As Integer = 1
                    ' The entries are sorted by ORDINAL_POSITION so the comma list follows the
                    ' procedure's declared order.
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        If j = 1 Then
                            .Append(String.Format("{0}", drpo("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", drpo("SmartCommandParam").ToString()))
                        End If
                        j = j + 1
                    Next
                End With

                Dim sb2 As New StringBuilder
                Dim sscmd As New SmartAccLibrary.SmartCommand(sb.ToString())
                With sscmd
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        Dim PARAMETER_NAME_ONLY As String = drpo("PARAMETER_NAME_ONLY").ToString()
                        If dr.Table.Columns.IndexOf(drpo("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            ' The value is taken from the row column with the same name as the
                            ' bare parameter name.
                            .SetParameter(PARAMETER_NAME_ONLY, dr(PARAMETER_NAME_ONLY))
                        End If
                    Next
                    ' Today carries the date with a midnight time part, while Now also carries the
                    ' current client time of day.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' GenerateScript(False) turns the command and its parameters into the script
                    ' text that goes to the server.
                    sb2.AppendLine(.GenerateScript(False))
                End With

                Dim erscsync As New SmartAccLibrary.SmartAccErrMsgList
                Try
                    Dim scmdsync As New SmartCommand(sb2.ToString())
                    ' Errors from the server call are collected in erscsync, and a non-empty list
                    ' stops the local flag update for this row.
                    scmdsync.ExecuteNonQueryCommand(erscsync)
                    If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)

                    ' Skipped for this row when its own send added an error.
                    If erscsync.Count = 0 Then
                        Dim sqlStr As New System.Data.SqlClient.SqlCommand
                        With sqlStr
                            .CommandType = CommandType.Text

                            ' Card number and invoice number together pick the row, so renewals of
                            ' the same card on other invoices keep their flags.
                            .CommandText = "UPDATE AcInCardRenew SET " & _
                                "IsBackupSync = 'Y', " & _
                                "BackupSyncDate = GETDATE() " & _
                                "WHERE CardNo = @CardNo AND InvoiceNo = @InvoiceNo "

                            Using sqlStr
                                ' Both keys are sent as NVarChar strings built with ToString from
                                ' the row values.
                                .Parameters.Add("@CardNo", SqlDbType.NVarChar).Value = dr("CardNo").ToString()
                                .Parameters.Add("@InvoiceNo", SqlDbType.NVarChar).Value = dr("InvoiceNo").ToString()

                                erscsync = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlStr).Result
                                If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)
                            End Using
                        End With
                    End If

                Catch ex As Exception
                    ' A failing row is logged and the loop moves on, so later renewals are still
                    ' backed up.
                    erscsync.Add(ex.ToString())
                    erscMaster.Add(erscsync.Text)
                End Try
            Next

        End If

    End Sub
#End Region

#Region "Sync Backup AcLalamoveDeliveryOrderD"
    ''' <summary>
    ''' Backs up AcLalamoveDeliveryOrderD rows. Each row is flagged locally by its order GUID and
    ''' its stop index.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDeliveryOrderD(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDeliveryOrderD..."))

        Dim erscMasterBackup As New SmartAccLibrary.SmartAccErrMsgList
        Dim scmd As New SmartAccLibrary.SmartSQLClientCommand("EXEC pfSyncBackupAcLalamoveDeliveryOrderDSelect ")
        Dim rsBackup As DataTable = scmd.ExecuteDataTable(erscMasterBackup)
        ' The select's errors are copied into erscMaster as one entry.
        If erscMasterBackup.Count > 0 Then erscMaster.Add(erscMasterBackup.Text)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, rsBackup.Rows.Count)
            Dim i As Integer = 0
            Dim istotal As Integer = rsBackup.Rows.Count
            ' An empty select leaves the method after the progress bar reset.
            If istotal = 0 Then Exit Sub

            ' The parameter list is read once and shared by every row of this table.
            Dim rspo As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDeliveryOrderDAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each dr As DataRow In rsBackup.Rows
                i = i + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDeliveryOrderD [{0}/{1}]...", i.ToString(), istotal.ToString()))
                Application.DoEvents()

                Dim sb As New StringBuilder
                With sb
                    .AppendLine("Exec pfSyncPOS_AcLalamoveDeliveryOrderDAddNewUpdateExists ")
                    Dim j As Integer = 1
                    ' For one entry A the loop writes just "A". For two entries A and B it writes
                    ' "A,B".
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        If j = 1 Then
                            .Append(String.Format("{0}", drpo("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", drpo("SmartCommandParam").ToString()))
                        End If
                        j = j + 1
                    Next
                End With

                Dim sb2 As New StringBuilder
                Dim sscmd As New SmartAccLibrary.SmartCommand(sb.ToString())
                With sscmd
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        Dim PARAMETER_NAME_ONLY As String = drpo("PARAMETER_NAME_ONLY").ToString()
                        If dr.Table.Columns.IndexOf(drpo("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            ' Row columns that match a parameter name supply the values for the
                            ' call.
                            .SetParameter(PARAMETER_NAME_ONLY, dr(PARAMETER_NAME_ONLY))
                        End If
                    Next
                    ' These fixed values are the same for every row of the run, except that Now
                    ' advances between rows.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' The generated script is stored in sb2 and sent as the text of the next
                    ' command.
                    sb2.AppendLine(.GenerateScript(False))
                End With

                Dim erscsync As New SmartAccLibrary.SmartAccErrMsgList
                Try
                    Dim scmdsync As New SmartCommand(sb2.ToString())
                    ' Errors go into erscsync, and a non-empty list skips the local update for
                    ' this row.
                    scmdsync.ExecuteNonQueryCommand(erscsync)
                    If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)

                    ' Skipped for this row when its own send added an error.
                    If erscsync.Count = 0 Then
                        Dim sqlStr As New System.Data.SqlClient.SqlCommand
                        With sqlStr
                            .CommandType = CommandType.Text

                            ' The GUID alone is not enough here, so the stop index is included in
                            ' the key to pick one detail row of the order.
                            .CommandText = "UPDATE AcLalamoveDeliveryOrderD SET " & _
                                "IsBackupSync = 'Y', " & _
                                "BackupSyncDate = GETDATE() " & _
                                "WHERE AcLalamoveGUID = @AcLalamoveGUID AND DeliveryInfoToStopIndex = @DeliveryInfoToStopIndex "

                            Using sqlStr
                                .Parameters.Add("@AcLalamoveGUID", SqlDbType.NVarChar).Value = dr("AcLalamoveGUID").ToString()
                                ' Convert.ToInt32 converts the stored stop index. A DBNull value
                                ' there throws, and the Catch below records that as this row's
                                ' error.
                                .Parameters.Add("@DeliveryInfoToStopIndex", SqlDbType.Int).Value = Convert.ToInt32(dr("DeliveryInfoToStopIndex"))

                                ' The update finishes before the next row starts, because the call
                                ' blocks on .Result.
                                erscsync = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlStr).Result
                                If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)
                            End Using
                        End With
                    End If

                Catch ex As Exception
                    ' The exception text is added to this row's list and copied to erscMaster, and
                    ' the loop continues.
                    erscsync.Add(ex.ToString())
                    erscMaster.Add(erscsync.Text)
                End Try
            Next

        End If

    End Sub
#End Region

#Region "Sync Backup AcLalamoveDeliveryOrderM"
    ''' <summary>
    ''' Backs up AcLalamoveDeliveryOrderM rows. Each row is flagged locally by its order GUID alone,
    ''' unlike the detail step, which also uses the stop index.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDeliveryOrderM(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDeliveryOrderM..."))

        Dim erscMasterBackup As New SmartAccLibrary.SmartAccErrMsgList
        Dim scmd As New SmartAccLibrary.SmartSQLClientCommand("EXEC pfSyncBackupAcLalamoveDeliveryOrderMSelect ")
        Dim rsBackup As DataTable = scmd.ExecuteDataTable(erscMasterBackup)
        If erscMasterBackup.Count > 0 Then erscMaster.Add(erscMasterBackup.Text)
        ' A prior error anywhere in the shared list means this table is skipped for the run.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, rsBackup.Rows.Count)
            Dim i As Integer = 0
            Dim istotal As Integer = rsBackup.Rows.Count
            If istotal = 0 Then Exit Sub

            ' The parameter list comes from the server procedure that receives these order rows.
            Dim rspo As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDeliveryOrderMAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each dr As DataRow In rsBackup.Rows
                i = i + 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDeliveryOrderM [{0}/{1}]...", i.ToString(), istotal.ToString()))
                Application.DoEvents()

                Dim sb As New StringBuilder
                With sb
                    .AppendLine("Exec pfSyncPOS_AcLalamoveDeliveryOrderMAddNewUpdateExists ")
                    Dim j As Integer = 1
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        If j = 1 Then
                            .Append(String.Format("{0}", drpo("SmartCommandParam").ToString()))
                        Else
                            .Append(String.Format(",{0}", drpo("SmartCommandParam").ToString()))
                        End If
                        j = j + 1
                    Next
                End With

                Dim sb2 As New StringBuilder
                Dim sscmd As New SmartAccLibrary.SmartCommand(sb.ToString())
                With sscmd
                    For Each drpo As DataRow In rspo.Select("", "ORDINAL_POSITION")
                        Dim PARAMETER_NAME_ONLY As String = drpo("PARAMETER_NAME_ONLY").ToString()
                        If dr.Table.Columns.IndexOf(drpo("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(PARAMETER_NAME_ONLY, dr(PARAMETER_NAME_ONLY))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now)
                    ' The script text for this row is collected in sb2 and passed to a new
                    ' SmartCommand.
                    sb2.AppendLine(.GenerateScript(False))
                End With

                Dim erscsync As New SmartAccLibrary.SmartAccErrMsgList
                Try
                    Dim scmdsync As New SmartCommand(sb2.ToString())
                    ' If the send reports an error, this row is left unflagged locally so the next
                    ' run can pick it up again.
                    scmdsync.ExecuteNonQueryCommand(erscsync)
                    If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)

                    ' Skipped for this row when its own send added an error.
                    If erscsync.Count = 0 Then
                        Dim sqlStr As New System.Data.SqlClient.SqlCommand
                        With sqlStr
                            .CommandType = CommandType.Text

                            ' The local row is flagged with the database server's time, which may
                            ' differ from the client time sent to the server.
                            .CommandText = "UPDATE AcLalamoveDeliveryOrderM SET " & _
                                "IsBackupSync = 'Y', " & _
                                "BackupSyncDate = GETDATE() " & _
                                "WHERE AcLalamoveGUID = @AcLalamoveGUID "

                            Using sqlStr
                                .Parameters.Add("@AcLalamoveGUID", SqlDbType.NVarChar).Value = dr("AcLalamoveGUID").ToString()

                                ' Blocking on .Result keeps the local updates in row order.
                                erscsync = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlStr).Result
                                If erscsync.Count > 0 Then erscMaster.Add(erscsync.Text)
                            End Using
                        End With
                    End If

                Catch ex As Exception
                    erscsync.Add(ex.ToString())
                    ' The error is recorded and the next order row is still attempted.
                    erscMaster.Add(erscsync.Text)
                End Try
            Next

        End If

    End Sub
#End Region

End Class
