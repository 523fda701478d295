' Downloads cash-count types for the counter's download location. Each server row is upserted
' locally through pfSyncAcCashCountTypeAddNewUpdateExists, and then local types missing from the
' server rows are deleted. Deletion runs only when eRscMaster has no entries at that point,
' including any the caller passed in, so a failed read that records an error does not empty the
' local list. Unlike the tax sync, deletion does not depend on the DownloadAll flag. Only the file
' log is written.
Imports SmartAccLibrary
Imports SmartAccServerClass
Imports RemObjects.SDK
Public Class SyncCashCountType
    Inherits SmartSync
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Cash Count Type Download", SyncProcessBatchID), "", "")

        Dim cmd As New SmartCommand("Exec pfSyncAcCashCountTypeSelect @AcLocationID#s")
        cmd.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload())

        dtServerData = cmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each rowSource As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim com As New SqlClient.SqlCommand
            com.CommandType = CommandType.StoredProcedure
            com.CommandText = "pfSyncAcCashCountTypeAddNewUpdateExists"
            Using com
                With com
                    ' All ten columns, including the audit fields and Stamp, are copied as they
                    ' are, with each parameter typed by its SqlDbType.
                    .Parameters.Add("@AcCashCountTypeCode", SqlDbType.NVarChar).Value = rowSource("AcCashCountTypeCode")
                    .Parameters.Add("@AcCashCountTypeDesc", SqlDbType.NVarChar).Value = rowSource("AcCashCountTypeDesc")
                    .Parameters.Add("@CashCountValue", SqlDbType.Decimal).Value = rowSource("CashCountValue")
                    .Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = rowSource("DisplaySeq")
                    .Parameters.Add("@Active", SqlDbType.NVarChar).Value = rowSource("Active")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = rowSource("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = rowSource("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = rowSource("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = rowSource("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = rowSource("Stamp")
                    ' .Result blocks until the upsert finishes. A failure adds its text to
                    ' eRscMaster, and the loop moves on to the next row.
                    Dim eRscUpsert As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(com).Result
                    If eRscUpsert.Count > 0 Then
                        eRscMaster.Add(eRscUpsert.Text)
                    End If
                End With
            End Using

        Next

        ' Local codes are read after the upserts, so codes just written also appear in
        ' dtServerData and are kept.
        Dim cmdSelectExId As New SmartSQLClientCommand("Select AcCashCountTypeCode From AcCashCountType")
        Dim dtAcCashCountType = cmdSelectExId.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcCashCountType.Rows.Count)

            For Each rowLocal As DataRow In dtAcCashCountType.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' The rendered filter searches the server rows. For example, local codes X and Y
                ' with a server row only for X delete Y.
                Dim cmdSearchId As New SmartCommand("AcCashCountTypeCode=@AcCashCountTypeCode#s")
                cmdSearchId.SetParameter("AcCashCountTypeCode", rowLocal("AcCashCountTypeCode").ToString)
                Dim rowData = dtServerData.Select(cmdSearchId.GenerateScript(cmdSearchId.SQL, False))
                If rowData.Length = 0 Then
                    Dim cmdDelete As New SmartSQLClientCommand("Delete From AcCashCountType Where AcCashCountTypeCode=@AcCashCountTypeCode#s")
                    cmdDelete.SetParameter("AcCashCountTypeCode", rowLocal("AcCashCountTypeCode").ToString)
                    Dim eRsc As New SmartAccErrMsgList
                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDelete.GenerateScript(cmdDelete.SQL)).Result
                    If eRsc.Count > 0 Then
                        eRscMaster.Add(eRsc.Text)
                    End If
                End If
            Next

        End If

        ' Any accumulated error text is appended to the end entry.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Cash Count Type Download", SyncProcessBatchID), "", "")

        Else
            SmartFileLogger.Instance.WriteToLog(String.Format("End"), String.Format("{0} ({1})", "Cash Count Type Download", SyncProcessBatchID), "", "")

        End If
    End Sub
End Class
