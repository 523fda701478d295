' Copies Razer RMS stores, merchant services and service-to-stock mappings from tables read
' through SmartCommand into the database reached through SmartSQLClient, but only when a
' checkpoint marks the task as enabled. SynchronizeData checks the checkpoint and then runs the
' store, service and mapping passes in that order. Each pass reads the active rows, sends every
' row through an add-or-update stored procedure, and then deletes every target ID that is not in
' that active set. All steps share one error list passed ByRef, so once an error is recorded,
' later upserts and pending deletions are skipped. One progress bar is reset and refilled by each
' pass.
Imports System.Text
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class SyncRazerRMS : Inherits SmartSync
    ''' <summary>
    ''' Records the caller's download-all choice on the inherited IsFreshDownloadAll field before
    ''' any sync runs.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Entry point. It brackets the work with Start and End log entries tagged with
    ''' SyncProcessBatchID, and every error from the checkpoint read or any pass ends up in
    ''' eRscMaster for the caller.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("Razer RMS Download ({0})", SyncProcessBatchID), "", "")
        ' The POS download counter is passed as the location ID for the enable check.
        Dim strAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterDownload()
        ' The checkpoint row is looked up by location, client socket, socket sync ID and the fixed
        ' task key RazerRMS.
        Dim cCheckRMSEnable As New SmartCommand("EXEC pfSyncAcClientSocketSyncCheckPointSelect @AcLocationID#s, @AcClientSocketID#s, @AcClientSocketSyncID#s, @CheckPointTaskID#s")
        With cCheckRMSEnable
            .SetParameter("AcLocationID", strAcLocationID)
            .SetParameter("AcClientSocketID", AcClientSocketID)
            .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
            .SetParameter("CheckPointTaskID", "RazerRMS")
        End With
        Dim dtCheckRMSEnable As DataTable = cCheckRMSEnable.ExecuteDataTable(eRscMaster)
        Dim bRMSEnabled As Boolean = False
        ' The flag is read only when eRscMaster holds no errors, including any it already held
        ' when passed in. Otherwise bRMSEnabled stays False and no pass runs. Only the first
        ' returned row is used, and only the exact text Y enables the sync.
        If eRscMaster.Count = 0 Then
            bRMSEnabled = dtCheckRMSEnable.Rows(0).Item("IsSyncEnabled").ToString.Equals("Y")
        End If
        ' Mapping rows carry an AcRazerMerchantServiceID, so services are synced before mappings.
        ' Errors cascade: if one store upsert fails, its text lands in eRscMaster, so the store
        ' deletions and both later passes do nothing beyond their reads.
        If bRMSEnabled Then
            RazerRMSStore(pbarMaster, eRscMaster)
            RazerRMSService(pbarMaster, eRscMaster)
            RazerRMSProductMapping(pbarMaster, eRscMaster)
        End If
        ' The End entry carries the accumulated error text on the next line, so the log shows
        ' which step failed for this batch.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("Razer RMS Download ({0})", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("Razer RMS Download ({0})", SyncProcessBatchID), "", "")
        End If
    End Sub
    ''' <summary>
    ''' Mirrors active stores for the POS download location into AcRazerRMSStore, then removes
    ''' target rows that are not in that set.
    ''' </summary>
    Private Sub RazerRMSStore(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Only active stores of the current POS download location are read, and this table is also
        ' the reference set for the deletion pass below.
        Dim cRMSStore As New SmartCommand("SELECT * FROM AcRazerRMSStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        cRMSStore.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
        Dim dtRMSStore As DataTable = cRMSStore.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            ' The bar is reset to zero with a maximum equal to the row count, so it reaches full
            ' exactly when the last store is sent.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRMSStore.Rows.Count)
            For Each drRMSStore As DataRow In dtRMSStore.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' Lets the form repaint and handle input between rows, because each upsert blocks
                ' the calling thread.
                Application.DoEvents()
                Dim cFunc As New SqlCommand
                cFunc.CommandType = CommandType.StoredProcedure
                cFunc.CommandText = "pfSyncAcRazerRMSStoreAddNewUpdateExists"
                cFunc.CommandTimeout = 120
                ' The Using block disposes the command after each row, so every store gets a fresh
                ' command and parameter set.
                Using cFunc
                    ' String columns go through ToString, so a DBNull value arrives at the
                    ' procedure as an empty string instead of NULL.
                    cFunc.Parameters.Add("@AcRazerRMSStoreID", SqlDbType.NVarChar).Value = drRMSStore.Item("AcRazerRMSStoreID").ToString
                    cFunc.Parameters.Add("@AcRazerRMSStoreDesc", SqlDbType.NVarChar).Value = drRMSStore.Item("AcRazerRMSStoreDesc").ToString
                    cFunc.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drRMSStore.Item("AcCompanyID").ToString
                    cFunc.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = drRMSStore.Item("AcLocationID").ToString
                    cFunc.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = drRMSStore.Item("AcTerminalID").ToString
                    cFunc.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drRMSStore.Item("IsActive").ToString
                    cFunc.Parameters.Add("@MerchantID", SqlDbType.NVarChar).Value = drRMSStore.Item("MerchantID").ToString
                    cFunc.Parameters.Add("@MerchantTerminalID", SqlDbType.NVarChar).Value = drRMSStore.Item("MerchantTerminalID").ToString
                    cFunc.Parameters.Add("@MerchantKey", SqlDbType.NVarChar).Value = drRMSStore.Item("MerchantKey").ToString
                    cFunc.Parameters.Add("@MerchantVectorKey", SqlDbType.NVarChar).Value = drRMSStore.Item("MerchantVectorKey").ToString
                    cFunc.Parameters.Add("@MerchantRefStoreID", SqlDbType.NVarChar).Value = drRMSStore.Item("MerchantRefStoreID").ToString
                    cFunc.Parameters.Add("@MerchantTNGTerminalID", SqlDbType.NVarChar).Value = drRMSStore.Item("MerchantTNGTerminalID").ToString
                    cFunc.Parameters.Add("@MerchantTNGSecretKey", SqlDbType.NVarChar).Value = drRMSStore.Item("MerchantTNGSecretKey").ToString
                    cFunc.Parameters.Add("@IsSandBox", SqlDbType.NVarChar).Value = drRMSStore.Item("IsSandBox").ToString
                    cFunc.Parameters.Add("@ServiceUrlSandbox", SqlDbType.NVarChar).Value = drRMSStore.Item("ServiceUrlSandbox").ToString
                    cFunc.Parameters.Add("@ServiceUrlProduction", SqlDbType.NVarChar).Value = drRMSStore.Item("ServiceUrlProduction").ToString
                    cFunc.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drRMSStore.Item("CreateBy").ToString
                    ' Convert.ToDateTime and Convert.ToInt32 throw on DBNull, so CreateDate,
                    ' EditDate and Stamp must be populated in every active source row.
                    cFunc.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRMSStore.Item("CreateDate"))
                    cFunc.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drRMSStore.Item("EditBy").ToString
                    cFunc.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRMSStore.Item("EditDate"))
                    cFunc.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drRMSStore.Item("Stamp"))
                    Dim eResult1 As New SmartAccErrMsgList
                    ' Result waits for the async call to finish. Errors are gathered in a per-row
                    ' list and only their text is appended, so a failed row does not stop the
                    ' remaining rows from being sent.
                    eResult1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(cFunc).Result()
                    If eResult1.Count > 0 Then eRscMaster.Add(eResult1.Text)
                End Using
            Next
            Dim strSQL1 As New StringBuilder
            ' Reads every store ID on the SmartSQLClient side with no location or IsActive filter,
            ' so anything not in the active set for this location becomes a deletion candidate.
            Dim cDeleteSql1 As New SmartSQLClientCommand("SELECT AcRazerRMSStoreID FROM AcRazerRMSStore")
            Dim dtDeleteSql1 As DataTable = cDeleteSql1.ExecuteDataTable(eRscMaster)
            ' Deletions run only if no read or upsert error has been recorded so far, so a partial
            ' upsert never triggers removals.
            If eRscMaster.Count = 0 Then
                For Each drDeleteSql1 As DataRow In dtDeleteSql1.Rows
                    Dim cCheck As New SmartCommand("AcRazerRMSStoreID = @AcRazerRMSStoreID#s")
                    cCheck.SetParameter("AcRazerRMSStoreID", drDeleteSql1.Item("AcRazerRMSStoreID").ToString)
                    ' DataTable.Select matches against the already-loaded active rows in memory,
                    ' using the filter text rendered from cCheck with its parameter filled in, so
                    ' no extra database round trip is made per ID.
                    Dim drCheck() As DataRow = dtRMSStore.Select(cCheck.GenerateScript(False))
                    ' For example, if the target holds S1 and S2 but only S1 came back active for
                    ' this location, no row matches S2 and a DELETE for S2 is appended.
                    If drCheck.Length = 0 Then
                        Dim cDelete As New SmartCommand("DELETE FROM AcRazerRMSStore WHERE AcRazerRMSStoreID = @AcRazerRMSStoreID#s")
                        cDelete.SetParameter("AcRazerRMSStoreID", drDeleteSql1.Item("AcRazerRMSStoreID").ToString)
                        strSQL1.AppendLine(cDelete.GenerateScript(cDelete.SQL, False))
                    End If
                Next
                ' All DELETE statements go out as one script in a single call. When no ID is stale
                ' the builder is empty and no call is made.
                If strSQL1.ToString <> String.Empty Then
                    Dim eResult1 As New SmartAccErrMsgList
                    eResult1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(strSQL1.ToString).Result()
                    If eResult1.Count > 0 Then eRscMaster.Add(eResult1.Text)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors every active merchant service into AcRazerMerchantService. Unlike stores, the read
    ''' is not limited by location.
    ''' </summary>
    Private Sub RazerRMSService(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim cRMSService As New SmartCommand("SELECT * FROM AcRazerMerchantService WHERE IsActive = 'Y'")
        Dim dtRMSService As DataTable = cRMSService.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            ' Restarts the shared progress bar for this pass, overwriting the maximum left by the
            ' store pass.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRMSService.Rows.Count)
            For Each drRMSService As DataRow In dtRMSService.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim cFunc As New SqlCommand
                cFunc.CommandType = CommandType.StoredProcedure
                cFunc.CommandText = "pfSyncAcRazerMerchantServiceAddNewUpdateExists"
                cFunc.CommandTimeout = 120
                Using cFunc
                    cFunc.Parameters.Add("@AcRazerMerchantServiceID", SqlDbType.NVarChar).Value = drRMSService.Item("AcRazerMerchantServiceID").ToString
                    cFunc.Parameters.Add("@RMSCategory", SqlDbType.NVarChar).Value = drRMSService.Item("RMSCategory").ToString
                    cFunc.Parameters.Add("@RMSCountry", SqlDbType.NVarChar).Value = drRMSService.Item("RMSCountry").ToString
                    cFunc.Parameters.Add("@RMSProductGroup", SqlDbType.NVarChar).Value = drRMSService.Item("RMSProductGroup").ToString
                    cFunc.Parameters.Add("@RMSProductCode", SqlDbType.NVarChar).Value = drRMSService.Item("RMSProductCode").ToString
                    cFunc.Parameters.Add("@RMSProductName", SqlDbType.NVarChar).Value = drRMSService.Item("RMSProductName").ToString
                    ' Price and bill limits go through Convert.ToDecimal, so a DBNull in any of
                    ' them throws rather than sending NULL.
                    cFunc.Parameters.Add("@RMSItemPrice", SqlDbType.Decimal).Value = Convert.ToDecimal(drRMSService.Item("RMSItemPrice"))
                    cFunc.Parameters.Add("@BillMinAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(drRMSService.Item("BillMinAmount"))
                    cFunc.Parameters.Add("@BillMaxAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(drRMSService.Item("BillMaxAmount"))
                    cFunc.Parameters.Add("@BillReferenceNo1", SqlDbType.NVarChar).Value = drRMSService.Item("BillReferenceNo1").ToString
                    cFunc.Parameters.Add("@BillReferenceNo2", SqlDbType.NVarChar).Value = drRMSService.Item("BillReferenceNo2").ToString
                    cFunc.Parameters.Add("@BillReferenceNo3", SqlDbType.NVarChar).Value = drRMSService.Item("BillReferenceNo3").ToString
                    cFunc.Parameters.Add("@BillReferenceNo4", SqlDbType.NVarChar).Value = drRMSService.Item("BillReferenceNo4").ToString
                    cFunc.Parameters.Add("@BillPaymentMode", SqlDbType.NVarChar).Value = drRMSService.Item("BillPaymentMode").ToString
                    cFunc.Parameters.Add("@BillAllowBarcodeScan", SqlDbType.NVarChar).Value = drRMSService.Item("BillAllowBarcodeScan").ToString
                    cFunc.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drRMSService.Item("IsActive").ToString
                    cFunc.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drRMSService.Item("CreateBy").ToString
                    cFunc.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRMSService.Item("CreateDate"))
                    cFunc.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drRMSService.Item("EditBy").ToString
                    cFunc.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRMSService.Item("EditDate"))
                    cFunc.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drRMSService.Item("Stamp"))
                    ' The image value is passed as the raw column object with no conversion. A
                    ' DBNull here is sent to the procedure as a database NULL, and binary data is
                    ' sent as is.
                    cFunc.Parameters.Add("@RMSProductGroupDisplayButtonImage", SqlDbType.VarBinary).Value = drRMSService.Item("RMSProductGroupDisplayButtonImage")
                    Dim eResult1 As New SmartAccErrMsgList
                    ' Waits for this row's procedure call. Its errors are copied as text into
                    ' eRscMaster, which later blocks the service deletions and the mapping pass.
                    eResult1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(cFunc).Result()
                    If eResult1.Count > 0 Then eRscMaster.Add(eResult1.Text)
                End Using
            Next
            Dim strSQL1 As New StringBuilder
            ' Takes all service IDs from the target table. Any ID that is inactive or absent in
            ' the source is queued for deletion below.
            Dim cDeleteSql1 As New SmartSQLClientCommand("SELECT AcRazerMerchantServiceID FROM AcRazerMerchantService")
            Dim dtDeleteSql1 As DataTable = cDeleteSql1.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                For Each drDeleteSql1 As DataRow In dtDeleteSql1.Rows
                    Dim cCheck As New SmartCommand("AcRazerMerchantServiceID = @AcRazerMerchantServiceID#s")
                    cCheck.SetParameter("AcRazerMerchantServiceID", drDeleteSql1.Item("AcRazerMerchantServiceID").ToString)
                    ' Checks the target ID against the active service rows already in memory.
                    Dim drCheck() As DataRow = dtRMSService.Select(cCheck.GenerateScript(False))
                    If drCheck.Length = 0 Then
                        Dim cDelete As New SmartCommand("DELETE FROM AcRazerMerchantService WHERE AcRazerMerchantServiceID = @AcRazerMerchantServiceID#s")
                        cDelete.SetParameter("AcRazerMerchantServiceID", drDeleteSql1.Item("AcRazerMerchantServiceID").ToString)
                        strSQL1.AppendLine(cDelete.GenerateScript(cDelete.SQL, False))
                    End If
                Next
                ' Sends the collected service deletions as one batch, or nothing when every target
                ' ID is still active.
                If strSQL1.ToString <> String.Empty Then
                    Dim eResult1 As New SmartAccErrMsgList
                    eResult1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(strSQL1.ToString).Result()
                    If eResult1.Count > 0 Then eRscMaster.Add(eResult1.Text)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors active service-to-stock mappings into AcRazerMerchantServiceAs, in the same
    ''' upsert-then-prune pattern as the other passes.
    ''' </summary>
    Private Sub RazerRMSProductMapping(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim cRMSMapping As New SmartCommand("SELECT * FROM AcRazerMerchantServiceAs WHERE IsActive = 'Y'")
        Dim dtRMSMapping As DataTable = cRMSMapping.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            ' The shared bar is reset again and sized to the number of mapping rows.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRMSMapping.Rows.Count)
            For Each drRMSMapping As DataRow In dtRMSMapping.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim cFunc As New SqlCommand
                cFunc.CommandType = CommandType.StoredProcedure
                cFunc.CommandText = "pfSyncAcRazerMerchantServiceAsAddNewUpdateExists"
                cFunc.CommandTimeout = 120
                Using cFunc
                    ' Each mapping links an RMS service ID to a company, stock item and stock unit
                    ' of measure, all passed as strings.
                    cFunc.Parameters.Add("@AcRazerMerchantServiceAsID", SqlDbType.NVarChar).Value = drRMSMapping.Item("AcRazerMerchantServiceAsID").ToString
                    cFunc.Parameters.Add("@AcRazerMerchantServiceID", SqlDbType.NVarChar).Value = drRMSMapping.Item("AcRazerMerchantServiceID").ToString
                    cFunc.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drRMSMapping.Item("AcCompanyID").ToString
                    cFunc.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = drRMSMapping.Item("AcStockID").ToString
                    cFunc.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = drRMSMapping.Item("AcStockUOMID").ToString
                    cFunc.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drRMSMapping.Item("IsActive").ToString
                    cFunc.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drRMSMapping.Item("CreateBy").ToString
                    ' Dates and Stamp are converted strictly, so a mapping row with a null
                    ' CreateDate, EditDate or Stamp throws here.
                    cFunc.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRMSMapping.Item("CreateDate"))
                    cFunc.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drRMSMapping.Item("EditBy").ToString
                    cFunc.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drRMSMapping.Item("EditDate"))
                    cFunc.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drRMSMapping.Item("Stamp"))
                    Dim eResult1 As New SmartAccErrMsgList
                    ' Blocks until the mapping upsert finishes. Failures are collected but do not
                    ' interrupt the loop.
                    eResult1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(cFunc).Result()
                    If eResult1.Count > 0 Then eRscMaster.Add(eResult1.Text)
                End Using
            Next
            Dim strSQL1 As New StringBuilder
            ' Reads every mapping ID on the target side, as the baseline for pruning.
            Dim cDeleteSql1 As New SmartSQLClientCommand("SELECT AcRazerMerchantServiceAsID FROM AcRazerMerchantServiceAs")
            Dim dtDeleteSql1 As DataTable = cDeleteSql1.ExecuteDataTable(eRscMaster)
            ' Pruning is skipped if any earlier step in this call or a previous pass left an error
            ' in eRscMaster.
            If eRscMaster.Count = 0 Then
                For Each drDeleteSql1 As DataRow In dtDeleteSql1.Rows
                    Dim cCheck As New SmartCommand("AcRazerMerchantServiceAsID = @AcRazerMerchantServiceAsID#s")
                    cCheck.SetParameter("AcRazerMerchantServiceAsID", drDeleteSql1.Item("AcRazerMerchantServiceAsID").ToString)
                    ' An ID is kept only if some active mapping row loaded above has the same
                    ' AcRazerMerchantServiceAsID.
                    Dim drCheck() As DataRow = dtRMSMapping.Select(cCheck.GenerateScript(False))
                    If drCheck.Length = 0 Then
                        Dim cDelete As New SmartCommand("DELETE FROM AcRazerMerchantServiceAs WHERE AcRazerMerchantServiceAsID = @AcRazerMerchantServiceAsID#s")
                        cDelete.SetParameter("AcRazerMerchantServiceAsID", drDeleteSql1.Item("AcRazerMerchantServiceAsID").ToString)
                        strSQL1.AppendLine(cDelete.GenerateScript(cDelete.SQL, False))
                    End If
                Next
                ' Runs the stale-mapping DELETE statements together in one call, and its errors
                ' are added to eRscMaster for the final log entry.
                If strSQL1.ToString <> String.Empty Then
                    Dim eResult1 As New SmartAccErrMsgList
                    eResult1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(strSQL1.ToString).Result()
                    If eResult1.Count > 0 Then eRscMaster.Add(eResult1.Text)
                End If
            End If
        End If
    End Sub
End Class
