' Pulls promotion add-on plan data for one location and date range from the server and mirrors it
' into the local database. DoPromotionAddOn fetches four result sets in order: plans, then
' SchPromoM schedules, then SchPromoDay rows, then SchPromoMBatch rows. It fetches them through
' one reused SmartCommand and upserts each row with a matching stored procedure, collecting every
' failure in eRscMaster. Only when no error has been collected does it refresh the stock lines.
' These travel as a compressed XML file that is downloaded, bulk-copied into a staging table and
' moved into the live table in one transaction. A final error-free check hands the fetched tables
' to DeleteAddOnPlan, and the progress bar is reset and re-scaled for each phase.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports SmartAccLibrary
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports System.Windows.Forms
Imports RemObjects.SDK
Imports System.IO
Imports ComponentSoft.IO.FileSystem
Imports ComponentSoft.IO
Imports ComponentSoft.Compression


Partial Public Class SyncStockPromotion
    Inherits SmartSync


#Region "Add On Plan"
    ''' <summary>
    ''' eRscMaster is ByRef and gathers errors from every step; later phases test its Count, so a
    ''' single entry from an earlier phase skips both the stock refresh and the delete step. The
    ''' same location and date range are bound to every server select, so all five selects see one
    ''' consistent window.
    ''' </summary>
    Sub DoPromotionAddOn(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal strLocationID As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date)
        '' 0. Select data From Server. 
        Dim dtPlan As New DataTable
        ' These locals keep each phase's result table after dt has moved on to the next select, so
        ' the delete step can receive all of them together at the end.
        Dim dtSchPromoM As New DataTable
        Dim dtSchPromoDay As New DataTable
        Dim dtSchPromoMBatch As New DataTable
        Dim dtStock As New DataTable

        ' One SmartCommand serves every server select; each later phase replaces .SQL and binds
        ' the same three parameter names again before executing.
        Dim ssc As New SmartCommand("Exec pfSyncAcPromotionAddOnPlanSelect @AcLocationID#s, @DateFrom#d, @DateTo#d ")

        With ssc
            .SetParameter("AcLocationID", strLocationID)
            .SetParameter("DateFrom", dtDateFrom)
            .SetParameter("DateTo", dtDateTo)
            ' The result goes into dtServerData rather than a local, and its row count scales the
            ' first progress phase.
            dtServerData = .ExecuteDataTable(eRscMaster)
        End With

        ' Keep a reference to the plan rows so they can be handed to the delete step at the end.
        dtPlan = dtServerData

        ''  2.  Insert/Update Header
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' Each phase rescales the bar to its own row count, so with 40 plans the bar runs 0 to 40,
        ' then restarts at 0 for the schedule rows.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        Dim dt As DataTable
        For Each objServerRow As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets pending window messages be processed between rows so the form keeps repainting
            ' during a long sync.
            Application.DoEvents()

            ''  2.1  Based on Header ID and Ref No to search wether the record exists/Not
            ''      If exists.  Update
            ''      If Not Exists. Insert New
            Using Cmd As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcPromotionAddOnPlanAddNewUpdateExists"}
                ' The procedure chooses insert or update from the ID passed first; every other
                ' column is copied from the server row as-is, so a DBNull in the row is sent as
                ' SQL NULL.
                With Cmd
                    'Filter
                    .Parameters.Add("@AcPromotionAddOnPlanID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanID")
                    ''Insert fields
                    .Parameters.Add("@AcPromotionAddOnPlanRefNo", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanRefNo")
                    .Parameters.Add("@AcPromotionAddOnPlanDesc", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanDesc")
                    .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = objServerRow("AcCompanyID")
                    .Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = objServerRow("PlanStartDate")
                    .Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = objServerRow("PlanEndDate")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objServerRow("CreateDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objServerRow("CreateBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objServerRow("EditDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objServerRow("EditBy")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = objServerRow("Stamp")
                    .Parameters.Add("@IsMemberOnly", SqlDbType.NVarChar).Value = objServerRow("IsMemberOnly")

                    Dim icmsMsg As New SmartAccErrMsgList
                    ' .Result blocks until the call finishes, so rows are upserted one at a time
                    ' in server order; a failing row adds its text to eRscMaster and the loop
                    ' carries on with the next row.
                    icmsMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd).Result
                    If icmsMsg.Count > 0 Then eRscMaster.Add(icmsMsg.Text)
                End With
            End Using
        Next

        ''4. Download SchPromoM
        With ssc
            ' Schedule rows carry AcPromotionAddOnPlanID, and they are fetched and upserted only
            ' after every plan row has been sent.
            .SQL = "Exec pfSyncAcPromotionAddOnPlanSchPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
            .SetParameter("AcLocationID", strLocationID)
            .SetParameter("DateFrom", dtDateFrom)
            .SetParameter("DateTo", dtDateTo)
            dt = .ExecuteDataTable(eRscMaster)
        End With

        ' dt is reassigned by each child select, so this keeps a reference to the schedule rows
        ' before the next select replaces dt.
        dtSchPromoM = dt

        ''3. Filled data into Table DetailBatch
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        For Each objServerRow As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ''  2.1  Based on Header ID and Ref No to search wether the record exists/Not
            ''      If exists.  Update
            ''      If Not Exists. Insert New
            Using Cmd As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcPromotionAddOnPlanSchPromoMAddNewUpdateExists"}
                ' Same upsert pattern as the plan loop, keyed on AcPromotionAddOnPlanSchPromoMID,
                ' with the discount value sent as Decimal and the confirm and cancel fields copied
                ' unchanged.
                With Cmd
                    'Filter
                    .Parameters.Add("@AcPromotionAddOnPlanSchPromoMID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanSchPromoMID")
                    'Insert fields
                    .Parameters.Add("@AcPromotionAddOnPlanSchPromoMDesc", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanSchPromoMDesc")
                    .Parameters.Add("@AcPromotionAddOnPlanID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanID")
                    .Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = objServerRow("SchPromoStartDate")
                    .Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = objServerRow("SchPromoEndDate")
                    .Parameters.Add("@SchPromoDiscountType", SqlDbType.NVarChar).Value = objServerRow("SchPromoDiscountType")
                    .Parameters.Add("@SchPromoDiscountValue", SqlDbType.Decimal).Value = objServerRow("SchPromoDiscountValue")
                    .Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = objServerRow("SchPromoIsAllDayEvent")
                    .Parameters.Add("@SchPromoDiscountRoundingMethod", SqlDbType.NVarChar).Value = objServerRow("SchPromoDiscountRoundingMethod")
                    .Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = objServerRow("SchIsConfirmed")
                    .Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = objServerRow("SchConfirmBy")
                    .Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = objServerRow("SchConfirmDate")
                    .Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = objServerRow("SchIsCanceled")
                    .Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = objServerRow("SchCancelBy")
                    .Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = objServerRow("SchCancelDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objServerRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objServerRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objServerRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objServerRow("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = objServerRow("Stamp")

                    Dim icmsMsg As New SmartAccErrMsgList
                    icmsMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd).Result
                    If icmsMsg.Count > 0 Then eRscMaster.Add(icmsMsg.Text)
                End With
            End Using
        Next

        '5 Download SchPromoDay
        With ssc
            ' Day rows reference both a plan and a schedule, so this select follows both upsert
            ' loops above.
            .SQL = "Exec pfSyncAcPromotionAddOnPlanSchPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
            .SetParameter("AcLocationID", strLocationID)
            .SetParameter("DateFrom", dtDateFrom)
            .SetParameter("DateTo", dtDateTo)
            dt = .ExecuteDataTable(eRscMaster)
        End With

        dtSchPromoDay = dt

        '3. Filled data into Table DetailBatch
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        For Each objServerRow As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            '  2.1  Based on Header ID and Ref No to search wether the record exists/Not
            '      If exists.  Update
            '      If Not Exists. Insert New
            Using Cmd As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcPromotionAddOnPlanSchPromoDayAddNewUpdateExists"}
                ' Keyed on the day row ID; PromoStartTime and PromoEndTime go out as DateTime
                ' values.
                With Cmd
                    'Filter
                    .Parameters.Add("@AcPromotionAddOnPlanSchPromoDayID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanSchPromoDayID")
                    'Insert fields
                    .Parameters.Add("@AcPromotionAddOnPlanID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanID")
                    .Parameters.Add("@AcPromotionAddOnPlanSchPromoMID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanSchPromoMID")
                    .Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = objServerRow("IsPromoDay")
                    .Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = objServerRow("PromoDayCode")
                    .Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = objServerRow("PromoStartTime")
                    .Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = objServerRow("PromoEndTime")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objServerRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objServerRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objServerRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objServerRow("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = objServerRow("Stamp")

                    Dim icmsMsg As New SmartAccErrMsgList
                    icmsMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd).Result
                    If icmsMsg.Count > 0 Then eRscMaster.Add(icmsMsg.Text)
                End With
            End Using
        Next

        ''6. Download Batch 
        With ssc
            ' Batch rows reference a plan and a schedule; how many come back decides below whether
            ' stock lines are downloaded or the local stock table is just emptied.
            .SQL = "Exec pfSyncAcPromotionAddOnPlanSchPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
            .SetParameter("AcLocationID", strLocationID)
            .SetParameter("DateFrom", dtDateFrom)
            .SetParameter("DateTo", dtDateTo)
            dt = .ExecuteDataTable(eRscMaster)
        End With

        ' This row count is the one tested before the stock phase.
        dtSchPromoMBatch = dt

        ''3. Filled data into Table DetailBatch
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        For Each objServerRow As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            '  2.1  Based on Header ID and Ref No to search wether the record exists/Not
            '      If exists.  Update
            '      If Not Exists. Insert New
            Using Cmd As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcPromotionAddOnPlanSchPromoMBatchAddNewUpdateExists"}
                ' Keyed on the batch ID; the batch confirm and cancel flags with their users and
                ' dates are copied unchanged.
                With Cmd
                    'Filter
                    .Parameters.Add("@AcPromotionAddOnPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanSchPromoMBatchID")
                    'Insert fields
                    .Parameters.Add("@AcPromotionAddOnPlanSchPromoMBatchRefNo", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanSchPromoMBatchRefNo")
                    .Parameters.Add("@AcPromotionAddOnPlanSchPromoMBatchDesc", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanSchPromoMBatchDesc")
                    .Parameters.Add("@AcPromotionAddOnPlanID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanID")
                    .Parameters.Add("@AcPromotionAddOnPlanSchPromoMID", SqlDbType.NVarChar).Value = objServerRow("AcPromotionAddOnPlanSchPromoMID")
                    .Parameters.Add("@BatchIsConfirmed", SqlDbType.NVarChar).Value = objServerRow("BatchIsConfirmed")
                    .Parameters.Add("@BatchConfirmBy", SqlDbType.NVarChar).Value = objServerRow("BatchConfirmBy")
                    .Parameters.Add("@BatchConfirmDate", SqlDbType.DateTime).Value = objServerRow("BatchConfirmDate")
                    .Parameters.Add("@BatchIsCanceled", SqlDbType.NVarChar).Value = objServerRow("BatchIsCanceled")
                    .Parameters.Add("@BatchCancelBy", SqlDbType.NVarChar).Value = objServerRow("BatchCancelBy")
                    .Parameters.Add("@BatchCancelDate", SqlDbType.DateTime).Value = objServerRow("BatchCancelDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objServerRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objServerRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objServerRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objServerRow("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = objServerRow("Stamp")

                    Dim icmsMsg As New SmartAccErrMsgList
                    icmsMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd).Result
                    If icmsMsg.Count > 0 Then eRscMaster.Add(icmsMsg.Text)
                End With
            End Using
        Next


        ''7 2020-08-06.  Make sure there is no error occur in the above updating logic only process the syncing.
        If eRscMaster.Count = 0 Then

            '' 3. Exec Command
            If dtSchPromoMBatch.Rows.Count = 0 Then
                ''  4.  Delete All Data
                ''  4.1. Truncate  Table
                Dim icmCommand As New SmartSQLClientCommand("Truncate Table AcPromotionAddOnPlanSchStock")
                ' With no batch rows in range there is nothing to download, so the local stock
                ' table is emptied directly and the whole file transfer is skipped; this branch is
                ' reached only when every upsert above reported no error.
                icmCommand.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                With ssc
                    ' This stock select is not executed directly; its SQL and bound parameters are
                    ' turned into a script by GenerateScript and handed to CompressDataToFile
                    ' below.
                    .SQL = "Exec pfSyncAcPromotionAddOnPlanSchStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
                    .SetParameter("AcLocationID", strLocationID)
                    .SetParameter("DateFrom", dtDateFrom)
                    .SetParameter("DateTo", dtDateTo)

                    ' The start entry is logged before the Try, so it is written even when the
                    ' transfer later fails.
                    SmartFileLogger.Instance.WriteToLog("Start (Download)", "Promotion Add On Download", "", "")

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    ' Seven increments follow inside the Try, the last only after the live insert;
                    ' whatever happens, the Finally block moves the bar to its maximum.
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)

                    Dim CopySql As SqlBulkCopy
                    ' The bulk copy uses the shared client connection, and its timeout of 18000
                    ' seconds allows up to five hours.
                    CopySql = New SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
                    CopySql.BulkCopyTimeout = 18000
                    ' Rows land in this staging table first; the live table is touched only by the
                    ' transaction further down.
                    CopySql.DestinationTableName = "iCenterAcPromotionAddOnPlanSchStock"
                    Try
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                        ' A new GUID per run names the zip on the server and the zip and XML
                        ' locally, so files from different runs get different names.
                        FTargetDownloadFileID = "PromotionAddOn-" + System.Guid.NewGuid.ToString

                        ' The connection string is rewritten into SqlClient keywords: a value like
                        ' MSSQL.NET?Server=A;Database=B;UserID=C becomes Data Source=A;Initial
                        ' Catalog=B;User ID=C. The replacements are case-sensitive, so other
                        ' spellings pass through unchanged.
                        SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(.GenerateScript(.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                        ' 5. download xml file in zip format into iCenter Temp Folder
                        If Not IO.Directory.Exists(FTargetDownloadDirectory) Then IO.Directory.CreateDirectory(FTargetDownloadDirectory)

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        ' Paths are built by plain concatenation, so FTargetDownloadDirectory must
                        ' end with a path separator; if DownloadFile returns Nothing, no local zip
                        ' is written.
                        Dim remObjectBinary As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                        If remObjectBinary IsNot Nothing Then
                            Using dFile As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                                remObjectBinary.SaveToStream(dFile)
                                dFile.Flush()
                                dFile.Close()
                            End Using
                        End If

                        ' The table reset that follows comes after the download, so a download
                        ' that throws jumps to the Catch and skips the reset.
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        ' 6. Clear data from table
                        SmartSQLClient.Instance.DropAndCreateTableAcPromotionAddOnPlanSchStock()

                        ' 7. Import data into Local table
                        Using zFile As New Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                            ' Only entries matching the *.xml mask are extracted into the download
                            ' directory; the read below expects the file at
                            ' FTargetDownloadFileID.xml, so the archive entry must carry that
                            ' name.
                            Dim ot As New TransferOptions(False, True, True, "*.xml", CType(2, FileExistsResolveAction), CType(1, SymlinksResolveAction), True)
                            zFile.ExtractAll(FTargetDownloadDirectory, ot)
                            zFile.Close()
                        End Using

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                        Using sOut As New DataSet
                            ' ReadXml infers the table layout from the file, and with no column
                            ' mappings set, WriteToServer matches columns to the staging table by
                            ' position.
                            sOut.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                            Try
                                CopySql.WriteToServer(sOut.Tables(0))
                            Catch ex As Exception
                                ' A failed bulk copy counts as an error only when the XML held
                                ' rows. With an empty table the exception is discarded, and the
                                ' transaction below still runs, leaving the live table truncated
                                ' with no rows.
                                If sOut.Tables(0).Rows.Count <> 0 Then
                                    eRscMaster.Add(ex.ToString)
                                End If
                            End Try
                        End Using

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        ' 9 Insert into real live table
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        ' Only an error-free load reaches the live table.
                        If eRscMaster.Count = 0 Then
                            Dim sSql As New StringBuilder
                            sSql.AppendLine("SET NOCOUNT ON")
                            ' XACT_ABORT makes any runtime error roll back the whole transaction,
                            ' so the TRUNCATE is undone and the live table keeps its previous rows
                            ' if the insert fails.
                            sSql.AppendLine("SET XACT_ABORT ON")
                            sSql.AppendLine("BEGIN TRAN")
                            sSql.AppendLine("TRUNCATE Table AcPromotionAddOnPlanSchStock")
                            sSql.AppendLine("Insert Into AcPromotionAddOnPlanSchStock")
                            ' Columns are named explicitly on both sides, so the insert does not
                            ' depend on the staging table's column order, and staging columns
                            ' outside this list are not copied.
                            sSql.AppendLine("(AcPromotionAddOnPlanSchStockID,AcPromotionAddOnPlanID,AcPromotionAddOnPlanSchPromoMBatchID,AcCompanyID,StockBarcode,StockBarcodeAddOn,POSPrice,DiscountType,DiscountValue,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                            sSql.AppendLine("Select AcPromotionAddOnPlanSchStockID,AcPromotionAddOnPlanID,AcPromotionAddOnPlanSchPromoMBatchID,AcCompanyID,StockBarcode,StockBarcodeAddOn,POSPrice,DiscountType,DiscountValue,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                            sSql.AppendLine("From iCenterAcPromotionAddOnPlanSchStock")
                            sSql.AppendLine("COMMIT")

                            Dim icmCommand As New SmartSQLClientCommand(sSql.ToString)
                            Dim icmsMsg As New SmartAccErrMsgList
                            ' Errors go to a separate list first and are then merged into
                            ' eRscMaster as one text entry.
                            icmCommand.ExecuteNonQueryCommandAsync(icmsMsg)

                            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                            Application.DoEvents()

                            If icmsMsg.Count > 0 Then eRscMaster.Add(icmsMsg.Text)
                        End If
                    Catch ex As Exception
                        ' Any exception from the compress, download, reset, extract or read steps
                        ' is recorded instead of rethrown, which also blocks the delete step
                        ' below.
                        eRscMaster.Add(ex.ToString)
                    Finally
                        ' Cleanup runs on success and failure alike: the bulk copy is closed, each
                        ' local temp file is deleted if present, and the server's zip is removed
                        ' by the same name.
                        CopySql.Close()
                        CopySql = Nothing
                        If IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                            IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        End If
                        If IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                            IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                        End If
                        SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")

                        ' Whatever stage was reached, the bar ends full.
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                    End Try
                End With

            End If
        End If
        ''8 Delete Data
        If eRscMaster.Count = 0 Then
            ' Runs only when no earlier phase, the stock refresh included, added anything to
            ' eRscMaster, and receives the result tables kept above.
            DeleteAddOnPlan(eRscMaster, pbarMaster, dtPlan, dtSchPromoM, dtSchPromoDay, dtSchPromoMBatch, dtStock)
        End If
    End Sub


#End Region

End Class
