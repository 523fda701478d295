' Backs up five tables, one routine per table, all following the same steps. Each routine runs a
' select procedure through SmartSQLClientCommand to get the rows to back up. It then reads the
' parameter list of a matching AddNewUpdateExists procedure and, for each row, builds and runs an
' Exec script through SmartCommand. Only when that send reports no error does it set IsBackupSync
' = 'Y' on the source row through SmartSQLClient.Instance. All five routines report through the
' ByRef erscMaster list, and each one starts its table only while that list is empty, so passing
' one list through several routines stops the later tables after the first error.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Text
Imports Atp.FileSystem
Imports DevExpress.Data
Imports DevExpress.XtraBars.Ribbon.Customization
Imports Newtonsoft.Json
Imports RemObjects.DataAbstract
Imports RemObjects.SDK.Server

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

    ''' <summary>
    ''' Backs up AcLalamoveDODocumentNo rows, one Exec per row. Errors never throw out of the row
    ''' loop; they collect in erscMaster. The progress bar and label are updated through the
    ''' inherited InvokeIfRequired_ helpers so the calls can come from any thread.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDODocumentNo(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                        ByRef erscMaster As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList)
        Dim strStatus As String
        Dim i As Integer
        Dim intcount As Integer
        Dim seterrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim dtbSelect As DataTable
        Dim dtbParams As DataTable
        Dim sbSQL As StringBuilder
        Dim sbExp As StringBuilder

        strStatus = String.Format("Backup AcLalamoveDODocumentNo...")
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, strStatus)

        ' Gets a fresh list for the select. Its messages are copied into erscMaster below.
        seterrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim oSelectData = New SmartSQLClientCommand("EXEC pfSyncBackupAcLalamoveDODocumentNoSelect ")
        dtbSelect = oSelectData.ExecuteDataTable(seterrormsg)
        If seterrormsg.Count > 0 Then erscMaster.Add(seterrormsg.Text)
        ' This tests the whole shared list, not just the select's messages. An error left by an
        ' earlier routine also skips this table, even when the select succeeded.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum equals the row count, so each loop pass below moves the bar by exactly
            ' one step. With zero rows the bar is left at 0 of 0.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSelect.Rows.Count)
            i = 0
            intcount = dtbSelect.Rows.Count
            ' With no rows there is nothing to send, so the parameter lookup is skipped too.
            If intcount <> 0 Then
                ' The returned table drives both the Exec text and the parameter values. Its rows
                ' are read through the SmartCommandParam, PARAMETER_NAME_ONLY and ORDINAL_POSITION
                ' columns.
                dtbParams = GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDODocumentNoAddNewUpdateExists", erscMaster)
                ' Leaves before any row is sent, so no row is marked when the parameter list can't
                ' be read.
                If erscMaster.Count > 0 Then Exit Sub
                ' A failed row adds to erscMaster but does not end this loop, so later rows are
                ' still tried. Only rows whose own send succeeded get marked.
                For Each dtbRow As DataRow In dtbSelect.Rows
                    i = i + 1
                    ' Reads the control's current Position and adds one. After the reset to 0
                    ' above, the n-th row shows position n.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' i counts from 1. For the third of ten rows the label reads "Backup
                    ' AcLalamoveDODocumentNo [3/10]...".
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDODocumentNo [{0}/{1}]...", i.ToString, intcount.ToString))

                    ' Pumps pending window messages so the bar and label repaint during the
                    ' per-row database calls.
                    Application.DoEvents()

                    'Create Statement 
                    sbExp = New StringBuilder
                    With sbExp
                        ' AppendLine puts a line break after the procedure name. For parameters A,
                        ' B and C at ordinals 1 to 3, the text becomes the name, a line break,
                        ' then "A,B,C".
                        .AppendLine("Exec pfSyncPOS_AcLalamoveDODocumentNoAddNewUpdateExists ")
                        Dim ii As Integer = 1
                        ' The empty filter keeps every parameter row, and the sort string orders
                        ' them by ascending ORDINAL_POSITION, matching the procedure's declared
                        ' order. ii marks the first entry so that no comma comes before it.
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            If ii = 1 Then
                                .Append(String.Format("{0}", dtb("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", dtb("SmartCommandParam").ToString))
                            End If
                            ii = ii + 1
                        Next
                    End With

                    'Generate SQL
                    sbSQL = New StringBuilder
                    Dim oSCmd As New SmartCommand(sbExp.ToString)
                    With oSCmd
                        ' Same ordering as the statement text. A value is set only for parameters
                        ' whose bare name matches a column of the selected row; the others get no
                        ' value from the row.
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String
                            strParamName = dtb("PARAMETER_NAME_ONLY").ToString
                            If dtbRow.Table.Columns.IndexOf(dtb("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                .SetParameter(strParamName, dtbRow.Item(strParamName))
                            End If
                        Next
                        ' These seven values are set on every row whether or not the procedure's
                        ' parameter list contains them. SyncPOSDate takes Today (time at
                        ' midnight), while SyncPOSDateTime and BackupSyncDate take the full Now.
                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", Now)
                        ' sbSQL is a new builder for every row, so each send carries only this
                        ' row's generated script.
                        sbSQL.AppendLine(oSCmd.GenerateScript(False))
                    End With

                    Dim serrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    serrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    Try
                        Dim oExecute = New SmartCommand(sbSQL.ToString)
                        ' The send is checked through serrormsg on the next line. Any message it
                        ' adds there stops the local mark for this row only.
                        oExecute.ExecuteNonQueryCommand(serrormsg)
                        If serrormsg.Count > 0 Then erscMaster.Add(serrormsg.Text)

                        If serrormsg.Count = 0 Then
                            Using sqlcm As New SqlClient.SqlCommand
                                With sqlcm
                                    .CommandType = CommandType.Text

                                    ' The row is found by two keys together, AcLalamoveGUID and
                                    ' DocumentNo, so one GUID can appear with several document
                                    ' numbers. GETDATE() stamps the database server's time here,
                                    ' unlike the Now value sent above.
                                    .CommandText = "UPDATE AcLalamoveDODocumentNo SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcLalamoveGUID = @AcLalamoveGUID AND DocumentNo = @DocumentNo"

                                    ' Both keys are sent as NVarChar text through ToString. A
                                    ' missing column throws here, and the Catch below records it.
                                    .Parameters.Add("@AcLalamoveGUID", SqlDbType.NVarChar).Value = dtbRow("AcLalamoveGUID").ToString
                                    .Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dtbRow("DocumentNo").ToString

                                    ' .Result blocks this thread until the update finishes. It
                                    ' also replaces serrormsg with the list the update returns, so
                                    ' the check below sees only the mark's messages.
                                    serrormsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcm).Result

                                    ' If the send succeeded but the mark fails, the row has
                                    ' already been written by the procedure call and keeps its old
                                    ' IsBackupSync value locally.
                                    If serrormsg.Count > 0 Then
                                        erscMaster.Add(serrormsg.Text)
                                    End If
                                End With
                            End Using
                        End If

                    Catch ex As Exception
                        ' Catches anything thrown by the send, the mark or the key lookups. The
                        ' exception text is added to serrormsg, and the list's whole Text,
                        ' including any messages already in it, goes to erscMaster.
                        serrormsg.Add(ex.ToString)
                        erscMaster.Add(serrormsg.Text)
                    End Try
                Next 'Master Data
            End If
        End If
    End Sub   'DoBackup_AcLalamoveDODocumentNo

    ''' <summary>
    ''' Backs up AcLalamoveDoQuotation rows with the same steps as the routine above. Only the
    ''' select procedure, the AddNewUpdateExists procedure and the key of the local mark differ.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDoQuotation(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                        ByRef erscMaster As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList)
        Dim strStatus As String
        Dim i As Integer
        Dim intcount As Integer
        Dim seterrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim dtbSelect As DataTable
        Dim dtbParams As DataTable
        Dim sbSQL As StringBuilder
        Dim sbExp As StringBuilder

        strStatus = String.Format("Backup AcLalamoveDoQuotation...")
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, strStatus)

        seterrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim oSelectData = New SmartSQLClientCommand("EXEC pfSyncBackupAcLalamoveDoQuotationSelect ")
        ' The select's messages are copied from seterrormsg into erscMaster, which decides below
        ' whether this table runs.
        dtbSelect = oSelectData.ExecuteDataTable(seterrormsg)
        If seterrormsg.Count > 0 Then erscMaster.Add(seterrormsg.Text)
        ' Runs nothing for this table if erscMaster already holds messages from this select or
        ' from any earlier routine that shared the list.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSelect.Rows.Count)
            i = 0
            intcount = dtbSelect.Rows.Count
            If intcount <> 0 Then
                ' The parameter lookup reports straight into erscMaster, so the check on the next
                ' line stops this table when the lookup fails.
                dtbParams = GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDoQuotationAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each dtbRow As DataRow In dtbSelect.Rows
                    i = i + 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDoQuotation [{0}/{1}]...", i.ToString, intcount.ToString))

                    Application.DoEvents()

                    'Create Statement 
                    sbExp = New StringBuilder
                    With sbExp
                        .AppendLine("Exec pfSyncPOS_AcLalamoveDoQuotationAddNewUpdateExists ")
                        Dim ii As Integer = 1
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            If ii = 1 Then
                                .Append(String.Format("{0}", dtb("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", dtb("SmartCommandParam").ToString))
                            End If
                            ii = ii + 1
                        Next
                    End With

                    'Generate SQL
                    sbSQL = New StringBuilder
                    Dim oSCmd As New SmartCommand(sbExp.ToString)
                    With oSCmd
                        ' Selected columns whose names match the procedure's parameters supply the
                        ' values. Parameters without a matching column are left to SmartCommand.
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String
                            strParamName = dtb("PARAMETER_NAME_ONLY").ToString
                            If dtbRow.Table.Columns.IndexOf(dtb("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                .SetParameter(strParamName, dtbRow.Item(strParamName))
                            End If
                        Next
                        ' Terminal identity and backup flags come from inherited members, not from
                        ' the row, so every row of this run carries the same location and terminal
                        ' values.
                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", Now)
                        sbSQL.AppendLine(oSCmd.GenerateScript(False))
                    End With

                    Dim serrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    serrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    Try
                        Dim oExecute = New SmartCommand(sbSQL.ToString)
                        ' Any error added here stops the local mark for this row.
                        oExecute.ExecuteNonQueryCommand(serrormsg)
                        If serrormsg.Count > 0 Then erscMaster.Add(serrormsg.Text)

                        If serrormsg.Count = 0 Then
                            Using sqlcm As New SqlClient.SqlCommand
                                With sqlcm
                                    .CommandType = CommandType.Text

                                    ' Unlike AcLalamoveDODocumentNo, this table is marked by
                                    ' AcLalamoveGUID alone. Every local row with that GUID is
                                    ' flagged in one update.
                                    .CommandText = "UPDATE AcLalamoveDoQuotation SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcLalamoveGUID = @AcLalamoveGUID"

                                    .Parameters.Add("@AcLalamoveGUID", SqlDbType.NVarChar).Value = dtbRow("AcLalamoveGUID").ToString

                                    ' Blocks on the task result, as in the other routines. The
                                    ' mark's own messages replace serrormsg before the test below.
                                    serrormsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcm).Result

                                    If serrormsg.Count > 0 Then
                                        erscMaster.Add(serrormsg.Text)
                                    End If
                                End With
                            End Using
                        End If

                    Catch ex As Exception
                        ' The exception is recorded and the loop moves on to the next quotation
                        ' row.
                        serrormsg.Add(ex.ToString)
                        erscMaster.Add(serrormsg.Text)
                    End Try
                Next 'Master Data
            End If
        End If
    End Sub   'DoBackup_AcLalamoveDoQuotation

    ''' <summary>
    ''' Backs up AcLalamoveDriver rows, each keyed by DriverID, with the same select, send and mark
    ''' steps as the two Lalamove routines above.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDriver(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                        ByRef erscMaster As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList)
        Dim strStatus As String
        Dim i As Integer
        Dim intcount As Integer
        Dim seterrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim dtbSelect As DataTable
        Dim dtbParams As DataTable
        Dim sbSQL As StringBuilder
        Dim sbExp As StringBuilder

        strStatus = String.Format("Backup AcLalamoveDriver...")
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, strStatus)

        seterrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim oSelectData = New SmartSQLClientCommand("EXEC pfSyncBackupAcLalamoveDriverSelect ")
        dtbSelect = oSelectData.ExecuteDataTable(seterrormsg)
        If seterrormsg.Count > 0 Then erscMaster.Add(seterrormsg.Text)
        ' A non-empty erscMaster skips the whole driver table, including the progress-bar reset.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSelect.Rows.Count)
            i = 0
            intcount = dtbSelect.Rows.Count
            If intcount <> 0 Then
                ' The parameter list is read once per table, not once per row, and reused for
                ' every driver row below.
                dtbParams = GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDriverAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each dtbRow As DataRow In dtbSelect.Rows
                    i = i + 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDriver [{0}/{1}]...", i.ToString, intcount.ToString))

                    Application.DoEvents()

                    'Create Statement 
                    sbExp = New StringBuilder
                    With sbExp
                        .AppendLine("Exec pfSyncPOS_AcLalamoveDriverAddNewUpdateExists ")
                        Dim ii As Integer = 1
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            If ii = 1 Then
                                .Append(String.Format("{0}", dtb("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", dtb("SmartCommandParam").ToString))
                            End If
                            ii = ii + 1
                        Next
                    End With

                    'Generate SQL
                    sbSQL = New StringBuilder
                    Dim oSCmd As New SmartCommand(sbExp.ToString)
                    With oSCmd
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String
                            strParamName = dtb("PARAMETER_NAME_ONLY").ToString
                            ' IndexOf returns -1 when the selected table has no column with the
                            ' parameter's name, so that parameter is skipped rather than causing
                            ' an error.
                            If dtbRow.Table.Columns.IndexOf(dtb("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                .SetParameter(strParamName, dtbRow.Item(strParamName))
                            End If
                        Next
                        ' Fixed values follow the row values. The backup flag is sent as the text
                        ' "Y", matching the 'Y' written by the local update.
                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", Now)
                        sbSQL.AppendLine(oSCmd.GenerateScript(False))
                    End With

                    Dim serrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    serrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    Try
                        Dim oExecute = New SmartCommand(sbSQL.ToString)
                        ' Errors from sending a driver row show up in serrormsg and block its
                        ' local mark.
                        oExecute.ExecuteNonQueryCommand(serrormsg)
                        If serrormsg.Count > 0 Then erscMaster.Add(serrormsg.Text)

                        If serrormsg.Count = 0 Then
                            Using sqlcm As New SqlClient.SqlCommand
                                With sqlcm
                                    .CommandType = CommandType.Text

                                    ' DriverID is the only key, so every local row with that
                                    ' driver ID is flagged.
                                    .CommandText = "UPDATE AcLalamoveDriver SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DriverID = @DriverID"

                                    .Parameters.Add("@DriverID", SqlDbType.NVarChar).Value = dtbRow("DriverID").ToString

                                    ' The update runs on the SmartSQLClient singleton, not on the
                                    ' SmartCommand used for the send.
                                    serrormsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcm).Result

                                    If serrormsg.Count > 0 Then
                                        erscMaster.Add(serrormsg.Text)
                                    End If
                                End With
                            End Using
                        End If

                    Catch ex As Exception
                        ' Exception text becomes part of the error list passed back through
                        ' erscMaster. The driver loop keeps going.
                        serrormsg.Add(ex.ToString)
                        erscMaster.Add(serrormsg.Text)
                    End Try
                Next 'Master Data
            End If
        End If
    End Sub   'DoBackup_AcLalamoveDriver

    ''' <summary>
    ''' Backs up AcMagentoOrderVoucher rows with the same per-row send and mark pattern, marking
    ''' each row by AcMagentoOrderVoucherID.
    ''' </summary>
    Private Sub DoBackup_AcMagentoOrderVoucher(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                        ByRef erscMaster As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList)
        Dim strStatus As String
        Dim i As Integer
        Dim intcount As Integer
        Dim seterrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim dtbSelect As DataTable
        Dim dtbParams As DataTable
        Dim sbSQL As StringBuilder
        Dim sbExp As StringBuilder

        strStatus = String.Format("Backup AcMagentoOrderVoucher...")
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, strStatus)

        seterrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim oSelectData = New SmartSQLClientCommand("EXEC pfSyncBackupAcMagentoOrderVoucherSelect ")
        dtbSelect = oSelectData.ExecuteDataTable(seterrormsg)
        If seterrormsg.Count > 0 Then erscMaster.Add(seterrormsg.Text)
        ' Shares the empty-list gate with the other routines, so this table runs only when no
        ' earlier step has reported an error.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSelect.Rows.Count)
            i = 0
            intcount = dtbSelect.Rows.Count
            If intcount <> 0 Then
                ' Failure here leaves the bar at position 0 with the maximum already set to the
                ' voucher count.
                dtbParams = GetServerStoredProcParameters("pfSyncPOS_AcMagentoOrderVoucherAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each dtbRow As DataRow In dtbSelect.Rows
                    i = i + 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderVoucher [{0}/{1}]...", i.ToString, intcount.ToString))

                    Application.DoEvents()

                    'Create Statement 
                    sbExp = New StringBuilder
                    With sbExp
                        .AppendLine("Exec pfSyncPOS_AcMagentoOrderVoucherAddNewUpdateExists ")
                        Dim ii As Integer = 1
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            If ii = 1 Then
                                .Append(String.Format("{0}", dtb("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", dtb("SmartCommandParam").ToString))
                            End If
                            ii = ii + 1
                        Next
                    End With

                    'Generate SQL
                    sbSQL = New StringBuilder
                    Dim oSCmd As New SmartCommand(sbExp.ToString)
                    With oSCmd
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String
                            strParamName = dtb("PARAMETER_NAME_ONLY").ToString
                            ' A row value is copied only when the select returned a column with
                            ' the parameter's exact name as held in PARAMETER_NAME_ONLY.
                            If dtbRow.Table.Columns.IndexOf(dtb("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                .SetParameter(strParamName, dtbRow.Item(strParamName))
                            End If
                        Next
                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        ' BackupSyncDate sent here is the client's Now. The local mark below uses
                        ' the server's GETDATE(), so the two timestamps can differ.
                        .SetParameter("BackupSyncDate", Now)
                        sbSQL.AppendLine(oSCmd.GenerateScript(False))
                    End With

                    Dim serrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    serrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    Try
                        Dim oExecute = New SmartCommand(sbSQL.ToString)
                        ' An error recorded here means this voucher is not marked locally.
                        oExecute.ExecuteNonQueryCommand(serrormsg)
                        If serrormsg.Count > 0 Then erscMaster.Add(serrormsg.Text)

                        If serrormsg.Count = 0 Then
                            Using sqlcm As New SqlClient.SqlCommand
                                With sqlcm
                                    .CommandType = CommandType.Text

                                    ' Marks a single voucher by its ID once its send reported no
                                    ' error.
                                    .CommandText = "UPDATE AcMagentoOrderVoucher SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcMagentoOrderVoucherID = @AcMagentoOrderVoucherID"

                                    .Parameters.Add("@AcMagentoOrderVoucherID", SqlDbType.NVarChar).Value = dtbRow("AcMagentoOrderVoucherID").ToString

                                    ' Waits for the update and takes its error list in place of
                                    ' the send's list.
                                    serrormsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcm).Result

                                    If serrormsg.Count > 0 Then
                                        erscMaster.Add(serrormsg.Text)
                                    End If
                                End With
                            End Using
                        End If

                    Catch ex As Exception
                        ' Any thrown error for this voucher is recorded, the voucher stays
                        ' unmarked, and the next voucher is tried.
                        serrormsg.Add(ex.ToString)
                        erscMaster.Add(serrormsg.Text)
                    End Try
                Next 'Master Data
            End If
        End If
    End Sub   'DoBackup_AcMagentoOrderVoucher

    ''' <summary>
    ''' Backs up AcMagentoOrderD rows by the same steps. The last routine in the file marks each row
    ''' by AcMagentoOrderDID.
    ''' </summary>
    Private Sub DoBackup_AcMagentoOrderD(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                                        ByRef erscMaster As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList)
        Dim strStatus As String
        Dim i As Integer
        Dim intcount As Integer
        Dim seterrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim dtbSelect As DataTable
        Dim dtbParams As DataTable
        Dim sbSQL As StringBuilder
        Dim sbExp As StringBuilder

        strStatus = String.Format("Backup AcMagentoOrderD...")
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, strStatus)

        seterrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
        Dim oSelectData = New SmartSQLClientCommand("EXEC pfSyncBackupAcMagentoOrderDSelect ")
        dtbSelect = oSelectData.ExecuteDataTable(seterrormsg)
        If seterrormsg.Count > 0 Then erscMaster.Add(seterrormsg.Text)
        ' Skips the table when erscMaster is not empty. No row is read or sent in that case.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbSelect.Rows.Count)
            i = 0
            intcount = dtbSelect.Rows.Count
            If intcount <> 0 Then
                ' Reads the procedure's parameter metadata once. Exit Sub follows when that lookup
                ' adds an error.
                dtbParams = GetServerStoredProcParameters("pfSyncPOS_AcMagentoOrderDAddNewUpdateExists", erscMaster)
                If erscMaster.Count > 0 Then Exit Sub
                For Each dtbRow As DataRow In dtbSelect.Rows
                    i = i + 1
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcMagentoOrderD [{0}/{1}]...", i.ToString, intcount.ToString))

                    Application.DoEvents()

                    'Create Statement 
                    sbExp = New StringBuilder
                    With sbExp
                        .AppendLine("Exec pfSyncPOS_AcMagentoOrderDAddNewUpdateExists ")
                        Dim ii As Integer = 1
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            If ii = 1 Then
                                .Append(String.Format("{0}", dtb("SmartCommandParam").ToString))
                            Else
                                .Append(String.Format(",{0}", dtb("SmartCommandParam").ToString))
                            End If
                            ii = ii + 1
                        Next
                    End With

                    'Generate SQL
                    sbSQL = New StringBuilder
                    Dim oSCmd As New SmartCommand(sbExp.ToString)
                    With oSCmd
                        For Each dtb As DataRow In dtbParams.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String
                            strParamName = dtb("PARAMETER_NAME_ONLY").ToString
                            ' Matching is by column name, so a selected column that is not a
                            ' procedure parameter is ignored, and a parameter without a column
                            ' gets no row value.
                            If dtbRow.Table.Columns.IndexOf(dtb("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                .SetParameter(strParamName, dtbRow.Item(strParamName))
                            End If
                        Next
                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", Now)
                        ' The generated script is the only text sent for this row. The Exec text
                        ' built earlier is just the SmartCommand's starting statement.
                        sbSQL.AppendLine(oSCmd.GenerateScript(False))
                    End With

                    Dim serrormsg As SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    serrormsg = New SmartClientSocket.SmartAccountingClientSocket.SmartAccErrMsgList
                    Try
                        Dim oExecute = New SmartCommand(sbSQL.ToString)
                        ' A row whose send added an error is left unmarked.
                        oExecute.ExecuteNonQueryCommand(serrormsg)
                        If serrormsg.Count > 0 Then erscMaster.Add(serrormsg.Text)

                        If serrormsg.Count = 0 Then
                            Using sqlcm As New SqlClient.SqlCommand
                                With sqlcm
                                    .CommandType = CommandType.Text

                                    ' The mark runs only after a send with no errors, so a row is
                                    ' flagged only once its data went through the procedure call.
                                    .CommandText = "UPDATE AcMagentoOrderD SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE AcMagentoOrderDID = @AcMagentoOrderDID"

                                    .Parameters.Add("@AcMagentoOrderDID", SqlDbType.NVarChar).Value = dtbRow("AcMagentoOrderDID").ToString

                                    ' .Result ties up the calling thread for the whole update. Its
                                    ' returned list decides whether a message is added below.
                                    serrormsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlcm).Result

                                    If serrormsg.Count > 0 Then
                                        erscMaster.Add(serrormsg.Text)
                                    End If
                                End With
                            End Using
                        End If

                    Catch ex As Exception
                        ' Exceptions from either database call end up in erscMaster, which the
                        ' caller receives through the ByRef parameter.
                        serrormsg.Add(ex.ToString)
                        erscMaster.Add(serrormsg.Text)
                    End Try
                Next 'Master Data
            End If
        End If
    End Sub   'DoBackup_AcMagentoOrderD

End Class
