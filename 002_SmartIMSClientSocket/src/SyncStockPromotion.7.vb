' Copies buy-and-free promotion data for one location and date range from the server's select
' procedures into the local database, then rebuilds the local stock table for those promotions. Up
' to five row sets are pulled in turn: plans, schedules, schedule days, batches and, when the POS
' and module versions are new enough, member groups. Each row is pushed through a matching
' add-or-update stored procedure. The stock rows arrive as a compressed XML file, which is
' downloaded, extracted, bulk-copied into a staging table and then moved into the live table in
' one transaction. Errors from every step collect in the caller's list, and each later phase runs
' only while that list is still empty, ending with a call to DeleteBuyNFree that receives the
' fetched sets.
Imports System.Text
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports RemObjects.SDK

Partial Public Class SyncStockPromotion
    Inherits SmartSync

#Region "DoPromotionBuyAndFree"
    ''' <summary>
    ''' Progress updates go through the InvokeIfRequired helpers, and each phase resets the bar to
    ''' zero with that phase's row count as its maximum. eRscMaster is never cleared here; messages
    ''' are only appended, so errors already in the list on entry also stop the stock and delete
    ''' phases.
    ''' </summary>
    Public Sub DoPromotionBuyAndFree(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, strLocationID As String, dtDateFrom As Date, dtDateTo As Date)
        ' These locals keep each fetched set so that all of them can be handed to DeleteBuyNFree
        ' at the end.
        Dim dtAcPromotionBuyAndFreeMaster As New DataTable
        Dim dtAcPromotionBuyAndFreeSchPromoM As New DataTable
        Dim dtAcPromotionBuyAndFreeSchPromoD As New DataTable
        Dim dtAcPromotionBuyAndFreeSchPromoMBatch As New DataTable
        Dim dtAcPromotionBuyAndFreeSchStock As New DataTable
        Dim dtAcPromotionBuyAndFreeSchMemGrp As New DataTable


        ' This one command object serves every select below; before each one its SQL is replaced
        ' and the location and both dates are set again, so every set is filtered by the same
        ' range.
        Dim cmd As New SmartCommand("Exec pfSyncAcPromotionBuyAndFreePlanSelect @AcLocationID#s, @DateFrom#d, @DateTo#d ")
        cmd.SetParameter("AcLocationID", strLocationID)
        cmd.SetParameter("DateFrom", dtDateFrom)
        cmd.SetParameter("DateTo", dtDateTo)
        ' The plan rows land in the shared field dtServerData and are also kept in the local
        ' master table for the final delete step.
        dtServerData = cmd.ExecuteDataTable(eRscMaster)

        dtAcPromotionBuyAndFreeMaster = dtServerData

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' Example: 40 plan rows give a maximum of 40, and the loop moves the bar forward by one
        ' before writing each row, so it ends at 40 of 40.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        Dim dtResult As DataTable
        For Each r As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents lets the form repaint and handle input between rows, which also means other
            ' UI handlers can run while the sync is in the middle of a loop.
            Application.DoEvents()

            ' Each row gets its own stored-procedure command, disposed by the Using block;
            ' parameters are bound by name, so names and types here must match the procedure's
            ' declared parameters.
            Dim Cmd1 As New SqlCommand
            Cmd1.CommandType = CommandType.StoredProcedure
            Cmd1.CommandText = "pfSyncAcPromotionBuyAndFreePlanAddNewUpdateExists"
            Using Cmd1
                With Cmd1
                    ' Values go straight from the DataRow, so a DBNull in a server row is sent as
                    ' SQL NULL; flag columns such as IsMemberOnly are passed as NVarChar, not bit.
                    .Parameters.Add("@AcPromotionBuyAndFreePlanID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanID")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanRefNo", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanRefNo")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanDesc", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanDesc")
                    .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = r("AcCompanyID")
                    .Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = r("PlanStartDate")
                    .Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = r("PlanEndDate")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = r("CreateDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = r("CreateBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = r("EditDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = r("EditBy")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = r("Stamp")
                    .Parameters.Add("@IsMemberOnly", SqlDbType.NVarChar).Value = r("IsMemberOnly")
                    Dim tmpeRsc = New SmartAccErrMsgList
                    ' Result blocks this thread until the call completes; a non-empty returned
                    ' list marks the row as failed, its text is appended to eRscMaster, and the
                    ' loop still goes on with the next row.
                    tmpeRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd1).Result
                    If tmpeRsc.Count > 0 Then
                        eRscMaster.Add(tmpeRsc.Text)
                    End If
                End With
            End Using
        Next

        ' Schedules come after plans because each schedule row carries its plan ID; the same order
        ' holds through days, batches and member groups, each carrying IDs written by an earlier
        ' loop.
        cmd.SQL = "Exec pfSyncAcPromotionBuyAndFreePlanSchPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
        cmd.SetParameter("AcLocationID", strLocationID)
        cmd.SetParameter("DateFrom", dtDateFrom)
        cmd.SetParameter("DateTo", dtDateTo)
        dtResult = cmd.ExecuteDataTable(eRscMaster)

        dtAcPromotionBuyAndFreeSchPromoM = dtResult

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtResult.Rows.Count)
        For Each r As DataRow In dtResult.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim Cmd1 As New SqlCommand
            Cmd1.CommandType = CommandType.StoredProcedure
            Cmd1.CommandText = "pfSyncAcPromotionBuyAndFreePlanSchPromoMAddNewUpdateExists"
            Using Cmd1
                With Cmd1
                    .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoMID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoMID")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoMDesc", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoMDesc")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanID")
                    .Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = r("SchPromoStartDate")
                    .Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = r("SchPromoEndDate")
                    .Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = r("SchPromoIsAllDayEvent")
                    .Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = r("SchIsConfirmed")
                    .Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = r("SchConfirmBy")
                    .Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = r("SchConfirmDate")
                    .Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = r("SchIsCanceled")
                    .Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = r("SchCancelBy")
                    .Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = r("SchCancelDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = r("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = r("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = r("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = r("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = r("Stamp")
                    Dim tmpeRsc = New SmartAccErrMsgList
                    tmpeRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd1).Result
                    If tmpeRsc.Count > 0 Then
                        eRscMaster.Add(tmpeRsc.Text)
                    End If
                End With
            End Using
        Next

        ' Day rows are keyed by both the plan ID and the schedule ID, so they are written only
        ' after both of those loops.
        cmd.SQL = "Exec pfSyncAcPromotionBuyAndFreePlanSchPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        cmd.SetParameter("AcLocationID", strLocationID)
        cmd.SetParameter("DateFrom", dtDateFrom)
        cmd.SetParameter("DateTo", dtDateTo)
        dtResult = cmd.ExecuteDataTable(eRscMaster)

        dtAcPromotionBuyAndFreeSchPromoD = dtResult

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtResult.Rows.Count)
        For Each r As DataRow In dtResult.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim Cmd1 As New SqlCommand
            Cmd1.CommandType = CommandType.StoredProcedure
            Cmd1.CommandText = "pfSyncAcPromotionBuyAndFreePlanSchPromoDayAddNewUpdateExists"
            Using Cmd1
                With Cmd1
                    .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoDayID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoDayID")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanID")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoMID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoMID")
                    .Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = r("IsPromoDay")
                    .Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = r("PromoDayCode")
                    ' Start and end times are sent as full DateTime values, not as a time-only
                    ' type.
                    .Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = r("PromoStartTime")
                    .Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = r("PromoEndTime")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = r("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = r("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = r("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = r("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = r("Stamp")
                    Dim tmpeRsc = New SmartAccErrMsgList
                    tmpeRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd1).Result
                    If tmpeRsc.Count > 0 Then
                        eRscMaster.Add(tmpeRsc.Text)
                    End If
                End With
            End Using
        Next

        ' Batches link a plan and one of its schedules; the member-group and stock phases below
        ' depend on whether this set has rows.
        cmd.SQL = "Exec pfSyncAcPromotionBuyAndFreePlanSchPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        cmd.SetParameter("AcLocationID", strLocationID)
        cmd.SetParameter("DateFrom", dtDateFrom)
        cmd.SetParameter("DateTo", dtDateTo)
        dtResult = cmd.ExecuteDataTable(eRscMaster)

        dtAcPromotionBuyAndFreeSchPromoMBatch = dtResult

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtResult.Rows.Count)
        For Each r As DataRow In dtResult.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim Cmd1 As New SqlCommand
            Cmd1.CommandType = CommandType.StoredProcedure
            Cmd1.CommandText = "pfSyncAcPromotionBuyAndFreePlanSchPromoMBatchAddNewUpdateExists"
            Using Cmd1
                With Cmd1
                    .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoMBatchID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoMBatchID")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoMBatchRefNo", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoMBatchRefNo")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoMBatchDesc", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoMBatchDesc")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanID")
                    .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoMID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoMID")
                    .Parameters.Add("@BatchIsConfirmed", SqlDbType.NVarChar).Value = r("BatchIsConfirmed")
                    .Parameters.Add("@BatchConfirmBy", SqlDbType.NVarChar).Value = r("BatchConfirmBy")
                    .Parameters.Add("@BatchConfirmDate", SqlDbType.DateTime).Value = r("BatchConfirmDate")
                    .Parameters.Add("@BatchIsCanceled", SqlDbType.NVarChar).Value = r("BatchIsCanceled")
                    .Parameters.Add("@BatchCancelBy", SqlDbType.NVarChar).Value = r("BatchCancelBy")
                    .Parameters.Add("@BatchCancelDate", SqlDbType.DateTime).Value = r("BatchCancelDate")

                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = r("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = r("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = r("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = r("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = r("Stamp")

                    ' The extra column is sent only when both the POS and module versions reach
                    ' the threshold. The check compares strings character by character from the
                    ' left, not parsed version numbers.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0000" AndAlso SmartUpdaterInfo.Instance.DynaModVersion >= "2024.4 Build 0000" Then
                        .Parameters.Add("@IsApplyToAllMemberGroup", SqlDbType.NVarChar).Value = r("IsApplyToAllMemberGroup")
                    End If
                    Dim tmpeRsc = New SmartAccErrMsgList
                    tmpeRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd1).Result
                    If tmpeRsc.Count > 0 Then
                        eRscMaster.Add(tmpeRsc.Text)
                    End If
                End With
            End Using
        Next

        ' Member groups are fetched only under the same version gate; when it fails,
        ' dtAcPromotionBuyAndFreeSchMemGrp stays an empty table and is passed that way to
        ' DeleteBuyNFree.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0000" AndAlso SmartUpdaterInfo.Instance.DynaModVersion >= "2024.4 Build 0000" Then
            cmd.SQL = "Exec pfSyncAcPromotionBuyAndFreePlanSchMemGrpSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
            cmd.SetParameter("AcLocationID", strLocationID)
            cmd.SetParameter("DateFrom", dtDateFrom)
            cmd.SetParameter("DateTo", dtDateTo)
            dtResult = cmd.ExecuteDataTable(eRscMaster)

            dtAcPromotionBuyAndFreeSchMemGrp = dtResult

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtResult.Rows.Count)
            For Each r As DataRow In dtResult.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim Cmd1 As New SqlCommand
                Cmd1.CommandType = CommandType.StoredProcedure
                Cmd1.CommandText = "pfSyncAcPromotionBuyAndFreePlanSchMemGrpAddNewUpdateExists"
                Using Cmd1
                    With Cmd1
                        .Parameters.Add("@AcPromotionBuyAndFreePlanSchMemGrpID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchMemGrpID")
                        ' Each member-group row ties a batch to a customer group, which is why
                        ' batches are written first.
                        .Parameters.Add("@AcPromotionBuyAndFreePlanSchPromoMBatchID", SqlDbType.NVarChar).Value = r("AcPromotionBuyAndFreePlanSchPromoMBatchID")
                        .Parameters.Add("@AcCusGroupID", SqlDbType.NVarChar).Value = r("AcCusGroupID")

                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = r("CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = r("CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = r("EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = r("EditDate")
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = r("Stamp")
                        Dim tmpeRsc = New SmartAccErrMsgList
                        tmpeRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(Cmd1).Result
                        If tmpeRsc.Count > 0 Then
                            eRscMaster.Add(tmpeRsc.Text)
                        End If
                    End With
                End Using
            Next
        End If

        ' Stock is rebuilt only when no earlier step reported an error. With no batch rows at all,
        ' stock has no batch to belong to, so the live stock table is simply truncated and no
        ' download happens.
        If eRscMaster.Count = 0 Then
            If dtAcPromotionBuyAndFreeSchPromoMBatch.Rows.Count = 0 Then
                Dim newCmd As New SmartSQLClientCommand("Truncate Table AcPromotionBuyAndFreePlanSchStock")
                newCmd.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                ' This select is not run locally; its script is generated further down and handed
                ' to the server, which writes the result into a compressed file.
                cmd.SQL = "Exec pfSyncAcPromotionBuyAndFreePlanSchStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
                cmd.SetParameter("AcLocationID", strLocationID)
                cmd.SetParameter("DateFrom", dtDateFrom)
                cmd.SetParameter("DateTo", dtDateTo)

                SmartFileLogger.Instance.WriteToLog("Start (Download)", "Promotion Buy And Free Download", "", "")

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The bar has seven steps: compression, download, before extraction, before
                ' reading the XML, twice after the bulk copy, and after the final insert. A run
                ' without errors therefore ends at 7 of 7, and Finally sets it to the maximum in
                ' every case.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)

                Dim SqlBulk As SqlBulkCopy = New SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
                ' The timeout is in seconds, so 18000 allows the bulk copy up to five hours.
                SqlBulk.BulkCopyTimeout = 18000
                ' Rows are bulk-loaded into this staging table first and copied into
                ' AcPromotionBuyAndFreePlanSchStock only by the transaction below, which is
                ' skipped if the load reports an error.
                SqlBulk.DestinationTableName = "iCenterAcPromotionBuyAndFreePlanSchStock"

                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' The GUID makes the name unique per run; the same ID names the server file,
                    ' the local zip and the extracted xml, and all three are removed in Finally.
                    FTargetDownloadFileID = "PromotionBuyAndFree-" & System.Guid.NewGuid.ToString
                    ' The login connection string is rewritten into SqlClient keywords before it
                    ' is passed on; for example "MSSQL.NET?Server=S;Database=D;UserID=U" becomes
                    ' "Data Source=S;Initial Catalog=D;User ID=U". Only those three exact
                    ' substrings are replaced.
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(cmd.GenerateScript(cmd.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                    ' File paths below join FTargetDownloadDirectory directly to the file name, so
                    ' the directory value must end with a path separator.
                    If Not System.IO.Directory.Exists(FTargetDownloadDirectory) Then
                        System.IO.Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim buffer = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")

                    If buffer IsNot Nothing Then
                        Using fs As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                            buffer.SaveToStream(fs)
                            fs.Flush()
                            fs.Close()
                        End Using
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' This reset runs only after compression and download have finished, so an
                    ' exception in either of those steps skips it and leaves the table as it was.
                    SmartSQLClient.Instance.DropAndCreateTableAcPromotionBuyAndFreePlanSchStock()

                    Using z As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        ' Only *.xml entries are extracted, and any existing file with the same
                        ' name is overwritten.
                        Dim opt As ComponentSoft.IO.TransferOptions = New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Ignore, True)
                        z.ExtractAll(FTargetDownloadDirectory, opt)
                        z.Close()
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Using ds As New DataSet
                        ' The extracted file must share the zip's base name, and the first table
                        ' in the dataset is taken as the stock rows.
                        ds.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                        Try
                            SqlBulk.WriteToServer(ds.Tables(0))
                        Catch ex As Exception
                            ' A failure is recorded only when the XML actually held rows, so an
                            ' empty result that cannot be loaded does not block the rest of the
                            ' sync.
                            If ds.Tables(0).Rows.Count <> 0 Then
                                eRscMaster.Add(ex.ToString)
                            End If
                        End Try
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The live table is replaced only if the download, extraction and bulk load
                    ' added no errors.
                    If eRscMaster.Count = 0 Then
                        Dim finalsql As New StringBuilder
                        finalsql.AppendLine("SET NOCOUNT ON")
                        ' NOCOUNT suppresses row-count messages, and XACT_ABORT makes any runtime
                        ' error roll back the whole transaction. The truncate and the insert
                        ' therefore take effect together or not at all.
                        finalsql.AppendLine("SET XACT_ABORT ON")

                        finalsql.AppendLine("BEGIN TRAN")
                        finalsql.AppendLine("TRUNCATE Table AcPromotionBuyAndFreePlanSchStock")
                        finalsql.AppendLine("Insert Into AcPromotionBuyAndFreePlanSchStock")
                        ' The insert and select column lists must stay in the same order as each
                        ' other, and each name must exist in the staging table that was loaded
                        ' from the XML.
                        finalsql.AppendLine("(AcPromotionBuyAndFreePlanSchStockID,AcPromotionBuyAndFreePlanID,AcPromotionBuyAndFreePlanSchPromoMBatchID,AcCompanyID,StockBarcode,QuantityBuy,QuantityFree,StockBarcodeFree,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                        finalsql.AppendLine("Select AcPromotionBuyAndFreePlanSchStockID,AcPromotionBuyAndFreePlanID,AcPromotionBuyAndFreePlanSchPromoMBatchID,AcCompanyID,StockBarcode,QuantityBuy,QuantityFree,StockBarcodeFree,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                        finalsql.AppendLine("From iCenterAcPromotionBuyAndFreePlanSchStock")
                        finalsql.AppendLine("COMMIT")

                        Dim newCmd As New SmartSQLClientCommand(finalsql.ToString)
                        Dim newESc As New SmartAccErrMsgList
                        ' Errors from this batch go into their own list first and are then added
                        ' to eRscMaster as a single text entry.
                        newCmd.ExecuteNonQueryCommandAsync(newESc)

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        If newESc.Count > 0 Then
                            eRscMaster.Add(newESc.Text)
                        End If
                    End If

                Catch ex As Exception
                    eRscMaster.Add(ex.ToString)
                Finally

                    ' Cleanup runs whether or not a step threw: the bulk copier is closed, the
                    ' local zip and xml are deleted if present, the server-side zip is removed,
                    ' and the bar jumps to its maximum.
                    SqlBulk.Close()
                    SqlBulk = Nothing
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                        File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    End If
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                        File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    End If
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If

        If eRscMaster.Count = 0 Then
            ' Deletion runs last, and only when every step above, including the stock rebuild,
            ' left eRscMaster empty. It receives every set fetched in this method.
            DeleteBuyNFree(eRscMaster, pbarMaster, dtAcPromotionBuyAndFreeMaster, dtAcPromotionBuyAndFreeSchPromoM, dtAcPromotionBuyAndFreeSchPromoD, dtAcPromotionBuyAndFreeSchPromoMBatch, dtAcPromotionBuyAndFreeSchStock, dtAcPromotionBuyAndFreeSchMemGrp)
        End If
    End Sub
#End Region

End Class
