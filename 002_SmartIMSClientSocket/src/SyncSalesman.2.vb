''' <summary>
''' Keeps salesman data in step between the SmartSQLClient database (tables AcSm and
''' AcSalesmanCustomerStockAsAll) and the SmartCommand database (AcSalesman and
''' AcSalesmanCustomerStockAs). SynchronizeData is the entry point. It pushes new local salesmen
''' out, pulls the full salesman list back into AcSm, and prunes codes that are no longer listed.
''' Then, behind a version check, it copies one company setting and runs the salesman customer stock
''' sync. Both sync methods reuse the inherited dtServerData table. They also share one error list,
''' passed ByRef, whose count decides whether the later destructive steps (deletes, table rebuild
''' save) run at all.
''' </summary>
Public Class SyncSalesman : Inherits SmartSync

    ''' <summary>
    ''' Holds a placeholder value; Sync_SalesmanCustomerStockAs gives it a fresh name on each call
    ''' before any file uses it. The same value names the remote zip, the local zip and the
    ''' extracted xml.
    ''' </summary>
    Dim FTargetDownloadFileID As String = "Stock-" & System.Guid.NewGuid.ToString
    ''' <summary>
    ''' Ends with a backslash so the file ID and extension can be appended directly to build local
    ''' temp file paths.
    ''' </summary>
    Dim FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\Download\"
    Sub New(DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Runs in four stages: upload new AcSm rows, download AcSalesman into AcSm, delete codes from
    ''' AcSm that are no longer listed, then the version-gated stock sync. Errors are appended to
    ''' eRscMaster rather than thrown, so later stages still run unless they check the count.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"{"Salesman Download"} ({Me.SyncProcessBatchID})", "", "")
        ' The same location ID scopes both the upload procedure and the later re-read of
        ' AcSalesman.
        Dim AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload

        ' Fills the shared dtServerData; dtOri below is the same DataTable object, not a copy, so
        ' rows removed through dtOri also leave dtServerData.
        Dim cmd As New SmartSQLClientCommand("Exec pfSyncAcSmSelect")
        Me.dtServerData = cmd.ExecuteDataTable(eRscMaster)

        Dim IMSScript As New System.Text.StringBuilder
        Dim dtOri = Me.dtServerData

        Dim CheckDuplicateDataCommand = New SmartCommand($"SELECT AcSalesmanID FROM AcSalesman")
        Dim CheckDuplicateDataDataTable = CheckDuplicateDataCommand.ExecuteDataTable(eRscMaster)

        ' Drops any AcSm row whose Code already exists as an AcSalesmanID, so only salesmen
        ' unknown to AcSalesman are pushed.
        For Each drDuplicate As DataRow In CheckDuplicateDataDataTable.Rows
            For Each dr As DataRow In dtOri.Rows
                If dr("Code") = drDuplicate("AcSalesmanID") Then
                    dr.Delete()
                End If
            Next
            ' Delete only marks a fetched row as Deleted, and reading a deleted row's field
            ' throws. Committing after each outer pass removes the marked rows before the next
            ' AcSalesmanID is compared.
            dtOri.AcceptChanges()
        Next

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' Set after filtering, so it counts only rows left to push: for example, 10 fetched rows
        ' with 3 already known give a maximum of 7.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, Me.dtServerData.Rows.Count)

        For Each dr As DataRow In dtOri.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Pumps pending window messages so the progress bar repaints while this loop runs on
            ' the calling thread.
            System.Windows.Forms.Application.DoEvents()

            ' A null Commission is sent as 0 rather than failing the conversion.
            Dim commissionPercentage As Decimal = 0
            If Not IsDBNull(dr("Commission")) Then
                commissionPercentage = Convert.ToDecimal(dr("Commission"))
            End If

            ' AcSm supplies only code, name, audit fields and commission. Group, contact and
            ' address fields are sent as fixed defaults ("NA" or empty), with Stamp 0 and Active
            ' "Y".
            Dim cmdAddUpdate As New SmartCommand("Exec pfSyncAcSalesmanAddNewUpdateExists @AcLocationID#s, @AcSalesmanID#s, @AcSalesmanName#s, @AcSalesmanGroupID#s, @SmPhoneNumber#s, @SmEmail#s, @SmCountry#s, @SmRegion#s, @SmCity#s, @SmPostalCode#s, @SmAddress#s, @SmNotes#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n, @Active#s, @CommissionPercentage#n")
            CmdAddUpdate.SetParameter("AcLocationID", AcLocationID)
            CmdAddUpdate.SetParameter("AcSalesmanID", dr("Code").ToString)
            CmdAddUpdate.SetParameter("AcSalesmanName", dr("Name").ToString)
            CmdAddUpdate.SetParameter("AcSalesmanGroupID", "NA")
            CmdAddUpdate.SetParameter("SmPhoneNumber", String.Empty)
            CmdAddUpdate.SetParameter("SmEmail", String.Empty)
            CmdAddUpdate.SetParameter("SmCountry", String.Empty)
            CmdAddUpdate.SetParameter("SmRegion", String.Empty)
            CmdAddUpdate.SetParameter("SmCity", String.Empty)
            CmdAddUpdate.SetParameter("SmPostalCode", String.Empty)
            CmdAddUpdate.SetParameter("SmAddress", String.Empty)
            CmdAddUpdate.SetParameter("SmNotes", String.Empty)
            CmdAddUpdate.SetParameter("CreateBy", dr("CreateBy").ToString)
            CmdAddUpdate.SetParameter("CreateDate", dr("CreateDate").ToString)
            CmdAddUpdate.SetParameter("EditBy", dr("EditBy").ToString)
            CmdAddUpdate.SetParameter("EditDate", dr("EditDate").ToString)
            CmdAddUpdate.SetParameter("Stamp", 0)
            CmdAddUpdate.SetParameter("Active", "Y")
            CmdAddUpdate.SetParameter("CommissionPercentage", Convert.ToDouble(commissionPercentage))
            ' Cleared per row so each execution carries only this row's statement.
            IMSScript.Clear()
            IMSScript.AppendLine(CmdAddUpdate.GenerateScript(cmdAddUpdate.SQL, False))

            Dim errCommand As New SmartAccErrMsgList
            Try
                Dim cmdExecute As New SmartCommand(IMSScript.ToString)
                Dim vErrCountBefore As Integer = eRscMaster.Count
                cmdExecute.ExecuteNonQueryCommand(eRscMaster)

                ' A row has its IsNew flag cleared only when its own upload added no errors to
                ' eRscMaster.
                If eRscMaster.Count = vErrCountBefore Then
                    Dim cmdUpdate As New SmartSQLClientCommand("Update AcSm Set IsNew = 'N' Where Code = @Code#s")
                    cmdUpdate.SetParameter("Code", dr("Code").ToString)
                    cmdUpdate.ExecuteNonQueryCommandAsync(errCommand)
                    If errCommand.Count > 0 Then eRscMaster.Add(errCommand.Text)
                End If
            Catch ex As Exception
                ' An exception on one row is recorded and the loop moves on to the next row; that
                ' row's IsNew flag stays unchanged.
                errCommand.Add(ex.ToString)
                eRscMaster.Add(errCommand.Text)
            End Try
        Next

        ' Read after the uploads, so the list includes salesmen just pushed from this location.
        Dim cmdSelectAcSalesman As New SmartCommand("Exec pfSyncAcSalesmanSelect @AcLocationID#s")
        cmdSelectAcSalesman.SetParameter("AcLocationID", AcLocationID)
        Dim dtAcSalesman As DataTable = cmdSelectAcSalesman.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcSalesman.Rows.Count)
        For Each dr As DataRow In dtAcSalesman.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            ' Writes each AcSalesman row back into AcSm through the stored procedure with typed
            ' parameters. The Using block disposes each command after its row.
            Dim sqlComm As New System.Data.SqlClient.SqlCommand()
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlComm.CommandText = "pfSyncAcSmAddNewUpdateExists"
            Using cmdAddUpdate As System.Data.SqlClient.SqlCommand = sqlComm
                cmdAddUpdate.Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr("AcSalesmanID")
                cmdAddUpdate.Parameters.Add("@Name", SqlDbType.NVarChar).Value = dr("AcSalesmanName")
                cmdAddUpdate.Parameters.Add("@Commission", SqlDbType.Decimal).Value = dr("CommissionPercentage")
                cmdAddUpdate.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy")
                cmdAddUpdate.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                cmdAddUpdate.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy")
                cmdAddUpdate.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                cmdAddUpdate.Parameters.Add("@Active", SqlDbType.NVarChar).Value = dr("Active")
                ' Downloaded rows are stored with IsNew = 'N', the same value the upload stage
                ' sets after a successful push.
                cmdAddUpdate.Parameters.Add("@IsNew", SqlDbType.NVarChar).Value = "N"

                Dim errCommand As New SmartAccErrMsgList
                errCommand = New SmartAccErrMsgList
                ' Result blocks until the call finishes, so rows are written one at a time and in
                ' order.
                errCommand = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdAddUpdate).Result
                If errCommand.Count > 0 Then eRscMaster.Add(errCommand.Text)
            End Using
        Next

        ' Collects one DELETE statement per stale code so they are sent together in a single
        ' batch.
        Dim sbDelete As New System.Text.StringBuilder

        Dim cmdSelectAcSm As New SmartSQLClientCommand("SELECT Code FROM AcSm")
        Dim dtAcSm As DataTable = cmdSelectAcSm.ExecuteDataTable(eRscMaster)


        ' Stale codes are deleted only when every earlier step succeeded, so a failed or partial
        ' read of dtAcSalesman cannot wipe valid salesmen from AcSm.
        If eRscMaster.Count = 0 Then
            For Each dr As DataRow In dtAcSm.Rows

                ' The generated text serves as a DataTable.Select filter, so the check runs
                ' against the downloaded table in memory with no database round trip.
                Dim cmdCheck = New SmartCommand("AcSalesmanID = @Code#s")
                cmdCheck.SetParameter("Code", dr("Code").ToString)
                Dim arrCheck() As DataRow = dtAcSalesman.Select(cmdCheck.GenerateScript(cmdCheck.SQL, False))

                ' A code with no match is stale: if AcSm holds A, B, C and the download holds A
                ' and C, only B gets a DELETE.
                If arrCheck.Length = 0 Then
                    Dim cmdDelete = New SmartCommand("DELETE FROM AcSm Where Code = @Code#s")
                    cmdDelete.SetParameter("Code", dr("Code").ToString)
                    sbDelete.AppendLine(cmdDelete.GenerateScript(cmdDelete.SQL, False))
                End If

            Next

            ' Skips the database call entirely when no code is stale.
            If Not sbDelete.ToString = String.Empty Then
                Dim errCommand As New SmartAccErrMsgList
                errCommand = SmartSQLClient.Instance.ExecuteNonQueryAsync(sbDelete.ToString).Result
                If errCommand.Count > 0 Then eRscMaster.Add(errCommand.Text)
            End If
        End If

        ' Both versions are compared as text, character by character, not as numbers. For example,
        ' "2024.3 Build 0001" passes because '3' sorts after '2' in the first differing position.
        If (SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000") And (SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000") Then
            ' The bind setting is copied before the stock data, and both run only when both
            ' version checks pass.
            Me.Sync_AcCompanySystemSetting_IsEnablePOSSalesmanCustomerStockBind(pbarMaster, lblProgressStatus, eRscMaster)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Get Salesman Customer Stock...")
            System.Windows.Forms.Application.DoEvents()
            Me.Sync_SalesmanCustomerStockAs(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        ' On failure the end marker is logged together with every message accumulated during the
        ' run.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"{"Salesman Customer Stock Download"} ({Me.SyncProcessBatchID})", "", "")
            Exit Sub
        End If

        SmartFileLogger.Instance.WriteToLog("End", $"{"Salesman Customer Stock Download"} ({Me.SyncProcessBatchID})", "", "")
    End Sub

    ''' <summary>
    ''' First uploads new local stock-binding rows, as the salesman upload does. Then it replaces
    ''' the local table with a full download carried as a zipped XML file from the server. Any error
    ''' already in eRscMaster, including ones from SynchronizeData, blocks the final save procedure.
    ''' </summary>
    Private Sub Sync_SalesmanCustomerStockAs(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The full select is scoped by the download location, while the company ID comes from the
        ' upload counter.
        Dim AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterDownload
        Dim AcCompanyID As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload

        SmartFileLogger.Instance.WriteToLog("Start", $"{"Salesman Customer Stock Download"} ({Me.SyncProcessBatchID})", "", "")

        ' Only rows still flagged new are candidates for upload.
        Dim cmd As New SmartSQLClientCommand("SELECT * FROM AcSalesmanCustomerStockAsAll WHERE IsNew = 'Y'")
        Me.dtServerData = cmd.ExecuteDataTable(eRscMaster)

        Dim IMSScript As New System.Text.StringBuilder
        Dim dtOri = Me.dtServerData

        Dim CheckDuplicateDataCommand = New SmartCommand($"SELECT AcSalesmanCustomerStockAsID FROM AcSalesmanCustomerStockAs")
        Dim CheckDuplicateDataDataTable = CheckDuplicateDataCommand.ExecuteDataTable(eRscMaster)

        ' Same filter as the salesman upload: IDs already present in AcSalesmanCustomerStockAs are
        ' removed, committing after each pass so no deleted row is read.
        For Each drDuplicate As DataRow In CheckDuplicateDataDataTable.Rows
            For Each dr As DataRow In dtOri.Rows
                If dr("AcSalesmanCustomerStockAsID") = drDuplicate("AcSalesmanCustomerStockAsID") Then
                    dr.Delete()
                End If
            Next
            dtOri.AcceptChanges()
        Next

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' Counts only the rows that survived the duplicate filter.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, Me.dtServerData.Rows.Count)
        For Each dr As DataRow In dtOri.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            ' Only identifying keys and audit fields are sent. The company comes from the POS
            ' counter instead of the row, and Stamp is fixed at 0.
            Dim cmdAddUpdate As New SmartCommand("Exec pfSyncAcSalesmanCustomerStockAsAddNewUpdateExists @AcSalesmanCustomerStockAsID#s, @AcSalesmanID#s, @AcCustomerID#s, @AcStockID#s, @AcStockUOMID#s, @AcCompanyID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
            CmdAddUpdate.SetParameter("AcSalesmanCustomerStockAsID", dr("AcSalesmanCustomerStockAsID").ToString)
            CmdAddUpdate.SetParameter("AcSalesmanID", dr("AcSalesmanID").ToString)
            CmdAddUpdate.SetParameter("AcCustomerID", dr("AcCustomerID").ToString)
            CmdAddUpdate.SetParameter("AcStockID", dr("AcStockID").ToString)
            CmdAddUpdate.SetParameter("AcStockUOMID", dr("AcStockUOMID").ToString)
            CmdAddUpdate.SetParameter("AcCompanyID", AcCompanyID)
            CmdAddUpdate.SetParameter("CreateBy", dr("CreateBy").ToString)
            CmdAddUpdate.SetParameter("CreateDate", dr("CreateDate").ToString)
            CmdAddUpdate.SetParameter("EditBy", dr("EditBy").ToString)
            CmdAddUpdate.SetParameter("EditDate", dr("EditDate").ToString)
            CmdAddUpdate.SetParameter("Stamp", 0)
            IMSScript.Clear()
            IMSScript.AppendLine(CmdAddUpdate.GenerateScript(cmdAddUpdate.SQL, False))

            Dim errCommand As New SmartAccErrMsgList
            Try
                Dim cmdExecute As New SmartCommand(IMSScript.ToString)
                Dim vErrCountBefore As Integer = eRscMaster.Count
                cmdExecute.ExecuteNonQueryCommand(eRscMaster)

                ' A row's IsNew flag is cleared only if its own upload added nothing to
                ' eRscMaster.
                If eRscMaster.Count = vErrCountBefore Then
                    Dim cmdUpdate As New SmartSQLClientCommand("Update AcSalesmanCustomerStockAsAll Set IsNew = 'N' Where AcSalesmanCustomerStockAsID = @AcSalesmanCustomerStockAsID#s")
                    cmdUpdate.SetParameter("AcSalesmanCustomerStockAsID", dr("AcSalesmanCustomerStockAsID").ToString)
                    cmdUpdate.ExecuteNonQueryCommandAsync(errCommand)
                    If errCommand.Count > 0 Then eRscMaster.Add(errCommand.Text)
                End If
            Catch ex As Exception
                errCommand.Add(ex.ToString)
                eRscMaster.Add(errCommand.Text)
            End Try
        Next

        ' IsUpdateOnly "N" requests the whole set for this location and socket, not just changes.
        Dim strScript As String = "Exec pfSyncAcSalesmanCustomerStockAsSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        Dim cmdDetail As New SmartCommand(strScript)
        cmdDetail.SetParameter("AcLocationID", AcLocationID)
        cmdDetail.SetParameter("AcClientSocketID", AcClientSocketID)
        cmdDetail.SetParameter("IsUpdateOnly", "N")

        SmartFileLogger.Instance.WriteToLog($"Start (Download All)", $"{"Salesman Customer Stock Download"} ({Me.SyncProcessBatchID})", "", "")

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar counts the six progress steps of the download below, not rows.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

        ' Writes into the DynaMod staging table over the SmartSQLClient connection.
        Dim bulkCopy As New System.Data.SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
        ' The value is in seconds, so a single bulk write may run up to five hours.
        bulkCopy.BulkCopyTimeout = 18000
        bulkCopy.DestinationTableName = "DynaModAcSalesmanCustomerStockAsAll"

        Try
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            'Temp download file
            FTargetDownloadFileID = $"{AcClientSocketID}-Stock-{System.Guid.NewGuid.ToString}"

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Compress Data To File...")
            System.Windows.Forms.Application.DoEvents()

            'Compress Data to File
            SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(cmdDetail.GenerateScript(cmdDetail.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

            ' Download File from Server
            If Not System.IO.Directory.Exists(FTargetDownloadDirectory) Then
                System.IO.Directory.CreateDirectory(FTargetDownloadDirectory)
            End If

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Download File...")
            System.Windows.Forms.Application.DoEvents()

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()
            ' Fetches the zip the server just produced, under the same ID plus ".zip".
            Dim FBinData As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")

            ' When the server returns nothing, no local zip is written.
            If FBinData IsNot Nothing Then
                Using FFileStream = New IO.FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", IO.FileMode.Create, System.IO.FileAccess.Write)
                    FBinData.SaveToStream(FFileStream)
                    FFileStream.Flush()
                    FFileStream.Close()
                End Using
            End If

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            'Drop and recreate the table
            SmartSQLClient.Instance.DropAndCreateTableAcSalesmanCustomerStockAsAll()

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Unzip File...")
            System.Windows.Forms.Application.DoEvents()

            ' Extracts XML files from the zip into the download folder.
            Using myZip = New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                Dim FTransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", 2, 1, True)
                myZip.ExtractAll(FTargetDownloadDirectory, FTransferOptions)
                myZip.Close()
            End Using

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Using ds As New DataSet
                ' The extracted XML is expected to carry the same base name as the file ID.
                ds.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                Try
                    ' No column mappings are set, so SqlBulkCopy maps columns by position, and the
                    ' XML table's column order must match the destination table.
                    bulkCopy.WriteToServer(ds.Tables(0))
                Catch ex As Exception
                    ' A failure on an empty table is reported as a plain message instead of the
                    ' exception text; either way an error is added, which skips the save below.
                    If ds.Tables(0).Rows.Count = 0 Then
                        eRscMaster.Add("No salesman customer stock to download.")
                    Else
                        eRscMaster.Add(ex.ToString)
                    End If
                End Try
            End Using

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Saving downloaded salesman customer stock...")
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim cdStr As String = "Exec pfSyncAcSalesmanCustomerStockAsAllForDownloadAllDynaMod"
            Dim cd As New SmartSQLClientCommand(cdStr)

            Dim errCommand As New SmartAccErrMsgList
            ' The save procedure runs only if the whole run so far, both methods included, has
            ' recorded no error.
            If (eRscMaster.Count = 0) Then
                cd.ExecuteNonQueryCommandAsync(errCommand)
            End If

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            If errCommand.Count > 0 Then
                eRscMaster.Add(errCommand.Text)
            End If

        Catch ex As Exception
            ' Any failure in compress, download, rebuild or unzip lands here; the cleanup in
            ' Finally still runs.
            eRscMaster.Add(ex.ToString)
        Finally
            ' Runs on success and failure alike: closes the bulk copy and removes both local temp
            ' files.
            bulkCopy.Close() : bulkCopy = Nothing

            'Delete temp files
            If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
            If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
            ' The server-side zip with the same name is removed as well.
            SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")

            ' Fills the bar to its maximum whether or not the download succeeded.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the company's IsEnablePOSSalesmanCustomerStockBind value from AcCompanySystemSetting
    ''' into SysSetting. It uses local error lists and forwards only their text to erscMaster.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnablePOSSalesmanCustomerStockBind(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting system default value (IsEnablePOSSalesmanCustomerStockBind)...")
        Dim errCommand As New SmartAccErrMsgList
        Dim errCommand2 As New SmartAccErrMsgList

        Dim cmd As New SmartCommand("SELECT IsEnablePOSSalesmanCustomerStockBind From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")

        ' The company ID is read from the upload counter, the same one
        ' Sync_SalesmanCustomerStockAs uses for uploads.
        cmd.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        Dim dtDetail As DataTable = cmd.ExecuteDataTable(errCommand)

        ' SysSetting is changed only when the read succeeded; zero returned rows leave it
        ' unchanged.
        If errCommand.Count = 0 Then

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying system default value (IsEnablePOSSalesmanCustomerStockBind)...")
            For Each dr As DataRow In dtDetail.Rows
                ' The UPDATE has no WHERE clause, so every SysSetting row takes the value; if
                ' several company rows come back, the last one wins.
                Dim cmdUpdate As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnablePOSSalesmanCustomerStockBind = @IsEnablePOSSalesmanCustomerStockBind#s")
                cmdUpdate.SetParameter("IsEnablePOSSalesmanCustomerStockBind", dr("IsEnablePOSSalesmanCustomerStockBind").ToString)
                cmdUpdate.ExecuteNonQueryCommandAsync(errCommand2)

                If errCommand2.Count > 0 Then
                    erscMaster.Add(errCommand2.Text)
                End If
            Next

        Else
            ' A failed read is forwarded as one message, and SysSetting is left as it was.
            erscMaster.Add(errCommand.Text)
        End If
    End Sub
End Class
