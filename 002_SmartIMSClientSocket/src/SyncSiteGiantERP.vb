''' <summary>
''' Copies SiteGiant ERP setup data for the POS counter's company into local tables, but only when
''' the installed POS and module versions pass a check. SynchronizeData first copies the
''' member-for-POS flag into SysSetting and upserts the active stores. On newer POS builds it then
''' runs four table syncs in a fixed order: items, item warehouses, products and product variants.
''' Each table sync reads source rows through SmartCommand and upserts every row with a stored
''' procedure sent through SmartSQLClient. It then deletes local rows whose key is missing from the
''' rows just read. Every step after the setting copy checks one error list shared ByRef and skips
''' its work once that list holds any message, while a DevExpress bar and label show progress.
''' </summary>
Public Class SyncSiteGiantERP
    Inherits SmartSync

    ''' <summary>
    ''' Stores the caller's choice in the inherited IsFreshDownloadAll member. Nothing is synced
    ''' until SynchronizeData is called.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs the whole SiteGiant download on the calling thread. Errors from every step are appended
    ''' to eRscMaster, which the caller gets back and which also goes into the closing log entry.
    ''' When the version check fails, nothing is logged or changed and eRscMaster comes back as it
    ''' was passed in.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Called before any query runs. Its return value is not kept. The company that each later
        ' query filters on comes from GetPOSCounterCompanyUpload on the same instance.
        SmartSQLClient.Instance.GetPOSCounterUpload()

        ' Both checks compare strings, not parsed versions, because VB's >= on String orders them
        ' character by character. The zero-padded build numbers decide the order only when the
        ' leading parts match. For example, "2025.3 Build 0012" passes the first check because, at
        ' the first character that differs, '1' sorts after '0'.
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.3 Build 0007" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0008" Then
            ' The Start entry and both forms of the End entry use the same title, built from
            ' SyncProcessBatchID, so the log records of one run carry one batch ID.
            SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Download SiteGiant ERP Setting", SyncProcessBatchID), "", "")
            ' This step reads with its own error list, so it runs even if eRscMaster arrives
            ' non-empty. If eRscMaster was already non-empty, or this step adds a message, the
            ' store step and every later step find a non-empty list and skip their work.
            Sync_AcCompanySystemSetting_IsEnableSiteGiantMemberForPOS(pbarMaster, lblProgressStatus, eRscMaster)
            SiteGiantERPStore(pbarMaster, lblProgressStatus, eRscMaster)

            ' The four item and product tables sync only on this newer POS build, using the same
            ' string comparison as the outer check. Items run before their warehouse rows and
            ' products before their variants. Each call reads its own source set, and an error
            ' recorded by one makes each later call skip.
            If SmartUpdaterInfo.Instance.POSVersion >= "2026.1 Build 0010" Then
                SiteGiantERPItemM(pbarMaster, lblProgressStatus, eRscMaster)
                SiteGiantERPItemD(pbarMaster, lblProgressStatus, eRscMaster)
                SiteGiantERPProductM(pbarMaster, lblProgressStatus, eRscMaster)
                SiteGiantERPProductVariant(pbarMaster, lblProgressStatus, eRscMaster)
            End If

            ' When any step failed, the End entry carries the accumulated error text, so one log
            ' record shows every message from the run.
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog("End" + vbCrLf + eRscMaster.Text, String.Format("{0} ({1})", "Download SiteGiant ERP Setting", SyncProcessBatchID), "", "")
            Else
                SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Download SiteGiant ERP Setting", SyncProcessBatchID), "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Upserts each active store of the counter's company through
    ''' pfSyncAcSiteGiantERPStoreAddNewUpdateExists. The source query keeps only IsActive = 'Y', so
    ''' stores switched off at the source are not sent. Unlike the table syncs below, this method
    ''' has no removal pass, so no local store row is deleted here.
    ''' </summary>
    Private Sub SiteGiantERPStore(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' SELECT * returns whatever columns the table has. Every column the loop reads by name
        ' must exist in the result, or the DataRow indexer throws.
        Dim smartCommand As New SmartCommand("SELECT * FROM AcSiteGiantERPStore WHERE AcCompanyID = @AcCompanyID#s AND IsActive = 'Y'")
        smartCommand.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        Dim dtMaster As DataTable = smartCommand.ExecuteDataTable(eRscMaster)
        ' This check reads the shared list. An error recorded by any earlier step therefore skips
        ' this method even when the read itself succeeded.
        If eRscMaster.Count = 0 Then
            ' The bar is reset to 0 and its maximum set to the row count, so one step per row
            ' brings it to the maximum at the end of the loop. With zero rows, the bar stays at 0
            ' and the loop body never runs.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaster.Rows.Count)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying SiteGiant Setup Store ..."))
            ' DoEvents lets the form repaint the new label and bar now, because the loop below
            ' keeps the calling thread busy until it ends.
            Application.DoEvents()

            For Each drMaster As DataRow In dtMaster.Rows
                ' The next position is read back from the control itself. The bar must be reset to
                ' 0 before the loop, or the count would not line up with the rows.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' A new command is built for each row. No connection is set here: the finished
                ' command goes to SmartSQLClient.Instance.ExecuteNonQueryAsync, and the Using
                ' block disposes it after that call returns.
                Dim cmMaster As New SqlClient.SqlCommand
                cmMaster.CommandType = System.Data.CommandType.StoredProcedure
                cmMaster.CommandText = "pfSyncAcSiteGiantERPStoreAddNewUpdateExists"
                ' CommandTimeout is in seconds, so a single row's procedure call may run up to two
                ' minutes before it times out.
                cmMaster.CommandTimeout = 120

                Using cmMaster
                    With cmMaster
                        ' String columns go through ToString, which turns DBNull into an empty
                        ' string rather than NULL. A column missing from the row throws instead.
                        .Parameters.Add("@AcSiteGiantERPStoreID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPStoreID").ToString
                        .Parameters.Add("@AcSiteGiantERPStoreDesc", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPStoreDesc").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drMaster("AcCompanyID").ToString
                        .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drMaster("IsActive").ToString
                        .Parameters.Add("@StoreEmail", SqlDbType.NVarChar).Value = drMaster("StoreEmail").ToString
                        .Parameters.Add("@SecretKey", SqlDbType.NVarChar).Value = drMaster("SecretKey").ToString
                        .Parameters.Add("@PartnerToken", SqlDbType.NVarChar).Value = drMaster("PartnerToken").ToString
                        .Parameters.Add("@AccessToken", SqlDbType.NVarChar).Value = drMaster("AccessToken").ToString
                        ' Convert.ToDateTime throws on DBNull. A store row with a null
                        ' SGE_EffectiveDate, CreateDate or EditDate therefore raises an exception
                        ' out of SynchronizeData instead of adding a message to eRscMaster.
                        .Parameters.Add("@SGE_EffectiveDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drMaster("SGE_EffectiveDate"))
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster("CreateBy").ToString
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drMaster("CreateDate"))
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster("EditBy").ToString
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drMaster("EditDate"))
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drMaster("Stamp"))

                        Dim eRscTmp As New SmartAccErrMsgList
                        ' Result blocks until the task finishes. A failed row only adds its
                        ' message and the loop moves on to the next store, but the non-empty list
                        ' then makes every later step skip.
                        eRscTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmMaster).Result
                        If eRscTmp.Count > 0 Then eRscMaster.Add(eRscTmp.Text)
                    End With
                End Using
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the company's IsEnableSiteGiantMemberForPOS value into SysSetting. The UPDATE has no
    ''' WHERE clause, so each source row overwrites that column on every SysSetting row. If the
    ''' company has several setting rows the last one read wins, and if it has none, SysSetting is
    ''' left untouched.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableSiteGiantMemberForPOS(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting system default value (IsEnableSiteGiantMemberForPOS)...")
        Dim dtSelect As System.Data.DataTable
        ' With As New in a multi-name declaration, VB gives ersc and erscOut each a separate new
        ' list.
        Dim ersc, erscOut As New SmartAccErrMsgList
        Dim smartCommand As New SmartCommand("SELECT IsEnableSiteGiantMemberForPOS  From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
        smartCommand.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        ' The read uses its own list, not erscMaster, so an error already in the caller's list
        ' does not stop this step.
        dtSelect = smartCommand.ExecuteDataTable(ersc)

        If ersc.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying system default value (IsEnableSiteGiantMemberForPOS)...")
            For Each drFrom As System.Data.DataRow In dtSelect.Rows
                Dim sql As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableSiteGiantMemberForPOS = @IsEnableSiteGiantMemberForPOS#s ")
                ' ToString makes a DBNull source value an empty string, so a null flag is written
                ' as empty text rather than NULL.
                sql.SetParameter("IsEnableSiteGiantMemberForPOS", drFrom("IsEnableSiteGiantMemberForPOS").ToString)
                ' Messages from the update are read from erscOut, a single list reused for every
                ' row of the loop.
                sql.ExecuteNonQueryCommandAsync(erscOut)
                If erscOut.Count > 0 Then erscMaster.Add(erscOut.Text)
            Next

        Else
            ' On a failed read only the message is passed on, and SysSetting is left as it was.
            erscMaster.Add(ersc.Text)

        End If

    End Sub

    Private Function DbVal(oRow As DataRow, strColumn As String) As Object
        If oRow Is Nothing Then
            Return DBNull.Value
        ElseIf Not oRow.Table.Columns.Contains(strColumn) Then
            Return DBNull.Value
        ElseIf IsDBNull(oRow(strColumn)) Then
            Return DBNull.Value
        Else
            Return oRow(strColumn)
        End If
    End Function

    ''' <summary>
    ''' Mirrors the company's SiteGiant items in two passes. It first upserts every row returned by
    ''' pfSyncAcSiteGiantERPItemMSelect. It then deletes local AcSiteGiantERPItemM rows whose store,
    ''' company and SGE_Item_ID no longer appear in that result. The removal pass compares against
    ''' dtMaster, so dtMaster must still hold the complete download when that pass runs.
    ''' </summary>
    Private Sub SiteGiantERPItemM(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim eRscTmp As SmartAccErrMsgList
        Dim smartCommand As New SmartCommand("Exec pfSyncAcSiteGiantERPItemMSelect @AcCompanyID#s")
        smartCommand.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        ' Read errors go straight into the shared list. When the read records one, the check below
        ' skips both the upsert and the removal, so a failed read leads to no deletes.
        Dim dtMaster As DataTable = smartCommand.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaster.Rows.Count)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying SiteGiant ERP Item ..."))
            Application.DoEvents()

            For Each drMaster As DataRow In dtMaster.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cmMaster As New SqlClient.SqlCommand
                cmMaster.CommandType = System.Data.CommandType.StoredProcedure
                cmMaster.CommandText = "pfSyncAcSiteGiantERPItemMAddNewUpdateExists"
                cmMaster.CommandTimeout = 120

                Using cmMaster
                    With cmMaster
                        .Parameters.Add("@AcSiteGiantERPItemMID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPItemMID").ToString
                        .Parameters.Add("@AcSiteGiantERPStoreID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPStoreID").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drMaster("AcCompanyID").ToString
                        ' Optional columns go through DbVal and become NULL when absent or null.
                        ' Key, name, SKU, price and stock-total columns use ToString or Convert,
                        ' so they must be present, and Convert throws on DBNull.
                        .Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = DbVal(drMaster, "AcStockID")
                        .Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = DbVal(drMaster, "AcStockUOMID")
                        ' Convert.ToInt64 throws on DBNull or a non-numeric value, so every item
                        ' row needs an SGE_Item_ID. This ID is also one of the three keys the
                        ' removal pass matches on.
                        .Parameters.Add("@SGE_Item_ID", SqlDbType.BigInt).Value = Convert.ToInt64(drMaster("SGE_Item_ID"))
                        .Parameters.Add("@SGE_Item_Name", SqlDbType.NVarChar).Value = drMaster("SGE_Item_Name").ToString
                        .Parameters.Add("@SGE_iSKU", SqlDbType.NVarChar).Value = drMaster("SGE_iSKU").ToString
                        .Parameters.Add("@SGE_Parent_iSKU", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Parent_iSKU")
                        .Parameters.Add("@SGE_iSKU_Item", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_iSKU_Item")
                        .Parameters.Add("@SGE_Image_URL", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Image_URL")
                        .Parameters.Add("@SGE_Thumbnail_URL", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Thumbnail_URL")
                        .Parameters.Add("@SGE_Full_Image_URL", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Full_Image_URL")
                        .Parameters.Add("@SGE_Cost_Price", SqlDbType.Decimal).Value = Convert.ToDecimal(drMaster("SGE_Cost_Price"))
                        .Parameters.Add("@SGE_Price", SqlDbType.Decimal).Value = Convert.ToDecimal(drMaster("SGE_Price"))
                        .Parameters.Add("@SGE_Dimension_Length", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Dimension_Length")
                        .Parameters.Add("@SGE_Dimension_Width", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Dimension_Width")
                        .Parameters.Add("@SGE_Dimension_Height", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Dimension_Height")
                        .Parameters.Add("@SGE_Weight", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Weight")
                        .Parameters.Add("@SGE_Weight_Title", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Weight_Title")
                        .Parameters.Add("@SGE_Weight_Unit", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Weight_Unit")
                        ' The per-status warehouse totals may be NULL. SGE_Total_Available_Stock
                        ' further down is converted and must be present.
                        .Parameters.Add("@SGE_TotalWarehouseQuantity_Available_Stock", SqlDbType.Int).Value = DbVal(drMaster, "SGE_TotalWarehouseQuantity_Available_Stock")
                        .Parameters.Add("@SGE_TotalWarehouseQuantity_Sellable_Stock", SqlDbType.Int).Value = DbVal(drMaster, "SGE_TotalWarehouseQuantity_Sellable_Stock")
                        .Parameters.Add("@SGE_TotalWarehouseQuantity_Non_Sellable_Stock", SqlDbType.Int).Value = DbVal(drMaster, "SGE_TotalWarehouseQuantity_Non_Sellable_Stock")
                        .Parameters.Add("@SGE_TotalWarehouseQuantity_Allocated_Stock", SqlDbType.Int).Value = DbVal(drMaster, "SGE_TotalWarehouseQuantity_Allocated_Stock")
                        .Parameters.Add("@SGE_TotalWarehouseQuantity_Non_Sellable_Allocated_Stock", SqlDbType.Int).Value = DbVal(drMaster, "SGE_TotalWarehouseQuantity_Non_Sellable_Allocated_Stock")
                        .Parameters.Add("@SGE_TotalWarehouseQuantity_Campaign_Stock", SqlDbType.Int).Value = DbVal(drMaster, "SGE_TotalWarehouseQuantity_Campaign_Stock")
                        .Parameters.Add("@SGE_TotalWarehouseQuantity_Reserved_Stock", SqlDbType.Int).Value = DbVal(drMaster, "SGE_TotalWarehouseQuantity_Reserved_Stock")
                        .Parameters.Add("@SGE_Total_Available_Stock", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Total_Available_Stock"))
                        .Parameters.Add("@SGE_Is_Kit", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Is_Kit")
                        .Parameters.Add("@SGE_Status", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Status")
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = DbVal(drMaster, "CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = DbVal(drMaster, "CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = DbVal(drMaster, "EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = DbVal(drMaster, "EditDate")
                        ' Stamp is read with Convert.ToInt32 in every table this class syncs, so a
                        ' null Stamp throws in each of them.
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drMaster("Stamp"))

                        eRscTmp = New SmartAccErrMsgList
                        eRscTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmMaster).Result
                        ' A failed item row adds its message and the loop continues. The existence
                        ' read below still runs, but its check then finds the list non-empty and
                        ' skips the removal, so no deletes follow a failed upsert.
                        If eRscTmp.Count > 0 Then eRscMaster.Add(eRscTmp.Text)

                    End With
                End Using

            Next

            ' Removal pass: each local item row of the company is looked up in the downloaded
            ' dtMaster by store, company and SGE_Item_ID. For example, with downloaded IDs 101 and
            ' 102 in one store and local rows 101, 102 and 103, only 103 finds no match and is
            ' deleted.
            Dim dtExists As DataTable
            Dim smartCommandSelectExists As New SmartSQLClientCommand("Select AcSiteGiantERPStoreID, AcCompanyID, SGE_Item_ID From AcSiteGiantERPItemM Where AcCompanyID=@AcCompanyID#s")
            smartCommandSelectExists.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            ' Only the key columns are fetched, because this pass only compares keys. The result
            ' is used only while the shared list is still empty.
            dtExists = smartCommandSelectExists.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing deleted SiteGiant ERP Item ..."))
                ' The bar is reset and sized again, this time to the number of local rows being
                ' checked, not the number downloaded.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtExists.Rows.Count)

                For Each drExists As DataRow In dtExists.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The filter is written with the same placeholder syntax as the SQL commands.
                    ' GenerateScript renders it to literal text for use as a DataTable.Select
                    ' expression on dtMaster, so each column it names must exist in the downloaded
                    ' result.
                    Dim smartCommandFilter As New SmartCommand("AcSiteGiantERPStoreID=@AcSiteGiantERPStoreID#s And AcCompanyID=@AcCompanyID#s And SGE_Item_ID=@SGE_Item_ID#n")
                    smartCommandFilter.SetParameter("AcSiteGiantERPStoreID", drExists("AcSiteGiantERPStoreID").ToString)
                    smartCommandFilter.SetParameter("AcCompanyID", drExists("AcCompanyID").ToString)
                    smartCommandFilter.SetParameter("SGE_Item_ID", Convert.ToInt64(drExists("SGE_Item_ID")))
                    Dim strFilter As String = smartCommandFilter.GenerateScript(smartCommandFilter.SQL, False)
                    ' Select returns an empty array when no downloaded row has this key. One or
                    ' more matches keep the local row.
                    Dim drDownloaded As DataRow() = dtMaster.Select(strFilter)

                    If drDownloaded.Length = 0 Then
                        ' The delete uses the same three keys as the filter, so it removes every
                        ' local row sharing the unmatched key.
                        Dim dc As New SmartSQLClientCommand("Delete From AcSiteGiantERPItemM Where AcSiteGiantERPStoreID=@AcSiteGiantERPStoreID#s And AcCompanyID=@AcCompanyID#s And SGE_Item_ID=@SGE_Item_ID#n")

                        dc.SetParameter("AcSiteGiantERPStoreID", drExists("AcSiteGiantERPStoreID").ToString)
                        dc.SetParameter("AcCompanyID", drExists("AcCompanyID").ToString)
                        dc.SetParameter("SGE_Item_ID", Convert.ToInt64(drExists("SGE_Item_ID")))

                        Dim eRscDelete As New SmartAccErrMsgList
                        ' The delete is sent as script text rendered by GenerateScript, and Result
                        ' waits for it to finish before the next local row is checked.
                        eRscDelete = SmartSQLClient.Instance.ExecuteNonQueryAsync(dc.GenerateScript(dc.SQL)).Result
                        ' A failed delete adds its message, and the loop still goes on to check
                        ' the remaining rows.
                        If eRscDelete.Count > 0 Then eRscMaster.Add(eRscDelete.Text)
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Mirrors per-warehouse stock rows for each item. It upserts every row from
    ''' pfSyncAcSiteGiantERPItemDSelect, then deletes local AcSiteGiantERPItemD rows whose store,
    ''' company, item and warehouse key is missing from that result. The error rules are the same as
    ''' in SiteGiantERPItemM, with SGE_Warehouse_ID added to the key.
    ''' </summary>
    Private Sub SiteGiantERPItemD(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim eRscTmp As SmartAccErrMsgList
        Dim smartCommand As New SmartCommand("Exec pfSyncAcSiteGiantERPItemDSelect @AcCompanyID#s")
        smartCommand.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        Dim dtMaster As DataTable = smartCommand.ExecuteDataTable(eRscMaster)
        ' Runs only if the item step left the shared list empty, because this is the same list.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaster.Rows.Count)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying SiteGiant ERP Item Warehouse ..."))
            Application.DoEvents()

            For Each drMaster As DataRow In dtMaster.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cmMaster As New SqlClient.SqlCommand
                cmMaster.CommandType = System.Data.CommandType.StoredProcedure
                cmMaster.CommandText = "pfSyncAcSiteGiantERPItemDAddNewUpdateExists"
                cmMaster.CommandTimeout = 120

                Using cmMaster
                    With cmMaster

                        .Parameters.Add("@AcSiteGiantERPItemDID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPItemDID").ToString
                        .Parameters.Add("@AcSiteGiantERPItemMID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPItemMID").ToString
                        .Parameters.Add("@AcSiteGiantERPStoreID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPStoreID").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drMaster("AcCompanyID").ToString
                        ' Item and warehouse IDs and all seven stock counts are converted, so each
                        ' must be non-null in the source. Convert.ToInt32 also throws
                        ' OverflowException for a count outside the Int32 range. Only CreateBy
                        ' through EditDate use DbVal.
                        .Parameters.Add("@SGE_Item_ID", SqlDbType.BigInt).Value = Convert.ToInt64(drMaster("SGE_Item_ID"))
                        .Parameters.Add("@SGE_Warehouse_ID", SqlDbType.BigInt).Value = Convert.ToInt64(drMaster("SGE_Warehouse_ID"))
                        .Parameters.Add("@SGE_Warehouse_Name", SqlDbType.NVarChar).Value = drMaster("SGE_Warehouse_Name").ToString
                        .Parameters.Add("@SGE_Available_Stock", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Available_Stock"))
                        .Parameters.Add("@SGE_Sellable_Stock", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Sellable_Stock"))
                        .Parameters.Add("@SGE_Non_Sellable_Stock", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Non_Sellable_Stock"))
                        .Parameters.Add("@SGE_Allocated_Stock", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Allocated_Stock"))
                        .Parameters.Add("@SGE_Non_Sellable_Allocated_Stock", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Non_Sellable_Allocated_Stock"))
                        .Parameters.Add("@SGE_Campaign_Stock", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Campaign_Stock"))
                        .Parameters.Add("@SGE_Reserved_Stock", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Reserved_Stock"))
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = DbVal(drMaster, "CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = DbVal(drMaster, "CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = DbVal(drMaster, "EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = DbVal(drMaster, "EditDate")
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drMaster("Stamp"))

                        eRscTmp = New SmartAccErrMsgList
                        eRscTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmMaster).Result
                        ' A failed warehouse row only adds its message. The removal pass below is
                        ' then skipped by its check.
                        If eRscTmp.Count > 0 Then eRscMaster.Add(eRscTmp.Text)

                    End With
                End Using

            Next

            Dim dtExists As DataTable
            ' Removal pass keyed on four columns: a warehouse row survives only if the download
            ' holds the same store, company, item and warehouse. For example, if item 101 has
            ' local rows for warehouses 1 and 2 but only warehouse 1 is downloaded, the warehouse
            ' 2 row is deleted.
            Dim smartCommandSelectExists As New SmartSQLClientCommand("Select AcSiteGiantERPStoreID, AcCompanyID, SGE_Item_ID, SGE_Warehouse_ID From AcSiteGiantERPItemD Where AcCompanyID=@AcCompanyID#s")
            smartCommandSelectExists.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            dtExists = smartCommandSelectExists.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing deleted SiteGiant ERP Item Warehouse ..."))
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtExists.Rows.Count)

                For Each drExists As DataRow In dtExists.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The warehouse ID is part of this filter, so a row for an item still in the
                    ' download is removed if its warehouse is missing.
                    Dim smartCommandFilter As New SmartCommand("AcSiteGiantERPStoreID=@AcSiteGiantERPStoreID#s And AcCompanyID=@AcCompanyID#s And SGE_Item_ID=@SGE_Item_ID#n And SGE_Warehouse_ID=@SGE_Warehouse_ID#n")
                    smartCommandFilter.SetParameter("AcSiteGiantERPStoreID", drExists("AcSiteGiantERPStoreID").ToString)
                    smartCommandFilter.SetParameter("AcCompanyID", drExists("AcCompanyID").ToString)
                    smartCommandFilter.SetParameter("SGE_Item_ID", Convert.ToInt64(drExists("SGE_Item_ID")))
                    smartCommandFilter.SetParameter("SGE_Warehouse_ID", Convert.ToInt64(drExists("SGE_Warehouse_ID")))
                    Dim strFilter As String = smartCommandFilter.GenerateScript(smartCommandFilter.SQL, False)
                    Dim drDownloaded As DataRow() = dtMaster.Select(strFilter)

                    If drDownloaded.Length = 0 Then
                        Dim dc As New SmartSQLClientCommand("Delete From AcSiteGiantERPItemD Where AcSiteGiantERPStoreID=@AcSiteGiantERPStoreID#s And AcCompanyID=@AcCompanyID#s And SGE_Item_ID=@SGE_Item_ID#n And SGE_Warehouse_ID=@SGE_Warehouse_ID#n")

                        dc.SetParameter("AcSiteGiantERPStoreID", drExists("AcSiteGiantERPStoreID").ToString)
                        dc.SetParameter("AcCompanyID", drExists("AcCompanyID").ToString)
                        dc.SetParameter("SGE_Item_ID", Convert.ToInt64(drExists("SGE_Item_ID")))
                        dc.SetParameter("SGE_Warehouse_ID", Convert.ToInt64(drExists("SGE_Warehouse_ID")))

                        Dim eRscDelete As New SmartAccErrMsgList
                        ' Each delete completes before the next local row is examined.
                        eRscDelete = SmartSQLClient.Instance.ExecuteNonQueryAsync(dc.GenerateScript(dc.SQL)).Result
                        If eRscDelete.Count > 0 Then eRscMaster.Add(eRscDelete.Text)
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Mirrors SiteGiant products with the same upsert-then-remove pattern, keyed on store, company
    ''' and SGE_Product_ID. SGE_Item_ID is sent with each row but is not part of the removal key.
    ''' </summary>
    Private Sub SiteGiantERPProductM(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim eRscTmp As SmartAccErrMsgList
        Dim smartCommand As New SmartCommand("Exec pfSyncAcSiteGiantERPProductMSelect @AcCompanyID#s")
        smartCommand.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        Dim dtMaster As DataTable = smartCommand.ExecuteDataTable(eRscMaster)
        ' Skipped entirely when the shared list already holds a message, such as one from the item
        ' warehouse step.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaster.Rows.Count)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying SiteGiant ERP Product ..."))
            Application.DoEvents()

            For Each drMaster As DataRow In dtMaster.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cmMaster As New SqlClient.SqlCommand
                cmMaster.CommandType = System.Data.CommandType.StoredProcedure
                cmMaster.CommandText = "pfSyncAcSiteGiantERPProductMAddNewUpdateExists"
                cmMaster.CommandTimeout = 120

                Using cmMaster
                    With cmMaster

                        .Parameters.Add("@AcSiteGiantERPProductMID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPProductMID").ToString
                        .Parameters.Add("@AcSiteGiantERPStoreID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPStoreID").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drMaster("AcCompanyID").ToString
                        .Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = DbVal(drMaster, "AcStockID")
                        .Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = DbVal(drMaster, "AcStockUOMID")
                        ' Product and item IDs, cost, price, special price and quantity go through
                        ' Convert, so a null in any of them throws instead of being sent as NULL.
                        ' Name and SKU become empty strings when null.
                        .Parameters.Add("@SGE_Product_ID", SqlDbType.BigInt).Value = Convert.ToInt64(drMaster("SGE_Product_ID"))
                        .Parameters.Add("@SGE_Item_ID", SqlDbType.BigInt).Value = Convert.ToInt64(drMaster("SGE_Item_ID"))
                        .Parameters.Add("@SGE_Name", SqlDbType.NVarChar).Value = drMaster("SGE_Name").ToString
                        .Parameters.Add("@SGE_SKU", SqlDbType.NVarChar).Value = drMaster("SGE_SKU").ToString
                        .Parameters.Add("@SGE_Description", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Description")
                        .Parameters.Add("@SGE_Brand", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Brand")
                        .Parameters.Add("@SGE_Cost", SqlDbType.Decimal).Value = Convert.ToDecimal(drMaster("SGE_Cost"))
                        .Parameters.Add("@SGE_Price", SqlDbType.Decimal).Value = Convert.ToDecimal(drMaster("SGE_Price"))
                        .Parameters.Add("@SGE_Special_Price", SqlDbType.Decimal).Value = Convert.ToDecimal(drMaster("SGE_Special_Price"))
                        ' The special-price start and end dates may be NULL even though the
                        ' special price itself is required.
                        .Parameters.Add("@SGE_Special_Date_Start", SqlDbType.DateTime).Value = DbVal(drMaster, "SGE_Special_Date_Start")
                        .Parameters.Add("@SGE_Special_Date_End", SqlDbType.DateTime).Value = DbVal(drMaster, "SGE_Special_Date_End")
                        .Parameters.Add("@SGE_Dimension_Length", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Dimension_Length")
                        .Parameters.Add("@SGE_Dimension_Width", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Dimension_Width")
                        .Parameters.Add("@SGE_Dimension_Height", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Dimension_Height")
                        .Parameters.Add("@SGE_Dimension_Unit", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Dimension_Unit")
                        .Parameters.Add("@SGE_Weight", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Weight")
                        .Parameters.Add("@SGE_Weight_Unit", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Weight_Unit")
                        .Parameters.Add("@SGE_Quantity", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Quantity"))
                        .Parameters.Add("@SGE_Type", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Type")
                        .Parameters.Add("@SGE_Has_Variants", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Has_Variants")
                        .Parameters.Add("@SGE_Sort_Order", SqlDbType.Int).Value = DbVal(drMaster, "SGE_Sort_Order")
                        .Parameters.Add("@SGE_Status", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Status")
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = DbVal(drMaster, "CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = DbVal(drMaster, "CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = DbVal(drMaster, "EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = DbVal(drMaster, "EditDate")
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drMaster("Stamp"))

                        eRscTmp = New SmartAccErrMsgList
                        eRscTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmMaster).Result
                        ' As in the item syncs, a failed product row leaves its message in the
                        ' shared list, and the removal pass below then deletes nothing.
                        If eRscTmp.Count > 0 Then eRscMaster.Add(eRscTmp.Text)

                    End With
                End Using

            Next

            Dim dtExists As DataTable
            ' Only the three key columns are read back, because the pass only checks whether each
            ' local key still exists in the download.
            Dim smartCommandSelectExists As New SmartSQLClientCommand("Select AcSiteGiantERPStoreID, AcCompanyID, SGE_Product_ID From AcSiteGiantERPProductM Where AcCompanyID=@AcCompanyID#s")
            smartCommandSelectExists.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            dtExists = smartCommandSelectExists.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing deleted SiteGiant ERP Product ..."))
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtExists.Rows.Count)

                For Each drExists As DataRow In dtExists.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim smartCommandFilter As New SmartCommand("AcSiteGiantERPStoreID=@AcSiteGiantERPStoreID#s And AcCompanyID=@AcCompanyID#s And SGE_Product_ID=@SGE_Product_ID#n")
                    smartCommandFilter.SetParameter("AcSiteGiantERPStoreID", drExists("AcSiteGiantERPStoreID").ToString)
                    smartCommandFilter.SetParameter("AcCompanyID", drExists("AcCompanyID").ToString)
                    smartCommandFilter.SetParameter("SGE_Product_ID", Convert.ToInt64(drExists("SGE_Product_ID")))
                    Dim strFilter As String = smartCommandFilter.GenerateScript(smartCommandFilter.SQL, False)
                    Dim drDownloaded As DataRow() = dtMaster.Select(strFilter)

                    ' For example, downloaded products 500 and 501 against local rows 500, 501 and
                    ' 502 leave 502 without a match, so 502 is deleted.
                    If drDownloaded.Length = 0 Then
                        Dim dc As New SmartSQLClientCommand("Delete From AcSiteGiantERPProductM Where AcSiteGiantERPStoreID=@AcSiteGiantERPStoreID#s And AcCompanyID=@AcCompanyID#s And SGE_Product_ID=@SGE_Product_ID#n")

                        dc.SetParameter("AcSiteGiantERPStoreID", drExists("AcSiteGiantERPStoreID").ToString)
                        dc.SetParameter("AcCompanyID", drExists("AcCompanyID").ToString)
                        dc.SetParameter("SGE_Product_ID", Convert.ToInt64(drExists("SGE_Product_ID")))

                        Dim eRscDelete As New SmartAccErrMsgList
                        eRscDelete = SmartSQLClient.Instance.ExecuteNonQueryAsync(dc.GenerateScript(dc.SQL)).Result
                        If eRscDelete.Count > 0 Then eRscMaster.Add(eRscDelete.Text)
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Mirrors product variants with the same pattern. The removal key is store, company,
    ''' SGE_Product_ID and SGE_Product_Variant_ID. A local row whose variant ID now appears under a
    ''' different product ID in the download therefore finds no match and is deleted.
    ''' </summary>
    Private Sub SiteGiantERPProductVariant(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim eRscTmp As SmartAccErrMsgList
        Dim smartCommand As New SmartCommand("Exec pfSyncAcSiteGiantERPProductVariantSelect @AcCompanyID#s")
        smartCommand.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        Dim dtMaster As DataTable = smartCommand.ExecuteDataTable(eRscMaster)
        ' Runs only while the shared list is still empty when this point is reached.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaster.Rows.Count)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying SiteGiant ERP Product Variant ..."))
            Application.DoEvents()

            For Each drMaster As DataRow In dtMaster.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cmMaster As New SqlClient.SqlCommand
                cmMaster.CommandType = System.Data.CommandType.StoredProcedure
                cmMaster.CommandText = "pfSyncAcSiteGiantERPProductVariantAddNewUpdateExists"
                cmMaster.CommandTimeout = 120

                Using cmMaster
                    With cmMaster
                        .Parameters.Add("@AcSiteGiantERPProductVariantID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPProductVariantID").ToString
                        .Parameters.Add("@AcSiteGiantERPStoreID", SqlDbType.NVarChar).Value = drMaster("AcSiteGiantERPStoreID").ToString
                        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drMaster("AcCompanyID").ToString
                        .Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = DbVal(drMaster, "AcStockID")
                        .Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = DbVal(drMaster, "AcStockUOMID")
                        ' Product, variant and item IDs, quantity and SGE_Taxable go through
                        ' Convert and must be non-null. SGE_Free_Shipping and
                        ' SGE_Set_Allocated_Stock become empty strings when null. Unlike products,
                        ' cost, price and special price here use DbVal and may be NULL.
                        .Parameters.Add("@SGE_Product_ID", SqlDbType.BigInt).Value = Convert.ToInt64(drMaster("SGE_Product_ID"))
                        .Parameters.Add("@SGE_Product_Variant_ID", SqlDbType.BigInt).Value = Convert.ToInt64(drMaster("SGE_Product_Variant_ID"))
                        .Parameters.Add("@SGE_Item_ID", SqlDbType.BigInt).Value = Convert.ToInt64(drMaster("SGE_Item_ID"))
                        .Parameters.Add("@SGE_SKU", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_SKU")
                        .Parameters.Add("@SGE_Image_URL", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Image_URL")
                        .Parameters.Add("@SGE_Image_Thumbnail_URL", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Image_Thumbnail_URL")
                        .Parameters.Add("@SGE_Barcode", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Barcode")
                        ' Width is added before length here, the reverse of the other tables. A
                        ' stored procedure call matches SqlClient parameters by name, so the order
                        ' of the Add calls has no effect.
                        .Parameters.Add("@SGE_Width", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Width")
                        .Parameters.Add("@SGE_Length", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Length")
                        .Parameters.Add("@SGE_Height", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Height")
                        .Parameters.Add("@SGE_Dimension_Unit", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Dimension_Unit")
                        .Parameters.Add("@SGE_Weight", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Weight")
                        .Parameters.Add("@SGE_Weight_Unit", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Weight_Unit")
                        .Parameters.Add("@SGE_Cost", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Cost")
                        .Parameters.Add("@SGE_Price", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Price")
                        .Parameters.Add("@SGE_Special_Price", SqlDbType.Decimal).Value = DbVal(drMaster, "SGE_Special_Price")
                        .Parameters.Add("@SGE_Special_Date_Start", SqlDbType.DateTime).Value = DbVal(drMaster, "SGE_Special_Date_Start")
                        .Parameters.Add("@SGE_Special_Date_End", SqlDbType.DateTime).Value = DbVal(drMaster, "SGE_Special_Date_End")
                        .Parameters.Add("@SGE_Quantity", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Quantity"))
                        .Parameters.Add("@SGE_Free_Shipping", SqlDbType.NVarChar).Value = drMaster("SGE_Free_Shipping").ToString
                        .Parameters.Add("@SGE_Taxable", SqlDbType.Int).Value = Convert.ToInt32(drMaster("SGE_Taxable"))
                        .Parameters.Add("@SGE_Set_Allocated_Stock", SqlDbType.NVarChar).Value = drMaster("SGE_Set_Allocated_Stock").ToString
                        .Parameters.Add("@SGE_Status", SqlDbType.NVarChar).Value = DbVal(drMaster, "SGE_Status")
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = DbVal(drMaster, "CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = DbVal(drMaster, "CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = DbVal(drMaster, "EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = DbVal(drMaster, "EditDate")
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drMaster("Stamp"))

                        eRscTmp = New SmartAccErrMsgList
                        eRscTmp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmMaster).Result
                        ' A failed variant upsert adds its message, and, as in the other syncs,
                        ' the removal pass below then skips its deletes.
                        If eRscTmp.Count > 0 Then eRscMaster.Add(eRscTmp.Text)

                    End With
                End Using
            Next

            Dim dtExists As DataTable
            Dim smartCommandSelectExists As New SmartSQLClientCommand("Select AcSiteGiantERPStoreID, AcCompanyID, SGE_Product_ID, SGE_Product_Variant_ID From AcSiteGiantERPProductVariant Where AcCompanyID=@AcCompanyID#s")
            smartCommandSelectExists.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            dtExists = smartCommandSelectExists.ExecuteDataTable(eRscMaster)
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing deleted SiteGiant ERP Product Variant ..."))
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtExists.Rows.Count)

                For Each drExists As DataRow In dtExists.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' Both IDs are converted to Int64 for the filter, as they were for the upsert,
                    ' so local and downloaded keys are compared as the same values.
                    Dim smartCommandFilter As New SmartCommand("AcSiteGiantERPStoreID=@AcSiteGiantERPStoreID#s And AcCompanyID=@AcCompanyID#s And SGE_Product_ID=@SGE_Product_ID#n And SGE_Product_Variant_ID=@SGE_Product_Variant_ID#n")
                    smartCommandFilter.SetParameter("AcSiteGiantERPStoreID", drExists("AcSiteGiantERPStoreID").ToString)
                    smartCommandFilter.SetParameter("AcCompanyID", drExists("AcCompanyID").ToString)
                    smartCommandFilter.SetParameter("SGE_Product_ID", Convert.ToInt64(drExists("SGE_Product_ID")))
                    smartCommandFilter.SetParameter("SGE_Product_Variant_ID", Convert.ToInt64(drExists("SGE_Product_Variant_ID")))
                    Dim strFilter As String = smartCommandFilter.GenerateScript(smartCommandFilter.SQL, False)
                    Dim drDownloaded As DataRow() = dtMaster.Select(strFilter)

                    If drDownloaded.Length = 0 Then
                        Dim dc As New SmartSQLClientCommand("Delete From AcSiteGiantERPProductVariant Where AcSiteGiantERPStoreID=@AcSiteGiantERPStoreID#s And AcCompanyID=@AcCompanyID#s And SGE_Product_ID=@SGE_Product_ID#n And SGE_Product_Variant_ID=@SGE_Product_Variant_ID#n")

                        dc.SetParameter("AcSiteGiantERPStoreID", drExists("AcSiteGiantERPStoreID").ToString)
                        dc.SetParameter("AcCompanyID", drExists("AcCompanyID").ToString)
                        dc.SetParameter("SGE_Product_ID", Convert.ToInt64(drExists("SGE_Product_ID")))
                        dc.SetParameter("SGE_Product_Variant_ID", Convert.ToInt64(drExists("SGE_Product_Variant_ID")))

                        Dim eRscDelete As New SmartAccErrMsgList
                        eRscDelete = SmartSQLClient.Instance.ExecuteNonQueryAsync(dc.GenerateScript(dc.SQL)).Result
                        ' A failed delete is recorded and the loop moves on. Its message also
                        ' reaches the End log entry written by SynchronizeData.
                        If eRscDelete.Count > 0 Then eRscMaster.Add(eRscDelete.Text)
                    End If
                Next
            End If

        End If
    End Sub

End Class
