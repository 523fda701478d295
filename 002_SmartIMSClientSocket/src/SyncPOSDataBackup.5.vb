' Copies pending rows of five tables to a sync target, one row at a time, and marks each copied
' row as backed up. Each DoBackup_ method follows the same path. A pfSyncBackup...Select procedure
' returns the rows to send, and GetServerStoredProcParameters returns the parameter list of the
' matching pfSyncPOS_...AddNewUpdateExists procedure. Each row then becomes a generated call of
' that procedure, built from the row's columns plus fixed sync values. The source row is flagged
' with IsBackupSync = 'Y' only when that call reports no error. All methods write to the caller's
' erscMaster list and process no rows when it already holds messages on entry, so a caller that
' runs them in turn with one list sends nothing after the first recorded error.
Imports System.Data.SqlClient
Imports SmartAccLibrary.CommonLib
Imports SmartAccLibrary.FileLib.ImageFileLib
Imports SmartAccLibrary.FolderLib
Imports ProductsWareHouseLib
Imports EncryptionLib.ED
Imports EpPlusLib
Imports N.Gaojian.Component.Win
Imports SmartAccLibrary.SocketCommandLib
Imports SmartIMSClientSocket.SmartSnSDB.POSEnt
Imports SmartIMSClientSocket.SmartSnSDB.ERPEnt
Imports FunctionClass
Imports SmartIMSClientSocket.DataAccess.Utils
Imports System.Text
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports ProgressBarLib
Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

