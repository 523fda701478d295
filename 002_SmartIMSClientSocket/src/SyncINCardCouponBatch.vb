Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports System.Text

''' <summary>
''' Copies loyalty-card coupon campaigns, coupon batches, merchant stores and merchants with their
''' terminals from the server into the local database. Local records the server no longer returns
''' are removed, but only when the whole run collected no errors.
''' </summary>
Public Class SyncINCardCouponBatch
    Inherits Global.SmartIMSClientSocket.SmartSync

    ''' <summary>
    ''' The value is built once per instance from a fixed prefix and a fresh GUID, so two instances
    ''' created one after another hold different values. Guid.ToString gives the 36-character
    ''' hyphenated form, so the text is "CouponBatch-" followed by that GUID. It stays fixed for the
    ''' life of the object.
    ''' </summary>
    Private FTargetDownloadFileID As String = String.Format("CouponBatch-{0}", Guid.NewGuid.ToString())
    ''' <summary>
    ''' The path is taken from the application's own folder when the object is created. It ends with
    ''' a backslash so a file name can be appended without adding a separator. For example, a folder
    ''' P gives "P\Download\".
    ''' </summary>
    Private FTargetDownloadDirectory As String = String.Format("{0}\Download\", My.Application.Info.DirectoryPath)

    ''' <summary>
    ''' DownloadAll is stored on the base class as IsFreshDownloadAll.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' This is the entry point. It checks the checkpoint, runs the four steps in order and logs
    ''' start and end. Errors are collected in eRscMaster rather than thrown, so callers check its
    ''' Count. A DBNull in a column converted with Convert still throws out of this method.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
                                       , ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl _
                                       , ByRef eRscMaster As SmartAccErrMsgList)




        ' A single constant feeds the Start entry and both forms of the End entry, so changing the
        ' wording here changes all three log entries together.
        Const SyncDesc As String = "INCard Coupon Batch Download"
        ' Start and End entries carry the same description and batch ID, so the two can be paired
        ' in the log.
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", SyncDesc, SyncProcessBatchID), "", "")

        ' The outlet location sent to the server, so the checkpoint is read for this counter.
        Dim XStockLocation As String = SmartSQLClient.Instance.GetPOSCounterUpload
        ' This starts as an empty, named dataset. The campaign step replaces it through its ByRef
        ' parameter, so the tables the later steps read come from that step's download, not from
        ' this object. When the checkpoint disables the sync, this empty dataset is never read.
        Dim myDs As New DataSet("MyDataSet")
        ' The four values are bound by name through the SetParameter calls that follow. Nothing
        ' reaches the database until ExecuteDataTable runs.
        Dim myScript As String = "EXEC pfSyncAcClientSocketSyncCheckPointSelect @AcLocationID#s, @AcClientSocketID#s, @AcClientSocketSyncID#s, @CheckPointTaskID#s"
        Dim xCMDSyncCheckPoint As New SmartCommand(myScript)
        xCMDSyncCheckPoint.SetParameter("AcLocationID", XStockLocation)
        ' AcClientSocketID and AcClientSocketSyncID are not assigned in this class. Whatever
        ' values they hold when SynchronizeData runs decide which checkpoint row is read, and the
        ' same AcClientSocketID is sent again with the campaign download.
        xCMDSyncCheckPoint.SetParameter("AcClientSocketID", AcClientSocketID)
        xCMDSyncCheckPoint.SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
        ' This task ID selects this sync's own checkpoint row.
        xCMDSyncCheckPoint.SetParameter("CheckPointTaskID", "INCardCouponBatch")
        ' A failure is added to eRscMaster instead of being thrown. IsAllowSync then stays False
        ' through the count check, and the run goes straight to clearing the label and logging End
        ' with the error text.
        Dim myTableSyncCheckPoint As DataTable = xCMDSyncCheckPoint.ExecuteDataTable(eRscMaster)
        ' Defaulting to False means every path that does not complete a clean checkpoint read
        ' skips all four steps.
        Dim IsAllowSync As Boolean = False
        ' Rows(0) expects the checkpoint query to return at least one row. Only an exact "Y"
        ' enables the sync; any other value, including empty, leaves it off.
        If eRscMaster.Count = 0 Then IsAllowSync = (myTableSyncCheckPoint.Rows(0).Item("IsSyncEnabled").ToString.Equals("Y"))
        ' When sync is disabled or the checkpoint read failed, no local data changes, but the
        ' status label is still reset and the End entry is still logged.
        If IsAllowSync Then



            ' String.Format with no placeholders returns its text unchanged. The label therefore
            ' shows only the bare "Status:" prefix until the first step writes its own message.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            ' DoEvents lets the form repaint the label and bar while this work runs on the calling
            ' thread. Each step below calls it after every status change for the same reason.
            Application.DoEvents()


            ' The first call fills myDs, and the other three read from it. Each later call does
            ' nothing if an earlier one collected an error.
            INCardVoucherPlanByBatch(pbarMaster, lblProgressStatus, eRscMaster, myDs)
            ' The batch, store and merchant steps each test eRscMaster.Count before doing
            ' anything. Any error from the campaign step, whether from the download or from one
            ' failed row write, skips all three. The campaign loop itself does not stop on errors,
            ' so its remaining rows are still applied.
            INCardVoucherBatch(pbarMaster, lblProgressStatus, eRscMaster, myDs)
            ' Stores run before merchants. A store location row that names an AcINCardMerchantID
            ' can therefore be written before that merchant's own row is upserted in the next
            ' step.
            INCardMerchantStore(pbarMaster, lblProgressStatus, eRscMaster, myDs)
            ' Merchants run last. An error from the store step, including a failed read during
            ' store removal, skips this step and leaves local merchants and terminals as they
            ' were.
            INCardMerchant(pbarMaster, lblProgressStatus, eRscMaster, myDs)


        End If


        ' The label is cleared on both paths, whether or not the sync ran.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        ' This DoEvents gives the form a chance to repaint the cleared label before the End entry
        ' is written and control returns to the caller.
        Application.DoEvents()


        ' With errors, the End entry carries the collected error text, so the log shows why the
        ' run stopped.
        If eRscMaster.Count > 0 Then
            ' For example, a run that collected one error "X" logs "End", a line break, then "X",
            ' under the same description and batch ID as its Start entry.
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", SyncDesc, SyncProcessBatchID), "", "")
        Else
            ' A run where the checkpoint disabled the sync adds nothing to eRscMaster, so it logs
            ' the same plain "End" as a clean run.
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", SyncDesc, SyncProcessBatchID), "", "")
        End If


    End Sub


    ''' <summary>
    ''' Downloads every table for all four steps in one call into myDs. It then writes each campaign
    ''' with its eight child tables, and finally removes local campaigns the server no longer
    ''' returns.
    ''' </summary>
    Private Sub INCardVoucherPlanByBatch(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
                                       , ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl _
                                       , ByRef erscMaster As SmartAccErrMsgList _
                                       , ByRef myDs As DataSet)

        ' The location is read again here rather than passed in. It comes from the same source as
        ' the checkpoint read, so both calls send the same location as long as that value does not
        ' change during the run.
        Dim XStockLocation As String = SmartSQLClient.Instance.GetPOSCounterUpload

        ' One procedure call returns the result sets for all four steps. The server is contacted
        ' once for the whole download, and the later steps only read from memory.
        Dim myCommand As New SmartCommand("Exec pfSyncAcINCardVoucherPlanMSelectAll @AcLocationID#s, @AcClientSocketID#s")


        myCommand.SetParameter("AcLocationID", XStockLocation)
        ' This is the same client socket ID used for the checkpoint read, so the server builds its
        ' result sets for this client.
        myCommand.SetParameter("AcClientSocketID", AcClientSocketID)


        ' The Try covers only the download and the table naming. An exception raised later in the
        ' apply loop, such as a Convert failure on DBNull, is outside it. It leaves this method
        ' and SynchronizeData without being added to erscMaster.
        Try

            ' The bar is nudged once before and once after the download so the user sees activity
            ' during the single long fetch. It is reset to 0 once the rows are counted.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' myDs is passed ByRef, so this assignment replaces the caller's dataset. The three
            ' later steps read tables 9 to 15 from it. That is why this method must run first, and
            ' why a failure here leaves those steps with nothing to read.
            myDs = myCommand.ExecuteDataSet(erscMaster)
            ' Result sets are named by position, so the procedure must return at least sixteen
            ' sets in exactly this order. If a set is missing, the index throws here and the
            ' exception is caught below as an error.
            myDs.Tables(0).TableName = "AcINCardVoucherPlanM"
            myDs.Tables(1).TableName = "AcINCardVoucherPlanD"
            myDs.Tables(2).TableName = "AcINCardVoucherPlanLocationAwardAs"
            myDs.Tables(3).TableName = "AcINCardVoucherPlanLocationRedeemAs"
            myDs.Tables(4).TableName = "AcINCardVoucherPlanAwardStockAs"
            myDs.Tables(5).TableName = "AcINCardVoucherPlanAwardExcludeStockAs"
            myDs.Tables(6).TableName = "AcINCardVoucherPlanRedeemStockAs"
            myDs.Tables(7).TableName = "AcINCardVoucherPlanRedeemExcludeStockAs"
            myDs.Tables(8).TableName = "AcINCardVoucherPlanQtyAwardStockAs"

            ' Tables 9 to 15 are not read by this method. They are named here because the batch,
            ' store and merchant steps look them up by these names in the shared dataset.
            myDs.Tables(9).TableName = "AcINCardVoucherBatch"
            myDs.Tables(10).TableName = "AcINCardVoucherBatchLocationAwardAs"
            myDs.Tables(11).TableName = "AcINCardVoucherBatchLocationRedeemAs"
            ' The merchant sets come before the store sets in the result, but the store step runs
            ' first. The readers use only the names, so processing order does not depend on
            ' position.
            myDs.Tables(12).TableName = "AcINCardMerchant"
            myDs.Tables(13).TableName = "AcINCardMerchantTerminal"
            myDs.Tables(14).TableName = "AcINCardMerchantStore"
            myDs.Tables(15).TableName = "AcINCardMerchantLocationAs"

            ' The position continues from wherever the bar stood before the download, so a bar
            ' that started at 0 now reads 2. It is set back to 0 once the master rows are counted.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

        Catch ex As Exception
            ' The exception is recorded, not rethrown. Every later step checks the error count
            ' before doing anything, so one failed download stops all four steps, and the run
            ' still reaches the End log entry.
            erscMaster.Add(ex.ToString)
        Finally
        End Try

        ' These are declared outside the If because myTable is also used by the removal pass at
        ' the end.
        Dim myTable As DataTable
        ' This counts the rows already started and is used only for the label text, never to index
        ' rows.
        Dim myTableIterator As Integer
        ' The total is captured once before the loop, so the label's total stays the same while
        ' rows are applied.
        Dim myRowTotal As Integer

        ' The tables are only touched when the download succeeded, since a failed fetch may leave
        ' myDs without them.
        If erscMaster.Count = 0 Then

            ' The label is updated first, and DoEvents then lets the form show it before the table
            ' lookup and row count.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting campaign data...")
            Application.DoEvents()

            ' The table is looked up by the name assigned in the Try block. This line runs only
            ' after a clean download, when that name has been set.
            myTable = myDs.Tables("AcINCardVoucherPlanM")

            myTableIterator = 0
            myRowTotal = myTable.Rows.Count
            ' The bar restarts at 0 with the row count as its maximum, and it gains 1 per row. For
            ' example, with 4 campaigns it reads 1, 2, 3, 4 and ends full. With 0 rows the maximum
            ' is 0 and the loop never runs.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myRowTotal)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying campaign data..."))
            Application.DoEvents()
            For Each dr As DataRow In myTable.Rows

                ' The bar moves before the row's writes start. While row 1 of 4 is written the bar
                ' already shows 1, and it reaches full as the last row begins.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                myTableIterator = myTableIterator + 1
                ' For example, the third of 10 campaigns shows "Applying campaign data [3/10]...".
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying campaign data [{0}/{1}]...", myTableIterator.ToString, myRowTotal.ToString))
                Application.DoEvents()

                ' Each statement gets 120 seconds. A timeout comes back as an error in the
                ' returned list, not as an exception here.
                Dim cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanMAddNewUpdateExists", .CommandTimeout = 120}
                ' Everything for this campaign sits inside this Using block: the upsert, plus the
                ' delete and rewrite of all eight child tables. cmdUpdate is disposed only after
                ' the campaign's children are finished.
                Using cmdUpdate


                    ' String columns go through ToString, so a DBNull value is sent as an empty
                    ' string, not SQL NULL.
                    cmdUpdate.Parameters.Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                    ' Each parameter is added with an explicit SqlDbType. The procedure receives
                    ' the type declared here, not one inferred from the .NET value.
                    cmdUpdate.Parameters.Add("@AcINCardVoucherPlanMDesc", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMDesc").ToString
                    cmdUpdate.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr.Item("AcCompanyID").ToString
                    ' Convert.ToDateTime, ToInt32 and ToDecimal throw on DBNull, and nothing
                    ' inside this loop catches the exception. Every such column must therefore be
                    ' non-null, or the whole run ends with an exception instead of an entry in the
                    ' error list.
                    cmdUpdate.Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("PlanStartDate"))
                    cmdUpdate.Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("PlanEndDate"))
                    cmdUpdate.Parameters.Add("@IsStoreWideAward", SqlDbType.NVarChar).Value = dr.Item("IsStoreWideAward").ToString
                    cmdUpdate.Parameters.Add("@IsStoreWideRedeem", SqlDbType.NVarChar).Value = dr.Item("IsStoreWideRedeem").ToString
                    cmdUpdate.Parameters.Add("@IsPOSCanDownload", SqlDbType.NVarChar).Value = dr.Item("IsPOSCanDownload").ToString
                    cmdUpdate.Parameters.Add("@BonusBuyNumber", SqlDbType.NVarChar).Value = dr.Item("BonusBuyNumber").ToString
                    cmdUpdate.Parameters.Add("@BonusBuyDescription", SqlDbType.NVarChar).Value = dr.Item("BonusBuyDescription").ToString
                    cmdUpdate.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = dr.Item("AcStockID").ToString
                    cmdUpdate.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = dr.Item("AcStockUOMID").ToString
                    cmdUpdate.Parameters.Add("@AwardMethod", SqlDbType.NVarChar).Value = dr.Item("AwardMethod").ToString
                    ' Convert.ToDecimal returns a decimal column value unchanged and widens an
                    ' integer column, so 50 is sent as 50. A DBNull makes it throw.
                    cmdUpdate.Parameters.Add("@MinAmountAward", SqlDbType.Decimal).Value = Convert.ToDecimal(dr.Item("MinAmountAward"))
                    ' If the column arrives as a decimal, Convert.ToInt32 rounds to the nearest
                    ' whole number with ties going to the even one. So 2.5 becomes 2 and 3.5
                    ' becomes 4, while an integer column passes through unchanged.
                    cmdUpdate.Parameters.Add("@QuantityAward", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("QuantityAward"))
                    cmdUpdate.Parameters.Add("@MaxQuantityAward", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("MaxQuantityAward"))
                    cmdUpdate.Parameters.Add("@MinAmountRedeem", SqlDbType.Decimal).Value = Convert.ToDecimal(dr.Item("MinAmountRedeem"))
                    cmdUpdate.Parameters.Add("@MaxQuantityRedeem", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("MaxQuantityRedeem"))
                    cmdUpdate.Parameters.Add("@RedeemOutletCouponBatchPool", SqlDbType.NVarChar).Value = dr.Item("RedeemOutletCouponBatchPool").ToString
                    cmdUpdate.Parameters.Add("@InputVoucherType", SqlDbType.NVarChar).Value = dr.Item("InputVoucherType").ToString
                    cmdUpdate.Parameters.Add("@InputVType", SqlDbType.NVarChar).Value = dr.Item("InputVType").ToString
                    cmdUpdate.Parameters.Add("@InputVoucherCode", SqlDbType.NVarChar).Value = dr.Item("InputVoucherCode").ToString
                    cmdUpdate.Parameters.Add("@InputPrefix", SqlDbType.NVarChar).Value = dr.Item("InputPrefix").ToString
                    cmdUpdate.Parameters.Add("@InputStatus", SqlDbType.Int).Value = dr.Item("InputStatus").ToString
                    ' A value outside the Int32 range makes Convert.ToInt32 throw
                    ' OverflowException. Like a DBNull, it is not caught inside this loop.
                    cmdUpdate.Parameters.Add("@InputCounts", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputCounts"))
                    cmdUpdate.Parameters.Add("@InputValidDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("InputValidDate"))
                    cmdUpdate.Parameters.Add("@InputExpiryDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("InputExpiryDate"))
                    ' Five redemption limits are sent as Int32: batch, month, year and all time
                    ' here, and day further down. Each must be present in the row, since a DBNull
                    ' in any of them ends the run.
                    cmdUpdate.Parameters.Add("@InputBatchRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputBatchRLimit"))
                    cmdUpdate.Parameters.Add("@InputMonthRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputMonthRLimit"))
                    cmdUpdate.Parameters.Add("@InputYearRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputYearRLimit"))
                    cmdUpdate.Parameters.Add("@InputAllTimeRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputAllTimeRLimit"))
                    cmdUpdate.Parameters.Add("@InputAwardRedeemLock", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputAwardRedeemLock"))
                    cmdUpdate.Parameters.Add("@InputAwardLocking", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputAwardLocking"))
                    cmdUpdate.Parameters.Add("@InputMemberOnly", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputMemberOnly"))
                    cmdUpdate.Parameters.Add("@InputOvrdAwdStartEn", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputOvrdAwdStartEn"))
                    cmdUpdate.Parameters.Add("@InputOvrdAwdStartDay", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputOvrdAwdStartDay"))
                    cmdUpdate.Parameters.Add("@InputOvrdAwdExpiryEn", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputOvrdAwdExpiryEn"))
                    cmdUpdate.Parameters.Add("@InputOvrdAwdExpiryDay", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputOvrdAwdExpiryDay"))
                    cmdUpdate.Parameters.Add("@InputAwdInExpiry", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputAwdInExpiry"))
                    cmdUpdate.Parameters.Add("@InputVoucherValue", SqlDbType.Decimal).Value = Convert.ToDecimal(dr.Item("InputVoucherValue"))
                    ' The unit travels as text, separate from the decimal voucher value. A DBNull
                    ' unit is sent as an empty string.
                    cmdUpdate.Parameters.Add("@InputVoucherUnit", SqlDbType.NVarChar).Value = dr.Item("InputVoucherUnit").ToString
                    cmdUpdate.Parameters.Add("@InputMinSpendAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(dr.Item("InputMinSpendAmount"))
                    cmdUpdate.Parameters.Add("@InputMaxDisAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(dr.Item("InputMaxDisAmount"))
                    cmdUpdate.Parameters.Add("@InputRewardTitle", SqlDbType.NVarChar).Value = dr.Item("InputRewardTitle").ToString
                    cmdUpdate.Parameters.Add("@InputRewardDesc1", SqlDbType.NVarChar).Value = dr.Item("InputRewardDesc1").ToString
                    cmdUpdate.Parameters.Add("@InputRewardDesc2", SqlDbType.NVarChar).Value = dr.Item("InputRewardDesc2").ToString
                    cmdUpdate.Parameters.Add("@InputRewardDesc3", SqlDbType.NVarChar).Value = dr.Item("InputRewardDesc3").ToString
                    cmdUpdate.Parameters.Add("@InputAwardOutletMethod", SqlDbType.NVarChar).Value = dr.Item("InputAwardOutletMethod").ToString
                    cmdUpdate.Parameters.Add("@InputRedeemOutletMethod", SqlDbType.NVarChar).Value = dr.Item("InputRedeemOutletMethod").ToString
                    cmdUpdate.Parameters.Add("@InputRedeemRegOnlyDay", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputRedeemRegOnlyDay"))
                    ' InputLockedTerminal is sent as text, while the lock flags around it are
                    ' Int32. A DBNull here becomes an empty string rather than an exception.
                    cmdUpdate.Parameters.Add("@InputLockedTerminal", SqlDbType.NVarChar).Value = dr.Item("InputLockedTerminal").ToString
                    cmdUpdate.Parameters.Add("@InputLockToRobotOnly", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputLockToRobotOnly"))
                    cmdUpdate.Parameters.Add("@InputLockDOBMonth", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputLockDOBMonth"))
                    cmdUpdate.Parameters.Add("@InputShowInApp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputShowInApp"))
                    cmdUpdate.Parameters.Add("@InputAutoAddNextBatch", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputAutoAddNextBatch"))
                    cmdUpdate.Parameters.Add("@InputMAppCampaign", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputMAppCampaign"))
                    ' The MApp campaign value and keyword are text and take the
                    ' DBNull-to-empty-string path. InputMAppCampaign and InputMAppSelfRedeem
                    ' beside them are converted to Int32 instead.
                    cmdUpdate.Parameters.Add("@InputMAppCampaignValue", SqlDbType.NVarChar).Value = dr.Item("InputMAppCampaignValue").ToString
                    cmdUpdate.Parameters.Add("@InputMAppCampaignKeyword", SqlDbType.NVarChar).Value = dr.Item("InputMAppCampaignKeyword").ToString
                    cmdUpdate.Parameters.Add("@InputMAppSelfRedeem", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputMAppSelfRedeem"))
                    cmdUpdate.Parameters.Add("@InputAllowTransfer", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputAllowTransfer"))
                    cmdUpdate.Parameters.Add("@InputInternalRemarks", SqlDbType.NVarChar).Value = dr.Item("InputInternalRemarks").ToString
                    ' The image is passed as the raw column value. DBNull reaches the procedure as
                    ' SQL NULL, and bytes are sent as they are.
                    cmdUpdate.Parameters.Add("@InputVoucherImage", SqlDbType.VarBinary).Value = dr.Item("InputVoucherImage")
                    cmdUpdate.Parameters.Add("@DocumentStatus", SqlDbType.NVarChar).Value = dr.Item("DocumentStatus").ToString
                    cmdUpdate.Parameters.Add("@DocumentRemark", SqlDbType.NVarChar).Value = dr.Item("DocumentRemark").ToString
                    cmdUpdate.Parameters.Add("@ExtraRemark1", SqlDbType.NVarChar).Value = dr.Item("ExtraRemark1").ToString
                    cmdUpdate.Parameters.Add("@ExtraRemark2", SqlDbType.NVarChar).Value = dr.Item("ExtraRemark2").ToString
                    cmdUpdate.Parameters.Add("@ExtraRemark3", SqlDbType.NVarChar).Value = dr.Item("ExtraRemark3").ToString
                    cmdUpdate.Parameters.Add("@ExtraRemark4", SqlDbType.NVarChar).Value = dr.Item("ExtraRemark4").ToString
                    cmdUpdate.Parameters.Add("@DocumentNote", SqlDbType.NVarChar).Value = dr.Item("DocumentNote").ToString
                    cmdUpdate.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                    ' Creator, editor, their dates and Stamp are copied from the server row. The
                    ' local record keeps the server's audit values rather than the time of this
                    ' sync.
                    cmdUpdate.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                    cmdUpdate.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                    cmdUpdate.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                    cmdUpdate.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                    ' InputDayRLimit and InputSkipCardPin come after the audit fields in this
                    ' list. For a stored procedure, SqlClient matches parameters by name, so their
                    ' position here does not need to follow the procedure's declaration order.
                    cmdUpdate.Parameters.Add("@InputDayRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputDayRLimit"))
                    cmdUpdate.Parameters.Add("@InputSkipCardPin", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("InputSkipCardPin"))
                    ' This is the last parameter added on every row. The optional parameters that
                    ' follow depend on the version checks.
                    cmdUpdate.Parameters.Add("@InputVoucherImageThumbnail", SqlDbType.VarBinary).Value = dr.Item("InputVoucherImageThumbnail")
                    ' These are string comparisons, not numeric ones. They order correctly only
                    ' while both version strings keep this same fixed "year.n Build nnnn" pattern.
                    If (SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000") Then
                        ' Both versions must reach the threshold. For example, a POS at "2024.3
                        ' Build 0005" with DynaMod at "2024.2 Build 0009" leaves the parameter
                        ' out, because "2024.2" sorts below "2024.3" character by character.
                        If (SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000") Then
                            ' The extra parameter is added only when both versions qualify and the
                            ' downloaded table has the column. Otherwise it is left out of the
                            ' call entirely, so a result set without the column still works.
                            If dr.Table.Columns.Contains("AcINCardVoucherAutoApplyGroupID") Then
                                ' The value goes through ToString, so a DBNull in an existing
                                ' column is sent as an empty string rather than being left out.
                                cmdUpdate.Parameters.Add("@AcINCardVoucherAutoApplyGroupID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherAutoApplyGroupID").ToString
                            End If
                        End If
                    End If

                    ' The same three-way guard as above, with a higher build threshold, applied to
                    ' IsAutoApply.
                    If (SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0003") Then
                        ' For example, both versions at "2024.3 Build 0002" pass the first guard
                        ' and send the group ID. They fail this guard, so IsAutoApply is not sent.
                        If (SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0003") Then
                            If dr.Table.Columns.Contains("IsAutoApply") Then
                                cmdUpdate.Parameters.Add("@IsAutoApply", SqlDbType.NVarChar).Value = dr.Item("IsAutoApply").ToString
                            End If
                        End If
                    End If

                    ' The new instance is replaced by the returned list on the next line. iReturn
                    ' is then reused for every delete and child write of this campaign.
                    Dim iReturn As New SmartAccErrMsgList
                    ' Result waits for the call to finish, so rows are written one at a time in
                    ' table order. An error is collected and the loop carries on with the next row
                    ' and its children.
                    iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUpdate).Result
                    ' The failure's text goes into erscMaster. One failed upsert therefore later
                    ' stops the campaign removal pass and all three later steps, though the rest
                    ' of this row and the remaining rows still run.
                    If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)

                    ' The ID is read once into a local, so the filter and all eight child lookups
                    ' use the same text.
                    Dim AcINCardVoucherPlanMID As String = dr.Item("AcINCardVoucherPlanMID").ToString()
                    ' This one filter is reused for all eight child tables, so each of them must
                    ' carry an AcINCardVoucherPlanMID column.
                    Dim xCMDAcINCardVoucherPlanDMID As New SmartCommand("AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID#s")
                    ' The command's GenerateScript(False) output is the filter passed to
                    ' DataTable.Select for each child table. One command object serves all eight
                    ' lookups.
                    xCMDAcINCardVoucherPlanDMID.SetParameter("AcINCardVoucherPlanMID", AcINCardVoucherPlanMID)
                    ' The table is fetched by name from the shared dataset on every campaign row.
                    ' It is the same downloaded table each time and is only read here.
                    Dim AcINCardVoucherPlanDTable As DataTable = myDs.Tables("AcINCardVoucherPlanD")

                    ' This is a delete-then-insert. All local detail rows of this campaign are
                    ' dropped, then rewritten from the download, so a detail removed on the server
                    ' also disappears here. The same pattern repeats for each of the eight child
                    ' tables below.
                    Dim cmdDelete As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "DELETE AcINCardVoucherPlanD WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID", .CommandTimeout = 120}
                    ' The delete runs, and its command is disposed, before any detail row is
                    ' written. For each campaign the order is therefore delete all, then rewrite.
                    Using cmdDelete

                        With cmdDelete.Parameters
                            ' The key is the parent campaign ID, the same one used for the upsert
                            ' above.
                            .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                        End With

                        ' A failed delete is collected, but the detail rows are still written
                        ' afterwards.
                        iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDelete).Result
                        If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                    End Using

                    ' An empty result means no detail rows are rewritten, so after the delete
                    ' above the campaign has no detail rows locally.
                    Dim AcINCardVoucherPlanDRows As DataRow() = AcINCardVoucherPlanDTable.Select(xCMDAcINCardVoucherPlanDMID.GenerateScript(False))
                    ' The loop covers only downloaded rows whose AcINCardVoucherPlanMID equals
                    ' this campaign's ID. A child row whose parent is not in the master table is
                    ' never written by these loops.
                    For Each xDR In AcINCardVoucherPlanDRows


                        ' A fresh stored procedure command is built for each detail row and
                        ' disposed at the end of its Using block, so no parameters carry over
                        ' between rows.
                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanDAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherPlanDID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanDID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanMID").ToString
                                ' The detail row links the campaign to a coupon batch by
                                ' AcINCardVoucherBatchID. Batches are upserted in the next step,
                                ' so a link written here can point to a batch that reaches the
                                ' local database only later in the same run.
                                .Add("@AcINCardVoucherBatchID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherBatchID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            ' Each detail write waits on Result before the next row starts, so
                            ' rows reach the database in the order Select returned them.
                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                    ' Award locations are replaced the same way as the detail rows: delete all for
                    ' this campaign, then write the downloaded ones.
                    Dim AcINCardVoucherPlanLocationAwardAsTable As DataTable = myDs.Tables("AcINCardVoucherPlanLocationAwardAs")

                    ' Award locations for this campaign are deleted before the downloaded ones are
                    ' written. If the delete fails, the error is added to erscMaster and the
                    ' writes still follow.
                    Dim cmdDeleteAcINCardVoucherPlanLocationAwardAs As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "DELETE AcINCardVoucherPlanLocationAwardAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID", .CommandTimeout = 120}
                    Using cmdDeleteAcINCardVoucherPlanLocationAwardAs

                        With cmdDeleteAcINCardVoucherPlanLocationAwardAs.Parameters
                            .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                        End With

                        iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDeleteAcINCardVoucherPlanLocationAwardAs).Result
                        If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                    End Using


                    ' The filter picks only this campaign's award locations. For example, all
                    ' award locations of campaign C are written here, and those of other campaigns
                    ' are written when their own campaign row is reached.
                    Dim AcINCardVoucherPlanLocationAwardAsRows As DataRow() = AcINCardVoucherPlanLocationAwardAsTable.Select(xCMDAcINCardVoucherPlanDMID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherPlanLocationAwardAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanLocationAwardAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherPlanLocationAwardAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanLocationAwardAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanMID").ToString
                                ' Each award location row names a location and an INCard merchant,
                                ' both sent as text. Either one that is DBNull is sent as an empty
                                ' string.
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = xDR.Item("AcLocationID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantID").ToString
                                ' IsActive passes through as the server's text and is not
                                ' converted to a Boolean, so the server's flag text is stored as
                                ' it is.
                                .Add("@IsActive", SqlDbType.NVarChar).Value = xDR.Item("IsActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            ' A failure on one location row is collected, and the loop moves on to
                            ' the next location row.
                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                    ' Redeem locations are replaced with the same delete-then-write pattern.
                    Dim AcINCardVoucherPlanLocationRedeemAsTable As DataTable = myDs.Tables("AcINCardVoucherPlanLocationRedeemAs")

                    ' This delete runs even when an earlier child write for the same campaign
                    ' failed, because nothing inside the row checks the error count.
                    Dim cmdDeleteAcINCardVoucherPlanLocationRedeemAs As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "DELETE AcINCardVoucherPlanLocationRedeemAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID", .CommandTimeout = 120}
                    Using cmdDeleteAcINCardVoucherPlanLocationRedeemAs

                        With cmdDeleteAcINCardVoucherPlanLocationRedeemAs.Parameters
                            .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                        End With

                        iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDeleteAcINCardVoucherPlanLocationRedeemAs).Result
                        If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                    End Using


                    ' Award and redeem locations are filtered from separate tables. A location
                    ' listed only for award is never written into the redeem table.
                    Dim AcINCardVoucherPlanLocationRedeemAsRows As DataRow() = AcINCardVoucherPlanLocationRedeemAsTable.Select(xCMDAcINCardVoucherPlanDMID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherPlanLocationRedeemAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanLocationRedeemAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherPlanLocationRedeemAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanLocationRedeemAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanMID").ToString
                                ' A redeem location carries the same columns as an award location:
                                ' location, merchant and IsActive, all as text.
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = xDR.Item("AcLocationID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantID").ToString
                                .Add("@IsActive", SqlDbType.NVarChar).Value = xDR.Item("IsActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                    ' Award stock rows are replaced with the same delete-then-write pattern.
                    Dim AcINCardVoucherPlanAwardStockAsTable As DataTable = myDs.Tables("AcINCardVoucherPlanAwardStockAs")

                    ' Award stock rows for this campaign are cleared before the rewrite, the same
                    ' as the location tables.
                    Dim cmdDeleteAcINCardVoucherPlanAwardStockAs As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "DELETE AcINCardVoucherPlanAwardStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID", .CommandTimeout = 120}
                    Using cmdDeleteAcINCardVoucherPlanAwardStockAs

                        With cmdDeleteAcINCardVoucherPlanAwardStockAs.Parameters
                            .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                        End With

                        iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDeleteAcINCardVoucherPlanAwardStockAs).Result
                        If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                    End Using


                    Dim AcINCardVoucherPlanAwardStockAsRows As DataRow() = AcINCardVoucherPlanAwardStockAsTable.Select(xCMDAcINCardVoucherPlanDMID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherPlanAwardStockAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanAwardStockAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherPlanAwardStockAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanAwardStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanMID").ToString
                                ' ItemNo is converted to Int32 and ItemDisplaySeq to decimal, so
                                ' both must be non-null. The stock reference columns that follow
                                ' fall back to empty strings instead.
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(xDR.Item("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(xDR.Item("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = xDR.Item("AcCompanyID").ToString
                                ' All five stock reference columns, from stock and unit through
                                ' category, brand and group, are sent on every row. Any that is
                                ' DBNull becomes an empty string.
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = xDR.Item("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = xDR.Item("AcStockUOMID").ToString
                                .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = xDR.Item("AcStockCategoryID").ToString
                                .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = xDR.Item("AcStockBrandID").ToString
                                .Add("@AcStockGroupID", SqlDbType.NVarChar).Value = xDR.Item("AcStockGroupID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            ' Each award stock write waits for its result, and a failure is
                            ' collected without stopping the loop.
                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                    ' Award exclude stock rows are replaced with the same delete-then-write
                    ' pattern.
                    Dim AcINCardVoucherPlanAwardExcludeStockAsTable As DataTable = myDs.Tables("AcINCardVoucherPlanAwardExcludeStockAs")

                    ' Award exclude stock rows have the same columns as award stock rows. They are
                    ' replaced the same way, against their own table and procedure.
                    Dim cmdDeleteAcINCardVoucherPlanAwardExcludeStockAs As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "DELETE AcINCardVoucherPlanAwardExcludeStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID", .CommandTimeout = 120}
                    Using cmdDeleteAcINCardVoucherPlanAwardExcludeStockAs

                        With cmdDeleteAcINCardVoucherPlanAwardExcludeStockAs.Parameters
                            .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                        End With

                        iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDeleteAcINCardVoucherPlanAwardExcludeStockAs).Result
                        If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                    End Using


                    Dim AcINCardVoucherPlanAwardExcludeStockAsRows As DataRow() = AcINCardVoucherPlanAwardExcludeStockAsTable.Select(xCMDAcINCardVoucherPlanDMID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherPlanAwardExcludeStockAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanAwardExcludeStockAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherPlanAwardExcludeStockAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanAwardExcludeStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanMID").ToString
                                ' Item number and display sequence follow the same Int32 and
                                ' decimal rules as in the award stock rows.
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(xDR.Item("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(xDR.Item("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = xDR.Item("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = xDR.Item("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = xDR.Item("AcStockUOMID").ToString
                                .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = xDR.Item("AcStockCategoryID").ToString
                                .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = xDR.Item("AcStockBrandID").ToString
                                .Add("@AcStockGroupID", SqlDbType.NVarChar).Value = xDR.Item("AcStockGroupID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                    ' Redeem stock rows are replaced with the same delete-then-write pattern.
                    Dim AcINCardVoucherPlanRedeemStockAsTable As DataTable = myDs.Tables("AcINCardVoucherPlanRedeemStockAs")

                    ' Redeem stock rows are cleared for this campaign only. Other campaigns'
                    ' redeem stock rows are untouched until their own campaign row is processed.
                    Dim cmdDeleteAcINCardVoucherPlanRedeemStockAs As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "DELETE AcINCardVoucherPlanRedeemStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID", .CommandTimeout = 120}
                    Using cmdDeleteAcINCardVoucherPlanRedeemStockAs

                        With cmdDeleteAcINCardVoucherPlanRedeemStockAs.Parameters
                            .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                        End With

                        iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDeleteAcINCardVoucherPlanRedeemStockAs).Result
                        If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                    End Using


                    Dim AcINCardVoucherPlanRedeemStockAsRows As DataRow() = AcINCardVoucherPlanRedeemStockAsTable.Select(xCMDAcINCardVoucherPlanDMID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherPlanRedeemStockAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanRedeemStockAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherPlanRedeemStockAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanRedeemStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanMID").ToString
                                ' As in the award tables, ItemNo and ItemDisplaySeq must be
                                ' non-null, or the run ends with an exception.
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(xDR.Item("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(xDR.Item("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = xDR.Item("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = xDR.Item("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = xDR.Item("AcStockUOMID").ToString
                                .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = xDR.Item("AcStockCategoryID").ToString
                                .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = xDR.Item("AcStockBrandID").ToString
                                .Add("@AcStockGroupID", SqlDbType.NVarChar).Value = xDR.Item("AcStockGroupID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                    ' Redeem exclude stock rows are replaced with the same delete-then-write
                    ' pattern.
                    Dim AcINCardVoucherPlanRedeemExcludeStockAsTable As DataTable = myDs.Tables("AcINCardVoucherPlanRedeemExcludeStockAs")

                    ' Redeem exclude stock is the seventh child table handled for this campaign.
                    ' It uses the same parent-ID delete.
                    Dim cmdDeleteAcINCardVoucherPlanRedeemExcludeStockAs As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "DELETE AcINCardVoucherPlanRedeemExcludeStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID", .CommandTimeout = 120}
                    Using cmdDeleteAcINCardVoucherPlanRedeemExcludeStockAs

                        With cmdDeleteAcINCardVoucherPlanRedeemExcludeStockAs.Parameters
                            .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                        End With

                        iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDeleteAcINCardVoucherPlanRedeemExcludeStockAs).Result
                        If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                    End Using


                    Dim AcINCardVoucherPlanRedeemExcludeStockAsRows As DataRow() = AcINCardVoucherPlanRedeemExcludeStockAsTable.Select(xCMDAcINCardVoucherPlanDMID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherPlanRedeemExcludeStockAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanRedeemExcludeStockAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherPlanRedeemExcludeStockAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanRedeemExcludeStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanMID").ToString
                                ' The same column layout as the other stock tables, written
                                ' through this table's own procedure.
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(xDR.Item("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(xDR.Item("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = xDR.Item("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = xDR.Item("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = xDR.Item("AcStockUOMID").ToString
                                .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = xDR.Item("AcStockCategoryID").ToString
                                .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = xDR.Item("AcStockBrandID").ToString
                                .Add("@AcStockGroupID", SqlDbType.NVarChar).Value = xDR.Item("AcStockGroupID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                    ' Quantity award stock rows are replaced with the same delete-then-write
                    ' pattern. This is the last child table of the campaign.
                    Dim AcINCardVoucherPlanQtyAwardStockAsTable As DataTable = myDs.Tables("AcINCardVoucherPlanQtyAwardStockAs")

                    ' Quantity award stock rows are cleared here. They are then rewritten with
                    ' their buy and award quantities.
                    Dim cmdDeleteAcINCardVoucherPlanQtyAwardStockAs As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandText = "DELETE AcINCardVoucherPlanQtyAwardStockAs WHERE AcINCardVoucherPlanMID = @AcINCardVoucherPlanMID", .CommandTimeout = 120}
                    Using cmdDeleteAcINCardVoucherPlanQtyAwardStockAs

                        With cmdDeleteAcINCardVoucherPlanQtyAwardStockAs.Parameters
                            .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherPlanMID").ToString
                        End With

                        iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDeleteAcINCardVoucherPlanQtyAwardStockAs).Result
                        If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                    End Using


                    Dim AcINCardVoucherPlanQtyAwardStockAsRows As DataRow() = AcINCardVoucherPlanQtyAwardStockAsTable.Select(xCMDAcINCardVoucherPlanDMID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherPlanQtyAwardStockAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherPlanQtyAwardStockAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherPlanQtyAwardStockAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanQtyAwardStockAsID").ToString
                                .Add("@AcINCardVoucherPlanMID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherPlanMID").ToString
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(xDR.Item("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(xDR.Item("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = xDR.Item("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = xDR.Item("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = xDR.Item("AcStockUOMID").ToString
                                ' The three item remarks are text and become empty strings when
                                ' DBNull.
                                .Add("@ItemRemark1", SqlDbType.NVarChar).Value = xDR.Item("ItemRemark1").ToString
                                .Add("@ItemRemark2", SqlDbType.NVarChar).Value = xDR.Item("ItemRemark2").ToString
                                ' These three quantities are sent as decimals, unlike the
                                ' campaign's Int32 award quantities. A fractional value such as
                                ' 1.5 reaches the procedure without rounding.
                                .Add("@QuantityBuy", SqlDbType.Decimal).Value = Convert.ToDecimal(xDR.Item("QuantityBuy"))
                                .Add("@QuantityAward", SqlDbType.Decimal).Value = Convert.ToDecimal(xDR.Item("QuantityAward"))
                                .Add("@QuantityMaxAward", SqlDbType.Decimal).Value = Convert.ToDecimal(xDR.Item("QuantityMaxAward"))
                                ' The barcode is passed as text, so leading zeros in a barcode
                                ' string are kept.
                                .Add("@StockBarcode", SqlDbType.NVarChar).Value = xDR.Item("StockBarcode").ToString
                                .Add("@ItemRemark3", SqlDbType.NVarChar).Value = xDR.Item("ItemRemark3").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            ' This is the last child write for the campaign. After it, the Using
                            ' block ends and the next campaign row begins.
                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                End Using

            Next

            ' This label is shown even when collected errors cause the removal pass to be skipped.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists campaign if any..."))
            Application.DoEvents()

            ' Removal runs only when no error has been collected so far, so a failed or partly
            ' applied download never deletes local rows. If the server returned zero campaigns,
            ' every local campaign and its children are removed.
            If erscMaster.Count = 0 Then
                'Remove 'Deleted master' from server
                Dim myRdr As New SmartSQLClientCommand("Select AcINCardVoucherPlanMID From AcINCardVoucherPlanM")
                ' This reads every campaign ID in the local table. Any ID not present in the
                ' downloaded master table is treated as deleted on the server.
                Dim xTbl As DataTable = myRdr.ExecuteDataTable(erscMaster)
                ' Each local campaign ID read from the database is checked against the download
                ' one at a time.
                For Each dr As DataRow In xTbl.Rows
                    ' A new filter command is built for each local ID, in the same form as the
                    ' child filter used during the apply loop.
                    Dim xCMD As New SmartCommand("AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                    xCMD.SetParameter("AcINCardVoucherPlanMID", dr.Item("AcINCardVoucherPlanMID").ToString)
                    ' myTable still holds the downloaded master rows set at the start of the loop,
                    ' so this checks whether the local ID came down in this run.
                    Dim yFoundRows As DataRow() = myTable.Select(xCMD.GenerateScript(False))
                    ' For example, with local campaigns A, B and C and a download holding A and C,
                    ' only B matches nothing, so only B and its children are deleted.
                    ' DataTable.Select compares text without regard to case by default, so a local
                    ' "a" would match a downloaded "A" and be kept.
                    If yFoundRows.Length = 0 Then
                        ' The nine delete statements are gathered into one text block, one per
                        ' line, so they are sent together as a single command.
                        With New Text.StringBuilder
                            ' Children are deleted first and the master last, the reverse of the
                            ' order they were written above. All nine statements go in one command
                            ' with the same ID parameter.
                            .AppendLine("Delete AcINCardVoucherPlanQtyAwardStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            .AppendLine("Delete AcINCardVoucherPlanRedeemExcludeStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            .AppendLine("Delete AcINCardVoucherPlanRedeemStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            .AppendLine("Delete AcINCardVoucherPlanAwardExcludeStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            .AppendLine("Delete AcINCardVoucherPlanAwardStockAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            .AppendLine("Delete AcINCardVoucherPlanLocationRedeemAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            .AppendLine("Delete AcINCardVoucherPlanLocationAwardAs Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            .AppendLine("Delete AcINCardVoucherPlanD Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            .AppendLine("Delete AcINCardVoucherPlanM Where AcINCardVoucherPlanMID=@AcINCardVoucherPlanMID#s")
                            ' The SmartSQLClientCommand runs against the local database, with
                            ' errors added to erscMaster.
                            Dim xCMD2 As New SmartSQLClientCommand(.ToString)
                            ' One parameter value serves all nine statements, because each
                            ' statement uses the same marker.
                            xCMD2.SetParameter("AcINCardVoucherPlanMID", dr.Item("AcINCardVoucherPlanMID").ToString)
                            xCMD2.ExecuteNonQueryCommandAsync(erscMaster)
                        End With
                    End If
                Next
            End If


        End If
    End Sub

    ''' <summary>
    ''' Writes each coupon batch and its award and redeem location rows from the shared dataset,
    ''' then removes local batches not in the download. It does nothing if any earlier error was
    ''' collected.
    ''' </summary>
    Private Sub INCardVoucherBatch(ByRef pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
                                       , ByRef lblProgressStatus As DevExpress.XtraEditors.LabelControl _
                                       , ByRef erscMaster As SmartAccErrMsgList _
                                       , ByRef myDs As DataSet)

        Dim XStockLocation As String = SmartSQLClient.Instance.GetPOSCounterUpload
        ' When any error has been collected, the whole step is skipped, including its removal
        ' pass. Local batches and their location rows then stay exactly as they were.
        If erscMaster.Count = 0 Then


            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting coupon batch data..."))
            Application.DoEvents()

            ' This table was filled by the campaign step through the shared dataset; this step
            ' does not download anything itself.
            Dim myTable As DataTable = myDs.Tables("AcINCardVoucherBatch")


            Dim myTableIterator As Integer = 0
            ' The count is taken before the loop so the label's total stays fixed. With 0 batches
            ' the loop body never runs.
            Dim myRowTotal As Integer = myTable.Rows.Count
            ' Same progress scheme as for campaigns: reset to 0, maximum set to the batch count,
            ' plus 1 per row.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myRowTotal)


            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying coupon batch data..."))
            Application.DoEvents()
            ' Rows are applied in the order the server returned them.
            For Each dr As DataRow In myTable.Rows

                ' The bar moves before each batch is written, so it shows the batch now being
                ' applied.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                myTableIterator = myTableIterator + 1
                ' For example, the second of 6 batches shows "[2/6]".
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying coupon batch data [{0}/{1}]...", myTableIterator.ToString, myRowTotal.ToString))
                Application.DoEvents()

                ' Each batch gets its own stored procedure command, with the same 120-second
                ' timeout as the campaign writes.
                Dim cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherBatchAddNewUpdateExists", .CommandTimeout = 120}
                Using cmdUpdate

                    cmdUpdate.Parameters.Add("@AcINCardVoucherBatchID", SqlDbType.NVarChar).Value = dr.Item("AcINCardVoucherBatchID").ToString
                    cmdUpdate.Parameters.Add("@VoucherType", SqlDbType.NVarChar).Value = dr.Item("VoucherType").ToString
                    cmdUpdate.Parameters.Add("@VType", SqlDbType.NVarChar).Value = dr.Item("VType").ToString
                    cmdUpdate.Parameters.Add("@VoucherCode", SqlDbType.NVarChar).Value = dr.Item("VoucherCode").ToString
                    cmdUpdate.Parameters.Add("@Prefix", SqlDbType.NVarChar).Value = dr.Item("Prefix").ToString
                    cmdUpdate.Parameters.Add("@Status", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Status"))
                    ' Counts is converted to Int32 and must be non-null, like the redemption
                    ' limits after it.
                    cmdUpdate.Parameters.Add("@Counts", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Counts"))
                    ' If the column holds a string, Convert.ToDateTime parses it using the current
                    ' culture's date format. A DBNull throws.
                    cmdUpdate.Parameters.Add("@ValidDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("ValidDate"))
                    cmdUpdate.Parameters.Add("@ExpiryDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("ExpiryDate"))
                    cmdUpdate.Parameters.Add("@BatchRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("BatchRLimit"))
                    cmdUpdate.Parameters.Add("@DayRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("DayRLimit"))
                    cmdUpdate.Parameters.Add("@MonthRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("MonthRLimit"))
                    cmdUpdate.Parameters.Add("@YearRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("YearRLimit"))
                    cmdUpdate.Parameters.Add("@AllTimeRLimit", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("AllTimeRLimit"))
                    cmdUpdate.Parameters.Add("@AwardRedeemLock", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("AwardRedeemLock"))
                    cmdUpdate.Parameters.Add("@AwardLocking", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("AwardLocking"))
                    cmdUpdate.Parameters.Add("@MemberOnly", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("MemberOnly"))
                    cmdUpdate.Parameters.Add("@OvrdAwdStartEn", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("OvrdAwdStartEn"))
                    cmdUpdate.Parameters.Add("@OvrdAwdStartDay", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("OvrdAwdStartDay"))
                    cmdUpdate.Parameters.Add("@OvrdAwdExpiryEn", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("OvrdAwdExpiryEn"))
                    cmdUpdate.Parameters.Add("@OvrdAwdExpiryDay", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("OvrdAwdExpiryDay"))
                    ' Here AwdInExpiry is sent as text, while the campaign's InputAwdInExpiry was
                    ' sent as Int32. Each procedure receives the type declared for it.
                    cmdUpdate.Parameters.Add("@AwdInExpiry", SqlDbType.NVarChar).Value = dr.Item("AwdInExpiry").ToString
                    cmdUpdate.Parameters.Add("@VoucherValue", SqlDbType.Decimal).Value = Convert.ToDecimal(dr.Item("VoucherValue"))
                    cmdUpdate.Parameters.Add("@VoucherUnit", SqlDbType.NVarChar).Value = dr.Item("VoucherUnit").ToString
                    cmdUpdate.Parameters.Add("@MinSpendAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(dr.Item("MinSpendAmount"))
                    cmdUpdate.Parameters.Add("@MaxDisAmount", SqlDbType.Decimal).Value = Convert.ToDecimal(dr.Item("MaxDisAmount"))
                    cmdUpdate.Parameters.Add("@RewardTitle", SqlDbType.NVarChar).Value = dr.Item("RewardTitle").ToString
                    cmdUpdate.Parameters.Add("@RewardDesc1", SqlDbType.NVarChar).Value = dr.Item("RewardDesc1").ToString
                    cmdUpdate.Parameters.Add("@RewardDesc2", SqlDbType.NVarChar).Value = dr.Item("RewardDesc2").ToString
                    cmdUpdate.Parameters.Add("@RewardDesc3", SqlDbType.NVarChar).Value = dr.Item("RewardDesc3").ToString
                    cmdUpdate.Parameters.Add("@AwardOutletMethod", SqlDbType.NVarChar).Value = dr.Item("AwardOutletMethod").ToString
                    cmdUpdate.Parameters.Add("@RedeemOutletMethod", SqlDbType.NVarChar).Value = dr.Item("RedeemOutletMethod").ToString
                    cmdUpdate.Parameters.Add("@RedeemRegOnlyDay", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("RedeemRegOnlyDay"))
                    cmdUpdate.Parameters.Add("@LockedTerminal", SqlDbType.NVarChar).Value = dr.Item("LockedTerminal").ToString
                    cmdUpdate.Parameters.Add("@LockToRobotOnly", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("LockToRobotOnly"))
                    cmdUpdate.Parameters.Add("@LockDOBMonth", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("LockDOBMonth"))
                    cmdUpdate.Parameters.Add("@ShowInApp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("ShowInApp"))
                    cmdUpdate.Parameters.Add("@AutoAddNextBatch", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("AutoAddNextBatch"))
                    cmdUpdate.Parameters.Add("@MAppCampaign", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("MAppCampaign"))
                    cmdUpdate.Parameters.Add("@MAppCampaignValue", SqlDbType.NVarChar).Value = dr.Item("MAppCampaignValue").ToString
                    cmdUpdate.Parameters.Add("@MAppCampaignKeyword", SqlDbType.NVarChar).Value = dr.Item("MAppCampaignKeyword").ToString
                    cmdUpdate.Parameters.Add("@MAppSelfRedeem", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("MAppSelfRedeem"))
                    cmdUpdate.Parameters.Add("@AllowTransfer", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("AllowTransfer"))
                    cmdUpdate.Parameters.Add("@InternalRemarks", SqlDbType.NVarChar).Value = dr.Item("InternalRemarks").ToString
                    ' The voucher image is passed raw as VarBinary, so a DBNull reaches the
                    ' procedure as SQL NULL.
                    cmdUpdate.Parameters.Add("@VoucherImage", SqlDbType.VarBinary).Value = dr.Item("VoucherImage")
                    cmdUpdate.Parameters.Add("@VoucherMasterType", SqlDbType.NVarChar).Value = dr.Item("VoucherMasterType").ToString
                    cmdUpdate.Parameters.Add("@VoucherStartNo", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherStartNo"))
                    cmdUpdate.Parameters.Add("@VoucherEndNo", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherEndNo"))
                    ' Sequence, year and month are all Int32 and must be present in every batch
                    ' row.
                    cmdUpdate.Parameters.Add("@VoucherSequence", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherSequence"))
                    cmdUpdate.Parameters.Add("@VoucherYear", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherYear"))
                    cmdUpdate.Parameters.Add("@VoucherMonth", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherMonth"))
                    cmdUpdate.Parameters.Add("@VoucherCreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("VoucherCreateDate"))
                    cmdUpdate.Parameters.Add("@VoucherLastUpdated", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("VoucherLastUpdated"))
                    cmdUpdate.Parameters.Add("@VoucherFrequency", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherFrequency"))
                    cmdUpdate.Parameters.Add("@VoucherBatchRFreq", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherBatchRFreq"))
                    ' VoucherTemplateImage is sent as text, unlike VoucherImage and the thumbnail,
                    ' which are passed raw as VarBinary.
                    cmdUpdate.Parameters.Add("@VoucherTemplateImage", SqlDbType.NVarChar).Value = dr.Item("VoucherTemplateImage").ToString
                    cmdUpdate.Parameters.Add("@VoucherImgVer", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherImgVer"))
                    cmdUpdate.Parameters.Add("@BonusBuyNumber", SqlDbType.NVarChar).Value = dr.Item("BonusBuyNumber").ToString
                    cmdUpdate.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = dr.Item("AcStockID").ToString
                    cmdUpdate.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = dr.Item("AcStockUOMID").ToString
                    cmdUpdate.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                    cmdUpdate.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                    cmdUpdate.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                    cmdUpdate.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                    cmdUpdate.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                    ' dr("SkipCardPin") uses the row's default Item property, so it reads the same
                    ' column as dr.Item would.
                    cmdUpdate.Parameters.Add("@SkipCardPin", SqlDbType.Int).Value = Convert.ToInt32(dr("SkipCardPin"))
                    cmdUpdate.Parameters.Add("@VoucherImageThumbnail", SqlDbType.VarBinary).Value = dr.Item("VoucherImageThumbnail")

                    ' These two columns are the only ones here given a fallback for NULL: an empty
                    ' URL and version 0. Every other numeric or date column must arrive non-null.
                    If IsDBNull(dr.Item("VoucherImageThumbnailUrl")) Then
                        ' DBNull.ToString also yields an empty string, so for this column the
                        ' explicit branch and the ToString path send the same value.
                        cmdUpdate.Parameters.Add("@VoucherImageThumbnailUrl", SqlDbType.NVarChar).Value = String.Empty
                    Else
                        cmdUpdate.Parameters.Add("@VoucherImageThumbnailUrl", SqlDbType.NVarChar).Value = dr.Item("VoucherImageThumbnailUrl").ToString
                    End If

                    If IsDBNull(dr.Item("VoucherImageThumbnailVer")) Then
                        ' For example, a batch with no thumbnail version is stored with version 0.
                        ' Without this check, Convert.ToInt32 would throw on the DBNull and end
                        ' the run.
                        cmdUpdate.Parameters.Add("@VoucherImageThumbnailVer", SqlDbType.Int).Value = 0
                    Else
                        cmdUpdate.Parameters.Add("@VoucherImageThumbnailVer", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("VoucherImageThumbnailVer"))
                    End If

                    ' RedeemLimitPerTrx has no fallback, so it must be non-null in every batch
                    ' row.
                    cmdUpdate.Parameters.Add("@RedeemLimitPerTrx", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("RedeemLimitPerTrx"))

                    Dim iReturn As New SmartAccErrMsgList
                    ' The upsert finishes before the location rows are written, so a successfully
                    ' written batch exists locally before its locations arrive.
                    iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUpdate).Result
                    ' A batch error is recorded, and its location rows below are still attempted.
                    If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)

                    ' The batch ID is read once and used for both location lookups of this batch.
                    Dim AcINCardVoucherBatchID As String = dr.Item("AcINCardVoucherBatchID").ToString()
                    Dim xCMDAcINCardVoucherBatchID As New SmartCommand("AcINCardVoucherBatchID = @AcINCardVoucherBatchID#s")
                    xCMDAcINCardVoucherBatchID.SetParameter("AcINCardVoucherBatchID", AcINCardVoucherBatchID)
                    ' Batch child rows are only upserted; nothing deletes them first. A child
                    ' dropped on the server stays locally until its whole batch is removed in the
                    ' step below.
                    Dim AcINCardVoucherBatchLocationAwardAsTable As DataTable = myDs.Tables("AcINCardVoucherBatchLocationAwardAs")
                    ' Downloaded award locations are matched by AcINCardVoucherBatchID. For
                    ' example, a batch with three award locations gets three upserts here.
                    Dim AcINCardVoucherBatchLocationAwardAsRows As DataRow() = AcINCardVoucherBatchLocationAwardAsTable.Select(xCMDAcINCardVoucherBatchID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherBatchLocationAwardAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherBatchLocationAwardAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                ' Batch location rows carry a location and a merchant like the
                                ' campaign location rows, but no IsActive value is sent for them.
                                .Add("@AcINCardVoucherBatchLocationAwardAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherBatchLocationAwardAsID").ToString
                                .Add("@AcINCardVoucherBatchID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherBatchID").ToString
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = xDR.Item("AcLocationID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next

                    ' Redeem locations of the batch are looked up only after all its award
                    ' locations have been written.
                    Dim AcINCardVoucherBatchLocationRedeemAsTable As DataTable = myDs.Tables("AcINCardVoucherBatchLocationRedeemAs")
                    Dim AcINCardVoucherBatchLocationRedeemAsRows As DataRow() = AcINCardVoucherBatchLocationRedeemAsTable.Select(xCMDAcINCardVoucherBatchID.GenerateScript(False))
                    For Each xDR In AcINCardVoucherBatchLocationRedeemAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardVoucherBatchLocationRedeemAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardVoucherBatchLocationRedeemAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherBatchLocationRedeemAsID").ToString
                                .Add("@AcINCardVoucherBatchID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardVoucherBatchID").ToString
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = xDR.Item("AcLocationID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantID").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next


                End Using


            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists coupon batch data if any..."))
            Application.DoEvents()

            ' Removal runs only with no errors so far. An empty downloaded batch table removes
            ' every local batch.
            If erscMaster.Count = 0 Then
                'Remove 'Deleted master' from server
                Dim myRdr As New SmartSQLClientCommand("Select AcINCardVoucherBatchID From AcINCardVoucherBatch")
                ' This reads every batch ID in the local table, including the ones written in this
                ' run, which are then found in the download and kept.
                Dim xTbl As DataTable = myRdr.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In xTbl.Rows
                    Dim xCMD As New SmartCommand("AcINCardVoucherBatchID=@AcINCardVoucherBatchID#s")
                    xCMD.SetParameter("AcINCardVoucherBatchID", dr.Item("AcINCardVoucherBatchID").ToString)
                    ' myTable is the downloaded batch table; a local ID absent from it is deleted.
                    Dim yFoundRows As DataRow() = myTable.Select(xCMD.GenerateScript(False))
                    ' For example, if local batches X and Y exist and only X came down, Y and its
                    ' award and redeem locations are deleted.
                    If yFoundRows.Length = 0 Then
                        With New Text.StringBuilder
                            ' Location rows go first, then the batch, all in one command.
                            .AppendLine("Delete AcINCardVoucherBatchLocationAwardAs Where AcINCardVoucherBatchID=@AcINCardVoucherBatchID#s")
                            .AppendLine("Delete AcINCardVoucherBatchLocationRedeemAs Where AcINCardVoucherBatchID=@AcINCardVoucherBatchID#s")
                            ' The batch row itself is deleted last, after both of its location
                            ' tables.
                            .AppendLine("Delete AcINCardVoucherBatch Where AcINCardVoucherBatchID=@AcINCardVoucherBatchID#s")
                            Dim xCMD2 As New SmartSQLClientCommand(.ToString)
                            xCMD2.SetParameter("AcINCardVoucherBatchID", dr.Item("AcINCardVoucherBatchID").ToString)
                            xCMD2.ExecuteNonQueryCommandAsync(erscMaster)
                        End With
                    End If
                Next
            End If


        End If

    End Sub

    ''' <summary>
    ''' Writes each merchant store and its location rows from the shared dataset, then removes local
    ''' stores not in the download. It does nothing if any earlier error was collected.
    ''' </summary>
    Private Sub INCardMerchantStore(ByRef pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
                                       , ByRef lblProgressStatus As DevExpress.XtraEditors.LabelControl _
                                       , ByRef erscMaster As SmartAccErrMsgList _
                                       , ByRef myDs As DataSet)

        Dim xStockLocation As String = SmartSQLClient.Instance.GetPOSCounterUpload
        ' With any collected error, the store step is skipped, including its removal pass.
        If erscMaster.Count = 0 Then


            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting merchant store data...")
            Application.DoEvents()

            ' This is filled by the campaign step through the shared dataset.
            Dim myTable As DataTable = myDs.Tables("AcINCardMerchantStore")


            Dim myTableIterator As Integer = 0
            ' With 0 stores the loop never runs, and the bar's maximum is 0.
            Dim myRowTotal As Integer = myTable.Rows.Count
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myRowTotal)


            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying merchant store data...")
            Application.DoEvents()
            ' Rows are applied in the order the server returned them.
            For Each dr As DataRow In myTable.Rows

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                myTableIterator = myTableIterator + 1
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying merchant store data [{0}/{1}]...", myTableIterator.ToString, myRowTotal.ToString))
                Application.DoEvents()

                ' Each store is written through its own stored procedure command, with the same
                ' 120-second timeout.
                Dim cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardMerchantStoreAddNewUpdateExists", .CommandTimeout = 120}
                Using cmdUpdate

                    cmdUpdate.Parameters.Add("@AcINCardMerchantStoreID", SqlDbType.NVarChar).Value = dr.Item("AcINCardMerchantStoreID").ToString
                    cmdUpdate.Parameters.Add("@AcINCardMerchantStoreDesc", SqlDbType.NVarChar).Value = dr.Item("AcINCardMerchantStoreDesc").ToString
                    cmdUpdate.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr.Item("AcCompanyID").ToString
                    cmdUpdate.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr.Item("IsActive").ToString
                    ' The four INCardMerchant columns, from WhoAmI through the API URL, are copied
                    ' as plain strings. A DBNull in any of them becomes an empty string.
                    cmdUpdate.Parameters.Add("@INCardMerchantWhoAmI", SqlDbType.NVarChar).Value = dr.Item("INCardMerchantWhoAmI").ToString
                    cmdUpdate.Parameters.Add("@INCardMerchantUserName", SqlDbType.NVarChar).Value = dr.Item("INCardMerchantUserName").ToString
                    cmdUpdate.Parameters.Add("@INCardMerchantPassword", SqlDbType.NVarChar).Value = dr.Item("INCardMerchantPassword").ToString
                    cmdUpdate.Parameters.Add("@INCardMerchantAPIUrl", SqlDbType.NVarChar).Value = dr.Item("INCardMerchantAPIUrl").ToString
                    cmdUpdate.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                    cmdUpdate.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                    cmdUpdate.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                    cmdUpdate.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                    ' Stamp is the only Int32 on the store row. Together with CreateDate and
                    ' EditDate, it must be non-null.
                    cmdUpdate.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))

                    Dim iReturn As New SmartAccErrMsgList
                    iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUpdate).Result
                    ' A store error is recorded, and its location rows below are still attempted.
                    If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)

                    Dim AcINCardMerchantStoreID As String = dr.Item("AcINCardMerchantStoreID").ToString()
                    Dim xCMDAcINCardMerchantStoreID As New SmartCommand("AcINCardMerchantStoreID = @AcINCardMerchantStoreID#s")
                    xCMDAcINCardMerchantStoreID.SetParameter("AcINCardMerchantStoreID", AcINCardMerchantStoreID)
                    ' The store location table is fetched from the shared dataset on every store
                    ' row. It is only read.
                    Dim AcINCardMerchantLocationAsTable As DataTable = myDs.Tables("AcINCardMerchantLocationAs")
                    ' Store location rows are only upserted, with no delete first. A location
                    ' dropped on the server stays locally until its store is removed below.
                    Dim AcINCardMerchantLocationAsRows As DataRow() = AcINCardMerchantLocationAsTable.Select(xCMDAcINCardMerchantStoreID.GenerateScript(False))
                    For Each xDR In AcINCardMerchantLocationAsRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardMerchantLocationAsAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardMerchantLocationAsID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantLocationAsID").ToString
                                .Add("@AcINCardMerchantStoreID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantStoreID").ToString
                                ' Each store location row carries a location, a company and a
                                ' merchant ID, all as text.
                                .Add("@AcLocationID", SqlDbType.NVarChar).Value = xDR.Item("AcLocationID").ToString
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = xDR.Item("AcCompanyID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantID").ToString
                                .Add("@IsActive", SqlDbType.NVarChar).Value = xDR.Item("IsActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            ' A failure on one store location is collected, and the next location
                            ' is still written.
                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next


                End Using


            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists merchant store data if any..."))
            Application.DoEvents()

            ' Removal runs only with no errors so far. An empty downloaded store table removes
            ' every local store.
            If erscMaster.Count = 0 Then
                'Remove 'Deleted master' from server
                Dim myRdr As New SmartSQLClientCommand("Select AcINCardMerchantStoreID From AcINCardMerchantStore")
                ' Every local store ID is read, including stores just upserted, which are then
                ' found in the download and kept.
                Dim xTbl As DataTable = myRdr.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In xTbl.Rows
                    Dim xCMD As New SmartCommand("AcINCardMerchantStoreID=@AcINCardMerchantStoreID#s")
                    xCMD.SetParameter("AcINCardMerchantStoreID", dr.Item("AcINCardMerchantStoreID").ToString)
                    ' A local store ID missing from the download is deleted with its location
                    ' rows.
                    Dim yFoundRows As DataRow() = myTable.Select(xCMD.GenerateScript(False))
                    ' For example, local stores S1 and S2 with only S1 downloaded: S2 and its
                    ' location rows are deleted.
                    If yFoundRows.Length = 0 Then
                        With New Text.StringBuilder
                            ' Location rows go before the store.
                            .AppendLine("Delete AcINCardMerchantLocationAs Where AcINCardMerchantStoreID=@AcINCardMerchantStoreID#s")
                            ' The store row is deleted after its location rows, in the same
                            ' command.
                            .AppendLine("Delete AcINCardMerchantStore Where AcINCardMerchantStoreID=@AcINCardMerchantStoreID#s")
                            Dim xCMD2 As New SmartSQLClientCommand(.ToString)
                            xCMD2.SetParameter("AcINCardMerchantStoreID", dr.Item("AcINCardMerchantStoreID").ToString)
                            xCMD2.ExecuteNonQueryCommandAsync(erscMaster)
                        End With
                    End If
                Next
            End If


        End If

    End Sub

    ''' <summary>
    ''' Writes each merchant and its terminals from the shared dataset, then removes local merchants
    ''' not in the download. It does nothing if any earlier error was collected.
    ''' </summary>
    Private Sub INCardMerchant(ByRef pbarMaster As DevExpress.XtraEditors.ProgressBarControl _
                                       , ByRef lblProgressStatus As DevExpress.XtraEditors.LabelControl _
                                       , ByRef erscMaster As SmartAccErrMsgList _
                                       , ByRef myDs As DataSet)
        Dim XCounterCompany As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload
        Dim XStockLocation As String = SmartSQLClient.Instance.GetPOSCounterUpload
        ' With any collected error, the merchant step is skipped, including its removal pass.
        If erscMaster.Count = 0 Then


            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting merchant terminal data..."))
            Application.DoEvents()

            ' This is filled by the campaign step through the shared dataset.
            Dim myTable As DataTable = myDs.Tables("AcINCardMerchant")


            Dim myTableIterator As Integer = 0
            ' The merchant count sets the bar's maximum, so each merchant moves the bar by one.
            Dim myRowTotal As Integer = myTable.Rows.Count
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, myRowTotal)


            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying merchant terminal data..."))
            Application.DoEvents()
            ' Rows are applied in the order the server returned them.
            For Each dr As DataRow In myTable.Rows

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                myTableIterator = myTableIterator + 1
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying merchant terminal data [{0}/{1}]...", myTableIterator.ToString, myRowTotal.ToString))
                Application.DoEvents()

                Dim cmdUpdate As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardMerchantAddNewUpdateExists", .CommandTimeout = 120}
                Using cmdUpdate

                    cmdUpdate.Parameters.Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = dr.Item("AcINCardMerchantID").ToString
                    cmdUpdate.Parameters.Add("@AcINCardMerchantDesc", SqlDbType.NVarChar).Value = dr.Item("AcINCardMerchantDesc").ToString
                    cmdUpdate.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr.Item("AcCompanyID").ToString
                    ' MerchantID and MerchantNick are separate text columns from
                    ' AcINCardMerchantID, which is the key used for the terminal lookup and for
                    ' removal.
                    cmdUpdate.Parameters.Add("@MerchantID", SqlDbType.NVarChar).Value = dr.Item("MerchantID").ToString
                    cmdUpdate.Parameters.Add("@MerchantNick", SqlDbType.NVarChar).Value = dr.Item("MerchantNick").ToString
                    cmdUpdate.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                    cmdUpdate.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                    cmdUpdate.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                    cmdUpdate.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                    cmdUpdate.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))

                    Dim iReturn As New SmartAccErrMsgList
                    ' The merchant upsert finishes before its terminals are written.
                    iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUpdate).Result
                    ' A merchant error is recorded, and its terminals below are still attempted.
                    If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)

                    Dim AcINCardMerchantID As String = dr.Item("AcINCardMerchantID").ToString()
                    ' Despite its name, this filter matches terminals on AcINCardMerchantID, not
                    ' on a terminal ID.
                    Dim xCMDAcINCardMerchantTerminalID As New SmartCommand("AcINCardMerchantID = @AcINCardMerchantID#s")
                    xCMDAcINCardMerchantTerminalID.SetParameter("AcINCardMerchantID", AcINCardMerchantID)
                    Dim AcINCardMerchantTerminalTable As DataTable = myDs.Tables("AcINCardMerchantTerminal")
                    ' Terminals are matched to their merchant by AcINCardMerchantID and only
                    ' upserted. A terminal dropped on the server stays locally until its merchant
                    ' is removed below.
                    Dim AcINCardMerchantTerminalRows As DataRow() = AcINCardMerchantTerminalTable.Select(xCMDAcINCardMerchantTerminalID.GenerateScript(False))
                    For Each xDR In AcINCardMerchantTerminalRows


                        Dim cmdDetails As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcINCardMerchantTerminalAddNewUpdateExists", .CommandTimeout = 120}
                        Using cmdDetails

                            With cmdDetails.Parameters
                                .Add("@AcINCardMerchantTerminalID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantTerminalID").ToString
                                .Add("@AcINCardMerchantID", SqlDbType.NVarChar).Value = xDR.Item("AcINCardMerchantID").ToString
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = xDR.Item("AcCompanyID").ToString
                                ' TerminalID, TermType and Pos are copied as text. A DBNull
                                ' becomes an empty string.
                                .Add("@TerminalID", SqlDbType.NVarChar).Value = xDR.Item("TerminalID").ToString
                                .Add("@TermType", SqlDbType.NVarChar).Value = xDR.Item("TermType").ToString
                                .Add("@Pos", SqlDbType.NVarChar).Value = xDR.Item("Pos").ToString
                                ' Activate and Status are sent as text here, whereas the batch's
                                ' Status was converted to Int32.
                                .Add("@Activate", SqlDbType.NVarChar).Value = xDR.Item("Activate").ToString
                                .Add("@Status", SqlDbType.NVarChar).Value = xDR.Item("Status").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = xDR.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = xDR.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(xDR.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))
                            End With

                            ' A failed terminal write is collected, and the next terminal is still
                            ' written.
                            iReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDetails).Result
                            If iReturn.Count > 0 Then erscMaster.Add(iReturn.Text)
                        End Using


                    Next


                End Using


            Next

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Removing non-exists merchant terminal data if any..."))
            Application.DoEvents()

            ' Removal runs only with no errors so far. An empty downloaded merchant table removes
            ' every local merchant.
            If erscMaster.Count = 0 Then
                'Remove 'Deleted master' from server
                Dim myRdr As New SmartSQLClientCommand("Select AcINCardMerchantID From AcINCardMerchant")
                ' Every local merchant ID is read and compared with the downloaded merchant table.
                Dim xTbl As DataTable = myRdr.ExecuteDataTable(erscMaster)
                For Each dr As DataRow In xTbl.Rows
                    Dim xCMD As New SmartCommand("AcINCardMerchantID=@AcINCardMerchantID#s")
                    xCMD.SetParameter("AcINCardMerchantID", dr.Item("AcINCardMerchantID").ToString)
                    ' A local merchant ID missing from the download is deleted with its terminals.
                    Dim yFoundRows As DataRow() = myTable.Select(xCMD.GenerateScript(False))
                    ' For example, local merchants M1 and M2 with only M1 downloaded: M2 and all
                    ' its terminals are deleted.
                    If yFoundRows.Length = 0 Then
                        With New Text.StringBuilder
                            ' Terminals go before the merchant, in one command.
                            .AppendLine("Delete AcINCardMerchantTerminal Where AcINCardMerchantID=@AcINCardMerchantID#s")
                            ' The merchant row goes last, after its terminals, in the same
                            ' command.
                            .AppendLine("Delete AcINCardMerchant Where AcINCardMerchantID=@AcINCardMerchantID#s")
                            Dim xCMD2 As New SmartSQLClientCommand(.ToString)
                            xCMD2.SetParameter("AcINCardMerchantID", dr.Item("AcINCardMerchantID").ToString)
                            xCMD2.ExecuteNonQueryCommandAsync(erscMaster)
                        End With
                    End If
                Next
            End If


        End If

    End Sub

End Class
