' Mirrors the server's discount reasons into the AcDiscountReason table used by SmartSQLClient.
' Server rows are fetched first. On a fresh full download without fetch errors, the table is
' truncated. Each server row is then upserted through a stored procedure. On a non-full download,
' table codes that no longer exist on the server are deleted afterwards. Errors from each step
' collect in eRscMaster, which decides the text of the closing log entry.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports System.Data.SqlClient
Public Class SyncDiscountReason
    Inherits SmartSync
    Public Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Discount Reason Download", SyncProcessBatchID), "", "")
        Dim sCommand As New SmartCommand("Exec pfSyncAcDiscountReasonSelect")
        dtServerData = sCommand.ExecuteDataTable(eRscMaster)
        ' The table is truncated only when the fetch produced no errors, so a failed fetch leaves
        ' the existing rows in place.
        If Me.IsFreshDownloadAll = True And eRscMaster.Count = 0 Then
            ' eRscMaster is replaced, not appended to. This is harmless because it was empty here,
            ' and being ByRef, the caller sees the new list.
            eRscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcDiscountReason").Result
        End If
        ' The bar is sized to the server rows for the upsert pass and is resized later for the
        ' delete pass.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each dataMRow As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim sqlUpsertCmd As New SqlClient.SqlCommand
            sqlUpsertCmd.CommandType = CommandType.StoredProcedure
            sqlUpsertCmd.CommandText = "pfSyncAcDiscountReasonAddNewUpdateExists"
            Using cmd As SqlClient.SqlCommand = sqlUpsertCmd
                ' Values pass straight from the server row to typed parameters, DBNull included.
                cmd.Parameters.Add("@AcDiscountReasonCode", SqlDbType.NVarChar).Value = dataMRow("AcDiscountReasonCode")
                cmd.Parameters.Add("@AcDiscountReasonDesc", SqlDbType.NVarChar).Value = dataMRow("AcDiscountReasonDesc")
                cmd.Parameters.Add("@DisplaySeq", SqlDbType.[Decimal]).Value = dataMRow("DisplaySeq")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dataMRow("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dataMRow("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dataMRow("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dataMRow("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dataMRow("Stamp")
                ' Result waits for each upsert, so the rows are applied in order. A failure adds
                ' its message, and the loop continues.
                Dim oeRscUpsert As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                If oeRscUpsert.Count > 0 Then
                    eRscMaster.Add(oeRscUpsert.Text)
                End If
            End Using
        Next
        ' The delete pass runs only on a non-full download, where stale codes could remain.
        If Me.IsFreshDownloadAll = False Then
            Dim sCommand_SelectLocal As New SmartSQLClientCommand("Select AcDiscountReasonCode From AcDiscountReason")
            Dim dtAcDiscountReasonClient As DataTable = sCommand_SelectLocal.ExecuteDataTable(eRscMaster)
            ' The delete pass runs only if no errors have been recorded so far, so a failed fetch
            ' or upsert cannot cause table rows to be removed.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcDiscountReasonClient.Rows.Count)
                For Each drAcDiscountReasonClient As DataRow In dtAcDiscountReasonClient.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' The parameterized text is rendered into a DataTable.Select filter, so the
                    ' lookup runs against dtServerData in memory.
                    Dim sCommandAcDiscountReason As New SmartCommand("AcDiscountReasonCode=@AcDiscountReasonCode#s")
                    sCommandAcDiscountReason.SetParameter("AcDiscountReasonCode", drAcDiscountReasonClient("AcDiscountReasonCode").ToString)
                    Dim drAcDiscountReasonServer As DataRow() = dtServerData.Select(sCommandAcDiscountReason.GenerateScript(sCommandAcDiscountReason.SQL, False))
                    ' Codes not found among the server rows are deleted one at a time, and each
                    ' failure is added to eRscMaster.
                    If drAcDiscountReasonServer.Length = 0 Then
                        Dim sql As New SmartSQLClientCommand("Delete From AcDiscountReason Where AcDiscountReasonCode=@AcDiscountReasonCode#s")
                        sql.SetParameter("AcDiscountReasonCode", drAcDiscountReasonClient("AcDiscountReasonCode").ToString)
                        Dim oeRsc As New SmartAccErrMsgList
                        oeRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sql.GenerateScript(sql.SQL)).Result
                        If oeRsc.Count > 0 Then
                            eRscMaster.Add(oeRsc.Text)
                        End If
                    End If
                Next
            End If
        End If
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Discount Reason Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Discount Reason Download", SyncProcessBatchID), "", "")
        End If
    End Sub

End Class
