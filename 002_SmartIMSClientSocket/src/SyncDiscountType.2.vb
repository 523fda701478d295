' Downloads the discount types for the counter's download location from the server and mirrors
' them into the local AcDiscount table. SynchronizeData first reads the server rows into
' dtServerData. It then upserts each row through a stored procedure, and finally removes local
' codes that the server no longer returns. Both passes reset the progress bar to zero, set its
' maximum to the row count and step it once per row, pumping UI messages in between. Every error
' from the read, the upserts and the deletes is appended to the caller's eRscMaster, which also
' decides whether the delete pass runs and what the closing log entry contains.
Imports System.Data.SqlClient

Public Class SyncDiscountType
    Inherits SmartSync

    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Discount Type Download", SyncProcessBatchID), "", "")

        'Get Server Data
        Dim cmdGetServerData As New SmartCommand("Exec pfSyncAcDiscountSelect @AcLocationID#s")
        cmdGetServerData.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload())
        ' The server rows are kept in dtServerData so the delete pass can later look up each local
        ' code in memory instead of querying the server again.
        dtServerData = cmdGetServerData.ExecuteDataTable(eRscMaster)

        'Insert or Update records
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each drServer As DataRow In dtServerData.Rows
            'Increment Progress Bar
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cmdSQLServer As New SqlCommand
            cmdSQLServer.CommandType = CommandType.StoredProcedure
            cmdSQLServer.CommandText = "pfSyncAcDiscountAddNewUpdateExists"
            ' Using disposes the command at the end of each row, so a fresh SqlCommand and
            ' parameter set are built per row.
            Using sqlServer As SqlCommand = cmdSQLServer
                sqlServer.Parameters.Add("@AcDiscountCode", SqlDbType.NVarChar).Value = drServer.Item("AcDiscountCode")
                sqlServer.Parameters.Add("@AcDiscountDesc", SqlDbType.NVarChar).Value = drServer.Item("AcDiscountDesc")
                sqlServer.Parameters.Add("@DiscountType", SqlDbType.NVarChar).Value = drServer.Item("DiscountType")
                sqlServer.Parameters.Add("@DiscountValue", SqlDbType.Decimal).Value = drServer.Item("DiscountValue")
                sqlServer.Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = drServer.Item("DisplaySeq")
                sqlServer.Parameters.Add("@DisplayButtonBgColor", SqlDbType.BigInt).Value = drServer.Item("DisplayButtonBgColor")
                sqlServer.Parameters.Add("@Active", SqlDbType.NVarChar).Value = drServer.Item("Active")
                sqlServer.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drServer.Item("CreateBy")
                sqlServer.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drServer.Item("CreateDate")
                sqlServer.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drServer.Item("EditBy")
                sqlServer.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drServer.Item("EditDate")
                sqlServer.Parameters.Add("@Visible", SqlDbType.NVarChar).Value = drServer.Item("Visible")
                sqlServer.Parameters.Add("@DisplayButtonText", SqlDbType.NVarChar).Value = drServer.Item("DisplayButtonText")
                sqlServer.Parameters.Add("@DisplayType", SqlDbType.NVarChar).Value = drServer.Item("DisplayType")
                ' Version strings are compared as text, character by character, so the image
                ' parameter is added only when both versions reach the threshold; for example
                ' "2023.1 Build 0005" passes because its fourth character 3 exceeds 2, while
                ' "2022.2 Build 0900" fails at the sixth character.
                If SmartUpdaterInfo.Instance().POSVersion >= "2022.3 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2022.3 Build 0000" Then
                    sqlServer.Parameters.Add("@DisplayButtonImage", SqlDbType.VarBinary).Value = drServer.Item("DisplayButtonImage")
                End If

                ' .Result blocks until the upsert finishes, so rows are written one at a time in
                ' server order; a failure is recorded and the loop continues with the next row.
                Dim eRscUpsert As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlServer).Result
                If eRscUpsert.Count > 0 Then
                    eRscMaster.Add(eRscUpsert.Text)
                End If
            End Using
        Next

        '-----------------Start Delete-------------------

        Dim cmdGetLocalData As New SmartSQLClientCommand("Select AcDiscountCode From AcDiscount")
        Dim dtLocalData As DataTable = cmdGetLocalData.ExecuteDataTable(eRscMaster)

        ' Deletes run only when eRscMaster holds no error at all, including errors it already held
        ' before this call, so a failed or partial server read cannot remove local rows that are
        ' merely absent from dtServerData.
        If eRscMaster.Count = 0 Then
            'Delete, update progressbar maximum
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtLocalData.Rows.Count)
            'Start Delete
            For Each drLocal As DataRow In dtLocalData.Rows
                'Increment Progress Bar
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cmdCheckLocalDataStillExistInServer As New SmartCommand("AcDiscountCode=@AcDiscountCode#s")
                cmdCheckLocalDataStillExistInServer.SetParameter("AcDiscountCode", drLocal("AcDiscountCode").ToString())
                ' The filter is evaluated against the in-memory server table, and an empty result
                ' means the code no longer exists on the server; with local codes A and B and
                ' server rows for A only, B is deleted.
                Dim DrResult() As DataRow = dtServerData.Select(cmdCheckLocalDataStillExistInServer.GenerateScript(cmdCheckLocalDataStillExistInServer.SQL, False))

                If DrResult.Length = 0 Then
                    Dim cmdDeleteLocalData As New SmartSQLClientCommand("Delete From AcDiscount Where AcDiscountCode=@AcDiscountCode#s")
                    cmdDeleteLocalData.SetParameter("AcDiscountCode", drLocal("AcDiscountCode").ToString())
                    Dim eRscDelete As New SmartAccErrMsgList
                    eRscDelete = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmdDeleteLocalData.GenerateScript(cmdDeleteLocalData.SQL)).Result
                    If eRscDelete.Count > 0 Then
                        eRscMaster.Add(eRscDelete.Text)
                    End If


                End If

            Next
        End If


        ' The end entry carries the accumulated error text whenever any error is present, whether
        ' it came from this sync or from the caller.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Discount Type Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Discount Type Download", SyncProcessBatchID), "", "")
        End If

    End Sub


End Class