#Region "Backup"
    ''' <summary>
    ''' Backs up AcHomeDeliveryServiceOrderM rows. Errors from the fetch, the parameter lookup and
    ''' each row are appended to erscMaster as text rather than returned. A failing row does not end
    ''' the loop, so erscMaster can end with one message per failed row.
    ''' </summary>
    Private Sub DoBackup_AcHomeDeliveryServiceOrderM(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim sSQL As String
        Dim dt As System.Data.DataTable
        Dim I As Integer
        Dim Cnt As Integer

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcHomeDeliveryServiceOrderM..."))
        Dim slst As SmartAccErrMsgList = New SmartAccErrMsgList()
        sSQL = "EXEC pfSyncBackupAcHomeDeliveryServiceOrderMSelect "
        Dim cmdAcHomeDeliveryServiceOrderM As SmartSQLClientCommand = New SmartSQLClientCommand(sSQL)
        ' The fetch reports into its own list, slst, and its text is copied to erscMaster. That
        ' lets the check below keep the method away from a table that may not have loaded.
        Dim AcHomeDeliveryServiceOrderM As System.Data.DataTable = cmdAcHomeDeliveryServiceOrderM.ExecuteDataTable(slst)
        If slst.Count > 0 Then
            erscMaster.Add(slst.Text)
        End If

        ' This test also counts messages that were in erscMaster before the call. The fetch above
        ' still runs in that case, but its rows are ignored.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar is reset and sized before the empty check. With zero rows it therefore shows
            ' position 0 of maximum 0, and the method returns without looking up any parameters.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, AcHomeDeliveryServiceOrderM.Rows.Count)

            I = 0
            Cnt = AcHomeDeliveryServiceOrderM.Rows.Count
            If Cnt = 0 Then
                Exit Sub
            End If
            ' The parameter list is read once per table and reused for every row. A lookup failure
            ' lands in erscMaster and ends the method before any row is sent.
            dt = GetServerStoredProcParameters("pfSyncPOS_AcHomeDeliveryServiceOrderMAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each r As System.Data.DataRow In AcHomeDeliveryServiceOrderM.Rows
                I += 1
                ' Position advances once per row, so after the last row it equals the maximum set
                ' above. The label counts the same way: the third of ten rows reads "[3/10]".
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcHomeDeliveryServiceOrderM [{0}/{1}]...", I.ToString(), Cnt.ToString()))
                ' DoEvents pumps pending window messages so the bar and label repaint while this
                ' loop is still running.
                Application.DoEvents()

                ' The command text is "Exec <procedure>" plus a line break, followed by each
                ' parameter's SmartCommandParam value in ORDINAL_POSITION order, joined by commas.
                ' With values A, B and C it ends in "A,B,C". cnt2 only decides whether a leading
                ' comma is needed.
                Dim sbCommand As StringBuilder = New StringBuilder
                sbCommand.AppendLine(String.Format("Exec pfSyncPOS_AcHomeDeliveryServiceOrderMAddNewUpdateExists "))
                Dim cnt2 As Integer = 1
                For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                    If cnt2 = 1 Then
                        sbCommand.Append(String.Format("{0}", dr("SmartCommandParam").ToString()))
                    Else
                        sbCommand.Append(String.Format(",{0}", dr("SmartCommandParam").ToString()))
                    End If

                    cnt2 += 1
                Next

                Dim sbSQL As StringBuilder = New StringBuilder
                Dim SmartCommand As New SmartCommand(sbCommand.ToString())
                With SmartCommand
                    ' This loop uses the same ORDINAL_POSITION order as the text above. A
                    ' parameter is filled from the row only when its PARAMETER_NAME_ONLY names a
                    ' column of the fetched table. IndexOf returns -1 for a missing column, and
                    ' that parameter gets no value here.
                    For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim sParam As String = dr("PARAMETER_NAME_ONLY").ToString()
                        If r.Table.Columns.IndexOf(dr("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sParam, r(sParam))
                        End If
                    Next
                    ' These seven values are set for every row, whether or not the row has such
                    ' columns. SyncPOSDate carries only today's date, while SyncPOSDateTime and
                    ' BackupSyncDate carry the current date and time. The socket, location and
                    ' terminal identifiers come from the class's own state.
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now())
                    ' GenerateScript(False) turns the command and its values into command text for
                    ' the call below. sbSQL is created anew for each row, so each row is executed
                    ' as its own batch.
                    sbSQL.AppendLine(.GenerateScript(False))

                    Dim erscAcHomeDeliveryServiceOrderM As SmartAccErrMsgList = New SmartAccErrMsgList()
                    Try
                        'execute adding new record
                        Dim cmd2 As SmartCommand = New SmartCommand(sbSQL.ToString())
                        ' Server errors go into this row's list first and are then copied into the
                        ' shared list, so a failure does not stop the marking of later rows.
                        cmd2.ExecuteNonQueryCommand(erscAcHomeDeliveryServiceOrderM)
                        If erscAcHomeDeliveryServiceOrderM.Count > 0 Then erscMaster.Add(erscAcHomeDeliveryServiceOrderM.Text)

                        ' The source row is flagged only after its insert call reported nothing,
                        ' so a failed row keeps its old IsBackupSync value.
                        If erscAcHomeDeliveryServiceOrderM.Count = 0 Then
                            'Update IsBackupSync = 'Y', BackupSyncDate = GETDATE()
                            Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "UPDATE AcHomeDeliveryServiceOrderM " &
                                              "SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() " &
                                              "WHERE AcHomeDeliveryServiceOrderMGUID = @AcHomeDeliveryServiceOrderMGUID "
                            Using cmd
                                ' The key is passed as NVarChar text taken from ToString(). A
                                ' DBNull key becomes an empty string.
                                cmd.Parameters.Add("@AcHomeDeliveryServiceOrderMGUID", SqlDbType.NVarChar).Value = r("AcHomeDeliveryServiceOrderMGUID").ToString()
                                ' Result blocks this loop until the asynchronous update finishes.
                                ' Its returned list replaces the per-row list, and a faulted task
                                ' surfaces here as an AggregateException that the Catch below
                                ' records.
                                erscAcHomeDeliveryServiceOrderM = (SmartSQLClient.Instance()).ExecuteNonQueryAsync(cmd).Result
                                If erscAcHomeDeliveryServiceOrderM.Count > 0 Then
                                    erscMaster.Add(erscAcHomeDeliveryServiceOrderM.Text)
                                End If
                            End Using
                        End If
                    Catch ex As Exception
                        ' ex.ToString() keeps the exception type and stack trace. The per-row list
                        ' text is copied to erscMaster, and the loop moves on to the next row.
                        erscAcHomeDeliveryServiceOrderM.Add(ex.ToString())
                        erscMaster.Add(erscAcHomeDeliveryServiceOrderM.Text)
                    End Try
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Backs up AcInCardRenew rows with the same steps as DoBackup_AcHomeDeliveryServiceOrderM.
    ''' Each row here is identified by the pair CardNo and InvoiceNo, not by a single GUID.
    ''' </summary>
    Private Sub DoBackup_AcInCardRenew(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim sSQL As String
        Dim dt As System.Data.DataTable
        Dim I As Integer
        Dim Cnt As Integer
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcInCardRenew..."))
        Dim slst As SmartAccErrMsgList = New SmartAccErrMsgList()

        sSQL = "EXEC pfSyncBackupAcInCardRenewSelect "
        Dim cmdAcInCardRenew As SmartSQLClientCommand = New SmartSQLClientCommand(sSQL)
        Dim AcInCardRenew As System.Data.DataTable = cmdAcInCardRenew.ExecuteDataTable(slst)
        If slst.Count > 0 Then
            erscMaster.Add(slst.Text)
        End If

        ' Messages already in erscMaster on entry make this method skip every fetched row, as do
        ' errors from the fetch just above.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, AcInCardRenew.Rows.Count)

            I = 0
            Cnt = AcInCardRenew.Rows.Count
            ' With no rows the method returns before the parameter lookup, leaving the bar at 0 of
            ' 0.
            If Cnt = 0 Then
                Exit Sub
            End If
            ' One parameter lookup serves every row of this table. Any failure ends the method
            ' here.
            dt = GetServerStoredProcParameters("pfSyncPOS_AcInCardRenewAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each r As System.Data.DataRow In AcInCardRenew.Rows
                I += 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcInCardRenew [{0}/{1}]...", I.ToString(), Cnt.ToString()))
                ' DoEvents lets the label text such as "[2/5]" repaint between rows.
                Application.DoEvents()

                Dim sbCommand As StringBuilder = New StringBuilder
                sbCommand.AppendLine(String.Format("Exec pfSyncPOS_AcInCardRenewAddNewUpdateExists "))
                Dim cnt2 As Integer = 1
                ' The comma-joined SmartCommandParam values follow ORDINAL_POSITION. The value
                ' loop below uses the same order, so text and values line up position by position.
                For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                    If cnt2 = 1 Then
                        sbCommand.Append(String.Format("{0}", dr("SmartCommandParam").ToString()))
                    Else
                        sbCommand.Append(String.Format(",{0}", dr("SmartCommandParam").ToString()))
                    End If

                    cnt2 += 1
                Next

                Dim sbSQL As StringBuilder = New StringBuilder
                Dim SmartCommand As New SmartCommand(sbCommand.ToString())
                With SmartCommand
                    For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim sParam As String = dr("PARAMETER_NAME_ONLY").ToString()
                        ' Columns the fetched row lacks are skipped, since IndexOf gives -1 for
                        ' them.
                        If r.Table.Columns.IndexOf(dr("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sParam, r(sParam))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now())
                    ' Each row gets its own generated script, so one row's failure cannot roll
                    ' back another row's insert within this loop.
                    sbSQL.AppendLine(.GenerateScript(False))

                    Dim erscAcInCardRenew As SmartAccErrMsgList = New SmartAccErrMsgList()
                    Try
                        'execute adding new record
                        Dim cmd2 As SmartCommand = New SmartCommand(sbSQL.ToString())
                        cmd2.ExecuteNonQueryCommand(erscAcInCardRenew)
                        If erscAcInCardRenew.Count > 0 Then erscMaster.Add(erscAcInCardRenew.Text)

                        ' The flag is set only when the insert left the per-row list empty, so
                        ' rejected rows stay unflagged.
                        If erscAcInCardRenew.Count = 0 Then
                            'Update IsBackupSync = 'Y', BackupSyncDate = GETDATE()
                            Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "UPDATE AcInCardRenew " &
                                              "SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() " &
                                              "WHERE CardNo = @CardNo AND InvoiceNo = @InvoiceNo "
                            Using cmd
                                ' Both values go in as NVarChar text. A DBNull column becomes an
                                ' empty string and matches only rows holding an empty string.
                                cmd.Parameters.Add("@CardNo", SqlDbType.NVarChar).Value = r("CardNo").ToString()
                                cmd.Parameters.Add("@InvoiceNo", SqlDbType.NVarChar).Value = r("InvoiceNo").ToString()
                                ' Waiting on Result makes each update finish before the next row
                                ' starts. The returned list replaces the per-row list, so only the
                                ' update's own messages are copied below.
                                erscAcInCardRenew = (SmartSQLClient.Instance()).ExecuteNonQueryAsync(cmd).Result
                                If erscAcInCardRenew.Count > 0 Then
                                    erscMaster.Add(erscAcInCardRenew.Text)
                                End If
                            End Using
                        End If
                    Catch ex As Exception
                        ' The exception text joins erscMaster and the loop continues, so later
                        ' rows are still sent.
                        erscAcInCardRenew.Add(ex.ToString())
                        erscMaster.Add(erscAcInCardRenew.Text)
                    End Try
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Backs up AcLalamoveDeliveryOrderD rows with the same steps as the other methods. A row is
    ''' keyed by AcLalamoveGUID together with its integer DeliveryInfoToStopIndex.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDeliveryOrderD(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim sSQL As String
        Dim dt As System.Data.DataTable
        Dim I As Integer
        Dim Cnt As Integer
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDeliveryOrderD..."))
        Dim slst As SmartAccErrMsgList = New SmartAccErrMsgList()

        sSQL = "EXEC pfSyncBackupAcLalamoveDeliveryOrderDSelect "
        Dim cmdAcLalamoveDeliveryOrderD As SmartSQLClientCommand = New SmartSQLClientCommand(sSQL)
        Dim AcLalamoveDeliveryOrderD As System.Data.DataTable = cmdAcLalamoveDeliveryOrderD.ExecuteDataTable(slst)
        If slst.Count > 0 Then
            erscMaster.Add(slst.Text)
        End If

        ' As elsewhere, any message in erscMaster before or after the fetch stops all row
        ' processing for this table.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, AcLalamoveDeliveryOrderD.Rows.Count)

            I = 0
            Cnt = AcLalamoveDeliveryOrderD.Rows.Count
            If Cnt = 0 Then
                Exit Sub
            End If

            ' The lookup runs only when rows exist, and its errors end the method before the first
            ' row.
            dt = GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDeliveryOrderDAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each r As System.Data.DataRow In AcLalamoveDeliveryOrderD.Rows
                I += 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDeliveryOrderD [{0}/{1}]...", I.ToString(), Cnt.ToString()))
                ' The bar and label are refreshed before the row is sent, so the count shows the
                ' row in progress.
                Application.DoEvents()

                Dim sbCommand As StringBuilder = New StringBuilder
                sbCommand.AppendLine(String.Format("Exec pfSyncPOS_AcLalamoveDeliveryOrderDAddNewUpdateExists "))
                Dim cnt2 As Integer = 1
                For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                    If cnt2 = 1 Then
                        sbCommand.Append(String.Format("{0}", dr("SmartCommandParam").ToString()))
                    Else
                        sbCommand.Append(String.Format(",{0}", dr("SmartCommandParam").ToString()))
                    End If

                    cnt2 += 1
                Next

                Dim sbSQL As StringBuilder = New StringBuilder
                Dim SmartCommand As New SmartCommand(sbCommand.ToString())
                With SmartCommand
                    ' Parameters named after a column of the fetched row take that row's value.
                    ' The rest wait for the fixed values below or stay unset.
                    For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim sParam As String = dr("PARAMETER_NAME_ONLY").ToString()
                        If r.Table.Columns.IndexOf(dr("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sParam, r(sParam))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now())
                    ' The script holds this row's call only, because sbSQL is created anew on each
                    ' pass.
                    sbSQL.AppendLine(.GenerateScript(False))

                    Dim erscAcLalamoveDeliveryOrderD As SmartAccErrMsgList = New SmartAccErrMsgList()
                    Try
                        'execute adding new record
                        Dim cmd2 As SmartCommand = New SmartCommand(sbSQL.ToString())
                        cmd2.ExecuteNonQueryCommand(erscAcLalamoveDeliveryOrderD)
                        If erscAcLalamoveDeliveryOrderD.Count > 0 Then erscMaster.Add(erscAcLalamoveDeliveryOrderD.Text)

                        If erscAcLalamoveDeliveryOrderD.Count = 0 Then
                            'Update IsBackupSync = 'Y', BackupSyncDate = GETDATE()
                            Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "UPDATE AcLalamoveDeliveryOrderD " &
                                              "SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() " &
                                              "WHERE AcLalamoveGUID = @AcLalamoveGUID " &
                                              "AND DeliveryInfoToStopIndex = @DeliveryInfoToStopIndex "
                            Using cmd
                                cmd.Parameters.Add("@AcLalamoveGUID", SqlDbType.NVarChar).Value = r("AcLalamoveGUID").ToString()
                                ' Convert.ToInt32 accepts an integer or numeric text such as "2".
                                ' A DBNull index throws InvalidCastException, which the Catch
                                ' records, and that row stays unflagged.
                                cmd.Parameters.Add("@DeliveryInfoToStopIndex", SqlDbType.Int).Value = Convert.ToInt32(r("DeliveryInfoToStopIndex"))
                                ' Blocking on Result keeps updates in row order. A faulted task
                                ' reaches the Catch below as an AggregateException.
                                erscAcLalamoveDeliveryOrderD = (SmartSQLClient.Instance()).ExecuteNonQueryAsync(cmd).Result
                                If erscAcLalamoveDeliveryOrderD.Count > 0 Then
                                    erscMaster.Add(erscAcLalamoveDeliveryOrderD.Text)
                                End If
                            End Using
                        End If
                    Catch ex As Exception
                        ' The exception is recorded and the loop continues with the next detail
                        ' row.
                        erscAcLalamoveDeliveryOrderD.Add(ex.ToString())
                        erscMaster.Add(erscAcLalamoveDeliveryOrderD.Text)
                    End Try
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Backs up AcLalamoveDeliveryOrderM rows with the same steps as the other methods. Each row is
    ''' keyed by AcLalamoveGUID alone.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDeliveryOrderM(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim sSQL As String
        Dim dt As System.Data.DataTable
        Dim I As Integer
        Dim Cnt As Integer
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDeliveryOrderM..."))
        Dim slst As SmartAccErrMsgList = New SmartAccErrMsgList()

        sSQL = "EXEC pfSyncBackupAcLalamoveDeliveryOrderMSelect "
        Dim cmdAcLalamoveDeliveryOrderM As SmartSQLClientCommand = New SmartSQLClientCommand(sSQL)
        Dim AcLalamoveDeliveryOrderM As System.Data.DataTable = cmdAcLalamoveDeliveryOrderM.ExecuteDataTable(slst)
        If slst.Count > 0 Then
            erscMaster.Add(slst.Text)
        End If

        ' Any earlier or fetch-time message in erscMaster makes the method skip all rows.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, AcLalamoveDeliveryOrderM.Rows.Count)

            I = 0
            Cnt = AcLalamoveDeliveryOrderM.Rows.Count
            If Cnt = 0 Then
                Exit Sub
            End If
            ' A single parameter lookup is shared by all rows. A lookup failure returns before the
            ' first row is sent.
            dt = GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDeliveryOrderMAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each r As System.Data.DataRow In AcLalamoveDeliveryOrderM.Rows
                I += 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDeliveryOrderM [{0}/{1}]...", I.ToString(), Cnt.ToString()))
                ' DoEvents keeps the form responsive between row sends.
                Application.DoEvents()

                Dim sbCommand As StringBuilder = New StringBuilder
                sbCommand.AppendLine(String.Format("Exec pfSyncPOS_AcLalamoveDeliveryOrderMAddNewUpdateExists "))
                Dim cnt2 As Integer = 1
                For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                    If cnt2 = 1 Then
                        sbCommand.Append(String.Format("{0}", dr("SmartCommandParam").ToString()))
                    Else
                        sbCommand.Append(String.Format(",{0}", dr("SmartCommandParam").ToString()))
                    End If

                    cnt2 += 1
                Next

                Dim sbSQL As StringBuilder = New StringBuilder
                Dim SmartCommand As New SmartCommand(sbCommand.ToString())
                With SmartCommand
                    ' Only parameters with a same-named column in the fetched row are filled from
                    ' that row.
                    For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim sParam As String = dr("PARAMETER_NAME_ONLY").ToString()
                        If r.Table.Columns.IndexOf(dr("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sParam, r(sParam))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now())
                    ' The fixed values above are part of every generated call, together with the
                    ' row's own column values.
                    sbSQL.AppendLine(.GenerateScript(False))

                    Dim erscAcLalamoveDeliveryOrderM As SmartAccErrMsgList = New SmartAccErrMsgList()
                    Try
                        'execute adding new record
                        Dim cmd2 As SmartCommand = New SmartCommand(sbSQL.ToString())
                        cmd2.ExecuteNonQueryCommand(erscAcLalamoveDeliveryOrderM)
                        If erscAcLalamoveDeliveryOrderM.Count > 0 Then erscMaster.Add(erscAcLalamoveDeliveryOrderM.Text)

                        ' Flagging waits on an error-free insert, so a failed order keeps its
                        ' previous IsBackupSync value.
                        If erscAcLalamoveDeliveryOrderM.Count = 0 Then
                            'Update IsBackupSync = 'Y', BackupSyncDate = GETDATE()
                            Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "UPDATE AcLalamoveDeliveryOrderM " &
                                              "SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() " &
                                              "WHERE AcLalamoveGUID = @AcLalamoveGUID "
                            Using cmd
                                ' The GUID is sent as NVarChar text from ToString(), and DBNull
                                ' becomes an empty string.
                                cmd.Parameters.Add("@AcLalamoveGUID", SqlDbType.NVarChar).Value = r("AcLalamoveGUID").ToString()
                                ' The returned list replaces the per-row list, and any messages in
                                ' it are copied to erscMaster below.
                                erscAcLalamoveDeliveryOrderM = (SmartSQLClient.Instance()).ExecuteNonQueryAsync(cmd).Result
                                If erscAcLalamoveDeliveryOrderM.Count > 0 Then
                                    erscMaster.Add(erscAcLalamoveDeliveryOrderM.Text)
                                End If
                            End Using
                        End If
                    Catch ex As Exception
                        ' The exception text is copied to erscMaster and the next order is tried.
                        erscAcLalamoveDeliveryOrderM.Add(ex.ToString())
                        erscMaster.Add(erscAcLalamoveDeliveryOrderM.Text)
                    End Try
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Backs up AcLalamoveDODocumentNo rows with the same steps as the other methods. A row is
    ''' keyed by AcLalamoveGUID together with DocumentNo.
    ''' </summary>
    Private Sub DoBackup_AcLalamoveDODocumentNo(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim sSQL As String
        Dim dt As System.Data.DataTable
        Dim I As Integer
        Dim Cnt As Integer
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDODocumentNo..."))
        Dim slst As SmartAccErrMsgList = New SmartAccErrMsgList()

        sSQL = "EXEC pfSyncBackupAcLalamoveDODocumentNoSelect "
        Dim cmdAcLalamoveDODocumentNo As SmartSQLClientCommand = New SmartSQLClientCommand(sSQL)
        Dim AcLalamoveDODocumentNo As System.Data.DataTable = cmdAcLalamoveDODocumentNo.ExecuteDataTable(slst)
        If slst.Count > 0 Then
            erscMaster.Add(slst.Text)
        End If

        ' Messages in erscMaster on entry or from the fetch stop all row processing here.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, AcLalamoveDODocumentNo.Rows.Count)

            I = 0
            Cnt = AcLalamoveDODocumentNo.Rows.Count
            If Cnt = 0 Then
                Exit Sub
            End If

            ' If the lookup fails, no row of this table is sent and none is flagged.
            dt = GetServerStoredProcParameters("pfSyncPOS_AcLalamoveDODocumentNoAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub
            For Each r As System.Data.DataRow In AcLalamoveDODocumentNo.Rows
                I += 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Backup AcLalamoveDODocumentNo [{0}/{1}]...", I.ToString(), Cnt.ToString()))
                ' DoEvents lets the progress bar and the "[n/total]" label repaint between rows.
                Application.DoEvents()

                Dim sbCommand As StringBuilder = New StringBuilder
                sbCommand.AppendLine(String.Format("Exec pfSyncPOS_AcLalamoveDODocumentNoAddNewUpdateExists "))
                Dim cnt2 As Integer = 1
                For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                    If cnt2 = 1 Then
                        sbCommand.Append(String.Format("{0}", dr("SmartCommandParam").ToString()))
                    Else
                        sbCommand.Append(String.Format(",{0}", dr("SmartCommandParam").ToString()))
                    End If

                    cnt2 += 1
                Next

                Dim sbSQL As StringBuilder = New StringBuilder
                Dim SmartCommand As New SmartCommand(sbCommand.ToString())
                With SmartCommand
                    ' Values are bound in ORDINAL_POSITION order, matching the comma list built
                    ' above, and only for columns the fetched row has.
                    For Each dr As DataRow In dt.Select("", "ORDINAL_POSITION")
                        Dim sParam As String = dr("PARAMETER_NAME_ONLY").ToString()
                        If r.Table.Columns.IndexOf(dr("PARAMETER_NAME_ONLY").ToString()) >= 0 Then
                            .SetParameter(sParam, r(sParam))
                        End If
                    Next
                    .SetParameter("SyncPOSDate", Today)
                    .SetParameter("SyncPOSDateTime", Now)
                    .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                    .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                    .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                    .SetParameter("IsBackupSync", "Y")
                    .SetParameter("BackupSyncDate", Now())
                    ' The generated text holds this row's call alone, since sbSQL is new on each
                    ' pass.
                    sbSQL.AppendLine(.GenerateScript(False))

                    Dim erscAcLalamoveDODocumentNo As SmartAccErrMsgList = New SmartAccErrMsgList()
                    Try
                        'execute adding new record
                        Dim cmd2 As SmartCommand = New SmartCommand(sbSQL.ToString())
                        cmd2.ExecuteNonQueryCommand(erscAcLalamoveDODocumentNo)
                        If erscAcLalamoveDODocumentNo.Count > 0 Then erscMaster.Add(erscAcLalamoveDODocumentNo.Text)

                        ' The document row is flagged only when its insert reported no error.
                        If erscAcLalamoveDODocumentNo.Count = 0 Then
                            'Update IsBackupSync = 'Y', BackupSyncDate = GETDATE()
                            Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "UPDATE AcLalamoveDODocumentNo " &
                                              "SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() " &
                                              "WHERE AcLalamoveGUID = @AcLalamoveGUID AND DocumentNo = @DocumentNo"
                            Using cmd
                                ' Both keys are sent as NVarChar text. A DBNull value becomes an
                                ' empty string and matches only rows holding an empty string.
                                cmd.Parameters.Add("@AcLalamoveGUID", SqlDbType.NVarChar).Value = r("AcLalamoveGUID").ToString()
                                cmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = r("DocumentNo").ToString()
                                ' Waiting on Result finishes the update before the next row. A
                                ' faulted task reaches the Catch as an AggregateException.
                                erscAcLalamoveDODocumentNo = (SmartSQLClient.Instance()).ExecuteNonQueryAsync(cmd).Result
                                If erscAcLalamoveDODocumentNo.Count > 0 Then
                                    erscMaster.Add(erscAcLalamoveDODocumentNo.Text)
                                End If
                            End Using
                        End If
                    Catch ex As Exception
                        ' The exception text is added to erscMaster, and the remaining document
                        ' rows are still processed.
                        erscAcLalamoveDODocumentNo.Add(ex.ToString())
                        erscMaster.Add(erscAcLalamoveDODocumentNo.Text)
                    End Try
                End With
            Next
        End If
    End Sub
#End Region

End Class
