' Pulls one location's promotion plans for a date range from the server and mirrors them into the
' local SQL Server database, table by table. DoPromotionStock runs its phases in a fixed order:
' plans, then scheduled headers, days and batches, then the scheduled stock lines, then the ad hoc
' headers, days, batches and stock lines, and finally DeletePromotionPlan. Each header-style phase
' fetches rows with one reused SmartCommand and upserts them locally one row at a time through a
' stored procedure. Stock lines instead arrive as a server-built zip of XML, which is bulk-copied
' into a staging table and moved into the live table in one transaction. Every error lands in the
' caller's eRscMaster list, and an empty list is the condition for both stock rebuilds and for the
' final delete step.
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Filters

Imports SmartAccLibrary
Imports RemObjects.SDK

Imports DevExpress.XtraEditors
Imports System.IO
Partial Public Class SyncStockPromotion
    Inherits SmartSync

    ''' <summary>
    ''' Runs the whole promotion sync for strLocationID between dtDateFrom and dtDateTo, driving
    ''' pbarMaster once per phase. Errors do not stop the header phases, because each failure is
    ''' only appended to eRscMaster (ByRef, so the caller sees them). The stock rebuilds and
    ''' DeletePromotionPlan run only while that list is still empty. So one failed upsert in the
    ''' scheduled phases skips the scheduled stock rebuild, but the ad hoc header phases still run.
    ''' </summary>
    Public Sub DoPromotionStock(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal strLocationID As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date)
        ' These tables keep each fetched server result set alive until the end, because all of
        ' them are handed to DeletePromotionPlan together once every phase has finished.
        Dim dtAcPromotionPlan As New DataTable
        Dim dtAcPromotionPlanSchPromoM As New DataTable
        Dim dtAcPromotionPlanSchPromoDay As New DataTable
        Dim dtAcPromotionPlanSchPromoMBatch As New DataTable
        Dim dtAcPromotionPlanSchPromoMBatchTemp As New DataTable 'To use for delete batch
        Dim dtAcPromotionPlanAdhPromoM As New DataTable
        Dim dtAcPromotionPlanAdhPromoDay As New DataTable
        Dim dtAcPromotionPlanAdhPromoMBatch As New DataTable
        ' dtAccProject and the batch-temp table are never filled in this method and reach
        ' DeletePromotionPlan as empty tables.
        Dim dtAccProject As New DataTable

        ' This single SmartCommand is reused for every server select below: each phase swaps its
        ' SQL text and sets the same three parameters again before executing.
        Dim scTemp As New SmartCommand("Exec pfSyncAcPromotionPlanSelect @AcLocationID#s, @DateFrom#d, @DateTo#d ")
        scTemp.SetParameter("AcLocationID", strLocationID)
        scTemp.SetParameter("DateFrom", dtDateFrom)
        scTemp.SetParameter("DateTo", dtDateTo)
        ' The plan rows are kept both in the dtServerData field and in dtAcPromotionPlan, and the
        ' loop below reads the field. Errors from the select go into eRscMaster rather than being
        ' thrown.
        dtServerData = scTemp.ExecuteDataTable(eRscMaster)
        dtAcPromotionPlan = dtServerData

        ' Each phase resets the bar to 0 with a maximum equal to its row count, so the bar fills
        ' once per phase. For example, 40 plan rows give a maximum of 40 and one step per row.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        Dim dtData As DataTable
        ' Plans are pushed first, so every header, day or batch row sent later that carries an
        ' AcPromotionPlanID arrives after its plan row has been written.
        For Each objDataRow As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Pumps pending window messages so the bar repaints between the blocking database
            ' calls in this loop.
            Windows.Forms.Application.DoEvents()

            ' A new stored-procedure command is built for each row and disposed by the Using
            ' block, so parameters never carry over from the previous row.
            Dim sqlCmdTemp As New SqlClient.SqlCommand
            sqlCmdTemp.CommandType = CommandType.StoredProcedure
            sqlCmdTemp.CommandText = "pfSyncAcPromotionPlanAddNewUpdateExists"
            Using sCmd As SqlClient.SqlCommand = sqlCmdTemp
                ' Values are copied straight from the server row. A DBNull cell is sent as SQL
                ' NULL, and the column names must match the select procedure's output or Item
                ' throws.
                sCmd.Parameters.Add("@AcPromotionPlanID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanID")
                sCmd.Parameters.Add("@AcPromotionPlanRefNo", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanRefNo")
                sCmd.Parameters.Add("@AcPromotionPlanDesc", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanDesc")
                sCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = objDataRow.Item("AcCompanyID")
                sCmd.Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = objDataRow.Item("PlanStartDate")
                sCmd.Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = objDataRow.Item("PlanEndDate")
                sCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objDataRow.Item("CreateDate")
                sCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objDataRow.Item("CreateBy")
                sCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objDataRow.Item("EditDate")
                sCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objDataRow.Item("EditBy")
                ' Stamp is passed through unchanged, so the local row keeps the server's stamp
                ' value.
                sCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = objDataRow.Item("Stamp")

                Dim eRsc As New SmartAccErrMsgList
                ' Result blocks until the asynchronous execute completes, so rows are written
                ' strictly one after another in row order.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sCmd).Result
                ' A failed row only adds its message to eRscMaster, and the loop carries on with
                ' the next row.
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using

        Next

        ' Scheduled headers are synced after every plan row has been sent, using the same location
        ' and date range.
        scTemp.SQL = "Exec pfSyncAcPromotionPlanSchPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
        scTemp.SetParameter("AcLocationID", strLocationID)
        scTemp.SetParameter("DateFrom", dtDateFrom)
        scTemp.SetParameter("DateTo", dtDateTo)

        ' dtData is reused for each phase, and each phase also keeps its own reference, here
        ' dtAcPromotionPlanSchPromoM, for the final delete step.
        dtData = scTemp.ExecuteDataTable(eRscMaster)
        dtAcPromotionPlanSchPromoM = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
        ' Same per-row upsert pattern as the plan loop, with the scheduled-header procedure and
        ' column set.
        For Each objDataRow As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            Dim sqlCmdTemp As New SqlClient.SqlCommand
            sqlCmdTemp.CommandType = CommandType.StoredProcedure
            sqlCmdTemp.CommandText = "pfSyncAcPromotionPlanSchPromoMAddNewUpdateExists"
            Using sCmd As SqlClient.SqlCommand = sqlCmdTemp
                sCmd.Parameters.Add("@AcPromotionPlanSchPromoMID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanSchPromoMID")
                sCmd.Parameters.Add("@AcPromotionPlanSchPromoMDesc", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanSchPromoMDesc")
                sCmd.Parameters.Add("@AcPromotionPlanID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanID")
                sCmd.Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = objDataRow.Item("SchPromoStartDate")
                sCmd.Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = objDataRow.Item("SchPromoEndDate")
                sCmd.Parameters.Add("@SchPromoDiscountType", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoDiscountType")
                ' Discount values are bound as Decimal parameters straight from the row's value.
                sCmd.Parameters.Add("@SchPromoDiscountValue", SqlDbType.Decimal).Value = objDataRow.Item("SchPromoDiscountValue")
                sCmd.Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoIsAllDayEvent")
                sCmd.Parameters.Add("@SchPromoDiscountRoundingMethod", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoDiscountRoundingMethod")
                sCmd.Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = objDataRow.Item("SchIsConfirmed")
                sCmd.Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = objDataRow.Item("SchConfirmBy")
                sCmd.Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = objDataRow.Item("SchConfirmDate")
                sCmd.Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = objDataRow.Item("SchIsCanceled")
                sCmd.Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = objDataRow.Item("SchCancelBy")
                sCmd.Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = objDataRow.Item("SchCancelDate")
                sCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objDataRow.Item("CreateBy")
                sCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objDataRow.Item("CreateDate")
                sCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objDataRow.Item("EditBy")
                sCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objDataRow.Item("EditDate")
                sCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = objDataRow.Item("Stamp")
                ' The member-specific discount type, value and rounding method travel alongside
                ' the regular ones in the same call.
                sCmd.Parameters.Add("@SchPromoDiscountTypeForMember", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoDiscountTypeForMember")
                sCmd.Parameters.Add("@SchPromoDiscountValueForMember", SqlDbType.Decimal).Value = objDataRow.Item("SchPromoDiscountValueForMember")
                sCmd.Parameters.Add("@SchPromoDiscountRoundingMethodForMember", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoDiscountRoundingMethodForMember")

                Dim eRsc As New SmartAccErrMsgList
                ' Blocks on each upsert in turn, and any error text is merged into the caller's
                ' list below.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sCmd).Result
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using

        Next

        ' Day rows are synced after their scheduled headers, because each day row carries an
        ' AcPromotionPlanSchPromoMID.
        scTemp.SQL = "Exec pfSyncAcPromotionPlanSchPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        scTemp.SetParameter("AcLocationID", strLocationID)
        scTemp.SetParameter("DateFrom", dtDateFrom)
        scTemp.SetParameter("DateTo", dtDateTo)

        dtData = scTemp.ExecuteDataTable(eRscMaster)
        dtAcPromotionPlanSchPromoDay = dtData


        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
        ' One upsert per day row, using the same progress and error handling as the earlier
        ' phases.
        For Each objDataRow As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            Dim sqlCmdTemp As New SqlClient.SqlCommand
            sqlCmdTemp.CommandType = CommandType.StoredProcedure
            ' The procedure name must match the database exactly, because
            ' CommandType.StoredProcedure sends it as given.
            sqlCmdTemp.CommandText = "pfSyncAcPromotionPlanSchPromoDayNewUpdateExists"
            Using sCmd As SqlClient.SqlCommand = sqlCmdTemp
                sCmd.Parameters.Add("@AcPromotionPlanSchPromoDayID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanSchPromoDayID")
                sCmd.Parameters.Add("@AcPromotionPlanID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanID")
                sCmd.Parameters.Add("@AcPromotionPlanSchPromoMID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanSchPromoMID")
                sCmd.Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = objDataRow.Item("IsPromoDay")
                sCmd.Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = objDataRow.Item("PromoDayCode")
                sCmd.Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = objDataRow.Item("PromoStartTime")
                sCmd.Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = objDataRow.Item("PromoEndTime")
                sCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objDataRow.Item("CreateBy")
                sCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objDataRow.Item("CreateDate")
                sCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objDataRow.Item("EditBy")
                sCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objDataRow.Item("EditDate")
                sCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = objDataRow.Item("Stamp")

                Dim eRsc As New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sCmd).Result
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using

        Next

        ' Scheduled batches come last among the scheduled headers, and the row count of this
        ' result decides below whether stock lines are downloaded or cleared.
        scTemp.SQL = "Exec pfSyncAcPromotionPlanSchPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        scTemp.SetParameter("AcLocationID", strLocationID)
        scTemp.SetParameter("DateFrom", dtDateFrom)
        scTemp.SetParameter("DateTo", dtDateTo)
        dtData = scTemp.ExecuteDataTable(eRscMaster)
        dtAcPromotionPlanSchPromoMBatch = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
        ' Same per-row upsert loop, this time for scheduled batch rows.
        For Each objDataRow As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            Dim sqlCmdTemp As New SqlClient.SqlCommand
            sqlCmdTemp.CommandType = CommandType.StoredProcedure
            sqlCmdTemp.CommandText = "pfSyncAcPromotionPlanSchPromoMBatchAddNewUpdateExists"
            Using sCmd As SqlClient.SqlCommand = sqlCmdTemp
                sCmd.Parameters.Add("@AcPromotionPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanSchPromoMBatchID")
                sCmd.Parameters.Add("@AcPromotionPlanSchPromoMBatchRefNo", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanSchPromoMBatchRefNo")
                sCmd.Parameters.Add("@AcPromotionPlanSchPromoMBatchDesc", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanSchPromoMBatchDesc")
                sCmd.Parameters.Add("@AcPromotionPlanID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanID")
                sCmd.Parameters.Add("@AcPromotionPlanSchPromoMID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanSchPromoMID")
                sCmd.Parameters.Add("@BatchIsConfirmed", SqlDbType.NVarChar).Value = objDataRow.Item("BatchIsConfirmed")
                sCmd.Parameters.Add("@BatchConfirmBy", SqlDbType.NVarChar).Value = objDataRow.Item("BatchConfirmBy")
                sCmd.Parameters.Add("@BatchConfirmDate", SqlDbType.DateTime).Value = objDataRow.Item("BatchConfirmDate")
                sCmd.Parameters.Add("@BatchIsCanceled", SqlDbType.NVarChar).Value = objDataRow.Item("BatchIsCanceled")
                sCmd.Parameters.Add("@BatchCancelBy", SqlDbType.NVarChar).Value = objDataRow.Item("BatchCancelBy")
                sCmd.Parameters.Add("@BatchCancelDate", SqlDbType.DateTime).Value = objDataRow.Item("BatchCancelDate")
                sCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objDataRow.Item("CreateBy")
                sCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objDataRow.Item("CreateDate")
                sCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objDataRow.Item("EditBy")
                sCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objDataRow.Item("EditDate")
                sCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = objDataRow.Item("Stamp")

                Dim eRsc As New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sCmd).Result
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using

        Next

        ' The scheduled stock lines are rebuilt only when every earlier phase finished without any
        ' error, so stock is never refreshed on top of a partly synced plan.
        If eRscMaster.Count = 0 Then
            ' With no scheduled batch in range there are no stock lines to keep, so the local
            ' table is simply emptied instead of downloading an empty file.
            If dtAcPromotionPlanSchPromoMBatch.Rows.Count = 0 Then
                Dim sscTemp9 As New SmartSQLClientCommand("Truncate Table AcPromotionPlanSchStock")
                sscTemp9.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                ' This select is not run directly. Its generated script is handed to the server
                ' below, which writes the result into a compressed file.
                scTemp.SQL = "Exec pfSyncAcPromotionPlanSchStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
                scTemp.SetParameter("AcLocationID", strLocationID)
                scTemp.SetParameter("DateFrom", dtDateFrom)
                scTemp.SetParameter("DateTo", dtDateTo)

                ' Marks the start of the file download in the log, so a slow or failed download
                ' can be found later.
                SmartFileLogger.Instance.WriteToLog("Start (Download)", "Promotion Stock  Download", "", "")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The maximum of 7 matches the Position increments in this block when every step
                ' runs: after starting, after the server file is built, after the download, after
                ' extraction, two after the bulk copy, and one after the final insert.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)
                ' The bulk copy writes into the staging table iCenterAcPromotionPlanSchStock on
                ' the client's shared connection. A BulkCopyTimeout of 18000 seconds allows up to
                ' 5 hours.
                Dim bulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection) With {
                    .BulkCopyTimeout = 18000,
                    .DestinationTableName = "iCenterAcPromotionPlanSchStock"
                }
                ' Every step from here on reports failures into eRscMaster through the outer
                ' Catch, and the Finally block always removes the temporary files.
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()

                    ' A GUID suffix gives each run its own file name, such as PromotionStock-
                    ' followed by a new GUID. The connection string passed to CompressDataToFile
                    ' is rewritten into SqlClient keyword form, so
                    ' "MSSQL.NET?Server=A;Database=B;UserID=C" becomes "Data Source=A;Initial
                    ' Catalog=B;User ID=C".
                    FTargetDownloadFileID = "PromotionStock-" & Guid.NewGuid.ToString
                    'Remobjects  FileStream
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(scTemp.GenerateScript(scTemp.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                    ' The download folder is created on demand so the FileStream below does not
                    ' fail on a missing directory.
                    If Not Directory.Exists(FTargetDownloadDirectory) Then
                        Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    ' Second of the seven steps: the server-side file now exists.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()

                    ' The local path is built by plain concatenation, so FTargetDownloadDirectory
                    ' must end with a path separator for the zip to land inside that folder.
                    Dim binarySource As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                    ' When the download returns Nothing, no local zip is written, and any
                    ' exception from opening it during extraction ends up in the outer Catch.
                    If Not binarySource Is Nothing Then
                        ' FileMode.Create overwrites any existing file with the same name, which
                        ' the GUID suffix makes unlikely.
                        Using binaryStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                            binarySource.SaveToStream(binaryStream)
                            binaryStream.Flush()
                            binaryStream.Close()
                        End Using
                    End If

                    ' Third step: the zip is now on local disk.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()

                    ' This is called after the download and before extraction and the bulk copy,
                    ' so whatever table it rebuilds is in place before any rows are written.
                    SmartSQLClient.Instance.DropAndCreateTableAcPromotionPlanSchStock()

                    ' The archive is opened from the same path it was just saved to, and the Using
                    ' block disposes it even if extraction throws.
                    Using zip As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        Dim options = New ComponentSoft.IO.TransferOptions(False,
                                                                              True,
                                                                              True,
                                                                              "*.xml",
                                                                              ComponentSoft.IO.FileExistsResolveAction.Skip,
                                                                              ComponentSoft.IO.SymlinksResolveAction.CloneTargetFile,
                                                                              True)
                        ' Only entries matching *.xml are extracted, into the download directory,
                        ' and existing files are skipped. The code then expects a file named
                        ' FTargetDownloadFileID with an .xml extension.
                        zip.ExtractAll(FTargetDownloadDirectory, options)
                        zip.Close()
                    End Using

                    'Open XML File
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' Fourth step: extraction is done and the XML is read next.
                    Windows.Forms.Application.DoEvents()
                    ' ReadXml builds the tables from the XML file, and only the first table is
                    ' copied to the server.
                    Using ds_Temp As New DataSet()
                        ds_Temp.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")

                        Try
                            ' All rows go to the staging table in one bulk operation, not into the
                            ' live stock table.
                            bulkCopy.WriteToServer(ds_Temp.Tables(0))
                        Catch ex As Exception
                            ' A bulk-copy failure counts as an error only when the XML actually
                            ' held rows, so an empty download leaves eRscMaster unchanged.
                            If ds_Temp.Tables(0).Rows.Count <> 0 Then
                                eRscMaster.Add(ex.ToString)
                            End If
                        End Try
                    End Using

                    ' These two increments bring the bar to six of its seven steps before the
                    ' final move into the live table.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()
                    ' The live table is replaced only when nothing has failed so far, including
                    ' the bulk copy, so a failed download leaves the previous stock lines in
                    ' place.
                    If eRscMaster.Count = 0 Then
                        Dim sQuery As New System.Text.StringBuilder
                        ' NOCOUNT suppresses row-count messages. XACT_ABORT makes any runtime
                        ' error roll back the whole transaction, so the truncate never takes
                        ' effect without its matching insert.
                        sQuery.AppendLine("SET NOCOUNT ON")
                        sQuery.AppendLine("SET XACT_ABORT ON")
                        sQuery.AppendLine("BEGIN TRAN")
                        ' Truncate and insert run in one transaction, so readers of
                        ' AcPromotionPlanSchStock see either the old rows or the full new set,
                        ' copied column for column from staging.
                        sQuery.AppendLine("TRUNCATE Table AcPromotionPlanSchStock")
                        sQuery.AppendLine("Insert Into AcPromotionPlanSchStock")
                        sQuery.AppendLine("(AcPromotionPlanSchStockID,AcPromotionPlanID,AcPromotionPlanSchPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValue,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,DiscountTypeForMember,DiscountValueForMember,DiscountAmountForMember,DiscountRoundingMethodForMember,PosPromoMemberPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                        sQuery.AppendLine("Select AcPromotionPlanSchStockID,AcPromotionPlanID,AcPromotionPlanSchPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValue,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,DiscountTypeForMember,DiscountValueForMember,DiscountAmountForMember,DiscountRoundingMethodForMember,PosPromoMemberPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                        sQuery.AppendLine("From iCenterAcPromotionPlanSchStock")
                        sQuery.AppendLine("COMMIT")
                        Dim sscTemp9 As New SmartSQLClientCommand(sQuery.ToString)
                        Dim eR As New SmartAccErrMsgList
                        ' A separate error list is used for this batch and its text is merged into
                        ' eRscMaster afterwards, matching how the row loops report errors.
                        sscTemp9.ExecuteNonQueryCommandAsync(eR)
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Windows.Forms.Application.DoEvents()
                        If eR.Count > 0 Then
                            eRscMaster.Add(eR.Text)
                        End If
                    End If

                Catch ex As Exception
                    ' Any exception from the download, extraction or XML steps is recorded as
                    ' text, and the method then continues with the ad hoc phases.
                    eRscMaster.Add(ex.ToString)
                Finally
                    ' The Finally block closes the bulk copy and deletes the local zip and XML
                    ' plus the server-side zip, whether the block succeeded or failed.
                    bulkCopy.Close()
                    bulkCopy = Nothing
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    ' The server copy is removed by the same file name that was downloaded.
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                    ' The bar is forced to its maximum, so it reads as complete even when a step
                    ' threw partway through.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If

        ' The ad hoc phases run even if the scheduled phases reported errors. Each one fetches and
        ' upserts rows exactly as the scheduled ones do.
        scTemp.SQL = "Exec pfSyncAcPromotionPlanAdhPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
        scTemp.SetParameter("AcLocationID", strLocationID)
        scTemp.SetParameter("DateFrom", dtDateFrom)
        scTemp.SetParameter("DateTo", dtDateTo)
        dtData = scTemp.ExecuteDataTable(eRscMaster)
        dtAcPromotionPlanAdhPromoM = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
        ' One upsert per ad hoc header row, with the same progress and error handling as the
        ' scheduled header loop.
        For Each objDataRow As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            Dim sqlCmdTemp As New SqlClient.SqlCommand
            sqlCmdTemp.CommandType = CommandType.StoredProcedure
            sqlCmdTemp.CommandText = "pfSyncAcPromotionPlanAdhPromoMAddNewUpdateExists"
            Using sCmd As SqlClient.SqlCommand = sqlCmdTemp
                sCmd.Parameters.Add("@AcPromotionPlanAdhPromoMID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanAdhPromoMID")
                sCmd.Parameters.Add("@AcPromotionPlanAdhPromoMDesc", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanAdhPromoMDesc")
                sCmd.Parameters.Add("@AcPromotionPlanID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanID")
                sCmd.Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = objDataRow.Item("SchPromoStartDate")
                sCmd.Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = objDataRow.Item("SchPromoEndDate")
                sCmd.Parameters.Add("@SchPromoDiscountType", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoDiscountType")
                sCmd.Parameters.Add("@SchPromoDiscountValue", SqlDbType.Decimal).Value = objDataRow.Item("SchPromoDiscountValue")
                sCmd.Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoIsAllDayEvent")
                sCmd.Parameters.Add("@SchPromoDiscountRoundingMethod", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoDiscountRoundingMethod")
                sCmd.Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = objDataRow.Item("SchIsConfirmed")
                sCmd.Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = objDataRow.Item("SchConfirmBy")
                sCmd.Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = objDataRow.Item("SchConfirmDate")
                sCmd.Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = objDataRow.Item("SchIsCanceled")
                sCmd.Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = objDataRow.Item("SchCancelBy")
                sCmd.Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = objDataRow.Item("SchCancelDate")
                sCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objDataRow.Item("CreateBy")
                sCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objDataRow.Item("CreateDate")
                sCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objDataRow.Item("EditBy")
                sCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objDataRow.Item("EditDate")
                sCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = objDataRow.Item("Stamp")
                sCmd.Parameters.Add("@SchPromoDiscountTypeForMember", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoDiscountTypeForMember")
                sCmd.Parameters.Add("@SchPromoDiscountValueForMember", SqlDbType.Decimal).Value = objDataRow.Item("SchPromoDiscountValueForMember")
                sCmd.Parameters.Add("@SchPromoDiscountRoundingMethodForMember", SqlDbType.NVarChar).Value = objDataRow.Item("SchPromoDiscountRoundingMethodForMember")

                Dim eRsc As New SmartAccErrMsgList
                ' Blocks on each upsert in turn, and any error text is merged into eRscMaster
                ' below.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sCmd).Result
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using

        Next

        ' Ad hoc day rows follow their headers, because each carries an
        ' AcPromotionPlanAdhPromoMID.
        scTemp.SQL = "Exec pfSyncAcPromotionPlanAdhPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        scTemp.SetParameter("AcLocationID", strLocationID)
        scTemp.SetParameter("DateFrom", dtDateFrom)
        scTemp.SetParameter("DateTo", dtDateTo)
        dtData = scTemp.ExecuteDataTable(eRscMaster)
        dtAcPromotionPlanAdhPromoDay = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
        ' Same per-row upsert loop, this time for ad hoc day rows.
        For Each objDataRow As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            Dim sqlCmdTemp As New SqlClient.SqlCommand
            sqlCmdTemp.CommandType = CommandType.StoredProcedure
            sqlCmdTemp.CommandText = "pfSyncAcPromotionPlanAdhPromoDayNewUpdateExists"
            Using sCmd As SqlClient.SqlCommand = sqlCmdTemp
                sCmd.Parameters.Add("@AcPromotionPlanAdhPromoDayID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanAdhPromoDayID")
                sCmd.Parameters.Add("@AcPromotionPlanID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanID")
                sCmd.Parameters.Add("@AcPromotionPlanAdhPromoMID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanAdhPromoMID")
                sCmd.Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = objDataRow.Item("IsPromoDay")
                sCmd.Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = objDataRow.Item("PromoDayCode")
                sCmd.Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = objDataRow.Item("PromoStartTime")
                sCmd.Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = objDataRow.Item("PromoEndTime")
                sCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objDataRow.Item("CreateBy")
                sCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objDataRow.Item("CreateDate")
                sCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objDataRow.Item("EditBy")
                sCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objDataRow.Item("EditDate")
                sCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = objDataRow.Item("Stamp")

                Dim eRsc As New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sCmd).Result
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using

        Next

        ' Ad hoc batches are synced last, and their row count decides below whether the ad hoc
        ' stock lines are downloaded or cleared.
        scTemp.SQL = "Exec pfSyncAcPromotionPlanAdhPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        scTemp.SetParameter("AcLocationID", strLocationID)
        scTemp.SetParameter("DateFrom", dtDateFrom)
        scTemp.SetParameter("DateTo", dtDateTo)
        dtData = scTemp.ExecuteDataTable(eRscMaster)
        dtAcPromotionPlanAdhPromoMBatch = dtData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)
        ' Same per-row upsert loop, this time for ad hoc batch rows.
        For Each objDataRow As DataRow In dtData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            Dim sqlCmdTemp As New SqlClient.SqlCommand
            sqlCmdTemp.CommandType = CommandType.StoredProcedure
            sqlCmdTemp.CommandText = "pfSyncAcPromotionPlanAdhPromoMBatchAddNewUpdateExists"
            Using sCmd As SqlClient.SqlCommand = sqlCmdTemp
                sCmd.Parameters.Add("@AcPromotionPlanAdhPromoMBatchID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanAdhPromoMBatchID")
                sCmd.Parameters.Add("@AcPromotionPlanAdhPromoMBatchRefNo", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanAdhPromoMBatchRefNo")
                sCmd.Parameters.Add("@AcPromotionPlanAdhPromoMBatchDesc", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanAdhPromoMBatchDesc")
                sCmd.Parameters.Add("@AcPromotionPlanID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanID")
                sCmd.Parameters.Add("@AcPromotionPlanAdhPromoMID", SqlDbType.NVarChar).Value = objDataRow.Item("AcPromotionPlanAdhPromoMID")
                sCmd.Parameters.Add("@BatchIsConfirmed", SqlDbType.NVarChar).Value = objDataRow.Item("BatchIsConfirmed")
                sCmd.Parameters.Add("@BatchConfirmBy", SqlDbType.NVarChar).Value = objDataRow.Item("BatchConfirmBy")
                sCmd.Parameters.Add("@BatchConfirmDate", SqlDbType.DateTime).Value = objDataRow.Item("BatchConfirmDate")
                sCmd.Parameters.Add("@BatchIsCanceled", SqlDbType.NVarChar).Value = objDataRow.Item("BatchIsCanceled")
                sCmd.Parameters.Add("@BatchCancelBy", SqlDbType.NVarChar).Value = objDataRow.Item("BatchCancelBy")
                sCmd.Parameters.Add("@BatchCancelDate", SqlDbType.DateTime).Value = objDataRow.Item("BatchCancelDate")
                sCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = objDataRow.Item("CreateBy")
                sCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = objDataRow.Item("CreateDate")
                sCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = objDataRow.Item("EditBy")
                sCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = objDataRow.Item("EditDate")
                sCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = objDataRow.Item("Stamp")

                Dim eRsc As New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sCmd).Result
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using

        Next

        ' Same gate as the scheduled stock block, but it now also counts any error from the
        ' scheduled stock download or the ad hoc header phases.
        If eRscMaster.Count = 0 Then
            ' With no ad hoc batch in range, the local ad hoc stock table is emptied.
            If dtAcPromotionPlanAdhPromoMBatch.Rows.Count = 0 Then
                Dim sscTemp9 As New SmartSQLClientCommand("Truncate Table AcPromotionPlanAdhStock")
                sscTemp9.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                ' The ad hoc stock select is scripted and built into a file on the server, the
                ' same way as the scheduled stock lines.
                scTemp.SQL = "Exec pfSyncAcPromotionPlanAdhStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
                scTemp.SetParameter("AcLocationID", strLocationID)
                scTemp.SetParameter("DateFrom", dtDateFrom)
                scTemp.SetParameter("DateTo", dtDateTo)

                ' Logged separately, so ad hoc and scheduled downloads can be told apart in the
                ' log.
                SmartFileLogger.Instance.WriteToLog("Start (Download)", "Promotion Adhoc Stock Download", "", "")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The maximum of 7 again matches the increments in this block when every step
                ' runs.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)
                ' The staging target here is iCenterAcPromotionPlanAdhStock, with the same 5-hour
                ' timeout.
                Dim bulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection) With {
                    .BulkCopyTimeout = 18000,
                    .DestinationTableName = "iCenterAcPromotionPlanAdhStock"
                }
                ' The Try and Finally mirror the scheduled block, so the temporary files are
                ' removed on any outcome.
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()

                    ' A distinct prefix and a new GUID mean this file never shares a name with the
                    ' scheduled stock file from the same run.
                    FTargetDownloadFileID = "PromotionStockAdhoc-" & Guid.NewGuid.ToString
                    'Remobjects  FileStream
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(scTemp.GenerateScript(scTemp.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                    ' The directory check is repeated because this branch can run when the
                    ' scheduled branch did not.
                    If Not Directory.Exists(FTargetDownloadDirectory) Then
                        Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()

                    ' The download uses the new FTargetDownloadFileID, which has replaced the
                    ' scheduled file's ID in the shared field.
                    Dim binarySource As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                    If Not binarySource Is Nothing Then
                        ' Saves the downloaded bytes to the download directory, overwriting any
                        ' file of the same name.
                        Using binaryStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                            binarySource.SaveToStream(binaryStream)
                            binaryStream.Flush()
                            binaryStream.Close()
                        End Using
                    End If

                    ' Third step: the ad hoc zip is on local disk.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()

                    ' Called before extraction and the bulk copy, so its table work is finished
                    ' before rows arrive.
                    SmartSQLClient.Instance.DropAndCreateTableAcPromotionPlanAdhStock()

                    ' Opens the downloaded zip so its XML entry can be extracted.
                    Using zip As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        Dim options = New ComponentSoft.IO.TransferOptions(False,
                                                                              True,
                                                                              True,
                                                                              "*.xml",
                                                                              ComponentSoft.IO.FileExistsResolveAction.Skip,
                                                                              ComponentSoft.IO.SymlinksResolveAction.CloneTargetFile,
                                                                              True)
                        ' Extracts only *.xml entries into the download directory.
                        zip.ExtractAll(FTargetDownloadDirectory, options)
                        zip.Close()
                    End Using

                    'Open XML File
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' Fourth step: the ad hoc XML is read next.
                    Windows.Forms.Application.DoEvents()
                    ' Reads the extracted XML into a DataSet and copies its first table to the
                    ' staging table.
                    Using ds_Temp As New DataSet()
                        ds_Temp.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")

                        Try
                            ' All ad hoc rows go to the staging table in one bulk operation.
                            bulkCopy.WriteToServer(ds_Temp.Tables(0))
                        Catch ex As Exception
                            ' As in the scheduled block, a failure on an empty table is not
                            ' reported.
                            If ds_Temp.Tables(0).Rows.Count <> 0 Then
                                eRscMaster.Add(ex.ToString)
                            End If
                        End Try
                    End Using

                    ' These two increments bring the bar to six of its seven steps before the
                    ' final move into the live table.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Windows.Forms.Application.DoEvents()
                    ' The transactional swap into AcPromotionPlanAdhStock runs only when no error
                    ' of any kind has been recorded in this run.
                    If eRscMaster.Count = 0 Then
                        Dim sQuery As New System.Text.StringBuilder
                        ' The same NOCOUNT and XACT_ABORT setup keeps the truncate and insert
                        ' all-or-nothing.
                        sQuery.AppendLine("SET NOCOUNT ON")
                        sQuery.AppendLine("SET XACT_ABORT ON")
                        sQuery.AppendLine("BEGIN TRAN")
                        ' Truncate and insert run in one transaction, so AcPromotionPlanAdhStock
                        ' never appears empty to readers.
                        sQuery.AppendLine("TRUNCATE Table AcPromotionPlanAdhStock")
                        sQuery.AppendLine("Insert Into AcPromotionPlanAdhStock")
                        sQuery.AppendLine("(AcPromotionPlanAdhStockID,AcPromotionPlanID,AcPromotionPlanAdhPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValue,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,DiscountTypeForMember,DiscountValueForMember,DiscountAmountForMember,DiscountRoundingMethodForMember,PosPromoMemberPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                        sQuery.AppendLine("Select AcPromotionPlanAdhStockID,AcPromotionPlanID,AcPromotionPlanAdhPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValue,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,DiscountTypeForMember,DiscountValueForMember,DiscountAmountForMember,DiscountRoundingMethodForMember,PosPromoMemberPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                        sQuery.AppendLine("From iCenterAcPromotionPlanAdhStock")
                        sQuery.AppendLine("COMMIT")
                        ' Runs the whole script as one batch, with its own error list.
                        Dim sscTemp9 As New SmartSQLClientCommand(sQuery.ToString)
                        Dim eR As New SmartAccErrMsgList
                        sscTemp9.ExecuteNonQueryCommandAsync(eR)
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Windows.Forms.Application.DoEvents()
                        ' Errors from the swap are merged into eRscMaster, which blocks
                        ' DeletePromotionPlan below.
                        If eR.Count > 0 Then
                            eRscMaster.Add(eR.Text)
                        End If
                    End If

                Catch ex As Exception
                    ' Exceptions are recorded as text, and the method then moves on to the final
                    ' delete check.
                    eRscMaster.Add(ex.ToString)
                Finally
                    ' Closes the bulk copy and deletes the ad hoc zip, the XML and the server-side
                    ' file on every path.
                    bulkCopy.Close()
                    bulkCopy = Nothing
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                    ' Forces the bar to full whether or not every step ran.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If

        ' The delete step runs only after a run with no errors at all, and it gets every fetched
        ' server table. A failed fetch therefore never leads to deletions based on incomplete
        ' data.
        If eRscMaster.Count = 0 Then
            DeletePromotionPlan(dtAcPromotionPlan, dtAcPromotionPlanSchPromoM, dtAcPromotionPlanSchPromoDay, dtAcPromotionPlanSchPromoMBatch, dtAcPromotionPlanSchPromoMBatchTemp, dtAcPromotionPlanAdhPromoM, dtAcPromotionPlanAdhPromoDay, dtAcPromotionPlanAdhPromoMBatch, dtAccProject, eRscMaster, pbarMaster)
        End If

    End Sub

End Class
