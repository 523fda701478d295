' Downloads the active Razer e-wallet store settings for this POS counter's location and mirrors
' them into the AcRazerEWalletStore table. SynchronizeData first reads the active rows through
' SmartCommand and upserts each one through the stored procedure
' pfSyncAcRazerEWalletStoreAddNewUpdateExists, run by SmartSQLClient. It then deletes every row
' read through SmartSQLClientCommand whose ID is not in that downloaded set. The downloaded
' DataTable dtMaster is shared by both phases, so the delete step must come after it is filled.
' Errors gather in the caller's eRscMaster list, which also gates the delete phase and shapes the
' final log entry.
Imports SmartAccLibrary
Imports System.Text
Imports RemObjects.SDK
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.ORM
Imports Newtonsoft.Json
Imports DevExpress.XtraEditors

Public Class SyncRazerEWallet
    Inherits SmartSync

    ''' <summary>
    ''' DownloadAll only sets the inherited IsFreshDownloadAll flag; SynchronizeData in this class
    ''' does not read it.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        MyBase.New()
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Razer EWallet Download", Me.SyncProcessBatchID), String.Empty, String.Empty)

        Dim dtMaster As DataTable
        Dim sqlComm1 As New SmartCommand("SELECT * FROM AcRazerEWalletStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        ' The filter uses GetPOSCounterDownload and keeps only rows with IsActive = 'Y', so
        ' inactive stores never reach the upsert and their local copies are removed in the delete
        ' phase below.
        sqlComm1.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
        dtMaster = sqlComm1.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaster.Rows.Count)
        ' Unlike the delete phase, the upsert loop runs even when eRscMaster already holds errors;
        ' each row's errors are appended and the loop goes on to the next row.
        For Each drMaster As DataRow In dtMaster.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using sqlComm As New SqlClient.SqlCommand
                sqlComm.CommandType = CommandType.StoredProcedure
                sqlComm.CommandText = "pfSyncAcRazerEWalletStoreAddNewUpdateExists"
                ' Each procedure call may wait up to 120 seconds before timing out.
                sqlComm.CommandTimeout = 120

                ' Text columns go through ToString, so a null becomes an empty string, while the
                ' two dates and Stamp are converted to typed values.
                sqlComm.Parameters.Add("@AcRazerEWalletStoreID", SqlDbType.NVarChar).Value = drMaster("AcRazerEWalletStoreID").ToString
                sqlComm.Parameters.Add("@AcRazerEWalletStoreDesc", SqlDbType.NVarChar).Value = drMaster("AcRazerEWalletStoreDesc").ToString
                sqlComm.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drMaster("AcCompanyID").ToString
                sqlComm.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = drMaster("AcLocationID").ToString
                sqlComm.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = drMaster("AcTerminalID").ToString
                sqlComm.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drMaster("IsActive").ToString
                sqlComm.Parameters.Add("@MerchantID", SqlDbType.NVarChar).Value = drMaster("MerchantID").ToString
                sqlComm.Parameters.Add("@MerchantTerminalID", SqlDbType.NVarChar).Value = drMaster("MerchantTerminalID").ToString
                sqlComm.Parameters.Add("@MerchantAppCode", SqlDbType.NVarChar).Value = drMaster("MerchantAppCode").ToString
                sqlComm.Parameters.Add("@MerchantKey", SqlDbType.NVarChar).Value = drMaster("MerchantKey").ToString
                sqlComm.Parameters.Add("@IsSandBox", SqlDbType.NVarChar).Value = drMaster("IsSandBox").ToString
                sqlComm.Parameters.Add("@ServiceUrlSandbox", SqlDbType.NVarChar).Value = drMaster("ServiceUrlSandbox").ToString
                sqlComm.Parameters.Add("@ServiceUrlProduction", SqlDbType.NVarChar).Value = drMaster("ServiceUrlProduction").ToString
                sqlComm.Parameters.Add("@ServiceUrlProduction2", SqlDbType.NVarChar).Value = drMaster("ServiceUrlProduction2").ToString
                sqlComm.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster("CreateBy").ToString
                sqlComm.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drMaster("CreateDate"))
                sqlComm.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster("EditBy").ToString
                sqlComm.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drMaster("EditDate"))
                sqlComm.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drMaster("Stamp"))

                Dim eRscAdd As New SmartAccErrMsgList
                ' Result waits for each call to finish, so rows are written one after another in
                ' table order.
                eRscAdd = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlComm).Result
                If eRscAdd.Count > 0 Then eRscMaster.Add(eRscAdd.Text)
            End Using
        Next

        Dim strBuilder1 As New StringBuilder
        'Delete
        Dim sqlComm2 As New SmartSQLClientCommand("SELECT AcRazerEWalletStoreID FROM AcRazerEWalletStore")
        Dim dtDel As DataTable = sqlComm2.ExecuteDataTable(eRscMaster)
        ' Deletion runs only when the list holds no error at all, so a failed download or a failed
        ' upsert leaves every local row in place instead of treating the rows that did not arrive
        ' as removed.
        If eRscMaster.Count = 0 Then
            ' For example, local IDs S1, S2 and S3 with downloaded IDs S1 and S3 produce one
            ' DELETE for S2; the check covers every local row, not only those of this location.
            For Each dr As DataRow In dtDel.Rows
                Dim sqlCommFilter As New SmartCommand("AcRazerEWalletStoreID = @AcRazerEWalletStoreID#s")
                sqlCommFilter.SetParameter("AcRazerEWalletStoreID", dr("AcRazerEWalletStoreID").ToString)
                ' DataTable.Select takes the filter text generated by SmartCommand, and an empty
                ' result means the ID was not downloaded.
                If dtMaster.Select(sqlCommFilter.GenerateScript).Length = 0 Then
                    Dim SqlCommand As New SmartCommand("DELETE FROM AcRazerEWalletStore WHERE AcRazerEWalletStoreID = @AcRazerEWalletStoreID#s")
                    SqlCommand.SetParameter("AcRazerEWalletStoreID", dr("AcRazerEWalletStoreID").ToString)
                    strBuilder1.AppendLine(SqlCommand.GenerateScript(SqlCommand.SQL))
                End If
            Next

            ' All deletes run as one script in a single call, and the call is skipped when no row
            ' needs deleting.
            If strBuilder1.ToString <> String.Empty Then
                Dim eRscDel As New SmartAccErrMsgList
                eRscDel = SmartSQLClient.Instance.ExecuteNonQueryAsync(strBuilder1.ToString).Result
                If eRscDel.Count > 0 Then eRscMaster.Add(eRscDel.Text)
            End If
        End If

        ' The end entry includes every collected error, from both the upsert and the delete
        ' phases.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Razer EWallet Download", Me.SyncProcessBatchID), String.Empty, String.Empty)
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Razer EWallet Download", Me.SyncProcessBatchID), String.Empty, String.Empty)
        End If
    End Sub
End Class
