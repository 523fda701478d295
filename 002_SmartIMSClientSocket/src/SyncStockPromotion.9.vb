' Copies purchase-with-purchase promotion data for one location and date range from the server
' into the local database. Five stages (plans, schedules, schedule days, exclusions, batches) each
' run a server select stored procedure through a single reused SmartCommand and upsert every
' returned row locally, one stored-procedure call per row. All errors go into the caller's shared
' eRscMaster list, and each later gate checks that list. Only an error-free run reaches the stock
' stage, which has the server compress the stock rows into a zip, downloads and bulk-loads it into
' a staging table, then swaps it into the live table. A final DeletePWPPlan pass runs only if the
' list is still empty.
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports System.IO
Imports RemObjects.SDK.Types
Imports ComponentSoft.Compression
Imports ComponentSoft.IO
Imports System.Text

Partial Public Class SyncStockPromotion
    Inherits SmartSync

#Region "Properties"

#End Region

    ''' <summary>
    ''' Runs every stage in a fixed order on the calling thread, driving pbarMaster through the
    ''' InvokeIfRequired helpers. Failures are not thrown to the caller: they are added to
    ''' eRscMaster, which is ByRef and may already hold entries on entry. An error in one upsert
    ''' stage does not stop the following upsert stages. Any entry in the list, including one
    ''' present before the call, skips both the stock download and the DeletePWPPlan call.
    ''' </summary>
    Public Sub DoPromotionPWP(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal strLocationID As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date)
        ' The per-stage tables are kept after their loops so that the batch-count check and
        ' DeletePWPPlan can use what each select returned.
        Dim dtAcPromotionPwpPlan As New DataTable
        Dim dtAcPromotionPwpPlanSchPromoM As New DataTable
        Dim dtAcPromotionPwpPlanSchPromoDay As New DataTable
        Dim dtAcPromotionPwpPlanSchExcludeCalc As New DataTable
        Dim dtAcPromotionPwpPlanSchPromoMBatch As New DataTable

        Dim dtAcPromotionPwpPlanSchStock As New DataTable

        ' The #s and #d suffixes mark the SmartCommand parameter types, and the same three values
        ' (location, from, to) are bound again for every later select.
        Dim ScmdMaster As New SmartCommand("Exec pfSyncAcPromotionPwpPlanSelect @AcLocationID#s, @DateFrom#d, @DateTo#d ")
        ScmdMaster.SetParameter("AcLocationID", strLocationID)
        ScmdMaster.SetParameter("DateFrom", dtDateFrom)
        ScmdMaster.SetParameter("DateTo", dtDateTo)
        ' Select errors are added to eRscMaster. The loop below then walks whatever table comes
        ' back.
        dtServerData = ScmdMaster.ExecuteDataTable(eRscMaster)
        dtAcPromotionPwpPlan = dtServerData

        ' Each stage resets the bar to zero and sets its maximum to that stage's row count. For
        ' example, 40 plans give a bar of 0..40 that advances once per row.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        Dim dtData As DataTable

        ' One stored-procedure call per row: the local procedure adds the row if it is missing or
        ' updates it if it exists, so running the sync twice over the same range does not
        ' duplicate rows.
        For Each drMaster As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents lets the UI repaint and handle input between rows, because this loop runs
            ' on the caller's thread.
            Application.DoEvents()

            'add & update
            Dim SQLcmdMaster As New SqlClient.SqlCommand
            SQLcmdMaster.CommandType = CommandType.StoredProcedure
            SQLcmdMaster.CommandText = "pfSyncAcPromotionPwpPlanAddNewUpdateExists"

            ' The Using block disposes the per-row command once its single execution has finished.
            Using SQLCmdAUMaster As SqlClient.SqlCommand = SQLcmdMaster
                With SQLCmdAUMaster
                    ' Column values are copied unchanged from the server row. A null column
                    ' arrives as DBNull.Value and is passed to the parameter as such.
                    .Parameters.Add("@AcPromotionPwpPlanID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanID")
                    .Parameters.Add("@AcPromotionPwpPlanRefNo", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanRefNo")
                    .Parameters.Add("@AcPromotionPwpPlanDesc", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanDesc")
                    .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drMaster.Item("AcCompanyID")
                    .Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = drMaster.Item("PlanStartDate")
                    .Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = drMaster.Item("PlanEndDate")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drMaster.Item("CreateDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster.Item("CreateBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drMaster.Item("EditDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster.Item("EditBy")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drMaster.Item("Stamp")
                    .Parameters.Add("@IsMemberOnly", SqlDbType.NVarChar).Value = drMaster.Item("IsMemberOnly")

                End With
                Dim eRscAU As New SmartAccErrMsgList
                ' Only the returned error list reports a failed row. Its text is merged into
                ' eRscMaster, and the loop moves on to the next row either way.
                eRscAU = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLCmdAUMaster).Result
                If eRscAU.Count > 0 Then
                    eRscMaster.Add(eRscAU.Text)
                End If
            End Using

        Next

        ' The same SmartCommand is reused with its SQL replaced. The three parameters are set
        ' again with the same values before each execution.
        ScmdMaster.SQL = "Exec pfSyncAcPromotionPwpPlanSchPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
        ScmdMaster.SetParameter("AcLocationID", strLocationID)
        ScmdMaster.SetParameter("DateFrom", dtDateFrom)
        ScmdMaster.SetParameter("DateTo", dtDateTo)
        dtData = ScmdMaster.ExecuteDataTable(eRscMaster)
        dtAcPromotionPwpPlanSchPromoM = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

        For Each drMaster As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'add & update
            Dim SQLcmdMaster As New SqlClient.SqlCommand
            SQLcmdMaster.CommandType = CommandType.StoredProcedure
            SQLcmdMaster.CommandText = "pfSyncAcPromotionPwpPlanSchPromoMAddNewUpdateExists"

            Using SQLCmdAUMaster As SqlClient.SqlCommand = SQLcmdMaster
                With SQLCmdAUMaster
                    ' Schedule rows carry the AcPromotionPwpPlanID of their plan, so plans are
                    ' upserted in the stage before this one.
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoMID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoMID")
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoMDesc", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoMDesc")
                    .Parameters.Add("@AcPromotionPwpPlanID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanID")
                    .Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = drMaster.Item("SchPromoStartDate")
                    .Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = drMaster.Item("SchPromoEndDate")
                    .Parameters.Add("@SchPromoDiscountType", SqlDbType.NVarChar).Value = drMaster.Item("SchPromoDiscountType")
                    .Parameters.Add("@SchPromoDiscountValue", SqlDbType.Decimal).Value = drMaster.Item("SchPromoDiscountValue")
                    .Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = drMaster.Item("SchPromoIsAllDayEvent")
                    .Parameters.Add("@SchPromoDiscountRoundingMethod", SqlDbType.NVarChar).Value = drMaster.Item("SchPromoDiscountRoundingMethod")
                    .Parameters.Add("@SchPromoPwpValidAmount", SqlDbType.Decimal).Value = drMaster.Item("SchPromoPwpValidAmount")
                    .Parameters.Add("@SchPromoPwpQtyForDifferentItem", SqlDbType.Int).Value = drMaster.Item("SchPromoPwpQtyForDifferentItem")
                    .Parameters.Add("@SchPromoPwpQtyForSameItem", SqlDbType.Int).Value = drMaster.Item("SchPromoPwpQtyForSameItem")
                    .Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = drMaster.Item("SchIsConfirmed")
                    .Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = drMaster.Item("SchConfirmBy")
                    .Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = drMaster.Item("SchConfirmDate")
                    .Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = drMaster.Item("SchIsCanceled")
                    .Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = drMaster.Item("SchCancelBy")
                    .Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = drMaster.Item("SchCancelDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster.Item("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drMaster.Item("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster.Item("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drMaster.Item("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drMaster.Item("Stamp")
                End With
                Dim eRscAU As New SmartAccErrMsgList
                eRscAU = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLCmdAUMaster).Result
                If eRscAU.Count > 0 Then
                    eRscMaster.Add(eRscAU.Text)
                End If
            End Using

        Next

        ' Day rows reference both the plan and the schedule (AcPromotionPwpPlanSchPromoMID), so
        ' this stage follows the schedule stage.
        ScmdMaster.SQL = "Exec pfSyncAcPromotionPwpPlanSchPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        ScmdMaster.SetParameter("AcLocationID", strLocationID)
        ScmdMaster.SetParameter("DateFrom", dtDateFrom)
        ScmdMaster.SetParameter("DateTo", dtDateTo)
        dtData = ScmdMaster.ExecuteDataTable(eRscMaster)
        dtAcPromotionPwpPlanSchPromoDay = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

        For Each drMaster As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'add & update
            Dim SQLcmdMaster As New SqlClient.SqlCommand
            SQLcmdMaster.CommandType = CommandType.StoredProcedure
            SQLcmdMaster.CommandText = "pfSyncAcPromotionPwpPlanSchPromoDayAddNewUpdateExists"

            Using SQLCmdAUMaster As SqlClient.SqlCommand = SQLcmdMaster
                With SQLCmdAUMaster
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoDayID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoDayID")
                    .Parameters.Add("@AcPromotionPwpPlanID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanID")
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoMID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoMID")
                    .Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = drMaster.Item("IsPromoDay")
                    .Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = drMaster.Item("PromoDayCode")
                    ' PromoStartTime and PromoEndTime are sent as DateTime values, keeping
                    ' whatever date part the server row holds.
                    .Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = drMaster.Item("PromoStartTime")
                    .Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = drMaster.Item("PromoEndTime")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster.Item("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drMaster.Item("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster.Item("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drMaster.Item("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drMaster.Item("Stamp")
                End With
                Dim eRscAU As New SmartAccErrMsgList
                eRscAU = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLCmdAUMaster).Result
                If eRscAU.Count > 0 Then
                    eRscMaster.Add(eRscAU.Text)
                End If
            End Using

        Next

        ' Exclusion rows link a plan and schedule to an AcStockGroupID and follow the same per-row
        ' upsert pattern.
        ScmdMaster.SQL = "Exec pfSyncAcPromotionPwpPlanSchExcludeCalcSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        ScmdMaster.SetParameter("AcLocationID", strLocationID)
        ScmdMaster.SetParameter("DateFrom", dtDateFrom)
        ScmdMaster.SetParameter("DateTo", dtDateTo)
        dtData = ScmdMaster.ExecuteDataTable(eRscMaster)
        dtAcPromotionPwpPlanSchExcludeCalc = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

        For Each drMaster As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'add & update
            Dim SQLcmdMaster As New SqlClient.SqlCommand
            SQLcmdMaster.CommandType = CommandType.StoredProcedure
            SQLcmdMaster.CommandText = "pfSyncAcPromotionPwpPlanSchExcludeCalcAddNewUpdateExists"

            Using SQLCmdAUMaster As SqlClient.SqlCommand = SQLcmdMaster
                With SQLCmdAUMaster
                    .Parameters.Add("@AcPromotionPwpPlanSchExcludeCalcID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchExcludeCalcID")
                    .Parameters.Add("@AcPromotionPwpPlanID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanID")
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoMID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoMID")
                    .Parameters.Add("@AcStockGroupID", SqlDbType.NVarChar).Value = drMaster.Item("AcStockGroupID")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster.Item("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drMaster.Item("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster.Item("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drMaster.Item("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drMaster.Item("Stamp")
                End With
                Dim eRscAU As New SmartAccErrMsgList
                eRscAU = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLCmdAUMaster).Result
                If eRscAU.Count > 0 Then
                    eRscMaster.Add(eRscAU.Text)
                End If
            End Using

        Next

        ' The batch stage comes last among the upserts. Its row count decides how the stock table
        ' is handled below.
        ScmdMaster.SQL = "Exec pfSyncAcPromotionPwpPlanSchPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        ScmdMaster.SetParameter("AcLocationID", strLocationID)
        ScmdMaster.SetParameter("DateFrom", dtDateFrom)
        ScmdMaster.SetParameter("DateTo", dtDateTo)
        dtData = ScmdMaster.ExecuteDataTable(eRscMaster)
        ' Kept for the check below: an empty batch result means no stock rows are downloaded.
        dtAcPromotionPwpPlanSchPromoMBatch = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

        For Each drMaster As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'add & update
            Dim SQLcmdMaster As New SqlClient.SqlCommand
            SQLcmdMaster.CommandType = CommandType.StoredProcedure
            SQLcmdMaster.CommandText = "pfSyncAcPromotionPwpPlanSchPromoMBatchAddNewUpdateExists"

            Using SQLCmdAUMaster As SqlClient.SqlCommand = SQLcmdMaster
                With SQLCmdAUMaster
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoMBatchID")
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoMBatchRefNo", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoMBatchRefNo")
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoMBatchDesc", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoMBatchDesc")
                    .Parameters.Add("@AcPromotionPwpPlanID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanID")
                    .Parameters.Add("@AcPromotionPwpPlanSchPromoMID", SqlDbType.NVarChar).Value = drMaster.Item("AcPromotionPwpPlanSchPromoMID")
                    .Parameters.Add("@BatchIsConfirmed", SqlDbType.NVarChar).Value = drMaster.Item("BatchIsConfirmed")
                    .Parameters.Add("@BatchConfirmBy", SqlDbType.NVarChar).Value = drMaster.Item("BatchConfirmBy")
                    .Parameters.Add("@BatchConfirmDate", SqlDbType.DateTime).Value = drMaster.Item("BatchConfirmDate")
                    .Parameters.Add("@BatchIsCanceled", SqlDbType.NVarChar).Value = drMaster.Item("BatchIsCanceled")
                    .Parameters.Add("@BatchCancelBy", SqlDbType.NVarChar).Value = drMaster.Item("BatchCancelBy")
                    .Parameters.Add("@BatchCancelDate", SqlDbType.DateTime).Value = drMaster.Item("BatchCancelDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drMaster.Item("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drMaster.Item("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drMaster.Item("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drMaster.Item("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drMaster.Item("Stamp")
                End With
                Dim eRscAU As New SmartAccErrMsgList
                eRscAU = SmartSQLClient.Instance().ExecuteNonQueryAsync(SQLCmdAUMaster).Result
                If eRscAU.Count > 0 Then
                    eRscMaster.Add(eRscAU.Text)
                End If
            End Using

        Next

        ' The stock stage runs only when no stage so far, and no earlier caller, has added an
        ' error.
        If eRscMaster.Count = 0 Then
            ' With no batch rows in the range, the local AcPromotionPwpPlanSchStock table is
            ' emptied instead of reloaded. Any error from the truncate lands in eRscMaster and
            ' therefore also blocks DeletePWPPlan.
            If dtAcPromotionPwpPlanSchPromoMBatch.Rows.Count = 0 Then
                Dim sqlClientCommand1 As New SmartSQLClientCommand("Truncate Table AcPromotionPwpPlanSchStock")
                sqlClientCommand1.ExecuteNonQueryCommandAsync(eRscMaster)
            Else

                ' This select is not executed locally. Its script is generated at the compress
                ' step and run on the server, which writes the result to a file.
                ScmdMaster.SQL = "Exec pfSyncAcPromotionPwpPlanSchStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
                ScmdMaster.SetParameter("AcLocationID", strLocationID)
                ScmdMaster.SetParameter("DateFrom", dtDateFrom)
                ScmdMaster.SetParameter("DateTo", dtDateTo)

                ' Marks the start of the file download in the shared log.
                SmartFileLogger.Instance().WriteToLog("Start (Download)", "Promotion Pwp Download", "", "")

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The maximum is fixed at 7 because the successful path advances the bar exactly
                ' seven times. Four steps come before the load and two after it, both inside the
                ' try, plus one after the transaction. The Finally block jumps the bar to 7 on
                ' every path.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)

                ' The bulk copy uses the shared local SmartSQLClient connection and targets the
                ' staging table, not the live one.
                Dim SqlBulk As SqlBulkCopy = New SqlBulkCopy(SmartSQLClient.Instance().SmartSQLClientConnection)

                ' BulkCopyTimeout is in seconds: 18000 allows up to five hours for the load.
                SqlBulk.BulkCopyTimeout = 18000
                SqlBulk.DestinationTableName = "iCenterAcPromotionPwpPlanSchStock"

                Try

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' A new GUID per run gives the server-side zip, the local zip and the
                    ' extracted XML one distinct base name, which the cleanup in Finally relies
                    ' on.
                    FTargetDownloadFileID = "PromotionPwp-" + System.Guid.NewGuid.ToString

                    ' The connection-string keywords are rewritten into SqlClient form before
                    ' being sent. For example, "MSSQL.NET?Server=S;Database=D;UserID=U" becomes
                    ' "Data Source=S;Initial Catalog=D;User ID=U".
                    SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(ScmdMaster.GenerateScript(ScmdMaster.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance().LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                    ' The download directory is created if it does not exist, so the first run on
                    ' a machine can write the zip.
                    If Not Directory.Exists(FTargetDownloadDirectory) Then
                        System.IO.Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' If the server returns no file, nothing is written locally. Opening the zip
                    ' below then fails, and that exception is recorded by the outer Catch.
                    Dim FileData As Binary = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(FTargetDownloadFileID + ".zip")
                    If Not FileData Is Nothing Then
                        ' Paths are built by plain concatenation, so FTargetDownloadDirectory must
                        ' already end with a path separator.
                        Using LocalFileStream As New FileStream(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip", FileMode.Create, FileAccess.Write)
                            FileData.SaveToStream(LocalFileStream)
                            LocalFileStream.Flush()
                            LocalFileStream.Close()
                        End Using
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The staging table is dropped and recreated before the load, so rows left by
                    ' an earlier run cannot mix with this run's data.
                    SmartSQLClient.Instance().DropAndCreateTableAcPromotionPwpPlanSchStock()

                    Using ZipFile As New Zip(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip")

                        ' Only *.xml entries are extracted, into the download directory. The code
                        ' expects the archive to hold the file named FTargetDownloadFileID +
                        ' ".xml".
                        Dim ZipTransferOption As New TransferOptions(False, True, True, "*.xml", CType(2, FileExistsResolveAction), CType(1, SymlinksResolveAction), True)

                        ZipFile.ExtractAll(FTargetDownloadDirectory, ZipTransferOption)

                        ZipFile.Close()
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Using myDataSet As New DataSet
                        ' The first table read from the XML is the one that is bulk-copied.
                        myDataSet.ReadXml(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")

                        Try
                            ' WriteToServer inserts every row of the XML table into
                            ' iCenterAcPromotionPwpPlanSchStock in a single call.
                            SqlBulk.WriteToServer(myDataSet.Tables(0))
                        Catch ex As Exception
                            ' A load failure is recorded only when the table actually had rows. A
                            ' failure on an empty table is ignored, and the swap below then
                            ' proceeds.
                            If myDataSet.Tables(0).Rows.Count <> 0 Then
                                eRscMaster.Add(ex.ToString)
                            End If
                        End Try

                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The swap runs only if the load added no error. Otherwise the live table
                    ' keeps its previous contents.
                    If eRscMaster.Count = 0 Then
                        Dim sb1 As New StringBuilder
                        sb1.AppendLine("SET NOCOUNT ON")
                        ' XACT_ABORT with an explicit transaction makes any runtime error roll
                        ' back the whole batch. The truncate is never kept without the insert that
                        ' refills the table from staging.
                        sb1.AppendLine("SET XACT_ABORT ON")
                        sb1.AppendLine("BEGIN TRAN")
                        sb1.AppendLine("TRUNCATE Table AcPromotionPwpPlanSchStock")
                        sb1.AppendLine("Insert Into AcPromotionPwpPlanSchStock")
                        ' The column lists of the insert and the select must match one to one and
                        ' in the same order, because the insert copies columns by position.
                        sb1.AppendLine("(AcPromotionPwpPlanSchStockID,AcPromotionPwpPlanID,AcPromotionPwpPlanSchPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValue,DiscountAmount,DiscountRoundingMethod,PwpValidAmount,POSPromoPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                        sb1.AppendLine("Select AcPromotionPwpPlanSchStockID,AcPromotionPwpPlanID,AcPromotionPwpPlanSchPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValue,DiscountAmount,DiscountRoundingMethod,PwpValidAmount,POSPromoPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                        sb1.AppendLine("From iCenterAcPromotionPwpPlanSchStock")
                        sb1.AppendLine("COMMIT")

                        Dim sqlClientCommand As New SmartSQLClientCommand(sb1.ToString)
                        Dim eRsc1 As New SmartAccErrMsgList
                        ' Errors from the swap are collected in their own list first, then merged
                        ' into eRscMaster below.
                        sqlClientCommand.ExecuteNonQueryCommandAsync(eRsc1)

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        If eRsc1.Count > 0 Then
                            eRscMaster.Add(eRsc1.Text)
                        End If

                    End If

                Catch ex As Exception
                    ' Any other exception in the stock stage, such as a failed download, a missing
                    ' zip or a missing XML file, is recorded instead of being thrown, which also
                    ' blocks DeletePWPPlan.
                    eRscMaster.Add(ex.ToString)

                Finally
                    ' Finally runs on success and on failure alike. It releases the bulk copy and
                    ' deletes whichever local files exist.
                    SqlBulk.Close()
                    SqlBulk = Nothing

                    If File.Exists(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip") Then
                        File.Delete(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip")
                    End If

                    If File.Exists(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml") Then
                        File.Delete(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")
                    End If

                    ' The zip is also removed from the server by name, so the same GUID must still
                    ' be in FTargetDownloadFileID at this point.
                    SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile(FTargetDownloadFileID + ".zip")

                    ' The bar is forced to its maximum even when earlier steps were skipped or
                    ' failed.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If

        ' Deletion runs only after a fully error-free sync, so a partial download never triggers
        ' removal of local plans.
        If eRscMaster.Count = 0 Then
            ' Every table fetched by this method is handed over, so DeletePWPPlan can compare
            ' local data against what the server returned for this range.
            DeletePWPPlan(eRscMaster, pbarMaster, dtAcPromotionPwpPlan, dtAcPromotionPwpPlanSchPromoM, dtAcPromotionPwpPlanSchPromoDay, dtAcPromotionPwpPlanSchExcludeCalc, dtAcPromotionPwpPlanSchPromoMBatch, dtAcPromotionPwpPlanSchStock)
        End If


    End Sub

End Class
