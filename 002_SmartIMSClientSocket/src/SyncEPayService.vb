' Downloads e-payment service settings in three passes: stores with their terminal details, then
' products, then per-company product mappings. Each set is mirrored onto the database written
' through SmartSQLClient. Each pass reads source rows with SmartCommand and sends every row to an
' add-or-update stored procedure. It then reads the IDs already present through
' SmartSQLClientCommand and deletes any that the download did not include. All passes share one
' error list passed ByRef. Once the list holds a message, every later write in the run is skipped,
' though the source reads still run.
Imports SmartAccLibrary
Imports SmartAccLibrary.General
Imports SmartAccLibrary.Tools
Imports SmartAccLibrary.Common

Public Class SyncEPayService
    Inherits SmartSync

    ''' <summary>
    ''' Only sets the inherited IsFreshDownloadAll flag; no method in this class reads it.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs the passes in a fixed order: stores, products, mappings. Because eRscMaster is shared,
    ''' an error in the store pass stops the product and mapping passes from writing anything. Start
    ''' and end are logged under the inherited SyncProcessBatchID.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The mapping pass filters by this upload counter location. The store pass fetches its own
        ' location from GetPOSCounterDownload, so the two passes may select by different
        ' locations.
        Dim ParamAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload
        ' Both version values are compared as strings with >=. When either check fails, the whole
        ' download is skipped, including its log entries.
        If SmartUpdaterInfo.Instance().POSVersion >= "2026.1 Build 0007" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2026.1 Build 0000 Hotfix 0006" Then
            SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "EPay Service Download", SyncProcessBatchID))
            EPayServiceStore(pbarMaster, eRscMaster)
            EPayServiceProduct(pbarMaster, eRscMaster)
            EPayServiceProductMapping(pbarMaster, eRscMaster, ParamAcLocationID)
            ' When any pass reported errors, the collected error text is appended to the end log
            ' entry. Both branches finish the run, since nothing follows this If.
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance().WriteToLog($"End{vbCrLf}{eRscMaster.Text}", String.Format("{0} ({1})", "EPay Service Download", SyncProcessBatchID))
                Exit Sub
            Else
                SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "EPay Service Download", SyncProcessBatchID))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors active stores that have at least one detail row for the download counter location,
    ''' then replaces each store's detail rows. Stores on the target that were not downloaded are
    ''' removed together with their details.
    ''' </summary>
    Private Sub EPayServiceStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        'Only download Active AcEPayServiceStoreM and AcEPayServiceStoreD
        Dim paramAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterDownload
        Dim d_result As System.Data.DataTable
        ' Keeps a store only if it is active and some AcEPayServiceStoreD row links it to this
        ' location. Stores used only by other locations are therefore left out and later pruned
        ' from the target.
        Dim dCommand As New SmartCommand("SELECT AcEPayServiceStoreMID, AcEPayServiceStoreID, AcEPayServiceStoreDesc, AcCompanyID, AcLocationID, IsActive, MerchantID, CertificateFile, CertificateFileName, CertificatePassword, IsSandBox, ServiceUrlSandbox, ServiceUrlProduction, HostCertificateFile, HostCertificateFileName, CreateBy, CreateDate, EditBy, EditDate, Stamp FROM AcEPayServiceStoreM WHERE IsActive = 'Y' AND EXISTS (SELECT 1 FROM AcEPayServiceStoreD d WHERE d.AcEPayServiceStoreMID = AcEPayServiceStoreM.AcEPayServiceStoreMID AND d.AcLocationID = @AcLocationID#s)")
        dCommand.SetParameter("AcLocationID", paramAcLocationID)
        d_result = dCommand.ExecuteDataTable(eRscMaster)

        'Download all AcEPayServiceStoreD for all active AcEPayServiceStoreM
        Dim d_ResultD As System.Data.DataTable
        ' Loads every detail row for this location under an active store in one query. The loop
        ' below splits them per store in memory instead of querying once per store.
        Dim dCommandD As New SmartCommand("SELECT d.AcEPayServiceStoreDID, d.AcEPayServiceStoreMID, d.AcLocationID, d.AcTerminalID, d.MerchantTerminalID FROM AcEPayServiceStoreD d JOIN AcEPayServiceStoreM m ON m.AcEPayServiceStoreMID = d.AcEPayServiceStoreMID WHERE d.AcLocationID = @AcLocationID#s AND m.IsActive = 'Y'")
        dCommandD.SetParameter("AcLocationID", paramAcLocationID)
        d_ResultD = dCommandD.ExecuteDataTable(eRscMaster)

        ' Any error from either read, or from an earlier pass, skips the whole write phase,
        ' including pruning. This means a failed read never deletes target rows.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum is the number of downloaded stores, and each iteration adds one. With 5
            ' stores the bar goes 1 to 5 and ends full.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, d_result.Rows.Count)
            'Update current table
            For Each rowMaster As DataRow In d_result.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' Lets the form repaint and stay responsive while this loop blocks the UI thread.
                Application.DoEvents()

                Dim AddNewUpdateExistsCommandMaster As New SqlClient.SqlCommand
                AddNewUpdateExistsCommandMaster.CommandType = CommandType.StoredProcedure
                AddNewUpdateExistsCommandMaster.CommandText = "pfSyncAcEPayServiceStoreAddNewUpdateExists"
                ' Each row gets its own command with a 120-second timeout. The Using block
                ' disposes it once that row is sent.
                AddNewUpdateExistsCommandMaster.CommandTimeout = 120

                Using AddNewUpdateExistsCommandMaster
                    With AddNewUpdateExistsCommandMaster
                        .Parameters.Add("@AcEPayServiceStoreMID", SqlDbType.NVarChar).Value = rowMaster("AcEPayServiceStoreMID").ToString
                        .Parameters.Add("@AcEPayServiceStoreID", SqlDbType.NVarChar).Value = rowMaster("AcEPayServiceStoreID").ToString
                        .Parameters.Add("@AcEPayServiceStoreDesc", SqlDbType.NVarChar).Value = rowMaster("AcEPayServiceStoreDesc").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowMaster("AcCompanyID").ToString
                        .Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = rowMaster("AcLocationID").ToString
                        .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = rowMaster("IsActive").ToString
                        .Parameters.Add("@MerchantID", SqlDbType.NVarChar).Value = rowMaster("MerchantID").ToString
                        ' The certificate binaries go through GetRowValue, so a null or absent
                        ' column becomes DBNull instead of failing. The date and Stamp conversions
                        ' below still require non-null values, because Convert throws on DBNull.
                        .Parameters.Add("@CertificateFile", SqlDbType.VarBinary).Value = GetRowValue(rowMaster, "CertificateFile")
                        .Parameters.Add("@CertificateFileName", SqlDbType.NVarChar).Value = rowMaster("CertificateFileName").ToString
                        .Parameters.Add("@CertificatePassword", SqlDbType.NVarChar).Value = rowMaster("CertificatePassword").ToString
                        .Parameters.Add("@IsSandBox", SqlDbType.NVarChar).Value = rowMaster("IsSandBox").ToString
                        .Parameters.Add("@ServiceUrlSandbox", SqlDbType.NVarChar).Value = rowMaster("ServiceUrlSandbox").ToString
                        .Parameters.Add("@ServiceUrlProduction", SqlDbType.NVarChar).Value = rowMaster("ServiceUrlProduction").ToString
                        .Parameters.Add("@HostCertificateFile", SqlDbType.VarBinary).Value = GetRowValue(rowMaster, "HostCertificateFile")
                        .Parameters.Add("@HostCertificateFileName", SqlDbType.NVarChar).Value = rowMaster("HostCertificateFileName").ToString
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = rowMaster("CreateBy").ToString
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowMaster("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = rowMaster("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowMaster("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(rowMaster("Stamp"))

                        Dim eRsc As New SmartAccErrMsgList
                        ' Blocks on the asynchronous call with .Result. Any error text is copied
                        ' into the shared list, which stops this store's detail rewrite and all
                        ' later writes.
                        eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(AddNewUpdateExistsCommandMaster).Result
                        If eRsc.Count > 0 Then
                            eRscMaster.Add(eRsc.Text)
                        End If
                    End With
                End Using

                'Download all AcEPayServiceStoreD grid
                If eRscMaster.Count = 0 Then
                    ' Picks this store's detail rows from the preloaded table. Single quotes in
                    ' the ID are doubled so the DataTable filter expression stays valid.
                    Dim detailRows() As DataRow = d_ResultD.Select(String.Format("AcEPayServiceStoreMID = '{0}'", rowMaster("AcEPayServiceStoreMID").ToString.Replace("'", "''")))
                    Dim strSQL As New System.Text.StringBuilder
                    ' The batch always starts by deleting every target detail row for the store.
                    ' The target then holds exactly the downloaded set, with no leftovers from
                    ' earlier syncs.
                    strSQL.AppendLine("DELETE FROM AcEPayServiceStoreD WHERE AcEPayServiceStoreMID = @AcEPayServiceStoreMID")

                    Dim AddNewUpdateExistsCommandGrid As New SqlClient.SqlCommand
                    AddNewUpdateExistsCommandGrid.CommandType = CommandType.Text
                    AddNewUpdateExistsCommandGrid.CommandTimeout = 120

                    Using AddNewUpdateExistsCommandGrid
                        With AddNewUpdateExistsCommandGrid
                            .Parameters.Add("@AcEPayServiceStoreMID", SqlDbType.NVarChar).Value = rowMaster("AcEPayServiceStoreMID").ToString

                            Dim intCounter As Integer = 0
                            ' Details with a null or empty ID are skipped. If none remain, the
                            ' batch is only the DELETE, which clears the store's details.
                            For intRow As Integer = 0 To detailRows.Length - 1
                                If Not IsDBNull(detailRows(intRow)("AcEPayServiceStoreDID")) _
                                AndAlso detailRows(intRow)("AcEPayServiceStoreDID").ToString <> String.Empty Then
                                    intCounter += 1
                                    Dim currentCounter As Integer = intCounter
                                    ' Parameter names get a running suffix so one command can
                                    ' carry many rows. With two valid details, the text is the
                                    ' DELETE plus INSERTs using @AcEPayServiceStoreDID1 and
                                    ' @AcEPayServiceStoreDID2, each bound below. The suffix counts
                                    ' only inserted rows, so skipped rows leave no gap.
                                    strSQL.AppendFormat("INSERT INTO AcEPayServiceStoreD (AcEPayServiceStoreDID, AcEPayServiceStoreMID, AcLocationID, AcTerminalID, MerchantTerminalID) VALUES (@AcEPayServiceStoreDID{0}, @AcEPayServiceStoreMID{0}, @AcLocationID{0}, @AcTerminalID{0}, @MerchantTerminalID{0})", currentCounter)
                                    strSQL.AppendLine()
                                    .Parameters.Add(String.Format("@AcEPayServiceStoreDID{0}", currentCounter), SqlDbType.NVarChar).Value = detailRows(intRow)("AcEPayServiceStoreDID").ToString
                                    .Parameters.Add(String.Format("@AcEPayServiceStoreMID{0}", currentCounter), SqlDbType.NVarChar).Value = detailRows(intRow)("AcEPayServiceStoreMID").ToString
                                    .Parameters.Add(String.Format("@AcLocationID{0}", currentCounter), SqlDbType.NVarChar).Value = detailRows(intRow)("AcLocationID").ToString
                                    .Parameters.Add(String.Format("@AcTerminalID{0}", currentCounter), SqlDbType.NVarChar).Value = detailRows(intRow)("AcTerminalID").ToString
                                    .Parameters.Add(String.Format("@MerchantTerminalID{0}", currentCounter), SqlDbType.NVarChar).Value = detailRows(intRow)("MerchantTerminalID").ToString
                                End If
                            Next
                            ' The text is set only after the loop, once every INSERT line and
                            ' parameter has been added. The delete and the inserts then go out as
                            ' one batch.
                            .CommandText = strSQL.ToString

                            Dim eRsc As New SmartAccErrMsgList
                            ' Errors from the detail batch also go into the shared list. Later
                            ' stores in this loop then skip their detail rewrite, though their
                            ' store upserts still run.
                            eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(AddNewUpdateExistsCommandGrid).Result
                            If eRsc.Count > 0 Then
                                eRscMaster.Add(eRsc.Text)
                            End If
                        End With
                    End Using
                End If
            Next

            'Check the existing Master
            Dim strSQL1 As New System.Text.StringBuilder
            ' Reads every store ID now on the target, including rows just upserted, to find the
            ' ones the download no longer contains.
            Dim dCommand1 As New SmartSQLClientCommand("SELECT AcEPayServiceStoreMID FROM AcEPayServiceStoreM")
            Dim d_result1 As System.Data.DataTable = dCommand1.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then
                For Each row As DataRow In d_result1.Rows
                    ' This is not run as SQL. GenerateScript(False) turns it into a filter
                    ' expression for DataTable.Select on the downloaded stores.
                    Dim dCommand2 As New SmartCommand("AcEPayServiceStoreMID = @AcEPayServiceStoreMID#s")
                    dCommand2.SetParameter("AcEPayServiceStoreMID", row("AcEPayServiceStoreMID").ToString)
                    ' A target ID with no match in the download is scheduled for deletion. This
                    ' covers inactive stores and stores without a detail row for this location.
                    If d_result.Select(dCommand2.GenerateScript(False)).Length = 0 Then
                        Dim dCommand3 As New SmartCommand("DELETE FROM AcEPayServiceStoreM WHERE AcEPayServiceStoreMID = @AcEPayServiceStoreMID#s")
                        dCommand3.SetParameter("AcEPayServiceStoreMID", row("AcEPayServiceStoreMID").ToString)
                        strSQL1.AppendLine(dCommand3.GenerateScript(dCommand3.SQL, False))

                        ' Its detail rows are deleted too, so no orphaned details remain for a
                        ' removed store.
                        Dim dCommand4 As New SmartCommand("DELETE FROM AcEPayServiceStoreD WHERE AcEPayServiceStoreMID = @AcEPayServiceStoreMID#s")
                        dCommand4.SetParameter("AcEPayServiceStoreMID", row("AcEPayServiceStoreMID").ToString)
                        strSQL1.AppendLine(dCommand4.GenerateScript(dCommand4.SQL, False))
                    End If
                Next
                ' All deletions are collected into one script and sent in a single call. When
                ' nothing needs removing, no call is made.
                If strSQL1.ToString <> String.Empty Then
                    Dim eRsc As New SmartAccErrMsgList
                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(strSQL1.ToString).Result
                    If eRsc.Count > 0 Then
                        eRscMaster.Add(eRsc.Text)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns DBNull.Value when the row is Nothing, the column is absent or the value is null.
    ''' Otherwise it returns the raw value, so binary columns reach VarBinary parameters unchanged.
    ''' </summary>
    Private Function GetRowValue(ByVal row As DataRow, ByVal columnName As String) As Object
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return DBNull.Value
        End If
        Return row(columnName)
    End Function

    ''' <summary>
    ''' Mirrors every active product, with no location or company filter. Target products not in the
    ''' download are deleted.
    ''' </summary>
    Private Sub EPayServiceProduct(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        'Only IsActive = 'Y'
        Dim d_result As System.Data.DataTable
        ' SELECT * is used, so every column named below must exist in the source table, or the
        ' DataRow lookup throws.
        Dim dCommand As New SmartCommand("SELECT * FROM AcEPayServiceProduct WHERE IsActive = 'Y'")
        d_result = dCommand.ExecuteDataTable(eRscMaster)

        ' Skipped entirely if the store pass or this read left any error in the shared list.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, d_result.Rows.Count)
            'Update current table
            For Each row As DataRow In d_result.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim AddNewUpdateExistsCommand1 As New SqlClient.SqlCommand
                AddNewUpdateExistsCommand1.CommandType = CommandType.StoredProcedure
                AddNewUpdateExistsCommand1.CommandText = "pfSyncAcEPayServiceProductAddNewUpdateExists"
                AddNewUpdateExistsCommand1.CommandTimeout = 120

                Using AddNewUpdateExistsCommand1
                    With AddNewUpdateExistsCommand1
                        .Parameters.Add("@AcEPayServiceProductID", SqlDbType.NVarChar).Value = row("AcEPayServiceProductID").ToString
                        .Parameters.Add("@EPayCategory", SqlDbType.NVarChar).Value = row("EPayCategory").ToString
                        .Parameters.Add("@EPayCountry", SqlDbType.NVarChar).Value = row("EPayCountry").ToString
                        .Parameters.Add("@EPayProductGroup", SqlDbType.NVarChar).Value = row("EPayProductGroup").ToString
                        .Parameters.Add("@EPayProductGroupName", SqlDbType.NVarChar).Value = row("EPayProductGroupName").ToString
                        .Parameters.Add("@EPayProductCode", SqlDbType.NVarChar).Value = row("EPayProductCode").ToString
                        .Parameters.Add("@EPayProductName", SqlDbType.NVarChar).Value = row("EPayProductName").ToString
                        .Parameters.Add("@EPayItemPriceInCentRemark", SqlDbType.NVarChar).Value = row("EPayItemPriceInCentRemark").ToString
                        ' The price and bill limits go through Convert.ToDecimal, so these columns
                        ' must not be null in active products.
                        .Parameters.Add("@EPayItemPrice", SqlDbType.Decimal).Value = Convert.ToDecimal(row("EPayItemPrice"))
                        .Parameters.Add("@BillMinAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(row("BillMinAmount"))
                        .Parameters.Add("@BillMaxAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(row("BillMaxAmount"))
                        .Parameters.Add("@EPayTxnType", SqlDbType.NVarChar).Value = row("EPayTxnType").ToString
                        .Parameters.Add("@BillReferenceNo1", SqlDbType.NVarChar).Value = row("BillReferenceNo1").ToString
                        .Parameters.Add("@BillReferenceNo2", SqlDbType.NVarChar).Value = row("BillReferenceNo2").ToString
                        .Parameters.Add("@BillReferenceNo3", SqlDbType.NVarChar).Value = row("BillReferenceNo3").ToString
                        .Parameters.Add("@BillReferenceNo4", SqlDbType.NVarChar).Value = row("BillReferenceNo4").ToString
                        .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = row("IsActive").ToString
                        ' Passed straight from the row, unlike the store certificates. A null
                        ' image arrives as DBNull, but a missing column would throw.
                        .Parameters.Add("@EPayProductGroupDisplayButtonImage", SqlDbType.VarBinary).Value = row("EPayProductGroupDisplayButtonImage")
                        .Parameters.Add("@DocumentRemark", SqlDbType.NVarChar).Value = row("DocumentRemark").ToString
                        .Parameters.Add("@ExtraRemark1", SqlDbType.NVarChar).Value = row("ExtraRemark1").ToString
                        .Parameters.Add("@ExtraRemark2", SqlDbType.NVarChar).Value = row("ExtraRemark2").ToString
                        .Parameters.Add("@ExtraRemark3", SqlDbType.NVarChar).Value = row("ExtraRemark3").ToString
                        .Parameters.Add("@ExtraRemark4", SqlDbType.NVarChar).Value = row("ExtraRemark4").ToString
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy").ToString
                        ' Dates and Stamp are converted directly; a null in any of them throws and
                        ' ends the whole run.
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row("Stamp"))

                        Dim eRsc As New SmartAccErrMsgList
                        eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(AddNewUpdateExistsCommand1).Result
                        If eRsc.Count > 0 Then
                            eRscMaster.Add(eRsc.Text)
                        End If
                    End With
                End Using
            Next

            'Check the existing row
            Dim strSQL1 As New System.Text.StringBuilder

            ' Reads all product IDs on the target so those missing from the active download can be
            ' removed.
            Dim dCommand1 As New SmartSQLClientCommand("SELECT AcEPayServiceProductID FROM AcEPayServiceProduct")
            Dim d_result1 As System.Data.DataTable = dCommand1.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then
                For Each row As DataRow In d_result1.Rows
                    Dim dCommand2 As New SmartCommand("AcEPayServiceProductID = @AcEPayServiceProductID#s")
                    dCommand2.SetParameter("AcEPayServiceProductID", row("AcEPayServiceProductID").ToString)
                    ' An ID absent from the downloaded active set is scheduled for deletion.
                    ' Products switched to inactive at the source are therefore removed here.
                    If d_result.Select(dCommand2.GenerateScript(False)).Length = 0 Then
                        Dim dCommand3 As New SmartCommand("DELETE FROM AcEPayServiceProduct WHERE AcEPayServiceProductID = @AcEPayServiceProductID#s")
                        dCommand3.SetParameter("AcEPayServiceProductID", row("AcEPayServiceProductID").ToString)
                        strSQL1.AppendLine(dCommand3.GenerateScript(dCommand3.SQL, False))
                    End If
                Next
                ' All product deletions run as one script, and only when at least one is needed.
                If strSQL1.ToString <> String.Empty Then
                    Dim eRsc As New SmartAccErrMsgList
                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(strSQL1.ToString).Result
                    If eRsc.Count > 0 Then
                        eRscMaster.Add(eRsc.Text)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors active product mappings for the company that owns the given location, then prunes
    ''' the mappings the download did not include.
    ''' </summary>
    Private Sub EPayServiceProductMapping(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal paramAcLocationID As String)
        'Only IsActive = 'Y'
        Dim d_result As System.Data.DataTable
        ' Keeps a mapping when its AcCompanyID matches that location's company in AcLocation. An
        ' unknown location yields no rows, and pruning then deletes every target mapping.
        Dim dCommand As New SmartCommand("SELECT a.* FROM AcEPayServiceProductAs a Where Exists (Select 1 From AcLocation b Where a.AcCompanyID=b.AcCompanyID And b.AcLocationID=@AcLocationID#s)  AND a.IsActive = 'Y'")
        dCommand.SetParameter("AcLocationID", paramAcLocationID)
        d_result = dCommand.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' Resets the same progress bar that the earlier passes used, so it restarts at 0 with
            ' this pass's row count.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, d_result.Rows.Count)
            'Update current table
            For Each rowMaster As DataRow In d_result.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim AddNewUpdateExistsCommandMaster As New SqlClient.SqlCommand
                AddNewUpdateExistsCommandMaster.CommandType = CommandType.StoredProcedure
                AddNewUpdateExistsCommandMaster.CommandText = "pfSyncAcEPayServiceProductAsAddNewUpdateExists"
                AddNewUpdateExistsCommandMaster.CommandTimeout = 120

                Using AddNewUpdateExistsCommandMaster
                    With AddNewUpdateExistsCommandMaster
                        ' One stored-procedure call per mapping, linking a product to a stock item
                        ' and unit. Dates and Stamp must be non-null, as in the other passes.
                        .Parameters.Add("@AcEPayServiceProductAsID", SqlDbType.NVarChar).Value = rowMaster("AcEPayServiceProductAsID").ToString
                        .Parameters.Add("@AcEPayServiceProductID", SqlDbType.NVarChar).Value = rowMaster("AcEPayServiceProductID").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowMaster("AcCompanyID").ToString
                        .Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = rowMaster("AcStockID").ToString
                        .Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = rowMaster("AcStockUOMID").ToString
                        .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = rowMaster("IsActive").ToString
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = rowMaster("CreateBy").ToString
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowMaster("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = rowMaster("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowMaster("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(rowMaster("Stamp"))

                        Dim eRsc As New SmartAccErrMsgList
                        eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(AddNewUpdateExistsCommandMaster).Result
                        If eRsc.Count > 0 Then
                            eRscMaster.Add(eRsc.Text)
                        End If
                    End With
                End Using
            Next

            'Check the existing Master
            Dim strSQL1 As New System.Text.StringBuilder
            ' Reads all mapping IDs on the target. Mappings for other companies are not in the
            ' download, so they are deleted as well.
            Dim dCommand1 As New SmartSQLClientCommand("SELECT AcEPayServiceProductAsID FROM AcEPayServiceProductAs")
            Dim d_result1 As System.Data.DataTable = dCommand1.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then
                For Each row As DataRow In d_result1.Rows
                    Dim dCommand2 As New SmartCommand("AcEPayServiceProductAsID = @AcEPayServiceProductAsID#s")
                    dCommand2.SetParameter("AcEPayServiceProductAsID", row("AcEPayServiceProductAsID").ToString)
                    ' The downloaded table serves as the keep list; any target mapping it lacks is
                    ' queued for removal.
                    If d_result.Select(dCommand2.GenerateScript(False)).Length = 0 Then
                        Dim dCommand3 As New SmartCommand("DELETE FROM AcEPayServiceProductAs WHERE AcEPayServiceProductAsID = @AcEPayServiceProductAsID#s")
                        dCommand3.SetParameter("AcEPayServiceProductAsID", row("AcEPayServiceProductAsID").ToString)
                        strSQL1.AppendLine(dCommand3.GenerateScript(dCommand3.SQL, False))
                    End If
                Next
                ' Sends all mapping deletions in one call, and only when the script is not empty.
                ' Any error is added to the shared list and shows in the end log entry.
                If strSQL1.ToString <> String.Empty Then
                    Dim eRsc As New SmartAccErrMsgList
                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(strSQL1.ToString).Result
                    If eRsc.Count > 0 Then
                        eRscMaster.Add(eRsc.Text)
                    End If
                End If
            End If
        End If
    End Sub

End Class
