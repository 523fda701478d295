' Pulls Razer invoice-store, RMS store, merchant service and service-to-stock mapping rows into
' their tables. Each row is sent to a matching pfSync stored procedure. Afterwards one batch of
' DELETE statements removes every table ID that was not in the pulled set. Both classes derive
' from SmartSync and follow the same pattern: select the active rows, move a progress bar one step
' per row, call the procedure synchronously, then prune. Errors reported by the data calls are
' collected in the caller's SmartAccErrMsgList, and a non-empty list stops the prune pass.
' SyncRazerRMS runs three such steps in a fixed order behind a version check, and both classes
' write Start and End log entries tagged with SyncProcessBatchID.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Imports SmartAccLibrary

''' <summary>
''' Copies the active invoice-store rows for one location into AcRazerInvoiceStore and removes every
''' other row of that table.
''' </summary>
Public Class SyncRazerInvoice
    Inherits SmartSync

    ''' <summary>
    ''' Stores the caller's download-all choice in the inherited IsFreshDownloadAll flag.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Upserts each downloaded row, then deletes table rows that are missing from the download. The
    ''' upsert loop runs even when eRscMaster already holds messages. The delete pass runs only
    ''' while eRscMaster is empty, so a failed download or upsert leaves existing rows in place
    ''' instead of pruning against an incomplete set.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The log key joins the step name with SyncProcessBatchID, so the Start and End entries of
        ' one run can be matched.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Razer Invoice Download", SyncProcessBatchID), "", "")

        'Download
        Dim oCmd As New SmartCommand("SELECT * FROM AcRazerInvoiceStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        ' The location comes from GetPOSCounterDownload, and only active rows are selected. Every
        ' row this filter leaves out, whether for another location or inactive, is deleted later.
        oCmd.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
        ' A failure of this query is recorded in eRscMaster, and that alone later blocks the
        ' delete pass.
        Dim oDataTable = oCmd.ExecuteDataTable(eRscMaster)

        ' The bar is reset and sized to the row count, so each upsert moves it one step. With zero
        ' rows the maximum is 0 and the loop body never runs.
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, oDataTable.Rows.Count)

        For Each oDataRow As DataRow In oDataTable.Rows
            ' Position is read back from the control and raised by one per row, so after the loop
            ' it equals the row count.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents handles pending window messages between rows, so the progress bar repaints
            ' during a long download.
            Application.DoEvents()

            ' Each row goes in its own stored procedure call, with every column as a parameter.
            ' The 120-second timeout applies to each call separately, not to the whole loop.
            Using oSqlCmd As New SqlCommand() With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcRazerInvoiceStoreAddNewUpdateExists", .CommandTimeout = 120}
                ' ToString on a DBNull column gives an empty string, so null text columns reach
                ' the procedure as empty strings, not SQL NULL.
                oSqlCmd.Parameters.Add("@AcRazerInvoiceStoreID", SqlDbType.NVarChar).Value = oDataRow.Item("AcRazerInvoiceStoreID").ToString
                oSqlCmd.Parameters.Add("@AcRazerInvoiceStoreDesc", SqlDbType.NVarChar).Value = oDataRow.Item("AcRazerInvoiceStoreDesc").ToString
                oSqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = oDataRow.Item("AcCompanyID").ToString
                oSqlCmd.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = oDataRow.Item("AcLocationID").ToString
                oSqlCmd.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = oDataRow.Item("AcTerminalID").ToString
                oSqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = oDataRow.Item("IsActive").ToString
                oSqlCmd.Parameters.Add("@MerchantID", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantID").ToString
                oSqlCmd.Parameters.Add("@MerchantKey", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantKey").ToString
                oSqlCmd.Parameters.Add("@MerchantSecretKey", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantSecretKey").ToString
                oSqlCmd.Parameters.Add("@IsSandBox", SqlDbType.NVarChar).Value = oDataRow.Item("IsSandBox").ToString
                oSqlCmd.Parameters.Add("@ServiceUrlSandbox", SqlDbType.NVarChar).Value = oDataRow.Item("ServiceUrlSandbox").ToString
                oSqlCmd.Parameters.Add("@ServiceUrlProduction", SqlDbType.NVarChar).Value = oDataRow.Item("ServiceUrlProduction").ToString
                oSqlCmd.Parameters.Add("@IsPaymentLinkNeverExpired", SqlDbType.NVarChar).Value = oDataRow.Item("IsPaymentLinkNeverExpired").ToString
                ' Unlike the text columns, this one goes through Convert, which throws on DBNull.
                ' The same holds for CreateDate, EditDate and Stamp, so these columns must hold
                ' values, or the exception ends the sync instead of being added to eRscMaster.
                oSqlCmd.Parameters.Add("@PaymentLinkExpiredInDays", SqlDbType.Int).Value = Convert.ToInt32(oDataRow.Item("PaymentLinkExpiredInDays"))
                oSqlCmd.Parameters.Add("@PaymentLinkEmailSubject", SqlDbType.NVarChar).Value = oDataRow.Item("PaymentLinkEmailSubject").ToString
                oSqlCmd.Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = oDataRow.Item("AcPaymentCode").ToString
                oSqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = oDataRow.Item("CreateBy").ToString
                oSqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oDataRow.Item("CreateDate"))
                oSqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = oDataRow.Item("EditBy").ToString
                oSqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oDataRow.Item("EditDate"))
                oSqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(oDataRow.Item("Stamp"))

                'Execute SqlCommand
                Dim fMessageList As New SmartAccErrMsgList
                ' .Result blocks until the call finishes, so rows are applied one after another in
                ' table order. Failures come back as a message list rather than an exception.
                fMessageList = SmartSQLClient.Instance.ExecuteNonQueryAsync(oSqlCmd).Result
                ' A failed row only adds its message text and the loop moves on to the next row.
                ' The non-empty list then suppresses the delete pass.
                If fMessageList.Count > 0 Then eRscMaster.Add(fMessageList.Text)
            End Using
        Next

        ' Collects one DELETE statement per table ID missing from the download, to be run as a
        ' single batch.
        Dim sb As New Text.StringBuilder
        ' Lists every AcRazerInvoiceStoreID with no location or IsActive filter, so rows for other
        ' locations and inactive rows become deletion candidates.
        Dim fSQLCmd As New SmartSQLClientCommand("SELECT AcRazerInvoiceStoreID FROM AcRazerInvoiceStore")
        Dim fSmartCommand As SmartCommand

        Dim iDataTable = fSQLCmd.ExecuteDataTable(eRscMaster)
        ' Checking here, after the ID query, also covers a failure of that query itself.
        If eRscMaster.Count = 0 Then
            For Each iDataRow As DataRow In iDataTable.Rows
                ' The generated text is used as a DataTable.Select filter, so the membership test
                ' runs in memory against the downloaded rows, not in the database.
                Dim fSmartCommand2 As New SmartCommand("AcRazerInvoiceStoreID = @AcRazerInvoiceStoreID#s")
                fSmartCommand2.SetParameter("AcRazerInvoiceStoreID", iDataRow("AcRazerInvoiceStoreID").ToString)

                ' Example: the table holds IDs A, B and C and the download returns A and C. B
                ' finds no match, so only B gets a DELETE.
                If oDataTable.Select(fSmartCommand2.GenerateScript(False)).Length = 0 Then
                    fSmartCommand = New SmartCommand("DELETE FROM AcRazerInvoiceStore WHERE AcRazerInvoiceStoreID = @AcRazerInvoiceStoreID#s")

                    fSmartCommand.SetParameter("AcRazerInvoiceStoreID", iDataRow("AcRazerInvoiceStoreID").ToString)
                    ' The statement is rendered with the ID written into the SQL text. The batch
                    ' is sent as one plain string, with no parameter collection.
                    sb.AppendLine(fSmartCommand.GenerateScript(fSmartCommand.SQL, False))
                End If
            Next

            ' An empty builder means every table ID was in the download, so no batch is sent.
            If sb.ToString <> String.Empty Then
                Dim fMessageList As New SmartAccErrMsgList
                ' All deletes go in one call, and its messages are merged into eRscMaster the same
                ' way as the upsert messages.
                fMessageList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result
                If fMessageList.Count > 0 Then eRscMaster.Add(fMessageList.Text)
            End If
        End If

        ' The list is shared with the caller, so the End entry can also carry messages that were
        ' already in eRscMaster before this method ran.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Razer Invoice Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Razer Invoice Download", SyncProcessBatchID), "", "")
        End If
    End Sub
End Class

''' <summary>
''' Copies RMS store, merchant service and service-to-stock mapping rows in three steps that share
''' one error list.
''' </summary>
Public Class SyncRazerRMS
    Inherits SmartSync

    ''' <summary>
    ''' Stores the caller's download-all choice in the inherited IsFreshDownloadAll flag.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs store, then service, then mapping. Each step checks eRscMaster before it writes
    ''' anything. Once one step records an error, the later steps still run their select but write
    ''' and delete nothing.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The mapping step filters by the location from GetPOSCounterUpload, while the store step
        ' reads GetPOSCounterDownload itself, so the two steps can use different locations.
        Dim fAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        ' Both version values are compared as strings, not as numbers. If either check fails, the
        ' method returns without syncing or logging anything.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And
           SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
            SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Razer RMS Download", SyncProcessBatchID), "", "")

            RazerRMSStore(pbarMaster, eRscMaster)
            RazerRMSService(pbarMaster, eRscMaster)
            RazerRMSProductMapping(pbarMaster, eRscMaster, fAcLocationID)

            ' The End entry lists every message gathered by all three steps, plus any the caller
            ' passed in.
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Razer RMS Download", SyncProcessBatchID), "", "")
            Else
                SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Razer RMS Download", SyncProcessBatchID), "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same upsert-then-prune pattern as the invoice sync. Here even the upsert loop is
    ''' skipped when eRscMaster already holds messages, including ones from the caller.
    ''' </summary>
    Private Sub RazerRMSStore(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim oCmd As New SmartCommand("SELECT * FROM AcRazerRMSStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
        ' Only active rows for the GetPOSCounterDownload location are pulled, and everything else
        ' in AcRazerRMSStore is pruned below.
        oCmd.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
        Dim oDataTable = oCmd.ExecuteDataTable(eRscMaster)

        'Sync Down
        If eRscMaster.Count = 0 Then
            ' Each step resets the shared bar, so it shows only the current step's rows.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, oDataTable.Rows.Count)

            For Each oDataRow As DataRow In oDataTable.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' Only CreateDate, EditDate and Stamp go through Convert here, so they are the
                ' columns that must not be DBNull.
                Using oSqlCmd As New SqlCommand() With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcRazerRMSStoreAddNewUpdateExists", .CommandTimeout = 120}
                    oSqlCmd.Parameters.Add("@AcRazerRMSStoreID", SqlDbType.NVarChar).Value = oDataRow.Item("AcRazerRMSStoreID").ToString
                    oSqlCmd.Parameters.Add("@AcRazerRMSStoreDesc", SqlDbType.NVarChar).Value = oDataRow.Item("AcRazerRMSStoreDesc").ToString
                    oSqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = oDataRow.Item("AcCompanyID").ToString
                    oSqlCmd.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = oDataRow.Item("AcLocationID").ToString
                    oSqlCmd.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = oDataRow.Item("AcTerminalID").ToString
                    oSqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = oDataRow.Item("IsActive").ToString
                    oSqlCmd.Parameters.Add("@MerchantID", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantID").ToString
                    oSqlCmd.Parameters.Add("@MerchantTerminalID", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantTerminalID").ToString
                    oSqlCmd.Parameters.Add("@MerchantKey", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantKey").ToString
                    oSqlCmd.Parameters.Add("@MerchantVectorKey", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantVectorKey").ToString
                    oSqlCmd.Parameters.Add("@MerchantRefStoreID", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantRefStoreID").ToString
                    oSqlCmd.Parameters.Add("@MerchantTNGTerminalID", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantTNGTerminalID").ToString
                    oSqlCmd.Parameters.Add("@MerchantTNGSecretKey", SqlDbType.NVarChar).Value = oDataRow.Item("MerchantTNGSecretKey").ToString
                    oSqlCmd.Parameters.Add("@IsSandBox", SqlDbType.NVarChar).Value = oDataRow.Item("IsSandBox").ToString
                    oSqlCmd.Parameters.Add("@ServiceUrlSandbox", SqlDbType.NVarChar).Value = oDataRow.Item("ServiceUrlSandbox").ToString
                    oSqlCmd.Parameters.Add("@ServiceUrlProduction", SqlDbType.NVarChar).Value = oDataRow.Item("ServiceUrlProduction").ToString
                    oSqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = oDataRow.Item("CreateBy").ToString
                    oSqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oDataRow.Item("CreateDate"))
                    oSqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = oDataRow.Item("EditBy").ToString
                    oSqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oDataRow.Item("EditDate"))
                    oSqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(oDataRow.Item("Stamp"))

                    'Execute SqlCommand
                    Dim fMessageList As New SmartAccErrMsgList
                    ' Blocks on each call in turn, as in the invoice sync, so store rows are
                    ' written before the service step starts.
                    fMessageList = SmartSQLClient.Instance.ExecuteNonQueryAsync(oSqlCmd).Result
                    If fMessageList.Count > 0 Then eRscMaster.Add(fMessageList.Text)
                End Using
            Next

            Dim sb As New Text.StringBuilder
            ' No location filter here, so RMS store rows belonging to other locations are deleted
            ' as well.
            Dim fSQLCmd As New SmartSQLClientCommand("SELECT AcRazerRMSStoreID FROM AcRazerRMSStore")
            Dim fSmartCommand As SmartCommand

            Dim iDataTable = fSQLCmd.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                For Each iDataRow As DataRow In iDataTable.Rows
                    Dim fSmartCommand2 As New SmartCommand("AcRazerRMSStoreID = @AcRazerRMSStoreID#s")
                    fSmartCommand2.SetParameter("AcRazerRMSStoreID", iDataRow("AcRazerRMSStoreID").ToString)

                    ' A row whose IsActive changed away from 'Y' at the source drops out of the
                    ' download, so it is deleted here rather than updated.
                    If oDataTable.Select(fSmartCommand2.GenerateScript(False)).Length = 0 Then
                        fSmartCommand = New SmartCommand("DELETE FROM AcRazerRMSStore WHERE AcRazerRMSStoreID = @AcRazerRMSStoreID#s")

                        fSmartCommand.SetParameter("AcRazerRMSStoreID", iDataRow("AcRazerRMSStoreID").ToString)
                        sb.AppendLine(fSmartCommand.GenerateScript(fSmartCommand.SQL, False))
                    End If
                Next

                If sb.ToString <> String.Empty Then
                    Dim fMessageList As New SmartAccErrMsgList
                    ' All deletes for this table run as one batch, and their messages join the
                    ' shared list, which stops the service and mapping steps from writing.
                    fMessageList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result
                    If fMessageList.Count > 0 Then eRscMaster.Add(fMessageList.Text)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merchant services have no location filter. The download takes every active row, so pruning
    ''' removes only IDs that are inactive or absent at the source.
    ''' </summary>
    Private Sub RazerRMSService(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim oCmd As New SmartCommand("SELECT * FROM AcRazerMerchantService WHERE IsActive = 'Y'")
        Dim oDataTable = oCmd.ExecuteDataTable(eRscMaster)

        'Sync Down
        If eRscMaster.Count = 0 Then
            ' Reset here even when the store step already filled the bar, so the position starts
            ' at zero again.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, oDataTable.Rows.Count)

            For Each oDataRow As DataRow In oDataTable.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Using oSqlCmd As New SqlCommand() With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcRazerMerchantServiceAddNewUpdateExists", .CommandTimeout = 120}
                    oSqlCmd.Parameters.Add("@AcRazerMerchantServiceID", SqlDbType.NVarChar).Value = oDataRow.Item("AcRazerMerchantServiceID").ToString
                    oSqlCmd.Parameters.Add("@RMSCategory", SqlDbType.NVarChar).Value = oDataRow.Item("RMSCategory").ToString
                    oSqlCmd.Parameters.Add("@RMSCountry", SqlDbType.NVarChar).Value = oDataRow.Item("RMSCountry").ToString
                    oSqlCmd.Parameters.Add("@RMSProductGroup", SqlDbType.NVarChar).Value = oDataRow.Item("RMSProductGroup").ToString
                    oSqlCmd.Parameters.Add("@RMSProductCode", SqlDbType.NVarChar).Value = oDataRow.Item("RMSProductCode").ToString
                    oSqlCmd.Parameters.Add("@RMSProductName", SqlDbType.NVarChar).Value = oDataRow.Item("RMSProductName").ToString
                    ' The three amount columns go through Convert.ToDecimal, which throws on
                    ' DBNull, so they need values just like the dates and Stamp.
                    oSqlCmd.Parameters.Add("@RMSItemPrice", SqlDbType.Decimal).Value = Convert.ToDecimal(oDataRow.Item("RMSItemPrice"))
                    oSqlCmd.Parameters.Add("@BillMinAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(oDataRow.Item("BillMinAmount"))
                    oSqlCmd.Parameters.Add("@BillMaxAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(oDataRow.Item("BillMaxAmount"))
                    oSqlCmd.Parameters.Add("@BillReferenceNo1", SqlDbType.NVarChar).Value = oDataRow.Item("BillReferenceNo1").ToString
                    oSqlCmd.Parameters.Add("@BillReferenceNo2", SqlDbType.NVarChar).Value = oDataRow.Item("BillReferenceNo2").ToString
                    oSqlCmd.Parameters.Add("@BillReferenceNo3", SqlDbType.NVarChar).Value = oDataRow.Item("BillReferenceNo3").ToString
                    oSqlCmd.Parameters.Add("@BillReferenceNo4", SqlDbType.NVarChar).Value = oDataRow.Item("BillReferenceNo4").ToString
                    oSqlCmd.Parameters.Add("@BillPaymentMode", SqlDbType.NVarChar).Value = oDataRow.Item("BillPaymentMode").ToString
                    oSqlCmd.Parameters.Add("@BillAllowBarcodeScan", SqlDbType.NVarChar).Value = oDataRow.Item("BillAllowBarcodeScan").ToString
                    oSqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = oDataRow.Item("IsActive").ToString
                    oSqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = oDataRow.Item("CreateBy").ToString
                    oSqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oDataRow.Item("CreateDate"))
                    oSqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = oDataRow.Item("EditBy").ToString
                    oSqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oDataRow.Item("EditDate"))
                    oSqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(oDataRow.Item("Stamp"))
                    ' The image column is passed without conversion, so DBNull reaches the
                    ' procedure as SQL NULL and byte data goes through unchanged.
                    oSqlCmd.Parameters.Add("@RMSProductGroupDisplayButtonImage", SqlDbType.VarBinary).Value = oDataRow.Item("RMSProductGroupDisplayButtonImage")

                    'Execute SqlCommand
                    Dim fMessageList As New SmartAccErrMsgList
                    ' Each service row is written before the next one starts. The mapping step
                    ' that follows runs only if none of these calls reported an error.
                    fMessageList = SmartSQLClient.Instance.ExecuteNonQueryAsync(oSqlCmd).Result
                    If fMessageList.Count > 0 Then eRscMaster.Add(fMessageList.Text)
                End Using
            Next

            Dim sb As New Text.StringBuilder
            ' The ID list is unfiltered and the download is limited only by IsActive, so the
            ' delete set is exactly the inactive or removed services.
            Dim fSQLCmd As New SmartSQLClientCommand("SELECT AcRazerMerchantServiceID FROM AcRazerMerchantService")
            Dim fSmartCommand As SmartCommand

            Dim iDataTable = fSQLCmd.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                For Each iDataRow As DataRow In iDataTable.Rows
                    Dim fSmartCommand2 As New SmartCommand("AcRazerMerchantServiceID = @AcRazerMerchantServiceID#s")
                    fSmartCommand2.SetParameter("AcRazerMerchantServiceID", iDataRow("AcRazerMerchantServiceID").ToString)

                    ' Example: services S1, S2 and S3 exist and S3 is inactive at the source, so
                    ' the download holds S1 and S2, and only S3 is deleted.
                    If oDataTable.Select(fSmartCommand2.GenerateScript(False)).Length = 0 Then
                        fSmartCommand = New SmartCommand("DELETE FROM AcRazerMerchantService WHERE AcRazerMerchantServiceID = @AcRazerMerchantServiceID#s")

                        fSmartCommand.SetParameter("AcRazerMerchantServiceID", iDataRow("AcRazerMerchantServiceID").ToString)
                        sb.AppendLine(fSmartCommand.GenerateScript(fSmartCommand.SQL, False))
                    End If
                Next

                If sb.ToString <> String.Empty Then
                    Dim fMessageList As New SmartAccErrMsgList
                    fMessageList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result
                    If fMessageList.Count > 0 Then eRscMaster.Add(fMessageList.Text)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pulls the active service-to-stock mappings of the company that owns the given location, then
    ''' prunes every other mapping row.
    ''' </summary>
    Private Sub RazerRMSProductMapping(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, paramAcLocationID As String)
        Dim fAcLocationID As String = paramAcLocationID

        ' The EXISTS subquery finds the company through AcLocation. If the location ID matches no
        ' AcLocation row, the download is empty, and the prune pass then deletes every mapping
        ' row.
        Dim oCmd As New SmartCommand("SELECT a.* FROM AcRazerMerchantServiceAs a Where Exists (Select 1 From AcLocation b Where a.AcCompanyID=b.AcCompanyID And b.AcLocationID=@AcLocationID#s)  AND a.IsActive = 'Y'")
        oCmd.SetParameter("AcLocationID", fAcLocationID)
        Dim oDataTable = oCmd.ExecuteDataTable(eRscMaster)

        'Sync Down
        If eRscMaster.Count = 0 Then
            ' The bar maximum here is the number of mapping rows for the company, not for the
            ' location.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, oDataTable.Rows.Count)

            For Each oDataRow As DataRow In oDataTable.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' Only CreateDate, EditDate and Stamp are converted, so those mapping columns must
                ' not be DBNull.
                Using oSqlCmd As New SqlCommand() With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcRazerMerchantServiceAsAddNewUpdateExists", .CommandTimeout = 120}
                    oSqlCmd.Parameters.Add("@AcRazerMerchantServiceAsID", SqlDbType.NVarChar).Value = oDataRow.Item("AcRazerMerchantServiceAsID").ToString
                    oSqlCmd.Parameters.Add("@AcRazerMerchantServiceID", SqlDbType.NVarChar).Value = oDataRow.Item("AcRazerMerchantServiceID").ToString
                    oSqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = oDataRow.Item("AcCompanyID").ToString
                    oSqlCmd.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = oDataRow.Item("AcStockID").ToString
                    oSqlCmd.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = oDataRow.Item("AcStockUOMID").ToString
                    oSqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = oDataRow.Item("IsActive").ToString
                    oSqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = oDataRow.Item("CreateBy").ToString
                    oSqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oDataRow.Item("CreateDate"))
                    oSqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = oDataRow.Item("EditBy").ToString
                    oSqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(oDataRow.Item("EditDate"))
                    oSqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(oDataRow.Item("Stamp"))

                    'Execute SqlCommand
                    Dim fMessageList As New SmartAccErrMsgList
                    ' A failed mapping row adds its message and the loop continues, but the prune
                    ' pass below is then skipped.
                    fMessageList = SmartSQLClient.Instance.ExecuteNonQueryAsync(oSqlCmd).Result
                    If fMessageList.Count > 0 Then eRscMaster.Add(fMessageList.Text)
                End Using
            Next

            Dim sb As New Text.StringBuilder
            ' This ID list has no company filter, so mappings belonging to other companies are
            ' deleted, leaving only this company's active mappings.
            Dim fSQLCmd As New SmartSQLClientCommand("SELECT AcRazerMerchantServiceAsID FROM AcRazerMerchantServiceAs")
            Dim fSmartCommand As SmartCommand

            Dim iDataTable = fSQLCmd.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                For Each iDataRow As DataRow In iDataTable.Rows
                    Dim fSmartCommand2 As New SmartCommand("AcRazerMerchantServiceAsID = @AcRazerMerchantServiceAsID#s")
                    fSmartCommand2.SetParameter("AcRazerMerchantServiceAsID", iDataRow("AcRazerMerchantServiceAsID").ToString)

                    ' Example: mappings M1 and M2 exist, and the download for this company holds
                    ' only M1, so M2 gets a DELETE.
                    If oDataTable.Select(fSmartCommand2.GenerateScript(False)).Length = 0 Then
                        fSmartCommand = New SmartCommand("DELETE FROM AcRazerMerchantServiceAs WHERE AcRazerMerchantServiceAsID = @AcRazerMerchantServiceAsID#s")

                        fSmartCommand.SetParameter("AcRazerMerchantServiceAsID", iDataRow("AcRazerMerchantServiceAsID").ToString)
                        sb.AppendLine(fSmartCommand.GenerateScript(fSmartCommand.SQL, False))
                    End If
                Next

                If sb.ToString <> String.Empty Then
                    Dim fMessageList As New SmartAccErrMsgList
                    ' Messages from this batch are added after any from the store and service
                    ' steps, so they appear last in the End log entry.
                    fMessageList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result
                    If fMessageList.Count > 0 Then eRscMaster.Add(fMessageList.Text)
                End If
            End If
        End If
    End Sub
End Class
