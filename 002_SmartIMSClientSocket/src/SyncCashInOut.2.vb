' Uploads cash in/out records read by pfSyncAcCashInOutSelect through SmartSQLClientCommand. Each
' record is inserted through SmartCommand under the upload location ID. After a successful insert,
' pfSyncAcCashInOutUpdateSync marks the record on the SmartSQLClient side. A primary-key violation
' counts as an earlier upload when the stored DocumentTime matches, and the record is then marked
' too. Any other failure is appended to eRscMaster, and the loop goes on to the next row.
Imports System.Text
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

Public Class SyncCashInOut
    Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Cash In/Out Upload", SyncProcessBatchID))
        ' The location is read once per run, and every uploaded row is tagged with it instead of
        ' with a value from the row.
        Dim vAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload
        SmartSQLClient.Instance.GetPOSCounterCompanyUpload()

        Dim vCmd As SmartSQLClientCommand = New SmartSQLClientCommand("Exec pfSyncAcCashInOutSelect")
        dtServerData = vCmd.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each row As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' A fresh builder per row means each execution carries only that row's insert
            ' statement.
            Dim vScript As StringBuilder = New StringBuilder

            Dim vInsertCmd As SmartCommand
            ' This is a string comparison, and both version strings must pass. When they do, the
            ' longer call adds OriginalAmount and Remark. The same condition is repeated when
            ' parameters are set, so the placeholders and parameters stay in step. Changing one
            ' condition without the other would leave them mismatched.
            If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0006" AndAlso SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                vInsertCmd = New SmartCommand("Exec pfSyncAcCashInOutInsert @AcLocationID#s, @DocumentNo#s, @DocumentDate#d, @DocumentTime#t, @CashierId#s, @SupervisorId#s, @Amount#n, @CshInOut#s, @AcTerminalID#s, @Notes#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @OriginalAmount#n, @Remark#s ")
            Else
                vInsertCmd = New SmartCommand("Exec pfSyncAcCashInOutInsert @AcLocationID#s, @DocumentNo#s, @DocumentDate#d, @DocumentTime#t, @CashierId#s, @SupervisorId#s, @Amount#n, @CshInOut#s, @AcTerminalID#s, @Notes#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t ")
            End If

            With vInsertCmd
                .SetParameter("AcLocationID", vAcLocationID)
                .SetParameter("DocumentNo", row("DocumentNo").ToString)
                ' Every value is converted with ToString, so a DBNull column becomes an empty
                ' string here.
                .SetParameter("DocumentDate", row("DocumentDate").ToString)
                .SetParameter("DocumentTime", row("DocumentTime").ToString)
                .SetParameter("CashierId", row("CashierId").ToString)
                .SetParameter("SupervisorId", row("SupervisorId").ToString)
                .SetParameter("Amount", row("Amount").ToString)
                .SetParameter("CshInOut", row("CshInOut").ToString)
                ' The terminal value comes from the Terminal column of the source row.
                .SetParameter("AcTerminalID", row("Terminal").ToString)
                .SetParameter("Notes", row("Notes").ToString)
                .SetParameter("CreateBy", row("CreateBy").ToString)
                .SetParameter("CreateDate", row("CreateDate").ToString)
                .SetParameter("EditBy", row("EditBy").ToString)
                .SetParameter("EditDate", row("EditDate").ToString)
                If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0006" AndAlso SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                    ' OriginalAmount repeats the row's Amount, and Remark is sent empty.
                    .SetParameter("OriginalAmount", row("Amount").ToString)
                    .SetParameter("Remark", String.Empty)
                End If
            End With

            vScript.AppendLine(vInsertCmd.GenerateScript(vInsertCmd.SQL))

            Dim eMsg As New SmartAccErrMsgList
            Try
                Dim vExecCmd As SmartCommand = New SmartCommand(vScript.ToString)
                Dim vExecMsg As SmartAccErrMsgList = New SmartAccErrMsgList
                vExecCmd.ExecuteNonQueryCommand(vExecMsg)
                ' The record is marked only when the insert reported no error, so a failed insert
                ' leaves it unmarked.
                If vExecMsg.Count = 0 Then
                    Dim vUpdateSyncCmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
                    vUpdateSyncCmd.CommandType = CommandType.StoredProcedure
                    vUpdateSyncCmd.CommandText = "pfSyncAcCashInOutUpdateSync"
                    Using cmd As System.Data.SqlClient.SqlCommand = vUpdateSyncCmd
                        cmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = row("DocumentNo")

                        ' Result blocks until the update completes, which keeps the rows strictly
                        ' sequential.
                        eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result()
                        If eMsg.Count > 0 Then
                            eRscMaster.Add(eMsg.Text)
                        End If
                    End Using
                Else
                    ' Only this exact constraint text starts the duplicate check. Every other
                    ' insert error is reported with the DocumentNo.
                    If vExecMsg.Text.Contains("Violation of PRIMARY KEY constraint 'PK_AcCashInOut'") Then
                        Dim vSearchCmd As SmartCommand = New SmartCommand("Select DocumentTime From AcCashInOut Where AcLocationID=@AcLocationID#s And DocumentNo=@DocumentNo#s")
                        vSearchCmd.SetParameter("AcLocationID", vAcLocationID)
                        vSearchCmd.SetParameter("DocumentNo", row("DocumentNo").ToString)
                        Dim eSearchMsg As New SmartAccErrMsgList
                        Dim vSearchTable As DataTable = vSearchCmd.ExecuteDataTable(eSearchMsg)
                        ' When the lookup fails or returns no row, the error is added to eRscMaster
                        ' and the record is not marked synced.
                        If vSearchTable Is Nothing OrElse vSearchTable.Rows.Count = 0 Then
                            eRscMaster.Add(row("DocumentNo").ToString & " - " & vExecMsg.Text & eSearchMsg.Text & vbCr)
                        Else
                            ' The times are compared as text. If the stored time equals the row's,
                            ' the same document is taken as already uploaded and is marked synced.
                            ' For example, an existing DocumentNo with a different time is a
                            ' clashing document and is reported instead.
                            If vSearchTable.Rows(0)(0).ToString = row("DocumentTime").ToString Then
                                Dim vUpdateSyncCmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
                                vUpdateSyncCmd.CommandType = CommandType.StoredProcedure
                                vUpdateSyncCmd.CommandText = "pfSyncAcCashInOutUpdateSync"
                                Using cmd As System.Data.SqlClient.SqlCommand = vUpdateSyncCmd
                                    cmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = row("DocumentNo")

                                    eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result()
                                    If eMsg.Count > 0 Then
                                        eRscMaster.Add(eMsg.Text)
                                    End If
                                End Using
                            Else
                                eRscMaster.Add(row("DocumentNo").ToString & " - " & vExecMsg.Text & vbCr)
                            End If
                        End If
                    Else
                        eRscMaster.Add(row("DocumentNo").ToString & " - " & vExecMsg.Text & vbCr)
                    End If
                End If
            Catch ex As Exception
                eMsg.Add(ex.ToString)
                eRscMaster.Add(eMsg.Text)
            End Try

        Next

        ' The final entry includes every error gathered during the run.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash In/Out Upload", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Cash In/Out Upload", SyncProcessBatchID))
        End If
    End Sub


End Class
