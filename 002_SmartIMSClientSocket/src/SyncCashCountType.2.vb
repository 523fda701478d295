' Downloads cash count types from the source queried through SmartCommand and mirrors them into
' the database reached through SmartSQLClient. Every downloaded row is upserted by a stored
' procedure, one blocking call at a time. Then, only if no error has been recorded so far, local
' codes absent from the download are deleted. The download is kept in dtServerData, which this
' class uses but does not declare. The progress bar is reset and stepped once per row in each
' pass, and the log entries open and close with SyncProcessBatchID.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

Public Class SyncCashCountType
    Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Cash Count Type Download", SyncProcessBatchID))
        ' The procedure is filtered by the location returned by GetPOSCounterDownload, so only
        ' that counter's rows are mirrored.
        Dim vCmd As SmartCommand = New SmartCommand("Exec pfSyncAcCashCountTypeSelect @AcLocationID#s")
        vCmd.setParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
        dtServerData = vCmd.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each row As DataRow In dtServerData.Rows
            ' Application.DoEvents lets the progress bar repaint between rows while the loop
            ' blocks on each database call.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim vInsertCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
            vInsertCmd.CommandType = CommandType.StoredProcedure
            vInsertCmd.CommandText = "pfSyncAcCashCountTypeAddNewUpdateExists"
            ' The Using block disposes each row's command once its upsert has finished.
            Using cmd As SqlClient.SqlCommand = vInsertCmd
                ' Values go over as raw DataRow objects, so a DBNull column is sent as SQL NULL
                ' rather than as an empty string.
                cmd.Parameters.Add("@AcCashCountTypeCode", SqlDbType.NVarChar).Value = row("AcCashCountTypeCode")
                cmd.Parameters.Add("@AcCashCountTypeDesc", SqlDbType.NVarChar).Value = row("AcCashCountTypeDesc")
                cmd.Parameters.Add("@CashCountValue", SqlDbType.Decimal).Value = row("CashCountValue")
                cmd.Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = row("DisplaySeq")
                cmd.Parameters.Add("@Active", SqlDbType.NVarChar).Value = row("Active")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row("Stamp")
                ' Each upsert's errors are appended to eRscMaster, so every failed row stays in the
                ' list the caller reads.
                Dim eUpsertMsg As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result()
                If eUpsertMsg.Count > 0 Then
                    eRscMaster.Add(eUpsertMsg.Text)
                End If
            End Using
        Next

        Dim vCmdClient As SmartSQLClientCommand = New SmartSQLClientCommand("Select AcCashCountTypeCode From AcCashCountType")
        Dim dtClientData = vCmdClient.ExecuteDataTable(eRscMaster)
        ' The check covers every error in eRscMaster, including any the caller passed in by
        ' reference. A failed download, upsert or local select therefore skips deletion, so a
        ' partial download cannot remove local rows.
        If eRscMaster.Count = 0 Then
            'Delete Non Existing Record
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtClientData.Rows.Count)
            For Each row As DataRow In dtClientData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim vCheckCmd As SmartCommand = New SmartCommand("AcCashCountTypeCode=@AcCashCountTypeCode#s")
                vCheckCmd.SetParameter("AcCashCountTypeCode", row("AcCashCountTypeCode").ToString)
                ' The filter runs in memory against the downloaded table, so there is no round
                ' trip. For example, a local code missing from dtServerData matches zero rows and
                ' is deleted below.
                Dim dr As DataRow() = dtServerData.Select(vCheckCmd.GenerateScript(vCheckCmd.SQL))
                'If this code is not exists in server, hence delete this record in client
                If dr.Length = 0 Then
                    Dim vDeleteCmd As SmartSQLClientCommand = New SmartSQLClientCommand("Delete From AcCashCountType Where AcCashCountTypeCode=@AcCashCountTypeCode#s")
                    vDeleteCmd.SetParameter("AcCashCountTypeCode", row("AcCashCountTypeCode").ToString)
                    Dim eDeleteMsg As SmartAccErrMsgList = New SmartAccErrMsgList
                    eDeleteMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(vDeleteCmd.GenerateScript(vDeleteCmd.SQL)).Result()
                    If eDeleteMsg.Count > 0 Then
                        eRscMaster.Add(eDeleteMsg.Text)
                    End If
                End If
            Next
        End If

        ' The closing entry carries the full error text that was gathered, including errors from
        ' the caller.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash Count Type Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Cash Count Type Download", SyncProcessBatchID))
        End If
    End Sub

End Class
