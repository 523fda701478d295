' Copies rows from local tables to a server through stored procedures, and marks each row locally
' once its own send succeeds. The two backup steps of SyncPOSDataBackup, for SysSetting and
' SysLogUserActivity, follow the same path: select rows with a select procedure, look up the
' target procedure's parameters with GetServerStoredProcParameters, build one Exec script per row
' from that list, fill it from matching columns plus fixed sync values, run it, then set
' IsBackupSync on the local row. The error list passed ByRef is shared: errors already in it on
' entry stop a backup step, and each step adds its own errors to it for the caller.
' SyncPOSLogCreditCard does the same for credit card terminal logs with a fixed insert procedure,
' sets IsSync instead, and writes start and end entries to the file log.
Imports System.Data.SqlClient
Imports SmartAccLibrary
Partial Public Class SyncPOSDataBackup
    Inherits SmartSync
#Region "Syncronize Setup Data Masters"

    ''' <summary>
    ''' Sends each SysSetting row returned by pfSyncBackupSysSettingSelect to
    ''' pfSyncPOS_SysSettingAddNewUpdateExists, then marks it locally. Send and mark failures inside
    ''' the row loop are caught and collected in erscMaster, so the caller learns of them only by
    ''' checking its count afterwards.
    ''' </summary>
    Private Sub DoBackup_SysSetting(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccLibrary.SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysSetting...")

        ' A separate list holds the select's errors, so they can be copied into erscMaster as one
        ' text entry.
        Dim ersc As New SmartAccErrMsgList

        Dim soUpload As New SmartSQLClientCommand("EXEC pfSyncBackupSysSettingSelect ")
        Dim dt As DataTable = soUpload.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then erscMaster.Add(ersc.Text)

        ' Errors in erscMaster stop this step; if the select or any earlier step failed, nothing
        ' here is sent.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum equals the row count and each row advances the position by one, so the
            ' bar is full when the last row is processed.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

            Dim iCounterLoop As Integer = 0
            Dim iCounterLoopRows As Integer = dt.Rows.Count
            ' With no rows the step returns before the parameter lookup, so no server call is
            ' made.
            If iCounterLoopRows = 0 Then Exit Sub

            ' The parameter list is fetched once and reused for every row. A lookup error goes
            ' straight into erscMaster and ends the step.
            Dim dtSrv As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysSettingAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub

            For Each rowSrc As DataRow In dt.Rows
                iCounterLoop += 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysSetting [{iCounterLoop.ToString}/{iCounterLoopRows.ToString}]...")
                ' DoEvents lets the form repaint the bar and label between rows while this loop
                ' runs on the calling thread.
                Application.DoEvents()

                Dim sSQLInsert As New System.Text.StringBuilder

                With sSQLInsert
                    .AppendLine($"Exec pfSyncPOS_SysSettingAddNewUpdateExists ")

                    Dim iSQLParam As Integer = 1
                    ' Rows are taken in ORDINAL_POSITION order and their SmartCommandParam texts
                    ' are joined by commas. For three rows holding A, B and C, the script is the
                    ' Exec line, a line break, then A,B,C.
                    For Each rowDst As DataRow In dtSrv.Select("", "ORDINAL_POSITION")
                        If iSQLParam = 1 Then
                            .Append($"{rowDst("SmartCommandParam").ToString}")
                        Else
                            .Append($",{rowDst("SmartCommandParam").ToString}")
                        End If
                        iSQLParam += 1
                    Next
                End With


                Dim sSQLExec As New System.Text.StringBuilder
                Dim soTblUpd As New SmartCommand(sSQLInsert.ToString)

                ' A parameter gets a value from the row only when its PARAMETER_NAME_ONLY matches
                ' a column of the selected row. Names without a matching column get no value in
                ' this loop.
                For Each rowDst As DataRow In dtSrv.Select("", "ORDINAL_POSITION")
                    Dim sParamName As String = rowDst("PARAMETER_NAME_ONLY").ToString

                    If rowSrc.Table.Columns.IndexOf(rowDst("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        soTblUpd.SetParameter(sParamName, rowSrc(sParamName))
                    End If
                Next

                ' Today carries the date only, and Now carries the full timestamp. The location
                ' and terminal come from this object's FAcLocationID and FAcTerminalID members.
                soTblUpd.SetParameter("SyncPOSDate", Today)
                soTblUpd.SetParameter("SyncPOSDateTime", Now)
                soTblUpd.SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                soTblUpd.SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                soTblUpd.SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                soTblUpd.SetParameter("IsBackupSync", "Y")
                soTblUpd.SetParameter("BackupSyncDate", Now)

                ' sSQLExec holds only the script generated for this row, so each row is sent as
                ' its own batch.
                sSQLExec.AppendLine(soTblUpd.GenerateScript(False))


                Dim erscUpd As New SmartAccErrMsgList

                Try
                    Dim soTbl As SmartCommand = New SmartCommand(sSQLExec.ToString)
                    soTbl.ExecuteNonQueryCommand(erscUpd)
                    ' A failed row does not stop the loop, and later rows are still sent, because
                    ' erscMaster is checked only before the loop starts.
                    If erscUpd.Count > 0 Then erscMaster.Add(erscUpd.Text)

                    ' The local row is marked only if its own send added no error. A row whose
                    ' send failed stays unmarked, so it is selected and sent again on the next run.
                    If erscUpd.Count = 0 Then
                        Dim cmd As New SqlCommand
                        cmd.CommandType = CommandType.Text
                        ' Rows are matched on DownHost, so every local SysSetting row sharing this
                        ' row's DownHost value is marked.
                        cmd.CommandText = "UPDATE SysSetting SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE DownHost = @DownHost"
                        Using cmd

                            cmd.Parameters.Add("@DownHost", SqlDbType.NVarChar).Value = rowSrc("DownHost").ToString

                            ' Result blocks until the update finishes, and the list it returns
                            ' replaces erscUpd.
                            erscUpd = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                            If erscUpd.Count > 0 Then
                                erscMaster.Add(erscUpd.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' Exceptions from the send or the mark are turned into messages, so the loop
                    ' moves on to the next row.
                    erscUpd.Add(ex.ToString)
                    erscMaster.Add(erscUpd.Text)
                End Try

            Next
        End If
    End Sub
#End Region

#Region "Syncronize Data Backup System"
    ''' <summary>
    ''' Follows the same steps as DoBackup_SysSetting, but for SysLogUserActivity rows, and the
    ''' local row is keyed on RecordID.
    ''' </summary>
    Private Sub DoBackup_SysLogUserActivity(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccLibrary.SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysLogUserActivity...")

        Dim ersc As New SmartAccErrMsgList

        Dim soUpload As New SmartSQLClientCommand("EXEC pfSyncBackupSysLogUserActivitySelect ")
        Dim dt As DataTable = soUpload.ExecuteDataTable(ersc)
        If ersc.Count > 0 Then erscMaster.Add(ersc.Text)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

            Dim iCounterLoop As Integer = 0
            Dim iCounterLoopRows As Integer = dt.Rows.Count
            If iCounterLoopRows = 0 Then Exit Sub

            Dim dtSrv As DataTable = GetServerStoredProcParameters("pfSyncPOS_SysLogUserActivityAddNewUpdateExists", erscMaster)
            If erscMaster.Count > 0 Then Exit Sub

            For Each rowSrc As DataRow In dt.Rows
                iCounterLoop += 1
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup SysLogUserActivity [{iCounterLoop.ToString}/{iCounterLoopRows.ToString}]...")
                Application.DoEvents()

                Dim sSQLInsert As New System.Text.StringBuilder

                With sSQLInsert
                    .AppendLine($"Exec pfSyncPOS_SysLogUserActivityAddNewUpdateExists ")

                    Dim iSQLParam As Integer = 1
                    For Each rowDst As DataRow In dtSrv.Select("", "ORDINAL_POSITION")
                        If iSQLParam = 1 Then
                            .Append($"{rowDst("SmartCommandParam").ToString}")
                        Else
                            .Append($",{rowDst("SmartCommandParam").ToString}")
                        End If
                        iSQLParam += 1
                    Next
                End With


                Dim sSQLExec As New System.Text.StringBuilder
                Dim soTblUpd As New SmartCommand(sSQLInsert.ToString)

                For Each rowDst As DataRow In dtSrv.Select("", "ORDINAL_POSITION")
                    Dim sParamName As String = rowDst("PARAMETER_NAME_ONLY").ToString

                    If rowSrc.Table.Columns.IndexOf(rowDst("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                        soTblUpd.SetParameter(sParamName, rowSrc(sParamName))
                    End If
                Next

                soTblUpd.SetParameter("SyncPOSDate", Today)
                soTblUpd.SetParameter("SyncPOSDateTime", Now)
                soTblUpd.SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                soTblUpd.SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                soTblUpd.SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                soTblUpd.SetParameter("IsBackupSync", "Y")
                soTblUpd.SetParameter("BackupSyncDate", Now)

                sSQLExec.AppendLine(soTblUpd.GenerateScript(False))


                Dim erscUpd As New SmartAccErrMsgList

                Try
                    Dim soTbl As SmartCommand = New SmartCommand(sSQLExec.ToString)
                    soTbl.ExecuteNonQueryCommand(erscUpd)
                    If erscUpd.Count > 0 Then erscMaster.Add(erscUpd.Text)

                    ' The local row is marked only if its own send added no error. A row whose
                    ' send failed stays unmarked, so it is sent again on the next run.
                    If erscUpd.Count = 0 Then
                        Dim cmd As New SqlCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = "UPDATE SysLogUserActivity SET IsBackupSync = 'Y', BackupSyncDate = GETDATE() WHERE RecordID = @RecordID"
                        Using cmd
                            ' Convert.ToInt64 throws on a DBNull RecordID. The Catch below records
                            ' that, and the row stays unmarked.
                            cmd.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = Convert.ToInt64(rowSrc("RecordID"))

                            erscUpd = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                            If erscUpd.Count > 0 Then
                                erscMaster.Add(erscUpd.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    erscUpd.Add(ex.ToString)
                    erscMaster.Add(erscUpd.Text)
                End Try

            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns one row per parameter of the named procedure. Callers read ORDINAL_POSITION,
    ''' PARAMETER_NAME_ONLY and SmartCommandParam from it. Lookup errors are added to ers.
    ''' </summary>
    Private Function GetServerStoredProcParameters(paramStoredProcName As String, ByRef ers As SmartAccErrMsgList) As DataTable
        ' The procedure name is passed as a parameter value rather than joined into the command
        ' text.
        Dim soTbl As New SmartCommand("EXEC pfUtilGetStoredProcParameters @StoredProcName#s")
        soTbl.SetParameter("StoredProcName", paramStoredProcName)
        ' The table is returned whether or not errors were added, and callers check ers before
        ' using it.
        Dim dt As DataTable = soTbl.ExecuteDataTable(ers)

        Return dt
    End Function
End Class

''' <summary>
''' Uploads credit card terminal log rows not yet synced, with one insert call per row, and flags
''' each uploaded row IsSync = 'Y' locally.
''' </summary>
Public Class SyncPOSLogCreditCard
    Inherits SmartSync

    Public Sub New(DownloadAll As Boolean)
        MyBase.New
        ' SynchronizeData below selects rows by IsSync = 'N', whatever this flag holds.
        IsFreshDownloadAll = DownloadAll
    End Sub

#Region "Syncronize Log Credit Card"
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' SyncProcessBatchID appears in both the Start and End entries, which ties them to one
        ' run.
        SmartFileLogger.Instance().WriteToLog($"Start", $"{"POS Log Credit Card Upload"} ({SyncProcessBatchID})", "", "")
        ' --------------------------------- Process Begin -------------------------------------

        Dim AcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload

        Dim soUpload As New SmartSQLClientCommand("SELECT * FROM SysLogCreditCardTerminal WHERE IsSync = 'N' ORDER BY RecordID ")
        Dim dt As DataTable = soUpload.ExecuteDataTable(eRscMaster)

        ' If eRscMaster already holds errors from the caller or from the select, no row is sent,
        ' but the End entry is still written.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

            For Each rowSrc As DataRow In dt.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim sSQLInsert As New System.Text.StringBuilder

                ' The location comes from GetPOSCounterUpload, read once for all rows. TerminalID
                ' and UserCode are mapped onto AcTerminalID and AcPersonalID.
                Dim soTblIns As New SmartCommand("Exec pfSyncAcPOSSysLogCreditCardTerminalInsert @AcLocationID#s, @AcTerminalID#s, @RecordID#n, @IntegrationType#s, @DocumentNo#s, @MessageData#s, @MessageDataType#s, @AcPersonalID#s, @TrxDate#t ")
                With soTblIns

                    .SetParameter("AcLocationID", AcLocationID)
                    .SetParameter("AcTerminalID", rowSrc("TerminalID").ToString)
                    .SetParameter("RecordID", Convert.ToInt64(rowSrc("RecordID")))
                    .SetParameter("IntegrationType", rowSrc("IntegrationType").ToString)
                    .SetParameter("DocumentNo", rowSrc("DocumentNo").ToString)
                    .SetParameter("MessageData", rowSrc("MessageData").ToString)
                    .SetParameter("MessageDataType", rowSrc("MessageDataType").ToString)
                    .SetParameter("AcPersonalID", rowSrc("UserCode").ToString)
                    .SetParameter("TrxDate", Convert.ToDateTime(rowSrc("TrxDate")))

                    sSQLInsert.AppendLine(.GenerateScript(False))
                End With


                Dim ersc As New SmartAccErrMsgList

                Try
                    Dim soTbl As SmartCommand = New SmartCommand(sSQLInsert.ToString)
                    ' The send writes straight into eRscMaster, which may already hold errors from
                    ' earlier rows, so success is judged by the count not growing. For example,
                    ' with one earlier error, a clean send leaves the count at 1 and the row is
                    ' marked.
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    soTbl.ExecuteNonQueryCommand(eRscMaster)

                    If eRscMaster.Count = vErrCountBefore Then
                        Dim cmd As New SqlCommand
                        cmd.CommandType = CommandType.Text
                        ' Once marked, the row no longer matches the IsSync = 'N' select and is
                        ' not sent again.
                        cmd.CommandText = "UPDATE SysLogCreditCardTerminal SET IsSync = 'Y' WHERE RecordID = @RecordID"
                        Using cmd
                            cmd.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = rowSrc("RecordID")

                            ersc = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                            If ersc.Count > 0 Then
                                eRscMaster.Add(ersc.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' Exceptions from the send or the mark are recorded, and the loop continues
                    ' with the next row.
                    ersc.Add(ex.ToString)
                    eRscMaster.Add(ersc.Text)
                End Try

            Next

        End If
        ' --------------------------------- Process End -------------------------------------
        If eRscMaster.Count > 0 Then
            ' The End entry carries every message in eRscMaster, including any that were present
            ' when the method was called.
            SmartFileLogger.Instance().WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"POS Log Credit Card Upload"} ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance().WriteToLog($"End", $"{"POS Log Credit Card Upload"} ({SyncProcessBatchID})", "", "")
        End If

    End Sub
#End Region
End Class
