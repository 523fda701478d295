Imports System.IO
Imports System.Text
Imports DevExpress.XtraEditors
Imports RemObjects.SDK.Types

''' <summary>
''' Takes the INCard coupon campaigns, coupon batches, merchant stores and merchants for this
''' location from one compressed download. It mirrors them into the local database: rows go through
''' the pfSync...AddNewUpdateExists procedures, and local rows absent from the download are deleted.
''' </summary>
Public Class SyncINCardCouponBatch
    Inherits SmartSync

    ''' <summary>
    ''' INCardVoucherPlanByBatch replaces this value inside its Try before it names any file. The
    ''' replacement puts AcClientSocketID in front, giving
    ''' "&lt;socket&gt;-CouponBatch-&lt;guid&gt;". The same ID, with ".zip" or ".xml" added, names
    ''' the server file, the local zip and the extracted XML.
    ''' </summary>
    Private FTargetDownloadFileID As String = $"CouponBatch-{Guid.NewGuid.ToString}"
    ''' <summary>
    ''' Downloads are kept in a Download folder beside the executable. The folder is created on
    ''' first use.
    ''' </summary>
    Private FTargetDownloadDirectory As String = $"{My.Application.Info.DirectoryPath}\Download\"
    ''' <summary>
    ''' DownloadAll is stored in IsFreshDownloadAll on SmartSync.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        ' The download ID and the Download folder path are field initialisers. They are already
        ' set when this assignment runs, so a new instance needs nothing more before
        ' SynchronizeData is called.
        Me.IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Runs the four steps in a fixed order. Only INCardVoucherPlanByBatch downloads anything. It
    ''' fills myDs with all sixteen tables, and the coupon batch, merchant store and merchant steps
    ''' read their tables from that same DataSet, so it must stay first. Each later step does
    ''' nothing once eRscMaster holds an error, so a failed download leaves every local table
    ''' untouched.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Both versions are compared as strings, not as numbers. Each side must keep the "2022.2
        ' Build 0000" layout for the ordering to hold. If either is lower, the run stops with one
        ' error in eRscMaster and nothing downloaded or written.
        If (SmartUpdaterInfo.Instance.POSVersion >= "2022.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2022.2 Build 0000") = False Then
            ' {0} is filled with vbNewLine. The message puts the requirement, "Current version:",
            ' the DynaMod version and the POS version each on its own line, with both versions
            ' shown as reported.
            eRscMaster.AddFmt("Required DynaMod and POS with version 2022.2 Build 0000 or above.{0}Current version:{0}DynaMod: {1}{0}POS: {2}", vbNewLine, SmartUpdaterInfo.Instance.DynaModVersion, SmartUpdaterInfo.Instance.POSVersion)
            ' DoEvents lets the new label text show before the method returns.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Status: Required v2022.2")
            Application.DoEvents()
            ' Returning here skips both the Start and the End log entries. A version refusal
            ' therefore leaves a trace only in eRscMaster and on the label.
            Exit Sub
        End If

        ' The start and end log entries both carry SyncProcessBatchID, so the two lines of one run
        ' can be matched.
        SmartFileLogger.Instance.WriteToLog("Start", $"INCard Coupon Batch Download ({Me.SyncProcessBatchID})", "", "")

        '**---- Get PosCounterUpload
        Dim eStr As String = SmartSQLClient.Instance.GetPOSCounterUpload

        '**---- Prepare myDs (MyDataSet)
        Dim myDs As New DataSet("MyDataSet")

        'M DMF
        Me.INCardVoucherPlanByBatch(pbarMaster, lblProgressStatus, eRscMaster, myDs)

        ' AcINCardVoucherBatch
        'M DMF
        Me.INCardVoucherBatch(pbarMaster, lblProgressStatus, eRscMaster, myDs)

        ' AcINCardMerchantStore
        'M DMF
        Me.INCardMerchantStore(pbarMaster, lblProgressStatus, eRscMaster, myDs)

        ' AcINCardMerchant
        'M DMF
        Me.INCardMerchant(pbarMaster, lblProgressStatus, eRscMaster, myDs)


        ' After all four steps, the label goes back to a bare "Status:" whether or not errors were
        ' collected. The progress bar is left where the last step put it.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Status:")
        Application.DoEvents()

        ' The end entry carries the collected error text only when the list is not empty. Errors
        ' already in eRscMaster before this call appear here as well.
        If eRscMaster.Count > 0 Then
            ' The collected text follows "End" and a line break in the first log argument. Every
            ' message gathered by the four steps appears under one entry, with the same batch ID
            ' as the Start entry.
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"INCard Coupon Batch Download ({Me.SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog($"End", $"INCard Coupon Batch Download ({Me.SyncProcessBatchID})", "", "")
        End If

    End Sub
    ''' <summary>
    ''' Downloads the whole campaign set for this location as one zip and loads all sixteen tables
    ''' into myDs. It then applies the campaigns with their eight child tables, and removes local
    ''' campaigns the download no longer contains.
    ''' </summary>
    Private Sub INCardVoucherPlanByBatch(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        ' The value from GetPOSCounterUpload is the only filter sent with the query; it goes to
        ' the server as AcLocationID.
        Dim eStr As String = SmartSQLClient.Instance.GetPOSCounterUpload

        '****** Download
        Dim mySQLCmd As New SmartCommand("Exec pfSyncAcINCardVoucherPlanMSelectAll @AcLocationID#s")
        'M DMF
        mySQLCmd.SetParameter("AcLocationID", eStr)

        ' Everything from the first progress step to the last table rename is guarded here. Any
        ' exception, from CompressDataToFile through DownloadFile, the unzip, ReadXml and the
        ' renaming, becomes one entry in erscMaster, and the Finally cleanup still runs.
        Try
            ' The bar moves one step at each stage: before compression, before the download,
            ' before ReadXml and after the renaming. The Finally then jumps it to its maximum.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            '**---- Set random GUID as API Uploader FileID (AcClientSocketID-CouponBatch-xxxxxxx)
            FTargetDownloadFileID = $"{AcClientSocketID}-CouponBatch-{Guid.NewGuid.ToString}"
            '**---- CompressDataToFile
            'M DMF
            SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(mySQLCmd.GenerateScript(mySQLCmd.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
            '**---- Check whether foler exists, create folder as this message:}Invalid path '{0}' specified
            If Directory.Exists(FTargetDownloadDirectory) = False Then
                ' Both the FileStream and the extraction below write into this folder, so it must
                ' exist before either runs.
                Directory.CreateDirectory(FTargetDownloadDirectory)
            End If
            '**---- DownloadFile
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' This lets the bar repaint before DownloadFile. DownloadFile returns its Binary
            ' directly, so this thread waits until the transfer ends.
            Application.DoEvents()
            ' When DownloadFile returns Nothing, no zip is written. The unzip or the ReadXml that
            ' follows then fails inside the Try, and the failure is recorded as an error.
            Dim fileSave As Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
            ' "Is Nothing = False" is a not-Nothing test, so only a returned Binary is written to
            ' disk. Nothing is written, and no error is raised here, when the call returns
            ' Nothing.
            If fileSave Is Nothing = False Then
                ' FileMode.Create replaces any file with the same name. With a GUID in the name,
                ' that only happens on a name clash.
                Using fileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                    ' SaveToStream writes the downloaded bytes into the new file. This is the same
                    ' path that the Zip object opens next.
                    fileSave.SaveToStream(fileStream)
                    ' Flush and Close run before the Using block ends. The zip file is therefore
                    ' complete and released before the extraction below opens it.
                    fileStream.Flush()
                    fileStream.Close()
                End Using
            End If

            '**---- Zip
            Using myZip As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                ' Only *.xml entries are extracted. The extracted file must be named after
                ' FTargetDownloadFileID with ".xml", or the ReadXml below finds nothing. An
                ' existing file of that name aborts the extraction rather than being overwritten.
                Dim myTransferOptions As New ComponentSoft.IO.TransferOptions(
                            recursive:=False,
                            preservePath:=True,
                            includeRoot:=True,
                            fileSpec:="*.xml",
                            fileExistsResolveAction:=ComponentSoft.IO.FileExistsResolveAction.Abort,
                            symlinksResolveAction:=ComponentSoft.IO.SymlinksResolveAction.Ignore,
                            overwriteNewerFiles:=True)
                ' Extraction targets the Download folder itself, the same folder the ReadXml path
                ' below points at. Any other entry type in the archive is left out by the fileSpec
                ' filter.
                myZip.ExtractAll(FTargetDownloadDirectory, myTransferOptions)
                ' The archive is closed before the Finally block tries to delete the zip. An open
                ' handle on the file would make File.Delete throw there.
                myZip.Close()
            End Using


            '**---- Update MyDataSet(Table Name)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' This repaints the bar before ReadXml, which can take a while on a large download
            ' because every table is loaded into memory at once.
            Application.DoEvents()
            ' ReadXml fills the DataSet created in SynchronizeData, which is empty at this point.
            ' The table indexes below therefore count only what this file holds.
            myDs.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
            ' The sixteen tables are renamed purely by position, in the order the server script
            ' returns its result sets. Adding, removing or reordering a result set shifts every
            ' name below. Fewer than sixteen tables raises IndexOutOfRangeException, which the
            ' Catch records as an error, and then nothing is applied.
            myDs.Tables(0).TableName = "AcINCardVoucherPlanM"
            myDs.Tables(1).TableName = "AcINCardVoucherPlanD"
            myDs.Tables(2).TableName = "AcINCardVoucherPlanLocationAwardAs"
            myDs.Tables(3).TableName = "AcINCardVoucherPlanLocationRedeemAs"
            myDs.Tables(4).TableName = "AcINCardVoucherPlanAwardStockAs"
            myDs.Tables(5).TableName = "AcINCardVoucherPlanAwardExcludeStockAs"
            myDs.Tables(6).TableName = "AcINCardVoucherPlanRedeemStockAs"
            myDs.Tables(7).TableName = "AcINCardVoucherPlanRedeemExcludeStockAs"
            ' Indexes 1 to 8 are the eight child tables that are cleared and re-added for each
            ' campaign below. Each of them must carry an AcINCardVoucherPlanMID column for the
            ' per-campaign filter to work.
            myDs.Tables(8).TableName = "AcINCardVoucherPlanQtyAwardStockAs"
            ' Tables 9 to 15 are not applied in this method. The three steps that follow in
            ' SynchronizeData read them from myDs by these names, so a name changed here must
            ' change there too.
            myDs.Tables(9).TableName = "AcINCardVoucherBatch"
            myDs.Tables(10).TableName = "AcINCardVoucherBatchLocationAwardAs"
            myDs.Tables(11).TableName = "AcINCardVoucherBatchLocationRedeemAs"
            ' Index 12 is the merchant table and index 13 its terminals. The store table and its
            ' location links sit at 14 and 15. The later steps look these up only by name, so they
            ' depend on the names here matching those lookups.
            myDs.Tables(12).TableName = "AcINCardMerchant"
            myDs.Tables(13).TableName = "AcINCardMerchantTerminal"
            myDs.Tables(14).TableName = "AcINCardMerchantStore"
            myDs.Tables(15).TableName = "AcINCardMerchantLocationAs"

            ' This step is reached only when all sixteen renames succeeded. A short download has
            ' already jumped to the Catch at the first missing index.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
        Catch ex As Exception
            ' ex.ToString carries the exception type, message and stack trace. One entry here
            ' stops every later apply and removal pass in this class, because each of them first
            ' checks that the error list is empty.
            erscMaster.Add(ex.ToString)
        Finally
            ' This cleanup runs on success and on failure. Both local files are removed, and
            ' RemoveFile drops the server copy of the zip. The names use the ID set above, so only
            ' this run's files are touched.
            If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
            ' Deleting by this run's exact ID leaves other files in the Download folder alone. The
            ' Exists checks skip any file that was never written, for example when the download
            ' failed.
            If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")

            ' RemoveFile is called even when compression or the download failed, and it runs
            ' before the bar update below. The server copy is named by the same ID plus ".zip".
            SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")

            ' The bar jumps to its maximum whatever the steps above reached. It is reset below to
            ' 0, with the row count as the new maximum, before rows are applied.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        End Try
        ' Rows are applied only while the error list is empty. That includes errors the caller had
        ' already put in erscMaster before this call. A failed download, unzip or ReadXml
        ' therefore leaves the local tables as they were.
        If erscMaster.Count = 0 Then
            '****** AcINCardVoucherPlanM - (Parent)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Getting campaign data...")
            ' This repaints the new label before the table lookup and the bar reset that follow.
            Application.DoEvents()

            ' The lookup uses the name set inside the Try. It always finds the table here, because
            ' the error check above lets only a run whose renaming completed reach this point.
            Dim myTable As DataTable = myDs.Tables("AcINCardVoucherPlanM")

            ' eRCount feeds only the label text. The bar keeps its own count through its Position.
            Dim eRCount As Integer = 0
            ' eTotalRow is read once before the loop and drives both the bar maximum and the
            ' label. For 10 campaigns the label runs from "[1/10]" to "[10/10]".
            Dim eTotalRow As Integer = myTable.Rows.Count

            ' Position goes back to 0 before the new maximum is set. From here the bar counts only
            ' campaign rows and drops whatever value the download stages left.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' With zero rows the maximum is 0 and the loop below does not run. The removal pass
            ' then still compares against an empty download.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, eTotalRow)

            ' This placeholder label shows only until the first row starts. Each row then replaces
            ' it with the counted text.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying campaign data...")
            Application.DoEvents()
            ' A conversion failure in this loop throws. That covers Convert.ToDateTime, ToInt32 or
            ' ToDecimal on DBNull or on text that is not a number. This loop sits outside the Try,
            ' so the exception leaves this method and SynchronizeData, skipping the later steps
            ' and the "End" log line. Errors returned by the database calls are only collected,
            ' and the loop goes on with the next row.
            For Each eRow As DataRow In myTable.Rows
                ' The bar advances before the row is written, so it shows the row in progress.
                ' With 10 campaigns it reaches 10 as the tenth one starts, not when it finishes.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                eRCount += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying campaign data [{eRCount.ToString}/{eTotalRow.ToString}]...")
                Application.DoEvents()


                ' A new SqlCommand is built for every campaign row. No connection is assigned in
                ' this method; the command is handed as it is to
                ' SmartSQLClient.Instance.ExecuteNonQueryAsync, which runs it.
                Dim sqlParentCmd As New SqlClient.SqlCommand
                sqlParentCmd.CommandType = CommandType.StoredProcedure
                ' Every downloaded campaign is sent on each run, changed or not. The procedure
                ' receives the full row each time, and what it does with an ID already present
                ' locally is decided inside the procedure.
                sqlParentCmd.CommandText = "pfSyncAcINCardVoucherPlanMAddNewUpdateExists"
                ' CommandTimeout is in seconds. Each single-row call may run up to 120 seconds
                ' before SqlClient stops it.
                sqlParentCmd.CommandTimeout = 120
                'M DMF

                Using SmartCommand_PK As System.Data.SqlClient.SqlCommand = sqlParentCmd
                    ' With CommandType.StoredProcedure, SqlClient binds these parameters by name.
                    ' Their order here need not follow the procedure's parameter list, but every
                    ' name must match a parameter the procedure declares.
                    With SmartCommand_PK.Parameters
                        ' ToString turns a DBNull text column into an empty string. Every NVarChar
                        ' parameter built this way stores a server NULL as "" locally.
                        .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        .Add("@AcINCardVoucherPlanMDesc", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMDesc").ToString
                        .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eRow("AcCompanyID").ToString
                        ' Convert.ToDateTime throws InvalidCastException on DBNull, so every
                        ' campaign must carry both plan dates. If the column arrives as text, it
                        ' is parsed with the current culture's date formats.
                        .Add("@PlanStartDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("PlanStartDate"))
                        .Add("@PlanEndDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("PlanEndDate"))
                        .Add("@IsStoreWideAward", SqlDbType.NVarChar).Value = eRow("IsStoreWideAward").ToString
                        .Add("@IsStoreWideRedeem", SqlDbType.NVarChar).Value = eRow("IsStoreWideRedeem").ToString
                        .Add("@IsPOSCanDownload", SqlDbType.NVarChar).Value = eRow("IsPOSCanDownload").ToString
                        .Add("@BonusBuyNumber", SqlDbType.NVarChar).Value = eRow("BonusBuyNumber").ToString
                        .Add("@BonusBuyDescription", SqlDbType.NVarChar).Value = eRow("BonusBuyDescription").ToString
                        .Add("@AcStockID", SqlDbType.NVarChar).Value = eRow("AcStockID").ToString
                        .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = eRow("AcStockUOMID").ToString
                        .Add("@AwardMethod", SqlDbType.NVarChar).Value = eRow("AwardMethod").ToString
                        ' Amounts go through Convert.ToDecimal and counts through Convert.ToInt32.
                        ' Text such as "1.5" in an Int column throws FormatException, and a value
                        ' beyond Int32 throws OverflowException, both outside the Try.
                        .Add("@MinAmountAward", SqlDbType.Decimal).Value = Convert.ToDecimal(eRow("MinAmountAward"))
                        .Add("@QuantityAward", SqlDbType.Int).Value = Convert.ToInt32(eRow("QuantityAward"))
                        .Add("@MaxQuantityAward", SqlDbType.Int).Value = Convert.ToInt32(eRow("MaxQuantityAward"))
                        .Add("@MinAmountRedeem", SqlDbType.Decimal).Value = Convert.ToDecimal(eRow("MinAmountRedeem"))
                        .Add("@MaxQuantityRedeem", SqlDbType.Int).Value = Convert.ToInt32(eRow("MaxQuantityRedeem"))
                        .Add("@RedeemOutletCouponBatchPool", SqlDbType.NVarChar).Value = eRow("RedeemOutletCouponBatchPool").ToString
                        .Add("@InputVoucherType", SqlDbType.NVarChar).Value = eRow("InputVoucherType").ToString
                        .Add("@InputVType", SqlDbType.NVarChar).Value = eRow("InputVType").ToString
                        .Add("@InputVoucherCode", SqlDbType.NVarChar).Value = eRow("InputVoucherCode").ToString
                        .Add("@InputPrefix", SqlDbType.NVarChar).Value = eRow("InputPrefix").ToString
                        ' InputStatus goes in as a string to an Int parameter. It is converted
                        ' only when the command runs, so a non-numeric value does not fail on this
                        ' line.
                        .Add("@InputStatus", SqlDbType.Int).Value = eRow("InputStatus").ToString
                        ' InputCounts is converted on this line, unlike InputStatus just above. A
                        ' non-numeric or NULL InputCounts therefore fails here, before the command
                        ' is ever sent.
                        .Add("@InputCounts", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputCounts"))
                        .Add("@InputValidDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("InputValidDate"))
                        .Add("@InputExpiryDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("InputExpiryDate"))
                        .Add("@InputBatchRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputBatchRLimit"))
                        .Add("@InputMonthRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputMonthRLimit"))
                        .Add("@InputYearRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputYearRLimit"))
                        .Add("@InputAllTimeRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputAllTimeRLimit"))
                        .Add("@InputAwardRedeemLock", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputAwardRedeemLock"))
                        .Add("@InputAwardLocking", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputAwardLocking"))
                        .Add("@InputMemberOnly", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputMemberOnly"))
                        .Add("@InputOvrdAwdStartEn", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputOvrdAwdStartEn"))
                        .Add("@InputOvrdAwdStartDay", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputOvrdAwdStartDay"))
                        .Add("@InputOvrdAwdExpiryEn", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputOvrdAwdExpiryEn"))
                        .Add("@InputOvrdAwdExpiryDay", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputOvrdAwdExpiryDay"))
                        .Add("@InputAwdInExpiry", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputAwdInExpiry"))
                        .Add("@InputVoucherValue", SqlDbType.Decimal).Value = Convert.ToDecimal(eRow("InputVoucherValue"))
                        .Add("@InputVoucherUnit", SqlDbType.NVarChar).Value = eRow("InputVoucherUnit").ToString
                        .Add("@InputMinSpendAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(eRow("InputMinSpendAmount"))
                        .Add("@InputMaxDisAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(eRow("InputMaxDisAmount"))
                        .Add("@InputRewardTitle", SqlDbType.NVarChar).Value = eRow("InputRewardTitle").ToString
                        .Add("@InputRewardDesc1", SqlDbType.NVarChar).Value = eRow("InputRewardDesc1").ToString
                        .Add("@InputRewardDesc2", SqlDbType.NVarChar).Value = eRow("InputRewardDesc2").ToString
                        .Add("@InputRewardDesc3", SqlDbType.NVarChar).Value = eRow("InputRewardDesc3").ToString
                        .Add("@InputAwardOutletMethod", SqlDbType.NVarChar).Value = eRow("InputAwardOutletMethod").ToString
                        .Add("@InputRedeemOutletMethod", SqlDbType.NVarChar).Value = eRow("InputRedeemOutletMethod").ToString
                        .Add("@InputRedeemRegOnlyDay", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputRedeemRegOnlyDay"))
                        .Add("@InputLockedTerminal", SqlDbType.NVarChar).Value = eRow("InputLockedTerminal").ToString
                        .Add("@InputLockToRobotOnly", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputLockToRobotOnly"))
                        .Add("@InputLockDOBMonth", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputLockDOBMonth"))
                        .Add("@InputShowInApp", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputShowInApp"))
                        .Add("@InputAutoAddNextBatch", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputAutoAddNextBatch"))
                        .Add("@InputMAppCampaign", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputMAppCampaign"))
                        .Add("@InputMAppCampaignValue", SqlDbType.NVarChar).Value = eRow("InputMAppCampaignValue").ToString
                        .Add("@InputMAppCampaignKeyword", SqlDbType.NVarChar).Value = eRow("InputMAppCampaignKeyword").ToString
                        .Add("@InputMAppSelfRedeem", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputMAppSelfRedeem"))
                        .Add("@InputAllowTransfer", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputAllowTransfer"))
                        .Add("@InputInternalRemarks", SqlDbType.NVarChar).Value = eRow("InputInternalRemarks").ToString
                        ' The image is passed as the raw column value, so DBNull is sent as SQL
                        ' NULL. The text fields above, through ToString, become empty strings
                        ' instead.
                        .Add("@InputVoucherImage", SqlDbType.VarBinary).Value = eRow("InputVoucherImage")
                        .Add("@DocumentStatus", SqlDbType.NVarChar).Value = eRow("DocumentStatus").ToString
                        .Add("@DocumentRemark", SqlDbType.NVarChar).Value = eRow("DocumentRemark").ToString
                        .Add("@ExtraRemark1", SqlDbType.NVarChar).Value = eRow("ExtraRemark1").ToString
                        .Add("@ExtraRemark2", SqlDbType.NVarChar).Value = eRow("ExtraRemark2").ToString
                        .Add("@ExtraRemark3", SqlDbType.NVarChar).Value = eRow("ExtraRemark3").ToString
                        .Add("@ExtraRemark4", SqlDbType.NVarChar).Value = eRow("ExtraRemark4").ToString
                        .Add("@DocumentNote", SqlDbType.NVarChar).Value = eRow("DocumentNote").ToString
                        .Add("@CreateBy", SqlDbType.NVarChar).Value = eRow("CreateBy").ToString
                        ' CreateDate and EditDate are sent as they were read from the download,
                        ' not stamped locally. Like the other DateTime parameters in this block,
                        ' neither may be DBNull.
                        .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("CreateDate"))
                        .Add("@EditBy", SqlDbType.NVarChar).Value = eRow("EditBy").ToString
                        .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("EditDate"))
                        ' Stamp is sent as downloaded. This method never compares it against the
                        ' local row, so it does not decide whether a row is written.
                        .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                        .Add("@InputDayRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputDayRLimit"))
                        .Add("@InputSkipCardPin", SqlDbType.Int).Value = Convert.ToInt32(eRow("InputSkipCardPin"))
                        ' The thumbnail, like the full image, is passed as the raw column value. A
                        ' missing thumbnail therefore reaches the procedure as SQL NULL, not as an
                        ' empty array.
                        .Add("@InputVoucherImageThumbnail", SqlDbType.VarBinary).Value = eRow("InputVoucherImageThumbnail")
                        'V2024.2
                        If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
                            ' These four parameters are added only when POSVersion and
                            ' DynaModVersionWithHotfix both reach the 2024.2 level, by the same
                            ' string comparison used in SynchronizeData. The hotfix version must
                            ' keep the longer "Build 0000 Hotfix 0000" layout. On older versions
                            ' the four columns are never read, so a download without them is
                            ' accepted.
                            .Add("@AcINCardVoucherAutoApplyGroupID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherAutoApplyGroupID").ToString
                            .Add("@IsAutoApply", SqlDbType.NVarChar).Value = eRow("IsAutoApply").ToString
                            ' ParentDBName and TotalRedeemQty are passed as raw column values. A
                            ' DBNull here therefore reaches the procedure as NULL instead of an
                            ' empty string or zero.
                            .Add("@ParentDBName", SqlDbType.NVarChar).Value = eRow("ParentDBName")
                            .Add("@TotalRedeemQty", SqlDbType.Int).Value = eRow("TotalRedeemQty")
                        End If

                    End With

                    Dim sqlError As New SmartAccErrMsgList
                    ' Result blocks until the procedure finishes. The DoEvents calls between rows
                    ' are what let the form repaint during the run. The returned list replaces the
                    ' empty one created above. Its text is copied into erscMaster, and the child
                    ' tables below are still processed.
                    sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_PK).Result
                    ' Only the Text of the returned list is copied, as a single entry. erscMaster
                    ' therefore gains one entry per failed command, however many messages that
                    ' command produced.
                    If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)

                    '************************************ AcINCardVoucherPlanD

                    Dim vAcINCardVoucherPlanMID As String = eRow("AcINCardVoucherPlanMID").ToString
                    ' This filter is built once per campaign and reused for all eight child
                    ' tables. All of them are selected by AcINCardVoucherPlanMID.
                    Dim mySQLParent As New SmartCommand("AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID#s")
                    ' The ID is the same ToString value sent to the procedure. A DBNull campaign
                    ' ID therefore filters the child tables on an empty string.
                    mySQLParent.SetParameter("AcINCardVoucherPlanMID", vAcINCardVoucherPlanMID)

                    ' The child table is fetched by name once per campaign. All eight child
                    ' lookups below rely on the renaming done inside the Try.
                    Dim myChildTable As DataTable = myDs.Tables("AcINCardVoucherPlanD")
                    Dim sqlDcmd0 As New SqlClient.SqlCommand
                    ' This is a Text command, so the DELETE is written inline with one named
                    ' parameter instead of going through a stored procedure.
                    sqlDcmd0.CommandType = CommandType.Text
                    ' All existing child rows of this campaign are cleared first and then re-added
                    ' from the download. This way a child the server no longer has disappears
                    ' locally. The same clear-then-add pattern repeats for each of the eight child
                    ' tables below.
                    sqlDcmd0.CommandText = $"DELETE AcINCardVoucherPlanD WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID"
                    ' This uses the same 120-second limit as the upserts, so a clear on a large
                    ' child table is given as long as a single-row write.
                    sqlDcmd0.CommandTimeout = 120
                    Using SmartCommand_0 As System.Data.SqlClient.SqlCommand = sqlDcmd0
                        'M DMF - Change Parent PK here.
                        SmartCommand_0.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        ' The clear waits for completion through Result before any re-add starts,
                        ' so the adds below always follow it. A failed clear is recorded, and the
                        ' adds still run.
                        sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_0).Result
                        If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    End Using

                    ' The filter text comes from GenerateScript(False) and is used as a
                    ' DataTable.Select expression over the downloaded child table. A child whose
                    ' campaign ID has no row in AcINCardVoucherPlanM is never written by this
                    ' method.
                    For Each eCRow As DataRow In myChildTable.Select(mySQLParent.GenerateScript(False))
                        ' Each child row gets its own command, so one failing row does not stop
                        ' the rest. Its error goes to erscMaster in the same way as the parent's.
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherPlanDAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        'M DMF

                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherPlanDID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanDID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanMID").ToString
                                ' The batch ID is only passed through here. The coupon batch rows
                                ' themselves are applied later, by INCardVoucherBatch.
                                .Add("@AcINCardVoucherBatchID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherBatchID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            ' This blocks until the child upsert returns. Child rows are written
                            ' one at a time, in the order Select returns them.
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                    '************************************ AcINCardVoucherPlanLocationAwardAs

                    Dim myChildLB0Table As DataTable = myDs.Tables("AcINCardVoucherPlanLocationAwardAs")
                    ' Award locations are cleared for this campaign and then re-added, in the same
                    ' way as AcINCardVoucherPlanD above.
                    Dim sqlDcmdLB0 As New SqlClient.SqlCommand
                    sqlDcmdLB0.CommandType = CommandType.Text
                    sqlDcmdLB0.CommandText = $"DELETE AcINCardVoucherPlanLocationAwardAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID"
                    sqlDcmdLB0.CommandTimeout = 120
                    Using SmartCommand_LB0 As System.Data.SqlClient.SqlCommand = sqlDcmdLB0
                        'M DMF - Change Parent PK here.
                        SmartCommand_LB0.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        ' If this clear fails, the re-adds below may meet rows that are still
                        ' present. Any resulting error is collected, and the loop keeps going.
                        sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_LB0).Result
                        If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    End Using

                    ' This reuses the campaign filter built for AcINCardVoucherPlanD. If the table
                    ' lacks an AcINCardVoucherPlanMID column, Select throws, and the exception is
                    ' outside the Try.
                    For Each eCRow As DataRow In myChildLB0Table.Select(mySQLParent.GenerateScript(False))
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherPlanLocationAwardAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherPlanLocationAwardAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanLocationAwardAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanMID").ToString
                                ' AcLocationID and AcINCardMerchantID are copied as text. This
                                ' step does not check them against the location value sent with
                                ' the download query.
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = eCRow("AcLocationID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantID").ToString
                                ' IsActive travels as text, in whatever form the downloaded column
                                ' holds it. A DBNull becomes an empty string.
                                .Add("@IsActive", SqlDbType.NVarChar).Value = eCRow("IsActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                    '************************************ AcINCardVoucherPlanLocationRedeemAs

                    Dim myChildLB1Table As DataTable = myDs.Tables("AcINCardVoucherPlanLocationRedeemAs")
                    ' Redeem locations follow the award-location pattern with the same columns,
                    ' against their own table and procedure.
                    Dim sqlDcmdLB1 As New SqlClient.SqlCommand
                    sqlDcmdLB1.CommandType = CommandType.Text
                    sqlDcmdLB1.CommandText = $"DELETE AcINCardVoucherPlanLocationRedeemAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID"
                    sqlDcmdLB1.CommandTimeout = 120
                    Using SmartCommand_LB1 As System.Data.SqlClient.SqlCommand = sqlDcmdLB1
                        'M DMF - Change Parent PK here.
                        SmartCommand_LB1.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        ' As with the award locations, a failed clear is only recorded. The
                        ' re-adds still run.
                        sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_LB1).Result
                        If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    End Using

                    ' This selects only this campaign's redeem-location rows from the downloaded
                    ' table.
                    For Each eCRow As DataRow In myChildLB1Table.Select(mySQLParent.GenerateScript(False))
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherPlanLocationRedeemAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherPlanLocationRedeemAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanLocationRedeemAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanMID").ToString
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = eCRow("AcLocationID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantID").ToString
                                .Add("@IsActive", SqlDbType.NVarChar).Value = eCRow("IsActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                    '************************************ AcINCardVoucherPlanAwardStockAs

                    Dim myChildLB2Table As DataTable = myDs.Tables("AcINCardVoucherPlanAwardStockAs")
                    ' Award stock is the first of four stock tables that share the item columns:
                    ' ItemNo, ItemDisplaySeq, and the stock, UOM, category, brand and group IDs.
                    Dim sqlDcmdLB2 As New SqlClient.SqlCommand
                    sqlDcmdLB2.CommandType = CommandType.Text
                    sqlDcmdLB2.CommandText = $"DELETE AcINCardVoucherPlanAwardStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID"
                    sqlDcmdLB2.CommandTimeout = 120
                    Using SmartCommand_LB2 As System.Data.SqlClient.SqlCommand = sqlDcmdLB2
                        'M DMF - Change Parent PK here.
                        SmartCommand_LB2.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        ' This clears the award stock rows for this campaign before re-adding
                        ' them.
                        sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_LB2).Result
                        If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    End Using

                    ' This selects only this campaign's award stock rows from the download.
                    For Each eCRow As DataRow In myChildLB2Table.Select(mySQLParent.GenerateScript(False))
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherPlanAwardStockAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherPlanAwardStockAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanAwardStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanMID").ToString
                                ' ItemNo must convert to Int32 and ItemDisplaySeq to Decimal.
                                ' DBNull in either throws, and because this loop is outside the
                                ' Try, that ends the whole sync.
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(eCRow("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(eCRow("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eCRow("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = eCRow("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = eCRow("AcStockUOMID").ToString
                                .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = eCRow("AcStockCategoryID").ToString
                                .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = eCRow("AcStockBrandID").ToString
                                .Add("@AcStockGroupID", SqlDbType.NVarChar).Value = eCRow("AcStockGroupID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next


                    '************************************ AcINCardVoucherPlanAwardExcludeStockAs

                    Dim myChildLBC0Table As DataTable = myDs.Tables("AcINCardVoucherPlanAwardExcludeStockAs")
                    ' Award exclude stock uses the same columns and the same clear-then-add steps
                    ' as award stock, against its own table and procedure.
                    Dim sqlDcmdLBC0 As New SqlClient.SqlCommand
                    sqlDcmdLBC0.CommandType = CommandType.Text
                    sqlDcmdLBC0.CommandText = $"DELETE AcINCardVoucherPlanAwardExcludeStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID"
                    sqlDcmdLBC0.CommandTimeout = 120
                    Using SmartCommand_LBC0 As System.Data.SqlClient.SqlCommand = sqlDcmdLBC0
                        'M DMF - Change Parent PK here.
                        SmartCommand_LBC0.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        ' This clears the award exclude stock rows for this campaign before
                        ' re-adding them.
                        sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_LBC0).Result
                        If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    End Using

                    ' This selects only this campaign's award exclude stock rows from the
                    ' download.
                    For Each eCRow As DataRow In myChildLBC0Table.Select(mySQLParent.GenerateScript(False))
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherPlanAwardExcludeStockAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherPlanAwardExcludeStockAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanAwardExcludeStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanMID").ToString
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(eCRow("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(eCRow("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eCRow("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = eCRow("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = eCRow("AcStockUOMID").ToString
                                .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = eCRow("AcStockCategoryID").ToString
                                .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = eCRow("AcStockBrandID").ToString
                                .Add("@AcStockGroupID", SqlDbType.NVarChar).Value = eCRow("AcStockGroupID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                    '************************************ AcINCardVoucherPlanRedeemStockAs

                    Dim myChildLBC2Table As DataTable = myDs.Tables("AcINCardVoucherPlanRedeemStockAs")
                    ' Redeem stock has the same shape as the two award stock tables, with the same
                    ' item and stock columns.
                    Dim sqlDcmdLBC2 As New SqlClient.SqlCommand
                    sqlDcmdLBC2.CommandType = CommandType.Text
                    sqlDcmdLBC2.CommandText = $"DELETE AcINCardVoucherPlanRedeemStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID"
                    sqlDcmdLBC2.CommandTimeout = 120
                    Using SmartCommand_LBC2 As System.Data.SqlClient.SqlCommand = sqlDcmdLBC2
                        'M DMF - Change Parent PK here.
                        SmartCommand_LBC2.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        ' This clears the redeem stock rows for this campaign before re-adding
                        ' them.
                        sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_LBC2).Result
                        If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    End Using

                    ' This selects only this campaign's redeem stock rows from the download.
                    For Each eCRow As DataRow In myChildLBC2Table.Select(mySQLParent.GenerateScript(False))
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherPlanRedeemStockAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherPlanRedeemStockAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanRedeemStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanMID").ToString
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(eCRow("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(eCRow("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eCRow("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = eCRow("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = eCRow("AcStockUOMID").ToString
                                .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = eCRow("AcStockCategoryID").ToString
                                .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = eCRow("AcStockBrandID").ToString
                                .Add("@AcStockGroupID", SqlDbType.NVarChar).Value = eCRow("AcStockGroupID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                    '************************************ AcINCardVoucherPlanRedeemExcludeStockAs

                    Dim myChildLBC3Table As DataTable = myDs.Tables("AcINCardVoucherPlanRedeemExcludeStockAs")
                    ' Redeem exclude stock has the same shape again, with its own table, DELETE
                    ' and procedure.
                    Dim sqlDcmdLBC3 As New SqlClient.SqlCommand
                    sqlDcmdLBC3.CommandType = CommandType.Text
                    sqlDcmdLBC3.CommandText = $"DELETE AcINCardVoucherPlanRedeemExcludeStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID"
                    sqlDcmdLBC3.CommandTimeout = 120
                    Using SmartCommand_LBC3 As System.Data.SqlClient.SqlCommand = sqlDcmdLBC3
                        'M DMF - Change Parent PK here.
                        SmartCommand_LBC3.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        ' This clears the redeem exclude stock rows for this campaign before
                        ' re-adding them.
                        sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_LBC3).Result
                        If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    End Using

                    ' This selects only this campaign's redeem exclude stock rows from the
                    ' download.
                    For Each eCRow As DataRow In myChildLBC3Table.Select(mySQLParent.GenerateScript(False))
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherPlanRedeemExcludeStockAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherPlanRedeemExcludeStockAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanRedeemExcludeStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanMID").ToString
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(eCRow("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(eCRow("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eCRow("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = eCRow("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = eCRow("AcStockUOMID").ToString
                                .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = eCRow("AcStockCategoryID").ToString
                                .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = eCRow("AcStockBrandID").ToString
                                .Add("@AcStockGroupID", SqlDbType.NVarChar).Value = eCRow("AcStockGroupID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                    '************************************ AcINCardVoucherPlanQtyAwardStockAs

                    Dim myChildLBC4Table As DataTable = myDs.Tables("AcINCardVoucherPlanQtyAwardStockAs")
                    ' Quantity award stock has its own columns. Besides the stock IDs, it carries
                    ' three item remarks, three quantities and a barcode, and it has no category,
                    ' brand or group IDs.
                    Dim sqlDcmdLBC4 As New SqlClient.SqlCommand
                    sqlDcmdLBC4.CommandType = CommandType.Text
                    sqlDcmdLBC4.CommandText = $"DELETE AcINCardVoucherPlanQtyAwardStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID"
                    sqlDcmdLBC4.CommandTimeout = 120
                    Using SmartCommand_LBC4 As System.Data.SqlClient.SqlCommand = sqlDcmdLBC4
                        'M DMF - Change Parent PK here.
                        SmartCommand_LBC4.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherPlanMID").ToString
                        ' This clears the quantity award rows for this campaign before re-adding
                        ' them.
                        sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_LBC4).Result
                        If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    End Using

                    ' This selects only this campaign's quantity award rows from the download.
                    For Each eCRow As DataRow In myChildLBC4Table.Select(mySQLParent.GenerateScript(False))
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherPlanQtyAwardStockAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherPlanQtyAwardStockAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanQtyAwardStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherPlanMID").ToString
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(eCRow("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(eCRow("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eCRow("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = eCRow("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = eCRow("AcStockUOMID").ToString
                                .Add("@ItemRemark1", SqlDbType.NVarChar).Value = eCRow("ItemRemark1").ToString
                                .Add("@ItemRemark2", SqlDbType.NVarChar).Value = eCRow("ItemRemark2").ToString
                                ' QuantityBuy, QuantityAward and QuantityMaxAward are sent as
                                ' Decimal here. The campaign's own QuantityAward goes to its
                                ' procedure as Int.
                                .Add("@QuantityBuy", SqlDbType.Decimal).Value = Convert.ToDecimal(eCRow("QuantityBuy"))
                                .Add("@QuantityAward", SqlDbType.Decimal).Value = Convert.ToDecimal(eCRow("QuantityAward"))
                                .Add("@QuantityMaxAward", SqlDbType.Decimal).Value = Convert.ToDecimal(eCRow("QuantityMaxAward"))
                                .Add("@StockBarcode", SqlDbType.NVarChar).Value = eCRow("StockBarcode").ToString
                                .Add("@ItemRemark3", SqlDbType.NVarChar).Value = eCRow("ItemRemark3").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                End Using
            Next

            ' The label changes even when the removal pass below is skipped because errors were
            ' collected.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Removing non-exists campaign if any...")
            Application.DoEvents()
            '****** Remove Deleted Record 
            If erscMaster.Count = 0 Then
                ' Local deletion runs only when no error has been collected, so a partial or
                ' failed apply never removes local campaigns. The IDs are read from the local
                ' table after the upserts above. Every local ID that was just written matches the
                ' download and is kept.
                Dim rCMD As New SmartSQLClientCommand("Select AcINCardVoucherPlanMID From AcINCardVoucherPlanM")
                ' ExecuteDataTable adds any failure to erscMaster rather than throwing.
                Dim mySourceTable As DataTable = rCMD.ExecuteDataTable(erscMaster)
                ' Each ID in the local table is checked once against the downloaded campaigns. The
                ' local list is read before any deletion in this loop.
                For Each eRow As DataRow In mySourceTable.Rows

                    Dim SmartDeletedSQLCMD As New SmartCommand("AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                    ' ToString on the local ID means a NULL ID is matched as an empty string.
                    SmartDeletedSQLCMD.SetParameter("AcINCardVoucherPlanMID", eRow("AcINCardVoucherPlanMID").ToString)
                    ' The match is made against myTable, the downloaded campaigns, not the local
                    ' table. For example, local A, B, C with a download of A and C removes B and
                    ' all its child rows. A download with zero campaigns removes every local
                    ' campaign.
                    If myTable.Select(SmartDeletedSQLCMD.GenerateScript(False)).Length = 0 Then
                        ' The statements are collected in order, one per line. The resulting text
                        ' runs as one command with a single parameter value.
                        Dim zds As New StringBuilder
                        ' Child tables are deleted before AcINCardVoucherPlanM, which is the last
                        ' statement, so no child row is left referring to a removed campaign. All
                        ' nine statements share the one parameter and run as a single command; a
                        ' new child table belongs above the parent line.
                        zds.AppendLine("Delete AcINCardVoucherPlanQtyAwardStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                        zds.AppendLine("Delete AcINCardVoucherPlanRedeemExcludeStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                        zds.AppendLine("Delete AcINCardVoucherPlanRedeemStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                        zds.AppendLine("Delete AcINCardVoucherPlanAwardExcludeStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                        zds.AppendLine("Delete AcINCardVoucherPlanAwardStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                        zds.AppendLine("Delete AcINCardVoucherPlanLocationRedeemAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                        zds.AppendLine("Delete AcINCardVoucherPlanLocationAwardAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                        zds.AppendLine("Delete AcINCardVoucherPlanD Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                        ' The parent row goes last. If any child DELETE fails, the error surfaces
                        ' through erscMaster for the whole command.
                        zds.AppendLine("Delete AcINCardVoucherPlanM Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")

                        ' All nine statements go into one command text, separated by line breaks,
                        ' and share the one parameter value set below.
                        Dim rDeleteCMD As New SmartSQLClientCommand(zds.ToString)
                        rDeleteCMD.SetParameter("AcINCardVoucherPlanMID", eRow("AcINCardVoucherPlanMID").ToString)
                        ' Errors from this command go into erscMaster. The loop does not look at
                        ' the list again, so later IDs are still checked and deleted.
                        rDeleteCMD.ExecuteNonQueryCommand(erscMaster)
                    End If

                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies AcINCardVoucherBatch and its award and redeem location tables from the DataSet
    ''' already filled by INCardVoucherPlanByBatch; it downloads nothing itself. If that step
    ''' failed, the error list is not empty and this method changes nothing.
    ''' </summary>
    Private Sub INCardVoucherBatch(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim eStr As String = SmartSQLClient.Instance.GetPOSCounterUpload
        ' Any error collected so far skips this whole step, including a single failed campaign or
        ' child row. The store and merchant steps use the same check, so one earlier failure stops
        ' everything after it.
        If erscMaster.Count = 0 Then
            '****** AcINCardVoucherBatch

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Getting coupon batch data...")
            ' This repaints the label before the batch table is read.
            Application.DoEvents()
            ' Like every step after the download, this reads a table myDs already holds. It relies
            ' on the name assigned in INCardVoucherPlanByBatch.
            Dim myTable As DataTable = myDs.Tables("AcINCardVoucherBatch")

            Dim eRCount As Integer = 0
            ' eTotalRow is fixed here. The label shows, for example, "[3/7]" on the third of seven
            ' batches.
            Dim eTotalRow As Integer = myTable.Rows.Count

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, eTotalRow)

            ' The bar is reset to count coupon batch rows. Its position and maximum from the
            ' campaign step do not carry over.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying coupon batch data...")
            Application.DoEvents()
            ' One pass writes each batch and then its award and redeem location rows, before
            ' moving on to the next batch.
            For Each eRow As DataRow In myTable.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                eRCount += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying coupon batch data [{eRCount.ToString}/{eTotalRow.ToString}]...")
                Application.DoEvents()


                Dim sqlParentCmd As New SqlClient.SqlCommand
                sqlParentCmd.CommandType = CommandType.StoredProcedure
                ' Like the campaign step, every downloaded batch is sent each run, changed or not.
                sqlParentCmd.CommandText = "pfSyncAcINCardVoucherBatchAddNewUpdateExists"
                sqlParentCmd.CommandTimeout = 120
                'M DMF

                Using SmartCommand_PK As System.Data.SqlClient.SqlCommand = sqlParentCmd
                    With SmartCommand_PK.Parameters
                        .Add("@AcINCardVoucherBatchID", SqlDbType.NVarChar).Value = eRow("AcINCardVoucherBatchID").ToString
                        .Add("@VoucherType", SqlDbType.NVarChar).Value = eRow("VoucherType").ToString
                        .Add("@VType", SqlDbType.NVarChar).Value = eRow("VType").ToString
                        .Add("@VoucherCode", SqlDbType.NVarChar).Value = eRow("VoucherCode").ToString
                        .Add("@Prefix", SqlDbType.NVarChar).Value = eRow("Prefix").ToString
                        ' Status must convert to Int32 here. The merchant terminal step later
                        ' sends its own Status as text.
                        .Add("@Status", SqlDbType.Int).Value = Convert.ToInt32(eRow("Status"))
                        .Add("@Counts", SqlDbType.Int).Value = Convert.ToInt32(eRow("Counts"))
                        .Add("@ValidDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("ValidDate"))
                        .Add("@ExpiryDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("ExpiryDate"))
                        .Add("@BatchRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("BatchRLimit"))
                        .Add("@DayRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("DayRLimit"))
                        .Add("@MonthRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("MonthRLimit"))
                        .Add("@YearRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("YearRLimit"))
                        .Add("@AllTimeRLimit", SqlDbType.Int).Value = Convert.ToInt32(eRow("AllTimeRLimit"))
                        .Add("@AwardRedeemLock", SqlDbType.Int).Value = Convert.ToInt32(eRow("AwardRedeemLock"))
                        .Add("@AwardLocking", SqlDbType.Int).Value = Convert.ToInt32(eRow("AwardLocking"))
                        .Add("@MemberOnly", SqlDbType.Int).Value = Convert.ToInt32(eRow("MemberOnly"))
                        .Add("@OvrdAwdStartEn", SqlDbType.Int).Value = Convert.ToInt32(eRow("OvrdAwdStartEn"))
                        .Add("@OvrdAwdStartDay", SqlDbType.Int).Value = Convert.ToInt32(eRow("OvrdAwdStartDay"))
                        .Add("@OvrdAwdExpiryEn", SqlDbType.Int).Value = Convert.ToInt32(eRow("OvrdAwdExpiryEn"))
                        .Add("@OvrdAwdExpiryDay", SqlDbType.Int).Value = Convert.ToInt32(eRow("OvrdAwdExpiryDay"))
                        ' AwdInExpiry is sent as text for batches, while the campaign's
                        ' InputAwdInExpiry goes as Int.
                        .Add("@AwdInExpiry", SqlDbType.NVarChar).Value = eRow("AwdInExpiry").ToString
                        .Add("@VoucherValue", SqlDbType.Decimal).Value = Convert.ToDecimal(eRow("VoucherValue"))
                        .Add("@VoucherUnit", SqlDbType.NVarChar).Value = eRow("VoucherUnit").ToString
                        .Add("@MinSpendAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(eRow("MinSpendAmount"))
                        .Add("@MaxDisAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(eRow("MaxDisAmount"))
                        .Add("@RewardTitle", SqlDbType.NVarChar).Value = eRow("RewardTitle").ToString
                        .Add("@RewardDesc1", SqlDbType.NVarChar).Value = eRow("RewardDesc1").ToString
                        .Add("@RewardDesc2", SqlDbType.NVarChar).Value = eRow("RewardDesc2").ToString
                        .Add("@RewardDesc3", SqlDbType.NVarChar).Value = eRow("RewardDesc3").ToString
                        .Add("@AwardOutletMethod", SqlDbType.NVarChar).Value = eRow("AwardOutletMethod").ToString
                        .Add("@RedeemOutletMethod", SqlDbType.NVarChar).Value = eRow("RedeemOutletMethod").ToString
                        .Add("@RedeemRegOnlyDay", SqlDbType.Int).Value = Convert.ToInt32(eRow("RedeemRegOnlyDay"))
                        .Add("@LockedTerminal", SqlDbType.NVarChar).Value = eRow("LockedTerminal").ToString
                        .Add("@LockToRobotOnly", SqlDbType.Int).Value = Convert.ToInt32(eRow("LockToRobotOnly"))
                        .Add("@LockDOBMonth", SqlDbType.Int).Value = Convert.ToInt32(eRow("LockDOBMonth"))
                        .Add("@ShowInApp", SqlDbType.Int).Value = Convert.ToInt32(eRow("ShowInApp"))
                        .Add("@AutoAddNextBatch", SqlDbType.Int).Value = Convert.ToInt32(eRow("AutoAddNextBatch"))
                        .Add("@MAppCampaign", SqlDbType.Int).Value = Convert.ToInt32(eRow("MAppCampaign"))
                        .Add("@MAppCampaignValue", SqlDbType.NVarChar).Value = eRow("MAppCampaignValue").ToString
                        .Add("@MAppCampaignKeyword", SqlDbType.NVarChar).Value = eRow("MAppCampaignKeyword").ToString
                        .Add("@MAppSelfRedeem", SqlDbType.Int).Value = Convert.ToInt32(eRow("MAppSelfRedeem"))
                        .Add("@AllowTransfer", SqlDbType.Int).Value = Convert.ToInt32(eRow("AllowTransfer"))
                        .Add("@InternalRemarks", SqlDbType.NVarChar).Value = eRow("InternalRemarks").ToString
                        ' VoucherImage is the raw column value, so a DBNull reaches the procedure
                        ' as SQL NULL.
                        .Add("@VoucherImage", SqlDbType.VarBinary).Value = eRow("VoucherImage")
                        .Add("@VoucherMasterType", SqlDbType.NVarChar).Value = eRow("VoucherMasterType").ToString
                        ' The voucher number range, sequence, year and month all need whole-number
                        ' values. DBNull in any of them throws outside any Try.
                        .Add("@VoucherStartNo", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherStartNo"))
                        .Add("@VoucherEndNo", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherEndNo"))
                        .Add("@VoucherSequence", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherSequence"))
                        .Add("@VoucherYear", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherYear"))
                        .Add("@VoucherMonth", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherMonth"))
                        .Add("@VoucherCreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("VoucherCreateDate"))
                        .Add("@VoucherLastUpdated", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("VoucherLastUpdated"))
                        .Add("@VoucherFrequency", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherFrequency"))
                        .Add("@VoucherBatchRFreq", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherBatchRFreq"))
                        ' VoucherTemplateImage is sent as NVarChar text through ToString, not as
                        ' binary like VoucherImage.
                        .Add("@VoucherTemplateImage", SqlDbType.NVarChar).Value = eRow("VoucherTemplateImage").ToString
                        .Add("@VoucherImgVer", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherImgVer"))
                        .Add("@BonusBuyNumber", SqlDbType.NVarChar).Value = eRow("BonusBuyNumber").ToString
                        .Add("@AcStockID", SqlDbType.NVarChar).Value = eRow("AcStockID").ToString
                        .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = eRow("AcStockUOMID").ToString
                        .Add("@CreateBy", SqlDbType.NVarChar).Value = eRow("CreateBy").ToString
                        .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("CreateDate"))
                        .Add("@EditBy", SqlDbType.NVarChar).Value = eRow("EditBy").ToString
                        .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("EditDate"))
                        .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                        .Add("@SkipCardPin", SqlDbType.Int).Value = Convert.ToInt32(eRow("SkipCardPin"))
                        .Add("@VoucherImageThumbnail", SqlDbType.VarBinary).Value = eRow("VoucherImageThumbnail")
                        ' VoucherImageThumbnailUrl and VoucherImageThumbnailVer are the only
                        ' columns in this block checked for DBNull. A NULL becomes "" and 0. Every
                        ' Convert call in this block throws on DBNull.
                        If IsDBNull(eRow("VoucherImageThumbnailUrl")) = True Then
                            .Add("@VoucherImageThumbnailUrl", SqlDbType.NVarChar).Value = String.Empty
                        Else
                            .Add("@VoucherImageThumbnailUrl", SqlDbType.NVarChar).Value = eRow("VoucherImageThumbnailUrl").ToString
                        End If
                        If IsDBNull(eRow("VoucherImageThumbnailVer")) = True Then
                            ' A NULL thumbnail version is stored as 0. The Convert.ToInt32 in the
                            ' other branch would throw on DBNull.
                            .Add("@VoucherImageThumbnailVer", SqlDbType.Int).Value = 0
                        Else
                            .Add("@VoucherImageThumbnailVer", SqlDbType.Int).Value = Convert.ToInt32(eRow("VoucherImageThumbnailVer"))
                        End If
                        ' RedeemLimitPerTrx has no DBNull check, so a NULL here throws like the
                        ' other Convert calls.
                        .Add("@RedeemLimitPerTrx", SqlDbType.Int).Value = Convert.ToInt32(eRow("RedeemLimitPerTrx"))

                    End With

                    Dim sqlError As New SmartAccErrMsgList
                    sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_PK).Result
                    ' As in the campaign step, a failed batch upsert adds one entry. The location
                    ' rows below are still processed.
                    If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    Dim vAcINCardVoucherBatchID As String = eRow("AcINCardVoucherBatchID").ToString
                    ' The filter selects this batch's rows from both downloaded location tables by
                    ' AcINCardVoucherBatchID.
                    Dim mySQL As New SmartCommand("AcINCardVoucherBatchID = @AcINCardVoucherBatchID#s")
                    ' No DELETE clears a batch's location rows before they are written. They reach
                    ' the database only through the two upsert procedures below.
                    mySQL.SetParameter("AcINCardVoucherBatchID", vAcINCardVoucherBatchID)

                    '************************************ AcINCardVoucherBatchLocationAwardAs

                    For Each eCRow As DataRow In myDs.Tables("AcINCardVoucherBatchLocationAwardAs").Select(mySQL.GenerateScript(False))
                        ' Each award-location row gets its own stored procedure command and its
                        ' own error check.
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherBatchLocationAwardAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        'M DMF

                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherBatchLocationAwardAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherBatchLocationAwardAsID").ToString
                                .Add("@AcINCardVoucherBatchID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherBatchID").ToString
                                ' AcLocationID and AcINCardMerchantID are copied as text, exactly
                                ' as downloaded.
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = eCRow("AcLocationID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            ' This blocks until the upsert for this location row has finished.
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next
                    '************************************ AcINCardVoucherBatchLocationRedeemAs

                    For Each eCRow As DataRow In myDs.Tables("AcINCardVoucherBatchLocationRedeemAs").Select(mySQL.GenerateScript(False))
                        ' Redeem-location rows are handled in the same way as award-location rows,
                        ' with the same columns.
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardVoucherBatchLocationRedeemAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        'M DMF

                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardVoucherBatchLocationRedeemAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherBatchLocationRedeemAsID").ToString
                                .Add("@AcINCardVoucherBatchID", SqlDbType.NVarChar).Value = eCRow("AcINCardVoucherBatchID").ToString
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = eCRow("AcLocationID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            ' A failed redeem-location row is recorded, and the loop continues
                            ' with the next one.
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                End Using
            Next

            ' As in the campaign step, this label shows even when the removal pass below is
            ' skipped.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Removing non-exists coupon batch data if any...")
            Application.DoEvents()
            '****** Remove Deleted Record 
            If erscMaster.Count = 0 Then
                ' Local IDs are read after the upserts above, so every batch just written matches
                ' the download and is kept.
                Dim rCMD As New SmartSQLClientCommand("Select AcINCardVoucherBatchID From AcINCardVoucherBatch")
                Dim mySourceTable As DataTable = rCMD.ExecuteDataTable(erscMaster)
                ' Each local batch ID is compared with myTable, the downloaded batches, one at a
                ' time.
                For Each eRow As DataRow In mySourceTable.Rows

                    Dim SmartDeletedSQLCMD As New SmartCommand("AcINCardVoucherBatchID=@AcINCardVoucherBatchID#s")
                    ' ToString on the local ID makes a NULL ID match as an empty string.
                    SmartDeletedSQLCMD.SetParameter("AcINCardVoucherBatchID", eRow("AcINCardVoucherBatchID").ToString)
                    ' Any local batch ID not found in the downloaded AcINCardVoucherBatch table is
                    ' removed together with its location rows. An empty download removes every
                    ' local batch.
                    If myTable.Select(SmartDeletedSQLCMD.GenerateScript(False)).Length = 0 Then
                        ' The statements are built in the order they must run.
                        Dim zds As New StringBuilder

                        ' The award and redeem location rows go before the AcINCardVoucherBatch
                        ' row itself, so no location row is left pointing at a removed batch.
                        zds.AppendLine("Delete AcINCardVoucherBatchLocationAwardAs Where AcINCardVoucherBatchID=@AcINCardVoucherBatchID#s")
                        zds.AppendLine("Delete AcINCardVoucherBatchLocationRedeemAs Where AcINCardVoucherBatchID=@AcINCardVoucherBatchID#s")
                        ' The batch row itself is the last statement in the text.
                        zds.AppendLine("Delete AcINCardVoucherBatch Where AcINCardVoucherBatchID=@AcINCardVoucherBatchID#s")

                        ' The three statements share one parameter and run as a single command
                        ' text.
                        Dim rDeleteCMD As New SmartSQLClientCommand(zds.ToString)
                        rDeleteCMD.SetParameter("AcINCardVoucherBatchID", eRow("AcINCardVoucherBatchID").ToString)
                        rDeleteCMD.ExecuteNonQueryCommandAsync(erscMaster)
                    End If

                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies AcINCardMerchantStore and AcINCardMerchantLocationAs from the shared DataSet. Like
    ''' the batch step, it does nothing once an error has been collected.
    ''' </summary>
    Private Sub INCardMerchantStore(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim eStr As String = SmartSQLClient.Instance.GetPOSCounterUpload
        ' This is skipped when the campaign or batch step left any error in the list.
        If erscMaster.Count = 0 Then
            '****** AcINCardMerchantStore

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Getting merchant store data...")
            ' This repaints the label before the store table is read.
            Application.DoEvents()
            ' Reads the merchant store table by the name given to index 14 in
            ' INCardVoucherPlanByBatch.
            Dim myTable As DataTable = myDs.Tables("AcINCardMerchantStore")

            ' eRCount counts store rows for the label only. The bar keeps its own count through
            ' Position.
            Dim eRCount As Integer = 0
            Dim eTotalRow As Integer = myTable.Rows.Count

            ' The bar restarts at 0 and now counts merchant store rows.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, eTotalRow)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying merchant store data...")
            Application.DoEvents()
            ' Each store is written first, then its location links, before moving to the next
            ' store.
            For Each eRow As DataRow In myTable.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                eRCount += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying merchant store data [{eRCount.ToString}/{eTotalRow.ToString}]...")
                Application.DoEvents()


                Dim sqlParentCmd As New SqlClient.SqlCommand
                sqlParentCmd.CommandType = CommandType.StoredProcedure
                ' Every downloaded store is sent each run, whether or not it changed.
                sqlParentCmd.CommandText = "pfSyncAcINCardMerchantStoreAddNewUpdateExists"
                sqlParentCmd.CommandTimeout = 120
                'M DMF

                Using SmartCommand_PK As System.Data.SqlClient.SqlCommand = sqlParentCmd
                    With SmartCommand_PK.Parameters
                        .Add("@AcINCardMerchantStoreID", SqlDbType.NVarChar).Value = eRow("AcINCardMerchantStoreID").ToString
                        .Add("@AcINCardMerchantStoreDesc", SqlDbType.NVarChar).Value = eRow("AcINCardMerchantStoreDesc").ToString
                        .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eRow("AcCompanyID").ToString
                        .Add("@IsActive", SqlDbType.NVarChar).Value = eRow("IsActive").ToString
                        .Add("@INCardMerchantWhoAmI", SqlDbType.NVarChar).Value = eRow("INCardMerchantWhoAmI").ToString
                        .Add("@INCardMerchantUserName", SqlDbType.NVarChar).Value = eRow("INCardMerchantUserName").ToString
                        ' The credential and API URL columns are copied as text like every other
                        ' NVarChar column here. A DBNull becomes an empty string.
                        .Add("@INCardMerchantPassword", SqlDbType.NVarChar).Value = eRow("INCardMerchantPassword").ToString
                        .Add("@INCardMerchantAPIUrl", SqlDbType.NVarChar).Value = eRow("INCardMerchantAPIUrl").ToString
                        .Add("@CreateBy", SqlDbType.NVarChar).Value = eRow("CreateBy").ToString
                        .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("CreateDate"))
                        .Add("@EditBy", SqlDbType.NVarChar).Value = eRow("EditBy").ToString
                        .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("EditDate"))
                        ' Stamp, CreateDate and EditDate must all convert; DBNull in any of them
                        ' throws outside any Try.
                        .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))

                    End With

                    Dim sqlError As New SmartAccErrMsgList
                    sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_PK).Result
                    ' A failed store upsert adds one entry. Its location rows are still processed.
                    If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    Dim vAcINCardMerchantStoreID As String = eRow("AcINCardMerchantStoreID").ToString
                    Dim mySQL As New SmartCommand("AcINCardMerchantStoreID = @AcINCardMerchantStoreID#s")
                    ' This filter selects the store's rows from AcINCardMerchantLocationAs. Like
                    ' the batch locations, they are upserted only, with no clearing first.
                    mySQL.SetParameter("AcINCardMerchantStoreID", vAcINCardMerchantStoreID)

                    '************************************ AcINCardMerchantLocationAs

                    For Each eCRow As DataRow In myDs.Tables("AcINCardMerchantLocationAs").Select(mySQL.GenerateScript(False))
                        ' Each location link gets its own command and error check.
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardMerchantLocationAsAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        'M DMF

                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardMerchantLocationAsID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantLocationAsID").ToString
                                .Add("@AcINCardMerchantStoreID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantStoreID").ToString
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = eCRow("AcLocationID").ToString
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eCRow("AcCompanyID").ToString
                                ' Each link carries a merchant ID as well as the store ID, but
                                ' only the store ID is used to pick rows here.
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantID").ToString
                                .Add("@IsActive", SqlDbType.NVarChar).Value = eCRow("IsActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            ' A failed link is recorded, and the loop goes on with the next one.
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                End Using
            Next

            ' As in the earlier steps, this label appears even when the removal pass is skipped.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Removing non-exists merchant store data if any...")
            Application.DoEvents()
            '****** Remove Deleted Record 
            If erscMaster.Count = 0 Then
                ' Every local store is listed, with no company or location filter. Any store not
                ' in the download is removed below.
                Dim rCMD As New SmartSQLClientCommand("Select AcINCardMerchantStoreID From AcINCardMerchantStore")
                Dim mySourceTable As DataTable = rCMD.ExecuteDataTable(erscMaster)
                For Each eRow As DataRow In mySourceTable.Rows

                    Dim SmartDeletedSQLCMD As New SmartCommand("AcINCardMerchantStoreID=@AcINCardMerchantStoreID#s")
                    SmartDeletedSQLCMD.SetParameter("AcINCardMerchantStoreID", eRow("AcINCardMerchantStoreID").ToString)
                    ' A local store ID missing from the downloaded table is removed with its
                    ' location rows, children first. An empty download removes every local store.
                    If myTable.Select(SmartDeletedSQLCMD.GenerateScript(False)).Length = 0 Then
                        ' The two statements are built in order, location rows first.
                        Dim zds As New StringBuilder

                        ' The location rows go before the store row, so none is left referring to
                        ' a removed store.
                        zds.AppendLine("Delete AcINCardMerchantLocationAs Where AcINCardMerchantStoreID=@AcINCardMerchantStoreID#s")
                        ' The store row is the last statement in the text.
                        zds.AppendLine("Delete AcINCardMerchantStore Where AcINCardMerchantStoreID=@AcINCardMerchantStoreID#s")

                        Dim rDeleteCMD As New SmartSQLClientCommand(zds.ToString)
                        ' The one parameter value serves both statements.
                        rDeleteCMD.SetParameter("AcINCardMerchantStoreID", eRow("AcINCardMerchantStoreID").ToString)
                        rDeleteCMD.ExecuteNonQueryCommandAsync(erscMaster)
                    End If

                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies AcINCardMerchant and AcINCardMerchantTerminal from the shared DataSet. Like the
    ''' other steps after the download, it does nothing once an error has been collected.
    ''' </summary>
    Private Sub INCardMerchant(ByRef pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, ByRef myDs As DataSet)
        Dim eCompStr As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload
        Dim eStr As String = SmartSQLClient.Instance.GetPOSCounterUpload

        ' This is skipped when any earlier step left an error in the list.
        If erscMaster.Count = 0 Then
            '****** AcINCardMerchant

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Getting merchant terminal data...")
            ' This repaints the label before the merchant table is read.
            Application.DoEvents()
            ' Reads the merchant table by the name given to index 12 in INCardVoucherPlanByBatch.
            ' Its terminals come from index 13.
            Dim myTable As DataTable = myDs.Tables("AcINCardMerchant")

            Dim eRCount As Integer = 0
            ' eTotalRow counts merchants, and it sets both the bar maximum and the bracketed
            ' count.
            Dim eTotalRow As Integer = myTable.Rows.Count

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, eTotalRow)

            ' The labels in this step say merchant terminal data, but the loop walks merchant
            ' rows. The count in brackets is the number of merchants, not terminals.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying merchant terminal data...")
            Application.DoEvents()
            For Each eRow As DataRow In myTable.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                eRCount += 1

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Applying merchant terminal data [{eRCount.ToString}/{eTotalRow.ToString}]...")
                Application.DoEvents()


                Dim sqlParentCmd As New SqlClient.SqlCommand
                sqlParentCmd.CommandType = CommandType.StoredProcedure
                ' Every downloaded merchant is sent each run, whether or not it changed.
                sqlParentCmd.CommandText = "pfSyncAcINCardMerchantAddNewUpdateExists"
                sqlParentCmd.CommandTimeout = 120
                'M DMF

                Using SmartCommand_PK As System.Data.SqlClient.SqlCommand = sqlParentCmd
                    With SmartCommand_PK.Parameters
                        .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = eRow("AcINCardMerchantID").ToString
                        .Add("@AcINCardMerchantDesc", SqlDbType.NVarChar).Value = eRow("AcINCardMerchantDesc").ToString
                        .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eRow("AcCompanyID").ToString
                        ' MerchantID and MerchantNick are separate columns from
                        ' AcINCardMerchantID. Only AcINCardMerchantID is used for matching and
                        ' deletion below.
                        .Add("@MerchantID", SqlDbType.NVarChar).Value = eRow("MerchantID").ToString
                        .Add("@MerchantNick", SqlDbType.NVarChar).Value = eRow("MerchantNick").ToString
                        .Add("@CreateBy", SqlDbType.NVarChar).Value = eRow("CreateBy").ToString
                        .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("CreateDate"))
                        .Add("@EditBy", SqlDbType.NVarChar).Value = eRow("EditBy").ToString
                        .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eRow("EditDate"))
                        .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                    End With

                    Dim sqlError As New SmartAccErrMsgList
                    sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand_PK).Result
                    ' A failed merchant upsert adds one entry. Its terminals are still processed.
                    If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                    Dim vAcINCardMerchantID As String = eRow("AcINCardMerchantID").ToString
                    Dim mySQL As New SmartCommand("AcINCardMerchantID = @AcINCardMerchantID#s")
                    ' This filter selects the merchant's terminals by AcINCardMerchantID. The
                    ' terminals are upserted only, with no clearing first.
                    mySQL.SetParameter("AcINCardMerchantID", vAcINCardMerchantID)

                    '************************************ AcINCardMerchantTerminal

                    For Each eCRow As DataRow In myDs.Tables("AcINCardMerchantTerminal").Select(mySQL.GenerateScript(False))
                        ' Each terminal row gets its own command and error check.
                        Dim sqlCmd As New SqlClient.SqlCommand
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandText = "pfSyncAcINCardMerchantTerminalAddNewUpdateExists"
                        sqlCmd.CommandTimeout = 120
                        'M DMF

                        Using SmartCommand As System.Data.SqlClient.SqlCommand = sqlCmd
                            With SmartCommand.Parameters
                                .Add("@AcINCardMerchantTerminalID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantTerminalID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = eCRow("AcINCardMerchantID").ToString
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = eCRow("AcCompanyID").ToString
                                .Add("@TerminalID", SqlDbType.NVarChar).Value = eCRow("TerminalID").ToString
                                .Add("@TermType", SqlDbType.NVarChar).Value = eCRow("TermType").ToString
                                ' Pos, Activate and Status are all sent as text through ToString,
                                ' so a DBNull in any of them becomes an empty string.
                                .Add("@Pos", SqlDbType.NVarChar).Value = eCRow("Pos").ToString
                                .Add("@Activate", SqlDbType.NVarChar).Value = eCRow("Activate").ToString
                                .Add("@Status", SqlDbType.NVarChar).Value = eCRow("Status").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = eCRow("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = eCRow("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(eCRow("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(eRow("Stamp"))
                            End With
                            ' This blocks until the terminal upsert returns.
                            sqlError = SmartSQLClient.Instance.ExecuteNonQueryAsync(SmartCommand).Result
                            If sqlError.Count > 0 Then erscMaster.Add(sqlError.Text)
                        End Using
                    Next

                End Using
            Next

            ' As in the earlier steps, this label appears even when the removal pass is skipped.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Removing non-exists merchant terminal data if any...")
            Application.DoEvents()
            '****** Remove Deleted Record 
            If erscMaster.Count = 0 Then
                ' Every local merchant is listed, with no company or location filter. Any merchant
                ' not in the download is removed below.
                Dim rCMD As New SmartSQLClientCommand("Select AcINCardMerchantID From AcINCardMerchant")
                Dim mySourceTable As DataTable = rCMD.ExecuteDataTable(erscMaster)
                For Each eRow As DataRow In mySourceTable.Rows

                    Dim SmartDeletedSQLCMD As New SmartCommand("AcINCardMerchantID=@AcINCardMerchantID#s")
                    ' ToString on the local ID makes a NULL ID match as an empty string.
                    SmartDeletedSQLCMD.SetParameter("AcINCardMerchantID", eRow("AcINCardMerchantID").ToString)
                    ' A local merchant ID missing from the downloaded AcINCardMerchant table is
                    ' removed together with its terminals.
                    If myTable.Select(SmartDeletedSQLCMD.GenerateScript(False)).Length = 0 Then
                        ' The two statements are built in order, terminals first.
                        Dim zds As New StringBuilder

                        ' Terminals go before the merchant row, so none is left referring to a
                        ' removed merchant.
                        zds.AppendLine("Delete AcINCardMerchantTerminal Where AcINCardMerchantID=@AcINCardMerchantID#s")
                        ' The merchant row is the last statement in the text.
                        zds.AppendLine("Delete AcINCardMerchant Where AcINCardMerchantID=@AcINCardMerchantID#s")

                        Dim rDeleteCMD As New SmartSQLClientCommand(zds.ToString)
                        ' The one parameter value serves both statements.
                        rDeleteCMD.SetParameter("AcINCardMerchantID", eRow("AcINCardMerchantID").ToString)
                        rDeleteCMD.ExecuteNonQueryCommandAsync(erscMaster)
                    End If

                Next

            End If

        End If
    End Sub
End Class
