Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Downloads loyalty-card settings from head office into the local database. In this file,
''' SmartCommand reads the server data, and SmartSQLClientCommand or SmartSQLClient act on the local
''' database.
''' </summary>
Public Class SyncINCardSetting
    Inherits SmartSync

#Region "Constructor"

    ''' <summary>
    ''' Stores the download-all choice on the base class.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        ' The base constructor runs first, and only then is the caller's choice copied onto the
        ' inherited IsFreshDownloadAll member. Anything the base sets on that member while it is
        ' being built is therefore overwritten by the DownloadAll argument.
        MyBase.New()
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

#End Region

#Region "Method"

    ''' <summary>
    ''' Runs each section in a fixed order: company settings, card stock items, prepaid items,
    ''' stamps, stamp links, packages, package links, bonus-point plans, then point-exempt plans.
    ''' eRscMaster collects every error and is never cleared here, so its count at each pruning step
    ''' reflects the whole run so far.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' The log title is the fixed label plus the batch ID in brackets. For example, it reads
        ' "INCard Setting Download (17)" when SyncProcessBatchID is 17. Both End entries at the
        ' bottom build the same title, so the Start and End of one run can be paired in the file
        ' log by batch ID.
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "INCard Setting Download", Me.SyncProcessBatchID), "", "")

        ' strLocation is the single location key for every location-filtered server query in this
        ' method, and it is passed on to SyncInCardPointExemptSettings. Stamps and packages are
        ' the only top-level sections whose server query does not use it. The plan detail lists
        ' are filtered by plan ID instead, apart from the store rows.
        Dim strLocation As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        ' Only terminals with a non-empty InCardTerminalId count. IsNull(...,'') treats NULL and
        ' '' alike.
        Dim eCommand As New SmartSQLClientCommand("Select Top 1 InCardTerminalId From SysTerminalSetting Where IsNull(InCardTerminalId,'')<>''")
        ' This check reads the local database and is called without an error list, so its outcome
        ' never adds anything to eRscMaster. Top 1 keeps the result to at most one row, because
        ' only whether a qualifying terminal exists matters.
        Dim dt As DataTable = eCommand.ExecuteDataTable
        ' With no such terminal, the bar is set to full and the method returns before any server
        ' query. The "Start" entry is already written, but no "End" entry follows.
        If dt.Rows.Count <= 0 Then
            ' Only the position changes here. The maximum keeps whatever value the bar already
            ' had, so the bar shows as full against that earlier range rather than against any
            ' count from this run.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            Exit Sub
        End If

        ' Only the settings of the company that owns this store's location are fetched.
        Dim eServerCmd As New SmartCommand("Select * From AcINCardCompanySystemSetting inc Where Exists (Select 1 From AcLocation loc Where inc.AcCompanyID=loc.AcCompanyID And loc.AcLocationID=@AcLocationID#s)")
        eServerCmd.SetParameter("AcLocationID", strLocation)
        ' dtServerData is not declared in this method, so the company rows are kept in a member
        ' rather than in a local. Passing eRscMaster means a failed server read is recorded as an
        ' error, which on its own keeps every later pruning pass in this run from deleting
        ' anything.
        dtServerData = eServerCmd.ExecuteDataTable(eRscMaster)

        ' Each section resets the bar to 0 and sets its maximum to that section's row count. The
        ' bar restarts per section instead of tracking the whole run.
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' With zero company rows the maximum becomes 0 and the loop below does nothing. The local
        ' company settings then stay as they were, because nothing in this section deletes local
        ' rows.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each row As DataRow In dtServerData.Rows
            ' Position is read back from the control and increased by one. After the reset to 0,
            ' the k-th row shows position k, so for three company rows the bar reads 1, 2 and then
            ' 3 out of 3. Every section below repeats this pattern.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents lets the form repaint and handle input between rows of this long loop.
            Application.DoEvents()

            ' A fresh builder per row keeps each command's text to exactly one upsert batch. A
            ' builder shared across rows would carry the previous row's statements into the next
            ' command and run them again.
            Dim strBuilder As New StringBuilder
            ' These are plain string comparisons, made character by character. They only order
            ' correctly while both sides keep the same zero-padded "YYYY.N Build NNNN" layout. For
            ' example, "2021.3 Build 0012" passes against "2021.3 Build 0000" because "0012" sorts
            ' after "0000". The branches are tested newest first, since a 2021.3 POS version also
            ' passes the POS test of the second branch.
            If SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2021.3 Build 0000" Then
                ' The existence test and the write go to the local database as one batch, and the
                ' choice is made there at run time. A missing AcCompanyID is inserted and an
                ' existing one is updated in place, so running the same server row twice still
                ' leaves one local row for that company.
                strBuilder.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                strBuilder.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp, IsEnableNewMemberChangeDefaultPassword, IsEnableNewTranPromptScanINCardMember, INCardNumberCouponAwardForNonMember) ")
                ' The Insert takes its values from a Select of parameters rather than from a
                ' Values list. The column list above and this select list are matched by position,
                ' so a column added to one must be added at the same place in the other and given
                ' a SetParameter call below.
                strBuilder.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s, @IsEnableNewMemberChangeDefaultPassword#s, @IsEnableNewTranPromptScanINCardMember#s, @INCardNumberCouponAwardForNonMember#s ")
                strBuilder.AppendLine("End Else Begin ")
                ' The Update branch never touches CreateBy or CreateDate. Those keep the values
                ' from the first insert, while EditBy, EditDate and Stamp follow the server on
                ' every run.
                strBuilder.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s, IsEnableNewMemberChangeDefaultPassword=@IsEnableNewMemberChangeDefaultPassword#s, IsEnableNewTranPromptScanINCardMember=@IsEnableNewTranPromptScanINCardMember#s, INCardNumberCouponAwardForNonMember=@INCardNumberCouponAwardForNonMember#s ")
                strBuilder.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                ' The whole upsert text for this row becomes one SmartSQLClientCommand. The local
                ' existence check, the insert and the update therefore travel together as a single
                ' command.
                Dim ei As New SmartSQLClientCommand(strBuilder.ToString)
                ' ToString turns a DBNull column into an empty string. A null on the server
                ' therefore arrives locally as '' rather than NULL, here and in every other path
                ' that builds parameters with ToString.
                ei.SetParameter("AcCompanyID", row.Item("AcCompanyID").ToString)
                ei.SetParameter("IsEnableMaxUseCountPerDay", row.Item("IsEnableMaxUseCountPerDay").ToString)
                ei.SetParameter("MaxUseCountPerDay", row.Item("MaxUseCountPerDay").ToString)
                ei.SetParameter("INCardPointMethod", row.Item("INCardPointMethod").ToString)
                ei.SetParameter("IsAutoInCardNumber", row.Item("IsAutoInCardNumber").ToString)
                ei.SetParameter("IsUsePOSPointCalc", row.Item("IsUsePOSPointCalc").ToString)
                ei.SetParameter("IsPointExcludeVoucher", row.Item("IsPointExcludeVoucher").ToString)
                ei.SetParameter("IsEnableSendBarcodeForSalesUpload", row.Item("IsEnableSendBarcodeForSalesUpload").ToString)
                ei.SetParameter("CreateBy", row.Item("CreateBy").ToString)
                ' A DateTime column's ToString yields text in the current culture's date format.
                ' The date parameters of all three branches therefore receive formatted text
                ' rather than a DateTime value, and DBNull becomes an empty string as noted above.
                ei.SetParameter("CreateDate", row.Item("CreateDate").ToString)
                ei.SetParameter("EditBy", row.Item("EditBy").ToString)
                ei.SetParameter("EditDate", row.Item("EditDate").ToString)
                ei.SetParameter("Stamp", row.Item("Stamp").ToString)
                ei.SetParameter("IsEnableNewMemberChangeDefaultPassword", row.Item("IsEnableNewMemberChangeDefaultPassword").ToString)
                ei.SetParameter("IsEnableNewTranPromptScanINCardMember", row.Item("IsEnableNewTranPromptScanINCardMember").ToString)
                ei.SetParameter("INCardNumberCouponAwardForNonMember", row.Item("INCardNumberCouponAwardForNonMember").ToString)
                ' No result is taken from this call, and eRscMaster is handed in as its error
                ' list. A failed local write of the company settings therefore counts against the
                ' pruning guards later in the run and appears in the End log entry.
                ei.ExecuteNonQueryCommandAsync(eRscMaster)
            ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                strBuilder.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                ' This branch writes 15 columns: the 13 of the oldest branch plus
                ' IsEnableNewMemberChangeDefaultPassword and INCardNumberCouponAwardForNonMember.
                ' IsEnableNewTranPromptScanINCardMember is written only by the newest branch and
                ' is left out of both this insert and the update below.
                strBuilder.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp, IsEnableNewMemberChangeDefaultPassword, INCardNumberCouponAwardForNonMember) ")
                strBuilder.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s, @IsEnableNewMemberChangeDefaultPassword#s, @INCardNumberCouponAwardForNonMember#s ")
                strBuilder.AppendLine("End Else Begin ")
                strBuilder.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s, IsEnableNewMemberChangeDefaultPassword=@IsEnableNewMemberChangeDefaultPassword#s, INCardNumberCouponAwardForNonMember=@INCardNumberCouponAwardForNonMember#s ")
                strBuilder.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                ' The SetParameter calls below follow a different order from the names in the
                ' text. Each of the 15 names used in the text still receives exactly one call,
                ' with INCardNumberCouponAwardForNonMember set before the audit fields.
                Dim ei As New SmartSQLClientCommand(strBuilder.ToString)
                ei.SetParameter("AcCompanyID", row.Item("AcCompanyID").ToString)
                ei.SetParameter("IsEnableMaxUseCountPerDay", row.Item("IsEnableMaxUseCountPerDay").ToString)
                ei.SetParameter("MaxUseCountPerDay", row.Item("MaxUseCountPerDay").ToString)
                ei.SetParameter("INCardPointMethod", row.Item("INCardPointMethod").ToString)
                ei.SetParameter("IsAutoInCardNumber", row.Item("IsAutoInCardNumber").ToString)
                ei.SetParameter("IsUsePOSPointCalc", row.Item("IsUsePOSPointCalc").ToString)
                ei.SetParameter("IsPointExcludeVoucher", row.Item("IsPointExcludeVoucher").ToString)
                ei.SetParameter("IsEnableSendBarcodeForSalesUpload", row.Item("IsEnableSendBarcodeForSalesUpload").ToString)
                ei.SetParameter("INCardNumberCouponAwardForNonMember", row.Item("INCardNumberCouponAwardForNonMember").ToString)
                ei.SetParameter("CreateBy", row.Item("CreateBy").ToString)
                ei.SetParameter("CreateDate", row.Item("CreateDate").ToString)
                ei.SetParameter("EditBy", row.Item("EditBy").ToString)
                ei.SetParameter("EditDate", row.Item("EditDate").ToString)
                ei.SetParameter("Stamp", row.Item("Stamp").ToString)
                ei.SetParameter("IsEnableNewMemberChangeDefaultPassword", row.Item("IsEnableNewMemberChangeDefaultPassword").ToString)
                ' This is the same single call as in the other branches; eRscMaster collects
                ' anything it reports.
                ei.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                ' This branch is reached when neither version pair passes, for example with a POS
                ' at "2021.2 Build 0004". The 13 columns here are the set all three branches
                ' share, so this branch never names the newer settings columns in either the
                ' insert or the update.
                strBuilder.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                strBuilder.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
                strBuilder.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s ")
                strBuilder.AppendLine("End Else Begin ")
                strBuilder.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s ")
                strBuilder.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                ' The oldest branch sets one parameter per name in its text, 13 in all, in the
                ' same order as its column list.
                Dim ei As New SmartSQLClientCommand(strBuilder.ToString)
                ei.SetParameter("AcCompanyID", row.Item("AcCompanyID").ToString)
                ei.SetParameter("IsEnableMaxUseCountPerDay", row.Item("IsEnableMaxUseCountPerDay").ToString)
                ei.SetParameter("MaxUseCountPerDay", row.Item("MaxUseCountPerDay").ToString)
                ei.SetParameter("INCardPointMethod", row.Item("INCardPointMethod").ToString)
                ei.SetParameter("IsAutoInCardNumber", row.Item("IsAutoInCardNumber").ToString)
                ei.SetParameter("IsUsePOSPointCalc", row.Item("IsUsePOSPointCalc").ToString)
                ei.SetParameter("IsPointExcludeVoucher", row.Item("IsPointExcludeVoucher").ToString)
                ei.SetParameter("IsEnableSendBarcodeForSalesUpload", row.Item("IsEnableSendBarcodeForSalesUpload").ToString)
                ei.SetParameter("CreateBy", row.Item("CreateBy").ToString)
                ei.SetParameter("CreateDate", row.Item("CreateDate").ToString)
                ei.SetParameter("EditBy", row.Item("EditBy").ToString)
                ei.SetParameter("EditDate", row.Item("EditDate").ToString)
                ei.SetParameter("Stamp", row.Item("Stamp").ToString)
                ' Each branch ends with this same call. Only the statement text and the set of
                ' parameters differ between them, so a new settings column has to be added to
                ' every branch that should carry it.
                ei.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
        Next row

        '#####################
        '## Download INCard Stock As
        '#####################
        Dim eStkAsCmd As New SmartCommand("pfSyncAcINCardStockAsSelect @AcLocationID#s")
        ' The stored procedure selects the card stock items for this location. These rows are
        ' upserted only and have no pruning pass.
        eStkAsCmd.SetParameter("AcLocationID", strLocation)
        ' The server read reports into eRscMaster, like the company read. An empty result leaves
        ' the loop below idle and changes nothing locally, because this section never deletes.
        Dim dtStkAsServerData As DataTable = eStkAsCmd.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar restarts at 0, and its range becomes the number of card stock rows the stored
        ' procedure returned for this location.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtStkAsServerData.Rows.Count)

        ' Each card stock row is written by calling pfSyncAcINCardStockAsAddNewUpdateExists on the
        ' local database. Whether a given row is inserted or updated is decided inside that
        ' procedure, not in this loop.
        For Each row As DataRow In dtStkAsServerData.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' No connection is assigned to this command here. It is handed whole to SmartSQLClient
            ' for execution, and the Using block disposes it once the blocking call below has
            ' returned.
            Using sqlStkAsCmd As New SqlCommand
                ' With CommandType.StoredProcedure, CommandText is taken as a procedure name. The
                ' parameters below are sent as that procedure's named arguments, so their names
                ' must match the ones the procedure declares.
                sqlStkAsCmd.CommandType = CommandType.StoredProcedure
                sqlStkAsCmd.CommandText = "pfSyncAcINCardStockAsAddNewUpdateExists"

                ' Values go in as the raw column objects, so a DBNull stays a SQL NULL here,
                ' unlike the ToString paths, which write empty strings.
                sqlStkAsCmd.Parameters.Add("@AcINCardStockAsID", SqlDbType.NVarChar).Value = row.Item("AcINCardStockAsID")
                sqlStkAsCmd.Parameters.Add("@AcINCardStockAsDesc", SqlDbType.NVarChar).Value = row.Item("AcINCardStockAsDesc")
                sqlStkAsCmd.Parameters.Add("@Active", SqlDbType.NVarChar).Value = row.Item("Active")
                sqlStkAsCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = row.Item("AcCompanyID")
                sqlStkAsCmd.Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = row.Item("AcStockID")
                sqlStkAsCmd.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = row.Item("AcStockUOMID")
                ' Unlike the NVarChar fields, RenewalYear and Stamp are typed Int and
                ' POSDisplaySeq is typed Decimal. The raw column value is handed over, and
                ' SqlClient converts it to that type when the command runs.
                sqlStkAsCmd.Parameters.Add("@RenewalYear", SqlDbType.Int).Value = row.Item("RenewalYear")
                sqlStkAsCmd.Parameters.Add("@POSDisplaySeq", SqlDbType.Decimal).Value = row.Item("POSDisplaySeq")
                sqlStkAsCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row.Item("CreateBy")
                sqlStkAsCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row.Item("CreateDate")
                sqlStkAsCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row.Item("EditBy")
                sqlStkAsCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row.Item("EditDate")
                sqlStkAsCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row.Item("Stamp")

                Dim eInsertErrMsg As New SmartAccErrMsgList
                ' .Result blocks until the local write completes, so rows are written one after
                ' another in table order. The returned list is merged into eRscMaster so the later
                ' pruning checks see it.
                eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlStkAsCmd).Result
                ' Only a non-empty list is merged, and its combined Text is added with a single
                ' Add call. One failing stock row therefore adds one entry to eRscMaster, however
                ' many messages that entry holds.
                If eInsertErrMsg.Count > 0 Then
                    eRscMaster.Add(eInsertErrMsg.Text)
                End If
            End Using
        Next

        '#####################
        '## Download INCard Prepaid Stock
        '#####################
        Dim eInCardPrepaidStkAsCmd As New SmartCommand("Select a.* From AcINCardPrepaidStockAs a Where Exists (Select 1 From AcINCardPrepaidStockAs x Join AcLocation loc On x.AcCompanyID = loc.AcCompanyID Where loc.AcLocationID = @AcLocationID#s AND a.AcINCardPrepaidStockAsID = x.AcINCardPrepaidStockAsID)")
        ' The EXISTS matches on the prepaid ID against any row of the same table that is owned by
        ' the location's company. A row is returned when its ID is shared with such a row; for
        ' example, ID P1 held by company C1 is returned for any location of C1.
        eInCardPrepaidStkAsCmd.SetParameter("AcLocationID", strLocation)
        ' Server errors from this read go into eRscMaster. Prepaid items have no pruning pass, so
        ' an item removed on the server stays in the local table until something else deletes it.
        Dim dtInCardPrepaidStkAs As DataTable = eInCardPrepaidStkAsCmd.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The range is the number of prepaid items returned for this location's company.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtInCardPrepaidStkAs.Rows.Count)

        ' Each prepaid row is upserted by AcINCardPrepaidStockAsID through one local batch built
        ' per row.
        For Each row As DataRow In dtInCardPrepaidStkAs.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Update leaves AcCompanyID, AcStockID and AcStockUOMID as first inserted. A change to
            ' those on the server does not reach an existing local row.
            Dim eInCardPrepaidStkAsUpdateCmd As New SmartSQLClientCommand("If Not Exists (Select 1 From AcINCardPrepaidStockAs Where AcINCardPrepaidStockAsID=@AcINCardPrepaidStockAsID#s) Begin Insert Into AcINCardPrepaidStockAs (AcINCardPrepaidStockAsID,AcINCardPrepaidStockAsDesc,Active,AcCompanyID,AcStockID,AcStockUOMID,POSDisplaySeq,CreateBy,CreateDate,EditBy,EditDate,Stamp,PrepaidValue) Select @AcINCardPrepaidStockAsID#s,@AcINCardPrepaidStockAsDesc#s,@Active#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@POSDisplaySeq#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s,@PrepaidValue#s End Else Begin Update AcINCardPrepaidStockAs Set AcINCardPrepaidStockAsDesc=@AcINCardPrepaidStockAsDesc#s,Active=@Active#s,POSDisplaySeq=@POSDisplaySeq#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s,PrepaidValue=@PrepaidValue#s Where AcINCardPrepaidStockAsID=@AcINCardPrepaidStockAsID#s End")
            ' The ID serves as the existence key and as the Update's Where key. With a DBNull ID,
            ' both become an empty string, so at most one such local row can exist.
            eInCardPrepaidStkAsUpdateCmd.SetParameter("AcINCardPrepaidStockAsID", row.Item("AcINCardPrepaidStockAsID").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("AcINCardPrepaidStockAsDesc", row.Item("AcINCardPrepaidStockAsDesc").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("Active", row.Item("Active").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("AcCompanyID", row.Item("AcCompanyID").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("AcStockID", row.Item("AcStockID").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("AcStockUOMID", row.Item("AcStockUOMID").ToString)
            ' POSDisplaySeq and, further down, PrepaidValue pass as text from ToString. A decimal
            ' therefore reaches the command formatted by the current culture rather than as a
            ' numeric value.
            eInCardPrepaidStkAsUpdateCmd.SetParameter("POSDisplaySeq", row.Item("POSDisplaySeq").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("CreateBy", row.Item("CreateBy").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("CreateDate", row.Item("CreateDate").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("EditBy", row.Item("EditBy").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("EditDate", row.Item("EditDate").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("Stamp", row.Item("Stamp").ToString)
            eInCardPrepaidStkAsUpdateCmd.SetParameter("PrepaidValue", row.Item("PrepaidValue").ToString)
            ' The error list is eRscMaster, so a failed prepaid write also holds back the
            ' stamp-link pruning that comes next.
            eInCardPrepaidStkAsUpdateCmd.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        '#####################
        '## Download INCard Stamp
        '#####################
        Dim eINcardStampcmd As New SmartCommand("Select * From AcINCardStamp")
        ' AcINCardStamp is read with no filter, so every stamp on the server is copied whatever
        ' its company or location. Server read errors are recorded in eRscMaster.
        Dim dtINCardStamp As DataTable = eINcardStampcmd.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The range is the full stamp count from the server, because no location narrows it.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtINCardStamp.Rows.Count)

        For Each row As DataRow In dtINCardStamp.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' A new builder per row. The text comes out identical each time, because only the
            ' parameter values change between rows.
            Dim strBuilder As New StringBuilder
            With strBuilder
                ' Plain @ names are used because this text runs through a raw SqlCommand rather
                ' than a SmartSQLClientCommand.
                .AppendLine("If Not Exists (Select 1 From AcINCardStamp Where AcINCardStampID=@AcINCardStampID) Begin ")
                ' Fourteen columns go in on insert. The update that follows sets every one of them
                ' except AcINCardStampID, CreateBy and CreateDate, which keep their first-inserted
                ' values.
                .AppendLine("Insert Into AcINCardStamp(AcINCardStampID,StampName,StampImage,CreateBy,CreateDate,EditBy,EditDate,Stamp,StampEnable,StampStartDate,StampEndDate,GiftConversionQty,GiftExpiryDay,StampDescription)")
                .AppendLine("Select @AcINCardStampID,@StampName,@StampImage,@CreateBy,@CreateDate,@EditBy,@EditDate,@Stamp,@StampEnable,@StampStartDate,@StampEndDate,@GiftConversionQty,@GiftExpiryDay,@StampDescription")
                .AppendLine("End Else Begin ")
                .AppendLine("Update AcINCardStamp Set StampName=@StampName,StampImage=@StampImage,EditBy=@EditBy,EditDate=@EditDate,Stamp=@Stamp,StampEnable=@StampEnable,StampStartDate=@StampStartDate,StampEndDate=@StampEndDate,GiftConversionQty=@GiftConversionQty,GiftExpiryDay=@GiftExpiryDay,StampDescription=@StampDescription ")
                .AppendLine("Where AcINCardStampID=@AcINCardStampID End")
            End With
            ' The finished text is kept as a plain string because it goes into a raw SqlCommand
            ' rather than into a SmartSQLClientCommand.
            Dim strSqlCmd As String = strBuilder.ToString

            ' CommandType.Text runs the upsert batch as written. The bare @ names in it are bound
            ' from the Parameters collection filled below.
            Using inCardStampcmd As New SqlCommand
                inCardStampcmd.CommandType = CommandType.Text
                inCardStampcmd.CommandText = strSqlCmd
                ' The timeout is 60 seconds; SqlClient's default is 30.
                inCardStampcmd.CommandTimeout = 60

                ' Raw column values go in, so a DBNull stamp field is written as NULL. In the
                ' SmartSQLClientCommand sections it would become an empty string.
                inCardStampcmd.Parameters.Add("@AcINCardStampID", SqlDbType.NVarChar).Value = row.Item("AcINCardStampID")
                inCardStampcmd.Parameters.Add("@StampName", SqlDbType.NVarChar).Value = row.Item("StampName")
                ' StampImage goes as VarBinary with no size set, so SqlClient sizes it from the
                ' value and the bytes are copied unchanged.
                inCardStampcmd.Parameters.Add("@StampImage", SqlDbType.VarBinary).Value = row.Item("StampImage")
                inCardStampcmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row.Item("CreateBy")
                inCardStampcmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row.Item("CreateDate")
                inCardStampcmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row.Item("EditBy")
                inCardStampcmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row.Item("EditDate")
                inCardStampcmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row.Item("Stamp")
                inCardStampcmd.Parameters.Add("@StampEnable", SqlDbType.NVarChar).Value = row.Item("StampEnable")
                ' StampStartDate and StampEndDate pass as DateTime values straight from the row,
                ' keeping both their time part and any NULL.
                inCardStampcmd.Parameters.Add("@StampStartDate", SqlDbType.DateTime).Value = row.Item("StampStartDate")
                inCardStampcmd.Parameters.Add("@StampEndDate", SqlDbType.DateTime).Value = row.Item("StampEndDate")
                ' GiftConversionQty is typed Decimal and GiftExpiryDay Int; both take the raw
                ' value and are converted by SqlClient when the command runs.
                inCardStampcmd.Parameters.Add("@GiftConversionQty", SqlDbType.Decimal).Value = row.Item("GiftConversionQty")
                inCardStampcmd.Parameters.Add("@GiftExpiryDay", SqlDbType.Int).Value = row.Item("GiftExpiryDay")
                inCardStampcmd.Parameters.Add("@StampDescription", SqlDbType.NVarChar).Value = row.Item("StampDescription")

                Dim eInsertErrMsg As New SmartAccErrMsgList
                ' Blocks on the local write. Any reported error is added to eRscMaster, which
                ' suppresses the stamp-link pruning further down.
                eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(inCardStampcmd).Result
                ' Only a non-empty result is merged, as one entry carrying the list's combined
                ' Text.
                If eInsertErrMsg.Count > 0 Then
                    eRscMaster.Add(eInsertErrMsg.Text)
                End If
            End Using
        Next

        '#####################
        '## Download INCard Stamp Stock As
        '#####################
        Dim eInCardStampStkAsCmd As New SmartCommand("Select a.* From AcINCardStampStockAs a Where Exists (Select 1 From AcINCardStampStockAs x Join AcLocation loc On x.AcCompanyID = loc.AcCompanyID Where loc.AcLocationID = @AcLocationID#s AND a.AcINCardStampStockAsID = x.AcINCardStampStockAsID)")
        eInCardStampStkAsCmd.SetParameter("AcLocationID", strLocation)
        ' dtInCardStampStkAs is filled here and read again by the pruning pass below. That pass
        ' treats it as the complete list of stamp links that should exist locally, so a short list
        ' here would mark good links as stale.
        Dim dtInCardStampStkAs As DataTable = eInCardStampStkAsCmd.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The range is the number of stamp links returned for the location's company.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtInCardStampStkAs.Rows.Count)

        ' Each link is upserted by AcINCardStampStockAsID before any pruning happens, so a link
        ' present on the server is always refreshed first.
        For Each row As DataRow In dtInCardStampStkAs.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Update can re-point the link at another AcINCardStampID, but company, stock and UOM
            ' stay as first inserted.
            Dim eInCardStampStkAsUpdateCmd As New SmartSQLClientCommand("If Not Exists (Select 1 From AcINCardStampStockAs Where AcINCardStampStockAsID = @AcINCardStampStockAsID#s) Begin Insert Into AcINCardStampStockAs (AcINCardStampStockAsID,AcINCardStampID,AcCompanyID,AcStockID,AcStockUOMID,EarnQuantity,RedeemQuantity,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcINCardStampStockAsID#s,@AcINCardStampID#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@EarnQuantity#s,@RedeemQuantity#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s End Else Begin Update AcINCardStampStockAs Set AcINCardStampID=@AcINCardStampID#s,EarnQuantity=@EarnQuantity#s,RedeemQuantity=@RedeemQuantity#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcINCardStampStockAsID=@AcINCardStampStockAsID#s End")
            ' The link ID is the upsert key and the only value the pruning pass compares.
            eInCardStampStkAsUpdateCmd.SetParameter("AcINCardStampStockAsID", row.Item("AcINCardStampStockAsID").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("AcINCardStampID", row.Item("AcINCardStampID").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("AcCompanyID", row.Item("AcCompanyID").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("AcStockID", row.Item("AcStockID").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("AcStockUOMID", row.Item("AcStockUOMID").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("EarnQuantity", row.Item("EarnQuantity").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("RedeemQuantity", row.Item("RedeemQuantity").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("CreateBy", row.Item("CreateBy").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("CreateDate", row.Item("CreateDate").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("EditBy", row.Item("EditBy").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("EditDate", row.Item("EditDate").ToString)
            eInCardStampStkAsUpdateCmd.SetParameter("Stamp", row.Item("Stamp").ToString)
            ' Errors reported here go into eRscMaster and so prevent the pruning pass right below.
            eInCardStampStkAsUpdateCmd.ExecuteNonQueryCommandAsync(eRscMaster)

        Next

        ' Pruning runs only while eRscMaster is still empty, so an error anywhere earlier in this
        ' run skips it, even an error in an unrelated section. Without this guard, a failed or
        ' partial server read would leave dtInCardStampStkAs short. Local rows that still exist on
        ' the server would then be deleted.
        If eRscMaster.Count = 0 Then
            'Delete old record
            Dim eInCardStampStkAsDeleteCmd As New SmartSQLClientCommand("Select AcINCardStampStockAsID From AcINCardStampStockAs")
            ' Every local link ID is read, with no company or location filter. Any local link
            ' whose ID is absent from the server list is deleted, whichever company it belongs to.
            ' No error list is passed to this read.
            Dim dtInCardStampStkAsDeleted As DataTable = eInCardStampStkAsDeleteCmd.ExecuteDataTable
            For Each rowDelete As DataRow In dtInCardStampStkAsDeleted.Rows
                ' Single quotes in the ID are doubled because DataTable.Select parses the filter
                ' as an expression. For example, an ID AB'1 becomes the literal 'AB''1'. No match
                ' means the server list for this location no longer holds the ID, so the local row
                ' is deleted.
                Dim rowData As DataRow() = dtInCardStampStkAs.Select(String.Format("AcINCardStampStockAsID='{0}'", rowDelete.Item("AcINCardStampStockAsID").ToString.Replace("'", "''")))
                ' An empty match array means the ID is missing from the server list. A present ID
                ' is left alone, because the upsert above has already refreshed it.
                If rowData.Length = 0 Then
                    ' The delete is keyed on the one ID and is built fresh for each stale link.
                    Dim eDelInCardStampStkAsInsertCmd As New SmartSQLClientCommand("Delete AcINCardStampStockAs Where AcINCardStampStockAsID=@AcINCardStampStockAsID#s")
                    eDelInCardStampStkAsInsertCmd.SetParameter("AcINCardStampStockAsID", rowDelete.Item("AcINCardStampStockAsID").ToString)
                    ' The guard was checked once before the loop. A failed delete still adds to
                    ' eRscMaster, but it does not stop the remaining deletes in this loop; it does
                    ' stop the package-link pruning later.
                    eDelInCardStampStkAsInsertCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            Next
        End If

        '#####################
        '## Download INCard Package
        '#####################
        Dim eINcardPackagecmd As New SmartCommand("Select * From AcINCardPackage")
        ' As with stamps, packages are read with no filter, so every package on the server is
        ' copied. Server read errors are recorded in eRscMaster.
        Dim dtINCardPackage As DataTable = eINcardPackagecmd.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The range is the full package count from the server.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtINCardPackage.Rows.Count)

        ' Packages are upserted one by one with a raw SqlCommand, in the same way as stamps.
        For Each row As DataRow In dtINCardPackage.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' A new builder per row keeps each command to a single upsert.
            Dim strBuilder As New StringBuilder
            With strBuilder
                .AppendLine("If Not Exists (Select 1 From AcINCardPackage Where AcINCardPackageID = @AcINCardPackageID) Begin ")
                ' Nineteen columns go in on insert. The update below changes all of them except
                ' AcINCardPackageID, CreateBy and CreateDate.
                .AppendLine("Insert Into AcINCardPackage (AcINCardPackageID,AcINCardPackageDesc,PackageCode,PackageImage,CardType,MemberLevel,PriceLevel,DiscountLevel,StampEnable,CreateBy,CreateDate,EditBy,EditDate,Stamp,CardExpiryEnable,CardPinEnable,CardPinType,VoucherCardPin,MAPEnable) ")
                .AppendLine("Select @AcINCardPackageID,@AcINCardPackageDesc,@PackageCode,@PackageImage,@CardType,@MemberLevel,@PriceLevel,@DiscountLevel,@StampEnable,@CreateBy,@CreateDate,@EditBy,@EditDate,@Stamp,@CardExpiryEnable,@CardPinEnable,@CardPinType,@VoucherCardPin,@MAPEnable ")
                .AppendLine("End Else Begin ")
                .AppendLine("Update AcINCardPackage Set AcINCardPackageDesc=@AcINCardPackageDesc,PackageCode=@PackageCode,PackageImage=@PackageImage,CardType=@CardType,MemberLevel=@MemberLevel,PriceLevel=@PriceLevel,DiscountLevel=@DiscountLevel,StampEnable=@StampEnable,EditBy=@EditBy,EditDate=@EditDate,Stamp=@Stamp,CardExpiryEnable=@CardExpiryEnable,CardPinEnable=@CardPinEnable,CardPinType=@CardPinType,VoucherCardPin=@VoucherCardPin,MAPEnable=@MAPEnable ")
                .AppendLine("Where AcINCardPackageID=@AcINCardPackageID End")
            End With
            Dim strSqlCmd As String = strBuilder.ToString

            ' The command is disposed when the Using block ends, after the blocking write below
            ' has returned.
            Using inCardPackagecmd As New SqlCommand
                inCardPackagecmd.CommandType = CommandType.Text
                inCardPackagecmd.CommandText = strSqlCmd
                ' Package writes get 60 seconds, the same as stamps. The bonus-plan and exempt
                ' writes further down get 120.
                inCardPackagecmd.CommandTimeout = 60

                ' All package values are raw column objects, so DBNull reaches the local table as
                ' NULL rather than as an empty string.
                inCardPackagecmd.Parameters.Add("@AcINCardPackageID", SqlDbType.NVarChar).Value = row.Item("AcINCardPackageID")
                inCardPackagecmd.Parameters.Add("@AcINCardPackageDesc", SqlDbType.NVarChar).Value = row.Item("AcINCardPackageDesc")
                inCardPackagecmd.Parameters.Add("@PackageCode", SqlDbType.NVarChar).Value = row.Item("PackageCode")
                ' PackageImage is sent as VarBinary with its size taken from the value, as with
                ' the stamp image.
                inCardPackagecmd.Parameters.Add("@PackageImage", SqlDbType.VarBinary).Value = row.Item("PackageImage")
                inCardPackagecmd.Parameters.Add("@CardType", SqlDbType.NVarChar).Value = row.Item("CardType")
                inCardPackagecmd.Parameters.Add("@MemberLevel", SqlDbType.NVarChar).Value = row.Item("MemberLevel")
                inCardPackagecmd.Parameters.Add("@PriceLevel", SqlDbType.NVarChar).Value = row.Item("PriceLevel")
                inCardPackagecmd.Parameters.Add("@DiscountLevel", SqlDbType.NVarChar).Value = row.Item("DiscountLevel")
                inCardPackagecmd.Parameters.Add("@StampEnable", SqlDbType.NVarChar).Value = row.Item("StampEnable")
                inCardPackagecmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row.Item("CreateBy")
                inCardPackagecmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row.Item("CreateDate")
                inCardPackagecmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row.Item("EditBy")
                inCardPackagecmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row.Item("EditDate")
                inCardPackagecmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row.Item("Stamp")
                inCardPackagecmd.Parameters.Add("@CardExpiryEnable", SqlDbType.NVarChar).Value = row.Item("CardExpiryEnable")
                inCardPackagecmd.Parameters.Add("@CardPinEnable", SqlDbType.NVarChar).Value = row.Item("CardPinEnable")
                inCardPackagecmd.Parameters.Add("@CardPinType", SqlDbType.NVarChar).Value = row.Item("CardPinType")
                ' VoucherCardPin and the other card and pin fields go as NVarChar with no size
                ' set, so SqlClient sizes each from its value.
                inCardPackagecmd.Parameters.Add("@VoucherCardPin", SqlDbType.NVarChar).Value = row.Item("VoucherCardPin")
                inCardPackagecmd.Parameters.Add("@MAPEnable", SqlDbType.NVarChar).Value = row.Item("MAPEnable")

                Dim eInsertErrMsg As New SmartAccErrMsgList
                ' Blocks on the local write. A reported error here stops the package-link pruning
                ' below from running.
                eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(inCardPackagecmd).Result
                ' A non-empty result becomes one entry in eRscMaster and blocks the package-link
                ' pruning.
                If eInsertErrMsg.Count > 0 Then
                    eRscMaster.Add(eInsertErrMsg.Text)
                End If
            End Using
        Next

        '#####################
        '## Download INCard Package Stock As
        '#####################
        Dim eInCardPackageStkAsCmd As New SmartCommand("Select a.* From AcINCardPackageStockAs a Where Exists (Select 1 From AcINCardPackageStockAs x Join AcLocation loc On x.AcCompanyID = loc.AcCompanyID Where loc.AcLocationID = @AcLocationID#s AND a.AcINCardPackageStockAsID = x.AcINCardPackageStockAsID)")
        ' Package links use the same ID-based EXISTS over the location's company as the stamp
        ' links.
        eInCardPackageStkAsCmd.SetParameter("AcLocationID", strLocation)
        ' This table is the reference list for the package-link pruning below, so any ID it lacks
        ' counts as stale there.
        Dim dtInCardPackageStkAs As DataTable = eInCardPackageStkAsCmd.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The range is the number of package links returned for this location's company.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtInCardPackageStkAs.Rows.Count)

        ' Each link is upserted by its own ID before any pruning begins.
        For Each row As DataRow In dtInCardPackageStkAs.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' A new builder per link, so each command holds one upsert batch.
            Dim strBuilder As New StringBuilder
            With strBuilder
                ' The existence test uses the same key as the update's Where clause, so insert and
                ' update can never target different rows.
                .AppendLine("If Not Exists (Select 1 From AcINCardPackageStockAs Where AcINCardPackageStockAsID = @AcINCardPackageStockAsID#s) Begin ")
                .AppendLine("Insert Into AcINCardPackageStockAs (AcINCardPackageStockAsID,AcINCardPackageID,AcCompanyID,AcStockID,AcStockUOMID,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
                .AppendLine("Select @AcINCardPackageStockAsID#s,@AcINCardPackageID#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s ")
                .AppendLine("End Else Begin ")
                ' On update only the package link and the audit fields change. Company, stock and
                ' UOM stay as first inserted.
                .AppendLine("Update AcINCardPackageStockAs Set AcINCardPackageID=@AcINCardPackageID#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s ")
                .AppendLine("Where AcINCardPackageStockAsID=@AcINCardPackageStockAsID#s End")
            End With

            ' Unlike the stamp and package batches, this text runs through SmartSQLClientCommand.
            ' It therefore keeps that class's parameter markers, and its values are set with
            ' SetParameter as strings.
            Dim eInCardPackageStkAsUpdateCmd As New SmartSQLClientCommand(strBuilder.ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("AcINCardPackageStockAsID", row.Item("AcINCardPackageStockAsID").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("AcINCardPackageID", row.Item("AcINCardPackageID").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("AcCompanyID", row.Item("AcCompanyID").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("AcStockID", row.Item("AcStockID").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("AcStockUOMID", row.Item("AcStockUOMID").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("CreateBy", row.Item("CreateBy").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("CreateDate", row.Item("CreateDate").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("EditBy", row.Item("EditBy").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("EditDate", row.Item("EditDate").ToString)
            eInCardPackageStkAsUpdateCmd.SetParameter("Stamp", row.Item("Stamp").ToString)
            ' eRscMaster collects any failure, which then skips the pruning that follows.
            eInCardPackageStkAsUpdateCmd.ExecuteNonQueryCommandAsync(eRscMaster)

        Next

        ' This check runs after all package links are upserted. A failed package write above, or a
        ' failed stamp-link delete earlier, leaves eRscMaster non-empty and skips this pass.
        If eRscMaster.Count = 0 Then
            'Delete old record
            Dim eInCardPackageStkAsDeleteCmd As New SmartSQLClientCommand("Select AcINCardPackageStockAsID From AcINCardPackageStockAs")
            ' Every local package-link ID is read regardless of company, and no error list is
            ' passed to this read.
            Dim dtInCardPackageStkAsDeleted As DataTable = eInCardPackageStkAsDeleteCmd.ExecuteDataTable
            ' Each local ID is looked up in the server list fetched for this location.
            For Each rowDelete As DataRow In dtInCardPackageStkAsDeleted.Rows
                ' Quotes are doubled for the DataTable.Select expression; an ID AB'1 is matched as
                ' 'AB''1'.
                Dim rowData As DataRow() = dtInCardPackageStkAs.Select(String.Format("AcINCardPackageStockAsID='{0}'", rowDelete.Item("AcINCardPackageStockAsID").ToString.Replace("'", "''")))
                ' No match means the server no longer lists this link for the location, so the
                ' local row is removed.
                If rowData.Length = 0 Then
                    Dim eDelInCardPackageStkAsInsertCmd As New SmartSQLClientCommand("Delete AcINCardPackageStockAs Where AcINCardPackageStockAsID=@AcINCardPackageStockAsID#s")
                    eDelInCardPackageStkAsInsertCmd.SetParameter("AcINCardPackageStockAsID", rowDelete.Item("AcINCardPackageStockAsID").ToString)
                    ' The delete reports into eRscMaster. The guard has already been passed, so
                    ' the loop continues through the rest of the IDs.
                    eDelInCardPackageStkAsInsertCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            Next
        End If

        '#####################
        '## Download INCard Bonus Points Plan
        '#####################

        Dim eInCardBounsPointPlanCmd As New SmartCommand("EXEC pfSyncAcINCardBonusPointPlanMSelect @AcLocationID#s ")
        ' The stored procedure picks the plans for this location. Its result is also the reference
        ' list for the pruning pass below, so any plan it omits is deleted locally once the run
        ' has no errors.
        eInCardBounsPointPlanCmd.SetParameter("AcLocationID", strLocation)
        ' A server read error here lands in eRscMaster, which on its own keeps the plan pruning
        ' after this loop from running.
        Dim dtInCardBounsPointPlanM As DataTable = eInCardBounsPointPlanCmd.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The range counts plan masters only. The detail rows written for each plan do not advance
        ' the bar.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtInCardBounsPointPlanM.Rows.Count)

        ' For each plan, the master row is written first, then its store row, its package links,
        ' its stock list and its exclude list, all inside one Using block.
        For Each row As DataRow In dtInCardBounsPointPlanM.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' The master command is disposed only after all of this plan's detail writes have
            ' finished, because they sit inside its Using block.
            Using sqlInCardBonusPointID As New SqlCommand
                sqlInCardBonusPointID.CommandType = CommandType.StoredProcedure
                ' Whether the plan is inserted or updated is decided inside this local stored
                ' procedure.
                sqlInCardBonusPointID.CommandText = "pfSyncAcINCardBonusPointPlanMAddNewUpdateExists"
                ' Bonus-plan writes allow 120 seconds each.
                sqlInCardBonusPointID.CommandTimeout = 120

                ' Text fields use ToString here, so a DBNull ID or description is sent as an empty
                ' string. Dates and Stamp go through Convert, as noted below.
                sqlInCardBonusPointID.Parameters.Add("@AcINCardBonusPointPlanMID", SqlDbType.NVarChar).Value = row.Item("AcINCardBonusPointPlanMID").ToString
                sqlInCardBonusPointID.Parameters.Add("@AcINCardBonusPointPlanMDesc", SqlDbType.NVarChar).Value = row.Item("AcINCardBonusPointPlanMDesc").ToString
                sqlInCardBonusPointID.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = row.Item("AcCompanyID").ToString
                ' Convert.ToDateTime throws on DBNull, so a server plan with a null date raises an
                ' exception. Nothing in this method or in SynchronizeData catches it, so the
                ' remaining sections of the run do not execute.
                sqlInCardBonusPointID.Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row.Item("PlanStartDate"))
                sqlInCardBonusPointID.Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row.Item("PlanEndDate"))
                ' BonusPointMultiplier is passed as text into a Decimal-typed parameter, and
                ' SqlClient converts it when the call runs.
                sqlInCardBonusPointID.Parameters.Add("@BonusPointMultiplier", SqlDbType.Decimal).Value = row.Item("BonusPointMultiplier").ToString
                sqlInCardBonusPointID.Parameters.Add("@IsStoreWide", SqlDbType.NVarChar).Value = row.Item("IsStoreWide").ToString
                sqlInCardBonusPointID.Parameters.Add("@IsPOSCanDownload", SqlDbType.NVarChar).Value = row.Item("IsPOSCanDownload").ToString
                sqlInCardBonusPointID.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row.Item("CreateBy").ToString
                sqlInCardBonusPointID.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row.Item("CreateDate"))
                sqlInCardBonusPointID.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row.Item("EditBy").ToString
                sqlInCardBonusPointID.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(row.Item("EditDate"))
                ' Stamp is converted to Int32 before it is added, so the parameter holds a number
                ' rather than the raw column object.
                sqlInCardBonusPointID.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row.Item("Stamp"))

                ' BonusPointMethod is added only when both POS and DynaMod reach these builds.
                ' Below that, the stored procedure is called with one parameter fewer, so the
                ' parameter list sent depends on the version pair.
                If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0019" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0007" Then
                    ' This is the only parameter added conditionally. Its name must exist on the
                    ' local procedure for the builds that pass the version test.
                    sqlInCardBonusPointID.Parameters.Add("@BonusPointMethod", SqlDbType.NVarChar).Value = row.Item("BonusPointMethod").ToString
                End If

                ' One list variable serves the master write and every detail write of this plan;
                ' each call replaces its contents.
                Dim eInsertErrMsg As New SmartAccErrMsgList
                ' Blocks until the master row is written. Its error list is reused for the detail
                ' writes of the same plan below.
                eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardBonusPointID).Result
                ' Failures of the master write are merged into eRscMaster before the detail rows
                ' are fetched.
                If eInsertErrMsg.Count > 0 Then
                    eRscMaster.Add(eInsertErrMsg.Text)
                End If

                '#####################
                '## Download INCard Bonus Points Plan D Location As
                '#####################
                Dim eInCardBounsPointPlanDLocationAsCmd As New SmartCommand("Select a.* From AcINCardBonusPointPlanDLocationAs a Where a.AcINCardBonusPointPlanMID = @AcINCardBonusPointPlanMID#s AND a.AcLocationID = @AcLocationID#s")
                ' Only this store's row of the plan is fetched, so the location rows of other
                ' stores are never copied.
                eInCardBounsPointPlanDLocationAsCmd.SetParameter("AcINCardBonusPointPlanMID", row.Item("AcINCardBonusPointPlanMID").ToString)
                ' The filter uses strLocation, not the plan's company. A plan returned for this
                ' location may therefore still have no store row to copy here.
                eInCardBounsPointPlanDLocationAsCmd.SetParameter("AcLocationID", strLocation)
                ' Errors of this per-plan server read go into eRscMaster and block the plan
                ' pruning for the whole run.
                Dim dtInCardBounsPointPlanDLocationAs As DataTable = eInCardBounsPointPlanDLocationAsCmd.ExecuteDataTable(eRscMaster)
                ' Each returned store row is written by its own procedure call.
                For Each rowLoc As DataRow In dtInCardBounsPointPlanDLocationAs.Rows
                    Using sqlInCardBonusPointDLocationAs As New SqlCommand
                        sqlInCardBonusPointDLocationAs.CommandType = CommandType.StoredProcedure
                        ' The upsert decision for the store row lies inside this local procedure.
                        sqlInCardBonusPointDLocationAs.CommandText = "pfSyncAcINCardBonusPointPlanDLocationAsAddNewUpdateExists"
                        sqlInCardBonusPointDLocationAs.CommandTimeout = 120

                        With sqlInCardBonusPointDLocationAs.Parameters
                            .Add("@AcINCardBonusPointPlanDLocationAsID", SqlDbType.NVarChar).Value = rowLoc.Item("AcINCardBonusPointPlanDLocationAsID").ToString
                            .Add("@AcINCardBonusPointPlanMID", SqlDbType.NVarChar).Value = rowLoc.Item("AcINCardBonusPointPlanMID").ToString
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowLoc.Item("AcCompanyID").ToString
                            ' AcLocationID comes from the fetched row, and the query filter makes
                            ' it equal to strLocation.
                            .Add("@AcLocationID", SqlDbType.NVarChar).Value = rowLoc.Item("AcLocationID").ToString
                            .Add("@IsPlanActive", SqlDbType.NVarChar).Value = rowLoc.Item("IsPlanActive").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = rowLoc.Item("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowLoc.Item("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = rowLoc.Item("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowLoc.Item("EditDate"))
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row.Item("Stamp"))
                        End With

                        ' eInsertErrMsg is replaced by each call, so the check that follows looks
                        ' only at this write's result.
                        eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardBonusPointDLocationAs).Result

                        If eInsertErrMsg.Count > 0 Then
                            eRscMaster.Add(eInsertErrMsg.Text)
                        End If
                    End Using
                Next

                '#####################
                '## Download INCard Bonus Points Plan D Package As
                '#####################
                If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0019" Then
                    ' Package links are fetched only from this POS build on. This matches the
                    ' version test on the package-link delete in the pruning pass below.
                    Dim eInCardBounsPointPlanPckgAsCmd As New SmartCommand("Select a.* From AcINCardBonusPointPlanDPackageAs a Where a.AcINCardBonusPointPlanMID = @AcINCardBonusPointPlanMID#s")
                    eInCardBounsPointPlanPckgAsCmd.SetParameter("AcINCardBonusPointPlanMID", row.Item("AcINCardBonusPointPlanMID").ToString)
                    ' An error in this read is recorded in eRscMaster like the other detail reads.
                    Dim dtInCardBounsPointPlanPckgAs As DataTable = eInCardBounsPointPlanPckgAsCmd.ExecuteDataTable(eRscMaster)
                    ' Package links are upserted through the procedure below; no delete runs for
                    ' them here, unlike the stock and exclude lists.
                    For Each dRow As DataRow In dtInCardBounsPointPlanPckgAs.Rows
                        Using sqlInCardBonusPointPckgAs As New SqlCommand
                            sqlInCardBonusPointPckgAs.CommandType = CommandType.StoredProcedure
                            sqlInCardBonusPointPckgAs.CommandText = "pfSyncAcINCardBonusPointPlanDPackageAsAddNewUpdateExists"
                            sqlInCardBonusPointPckgAs.CommandTimeout = 120
                            With sqlInCardBonusPointPckgAs.Parameters
                                .Add("@AcINCardBonusPointPlanDPackageAsID", SqlDbType.NVarChar).Value = dRow.Item("AcINCardBonusPointPlanDPackageAsID").ToString
                                .Add("@AcINCardBonusPointPlanMID", SqlDbType.NVarChar).Value = dRow.Item("AcINCardBonusPointPlanMID").ToString
                                ' AcINCardPackageID links to the packages copied earlier in this
                                ' run.
                                .Add("@AcINCardPackageID", SqlDbType.NVarChar).Value = dRow.Item("AcINCardPackageID").ToString
                                .Add("@IsPlanActive", SqlDbType.NVarChar).Value = dRow.Item("IsPlanActive").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = dRow.Item("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dRow.Item("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = dRow.Item("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dRow.Item("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(row.Item("Stamp"))
                            End With
                            ' This is a blocking write; only its own error list is checked next.
                            eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardBonusPointPckgAs).Result

                            If eInsertErrMsg.Count > 0 Then
                                eRscMaster.Add(eInsertErrMsg.Text)
                            End If
                        End Using
                    Next
                End If


                '#####################
                '## Download INCard Bonus Points Plan D Stock As
                '#####################
                Dim eInCardBounsPointPlanStkAsCmd As New SmartCommand("Select a.* From AcINCardBonusPointPlanDStockAs a Where a.AcINCardBonusPointPlanMID = @AcINCardBonusPointPlanMID#s ")
                ' The stock list is read by plan ID alone, with no location filter.
                eInCardBounsPointPlanStkAsCmd.SetParameter("AcINCardBonusPointPlanMID", row.Item("AcINCardBonusPointPlanMID").ToString)
                ' The server list is read before the local delete, so the delete and the inserts
                ' below run back to back for this plan.
                Dim dtInCardBounsPointPlanStkAs As DataTable = eInCardBounsPointPlanStkAsCmd.ExecuteDataTable(eRscMaster)

                ' Delete-then-insert: the plan's stock list is replaced as a whole, so items
                ' removed on the server disappear locally without a separate pruning pass. If the
                ' delete reports an error, the inserts below still run and the error stays in
                ' eRscMaster.
                Using sqlDeleteInCardPlanStockAs As New SqlCommand
                    ' This is a plain text DELETE through SqlCommand, so its parameter uses the
                    ' bare @ name.
                    sqlDeleteInCardPlanStockAs.CommandType = CommandType.Text
                    sqlDeleteInCardPlanStockAs.CommandText = "DELETE AcINCardBonusPointPlanDStockAs WHERE AcINCardBonusPointPlanMID = @AcINCardBonusPointPlanMID"
                    sqlDeleteInCardPlanStockAs.CommandTimeout = 120

                    With sqlDeleteInCardPlanStockAs.Parameters
                        ' The plan ID is passed with ToString, the same way as in the server read,
                        ' so both use the same key text.
                        .Add("@AcINCardBonusPointPlanMID", SqlDbType.NVarChar).Value = row.Item("AcINCardBonusPointPlanMID").ToString
                    End With

                    ' The call blocks, so the old rows are gone before the first insert starts.
                    eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlDeleteInCardPlanStockAs).Result

                    If eInsertErrMsg.Count > 0 Then
                        eRscMaster.Add(eInsertErrMsg.Text)
                    End If
                End Using

                ' This runs after the delete above. With an empty dtInCardBounsPointPlanStkAs, the
                ' plan ends up with no stock rows locally.
                For Each rowSAs As DataRow In dtInCardBounsPointPlanStkAs.Rows
                    ' Each stock row gets its own command, disposed after its write.
                    Using sqlInCardBonusPointStkAs As New SqlCommand
                        sqlInCardBonusPointStkAs.CommandType = CommandType.StoredProcedure
                        ' The local procedure writes each stock row, since the rows just deleted
                        ' leave nothing to match.
                        sqlInCardBonusPointStkAs.CommandText = "pfSyncAcINCardBonusPointPlanDStockAsAddNewUpdateExists"
                        sqlInCardBonusPointStkAs.CommandTimeout = 120

                        With sqlInCardBonusPointStkAs.Parameters
                            .Add("@AcINCardBonusPointPlanDStockAsID", SqlDbType.NVarChar).Value = rowSAs.Item("AcINCardBonusPointPlanDStockAsID").ToString
                            .Add("@AcINCardBonusPointPlanMID", SqlDbType.NVarChar).Value = rowSAs.Item("AcINCardBonusPointPlanMID").ToString
                            ' ItemNo and ItemDisplaySeq are converted before they are added, so
                            ' the parameters hold Int32 and Decimal values rather than text.
                            .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(rowSAs.Item("ItemNo"))
                            .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(rowSAs.Item("ItemDisplaySeq"))
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowSAs.Item("AcCompanyID").ToString
                            .Add("@AcStockID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockID").ToString
                            .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockUOMID").ToString
                            ' Category and brand IDs are sent alongside stock and UOM, so a plan
                            ' line can refer to any of these four.
                            .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockCategoryID").ToString
                            .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockBrandID").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = rowSAs.Item("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowSAs.Item("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = rowSAs.Item("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowSAs.Item("EditDate"))
                            ' Stamp here comes from the stock row itself.
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(rowSAs.Item("Stamp"))
                        End With

                        ' Each stock insert is checked on its own result.
                        eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardBonusPointStkAs).Result

                        If eInsertErrMsg.Count > 0 Then
                            eRscMaster.Add(eInsertErrMsg.Text)
                        End If
                    End Using
                Next

                '#####################
                '## Download INCard Bonus Points Plan D Exclude Stock As
                '#####################
                Dim eInCardBounsPointPExcludePlanStkAsCmd As New SmartCommand("Select a.* From AcINCardBonusPointPlanDExcludeStockAs a Where a.AcINCardBonusPointPlanMID = @AcINCardBonusPointPlanMID#s ")
                ' The exclude list is read by plan ID alone, just like the stock list.
                eInCardBounsPointPExcludePlanStkAsCmd.SetParameter("AcINCardBonusPointPlanMID", row.Item("AcINCardBonusPointPlanMID").ToString)
                ' It is read before the local delete, so this plan's old exclude rows are cleared
                ' only after the new list is in hand.
                Dim dtInCardBounsPointPlanExcludeStkAs As DataTable = eInCardBounsPointPExcludePlanStkAsCmd.ExecuteDataTable(eRscMaster)

                ' Same replace-as-a-whole pattern as the stock list, applied to this plan's
                ' exclude list.
                Using sqlDeleteInCardExcludePlanStockAs As New SqlCommand
                    ' This is a plain text DELETE with a bare @ parameter, run through a raw
                    ' SqlCommand.
                    sqlDeleteInCardExcludePlanStockAs.CommandType = CommandType.Text
                    sqlDeleteInCardExcludePlanStockAs.CommandText = "DELETE AcINCardBonusPointPlanDExcludeStockAs WHERE AcINCardBonusPointPlanMID = @AcINCardBonusPointPlanMID"
                    sqlDeleteInCardExcludePlanStockAs.CommandTimeout = 120

                    With sqlDeleteInCardExcludePlanStockAs.Parameters
                        .Add("@AcINCardBonusPointPlanMID", SqlDbType.NVarChar).Value = row.Item("AcINCardBonusPointPlanMID").ToString
                    End With

                    ' The call blocks, so the delete finishes before any exclude row is written.
                    eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlDeleteInCardExcludePlanStockAs).Result

                    If eInsertErrMsg.Count > 0 Then
                        eRscMaster.Add(eInsertErrMsg.Text)
                    End If
                End Using

                ' Inserts begin only after the delete returns, so rows from the previous run are
                ' already gone, as long as the delete succeeded.
                For Each rowEExSAs As DataRow In dtInCardBounsPointPlanExcludeStkAs.Rows
                    Using sqlInCardBonusPointExcludeStkAs As New SqlCommand
                        sqlInCardBonusPointExcludeStkAs.CommandType = CommandType.StoredProcedure
                        ' Each exclude row goes through its own local procedure call.
                        sqlInCardBonusPointExcludeStkAs.CommandText = "pfSyncAcINCardBonusPointPlanDExcludeStockAsAddNewUpdateExists"
                        sqlInCardBonusPointExcludeStkAs.CommandTimeout = 120

                        With sqlInCardBonusPointExcludeStkAs.Parameters
                            .Add("@AcINCardBonusPointPlanDExcludeStockAsID", SqlDbType.NVarChar).Value = rowEExSAs.Item("AcINCardBonusPointPlanDExcludeStockAsID").ToString
                            .Add("@AcINCardBonusPointPlanMID", SqlDbType.NVarChar).Value = rowEExSAs.Item("AcINCardBonusPointPlanMID").ToString
                            ' The conversions here mirror the stock list, with Int32 for ItemNo
                            ' and Decimal for ItemDisplaySeq.
                            .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(rowEExSAs.Item("ItemNo"))
                            .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(rowEExSAs.Item("ItemDisplaySeq"))
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowEExSAs.Item("AcCompanyID").ToString
                            .Add("@AcStockID", SqlDbType.NVarChar).Value = rowEExSAs.Item("AcStockID").ToString
                            .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = rowEExSAs.Item("AcStockUOMID").ToString
                            .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = rowEExSAs.Item("AcStockCategoryID").ToString
                            .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = rowEExSAs.Item("AcStockBrandID").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = rowEExSAs.Item("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowEExSAs.Item("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = rowEExSAs.Item("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowEExSAs.Item("EditDate"))
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(rowEExSAs.Item("Stamp"))
                        End With

                        ' A blocking write; its result alone decides whether an entry is added.
                        eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardBonusPointExcludeStkAs).Result

                        If eInsertErrMsg.Count > 0 Then
                            eRscMaster.Add(eInsertErrMsg.Text)
                        End If
                    End Using
                Next
            End Using
        Next

        ' Same guard as the stamp-link and package-link pruning. Errors from any earlier section,
        ' including the per-plan detail rows above, leave stale plans in place for this run.
        If eRscMaster.Count = 0 Then
            'Delete old record
            Dim eInCardPlanDeleteCmd As New SmartSQLClientCommand("Select AcINCardBonusPointPlanMID From AcINCardBonusPointPlanM")
            ' Unlike the stamp-link and package-link pruning, this local read passes eRscMaster,
            ' so an error reading the local plans is recorded too.
            Dim dtInCardPlanDeleted As DataTable = eInCardPlanDeleteCmd.ExecuteDataTable(eRscMaster)
            ' Each local plan ID is checked against the plans the server returned for this
            ' location.
            For Each rowDelete As DataRow In dtInCardPlanDeleted.Rows
                ' This SmartCommand is not executed. It only carries the filter text with the
                ' local plan ID set as its parameter, for the Select below.
                Dim eSmartCmd As New SmartCommand("AcINCardBonusPointPlanMID=@AcINCardBonusPointPlanMID#s")
                eSmartCmd.SetParameter("AcINCardBonusPointPlanMID", rowDelete.Item("AcINCardBonusPointPlanMID").ToString)
                ' The filter text comes from GenerateScript(False) on a SmartCommand holding the
                ' local ID, instead of the hand-escaped format string used for the stamp and
                ' package links.
                Dim rowData As DataRow() = dtInCardBounsPointPlanM.Select(eSmartCmd.GenerateScript(False))
                ' No match means the location's plan list from the server no longer includes this
                ' ID.
                If rowData.Length = 0 Then
                    Dim strPlan As New StringBuilder
                    ' Child tables are deleted before AcINCardBonusPointPlanM, so no detail row is
                    ' left pointing at a removed plan. All the statements run as one batch sharing
                    ' a single parameter.
                    strPlan.AppendLine("Delete AcINCardBonusPointPlanDExcludeStockAs Where AcINCardBonusPointPlanMID=@AcINCardBonusPointPlanMID#s")
                    ' The stock list is cleared in the same batch as the exclude list, before the
                    ' master row.
                    strPlan.AppendLine("Delete AcINCardBonusPointPlanDStockAs Where AcINCardBonusPointPlanMID=@AcINCardBonusPointPlanMID#s")
                    strPlan.AppendLine("Delete AcINCardBonusPointPlanDLocationAs Where AcINCardBonusPointPlanMID=@AcINCardBonusPointPlanMID#s")
                    ' The master row is deleted after its exclude, stock and store rows in the
                    ' same batch.
                    strPlan.AppendLine("Delete AcINCardBonusPointPlanM Where AcINCardBonusPointPlanMID=@AcINCardBonusPointPlanMID#s")
                    ' The package-link delete is appended after the master delete, and only on POS
                    ' builds where that table is downloaded at all.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0019" Then
                        ' On older POS builds the batch has no package-link statement, since that
                        ' table is never downloaded there.
                        strPlan.AppendLine("Delete AcINCardBonusPointPlanDPackageAs Where AcINCardBonusPointPlanMID=@AcINCardBonusPointPlanMID#s")
                    End If

                    ' The batch runs as a single SmartSQLClientCommand, so all of its statements
                    ' share one parameter value.
                    Dim eInCardBounsPointPlanDeleteCmd As New SmartSQLClientCommand(strPlan.ToString)
                    eInCardBounsPointPlanDeleteCmd.SetParameter("AcINCardBonusPointPlanMID", rowDelete.Item("AcINCardBonusPointPlanMID").ToString)
                    ' This delete reports into eRscMaster, and a failure here also keeps the
                    ' exempt-plan pruning from running.
                    eInCardBounsPointPlanDeleteCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            Next
        End If

        '#####################
        '## Download INCard Point Exempt Plan (ST-1331)
        '#####################
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0164" Then
            ' This runs only when both version tests pass, for example a POS at "2023.2 Build
            ' 0009" or later. Otherwise point-exempt plans are neither downloaded nor pruned in
            ' this run, and eRscMaster is left unchanged by them.
            Me.SyncInCardPointExemptSettings(strLocation, pbarMaster, eRscMaster)
        End If

        ' The End entry carries the text of every error gathered in the run, from all sections.
        If eRscMaster.Count > 0 Then
            ' eRscMaster.Text follows the word End on a new line, so the whole error list of the
            ' run lands in one log entry.
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "INCard Setting Download", Me.SyncProcessBatchID), "", "")
        Else
            ' A run with no errors logs a bare End under the same title as the Start entry.
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "INCard Setting Download", Me.SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Upserts the point-exempt plans for the location, then for each plan its store row, stock
    ''' list and exclude list. It then deletes local plans the server no longer returns. It shares
    ''' eRscMaster with the caller.
    ''' </summary>
    Private Sub SyncInCardPointExemptSettings(ByVal strLocation As String, ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        '#####################
        '## Download INCard Point Exempt Plan (ST-1331)
        '#####################
        Dim eInCardPointExemptPlanCmd As New SmartCommand("EXEC pfSyncAcINCardPointExemptSelect @AcLocationID#s ")
        ' This result is the reference list for the pruning at the end, so any plan it omits is
        ' removed locally when the run has no errors.
        eInCardPointExemptPlanCmd.SetParameter("AcLocationID", strLocation)
        ' A server read error lands in eRscMaster and, on its own, blocks the pruning at the end
        ' of this method.
        Dim dtInCardPointExemptPlanM As DataTable = eInCardPointExemptPlanCmd.ExecuteDataTable(eRscMaster)

        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The range counts exempt plan masters only; detail writes do not move the bar.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtInCardPointExemptPlanM.Rows.Count)

        ' For each exempt plan, the master row is written first, then its store row, stock list
        ' and exclude list, all before the next plan.
        For Each dRow As DataRow In dtInCardPointExemptPlanM.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using sqlInCardPointExemptID As New SqlCommand
                sqlInCardPointExemptID.CommandType = CommandType.StoredProcedure
                ' Whether the exempt plan is inserted or updated is decided inside this local
                ' procedure.
                sqlInCardPointExemptID.CommandText = "pfSyncAcINCardPointExemptAddNewUpdateExists"
                sqlInCardPointExemptID.CommandTimeout = 120

                ' The ID and text fields use ToString, so DBNull arrives as an empty string.
                sqlInCardPointExemptID.Parameters.Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = dRow.Item("AcINCardPointExemptID").ToString
                sqlInCardPointExemptID.Parameters.Add("@AcINCardPointExemptDesc", SqlDbType.NVarChar).Value = dRow.Item("AcINCardPointExemptDesc").ToString
                sqlInCardPointExemptID.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dRow.Item("AcCompanyID").ToString
                ' Dates and Stamp are the raw row values here, so a DBNull start or end date goes
                ' in as NULL. The bonus-plan master instead converts its dates with
                ' Convert.ToDateTime.
                sqlInCardPointExemptID.Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = dRow.Item("PlanStartDate")
                sqlInCardPointExemptID.Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = dRow.Item("PlanEndDate")
                sqlInCardPointExemptID.Parameters.Add("@IsStoreWide", SqlDbType.NVarChar).Value = dRow.Item("IsStoreWide").ToString
                sqlInCardPointExemptID.Parameters.Add("@IsPOSCanDownload", SqlDbType.NVarChar).Value = dRow.Item("IsPOSCanDownload").ToString
                sqlInCardPointExemptID.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dRow.Item("CreateBy").ToString
                sqlInCardPointExemptID.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dRow.Item("CreateDate")
                sqlInCardPointExemptID.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dRow.Item("EditBy").ToString
                sqlInCardPointExemptID.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dRow.Item("EditDate")
                sqlInCardPointExemptID.Parameters.Add("@Stamp", SqlDbType.Int).Value = dRow.Item("Stamp")

                ' One list variable serves the master write and every detail write of this plan.
                Dim eInsertErrMsg As New SmartAccErrMsgList
                ' This call blocks until the exempt master row is written; each later write of the
                ' plan replaces the list's contents.
                eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardPointExemptID).Result
                ' A failed master write is merged into eRscMaster before the detail reads start.
                If eInsertErrMsg.Count > 0 Then
                    eRscMaster.Add(eInsertErrMsg.Text)
                End If

                '#####################
                '## Download INCard Point Exempt Plan D Location As (ST-1331)
                '#####################
                Dim eInCardPointExemptPlanDLocationAsCmd As New SmartCommand("Select a.* From AcINCardPointExemptLocationAs a Where a.AcINCardPointExemptID = @AcINCardPointExemptID#s AND a.AcLocationID = @AcLocationID#s")
                ' Only this store's location row of the exempt plan is fetched.
                eInCardPointExemptPlanDLocationAsCmd.SetParameter("AcINCardPointExemptID", dRow.Item("AcINCardPointExemptID").ToString)
                ' The filter uses strLocation, so only this store's row is copied.
                eInCardPointExemptPlanDLocationAsCmd.SetParameter("AcLocationID", strLocation)
                ' Errors of this per-plan read go into eRscMaster.
                Dim dtInCardPointExemptPlanDLocationAs As DataTable = eInCardPointExemptPlanDLocationAsCmd.ExecuteDataTable(eRscMaster)
                ' Each store row is written through its own procedure call.
                For Each rowLoc As DataRow In dtInCardPointExemptPlanDLocationAs.Rows
                    Using sqlInCardPointExemptPlanDLocationAs As New SqlCommand
                        sqlInCardPointExemptPlanDLocationAs.CommandType = CommandType.StoredProcedure
                        sqlInCardPointExemptPlanDLocationAs.CommandText = "pfSyncAcINCardPointExemptLocationAsAddNewUpdateExists"
                        sqlInCardPointExemptPlanDLocationAs.CommandTimeout = 120

                        With sqlInCardPointExemptPlanDLocationAs.Parameters
                            .Add("@AcINCardPointExemptLocationAsID", SqlDbType.NVarChar).Value = rowLoc.Item("AcINCardPointExemptLocationAsID").ToString
                            .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = rowLoc.Item("AcINCardPointExemptID").ToString
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowLoc.Item("AcCompanyID").ToString
                            ' AcLocationID is taken from the row; the filter makes it equal to
                            ' strLocation.
                            .Add("@AcLocationID", SqlDbType.NVarChar).Value = rowLoc.Item("AcLocationID").ToString
                            .Add("@IsPlanActive", SqlDbType.NVarChar).Value = rowLoc.Item("IsPlanActive").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = rowLoc.Item("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowLoc.Item("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = rowLoc.Item("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowLoc.Item("EditDate"))
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dRow.Item("Stamp"))
                        End With
                        ' This write blocks, and its own result alone is checked next.
                        eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardPointExemptPlanDLocationAs).Result

                        If eInsertErrMsg.Count > 0 Then
                            eRscMaster.Add(eInsertErrMsg.Text)
                        End If
                    End Using
                Next


                '#####################
                '## Download INCard Point Exempt Plan D Stock As (ST-1331)
                '#####################
                Dim eInCardPointExemptPlanStkAsCmd As New SmartCommand("Select a.* From AcINCardPointExemptStockAs a Where a.AcINCardPointExemptID = @AcINCardPointExemptID#s ")
                ' The stock list is selected by exempt plan ID only.
                eInCardPointExemptPlanStkAsCmd.SetParameter("AcINCardPointExemptID", dRow.Item("AcINCardPointExemptID").ToString)
                ' It is read before the delete that follows, so the replacement for this plan runs
                ' back to back.
                Dim dtInCardPointExemptPlanStkAs As DataTable = eInCardPointExemptPlanStkAsCmd.ExecuteDataTable(eRscMaster)

                ' Delete-then-insert for the exempt plan's stock list: items dropped on the server
                ' vanish locally, and an empty server list leaves the plan with none.
                Using sqlDeleteInCardPointExemptPlanStockAs As New SqlCommand
                    sqlDeleteInCardPointExemptPlanStockAs.CommandType = CommandType.Text
                    ' This is a plain text DELETE with a bare @ parameter, through a raw
                    ' SqlCommand.
                    sqlDeleteInCardPointExemptPlanStockAs.CommandText = "DELETE AcINCardPointExemptStockAs WHERE AcINCardPointExemptID = @AcINCardPointExemptID"
                    sqlDeleteInCardPointExemptPlanStockAs.CommandTimeout = 120

                    With sqlDeleteInCardPointExemptPlanStockAs.Parameters
                        .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = dRow.Item("AcINCardPointExemptID").ToString
                    End With

                    ' The delete blocks and finishes before the inserts start.
                    eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlDeleteInCardPointExemptPlanStockAs).Result

                    If eInsertErrMsg.Count > 0 Then
                        eRscMaster.Add(eInsertErrMsg.Text)
                    End If
                End Using

                ' Each server stock row is inserted once the old list is cleared.
                For Each rowSAs As DataRow In dtInCardPointExemptPlanStkAs.Rows
                    Using sqlInCardPointExemptPlanStkAs As New SqlCommand
                        sqlInCardPointExemptPlanStkAs.CommandType = CommandType.StoredProcedure
                        ' The local procedure writes each stock row of the exempt plan.
                        sqlInCardPointExemptPlanStkAs.CommandText = "pfSyncAcINCardPointExemptStockAsAddNewUpdateExists"
                        sqlInCardPointExemptPlanStkAs.CommandTimeout = 120

                        With sqlInCardPointExemptPlanStkAs.Parameters
                            .Add("@AcINCardPointExemptStockAsID", SqlDbType.NVarChar).Value = rowSAs.Item("AcINCardPointExemptStockAsID").ToString
                            .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = rowSAs.Item("AcINCardPointExemptID").ToString
                            ' ItemNo and ItemDisplaySeq are converted to Int32 and Decimal before
                            ' they are added.
                            .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(rowSAs.Item("ItemNo"))
                            .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(rowSAs.Item("ItemDisplaySeq"))
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowSAs.Item("AcCompanyID").ToString
                            .Add("@AcStockID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockID").ToString
                            .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockUOMID").ToString
                            .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockCategoryID").ToString
                            .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockBrandID").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = rowSAs.Item("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowSAs.Item("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = rowSAs.Item("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowSAs.Item("EditDate"))
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(rowSAs.Item("Stamp"))
                        End With

                        ' Each insert is checked on its own result.
                        eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardPointExemptPlanStkAs).Result

                        If eInsertErrMsg.Count > 0 Then
                            eRscMaster.Add(eInsertErrMsg.Text)
                        End If
                    End Using
                Next

                '#####################
                '## Download INCard Point Exempt Plan D Exclude Stock As(ST-1331)
                '#####################
                Dim eInCardPointExcludeExemptPlanStkAsCmd As New SmartCommand("Select a.* From AcINCardPointExemptExcludeStockAs a Where a.AcINCardPointExemptID = @AcINCardPointExemptID#s ")
                ' The exclude list is selected by exempt plan ID only.
                eInCardPointExcludeExemptPlanStkAsCmd.SetParameter("AcINCardPointExemptID", dRow.Item("AcINCardPointExemptID").ToString)
                ' Errors of this read are recorded in eRscMaster like the other detail reads.
                Dim dtInCardPointExcludeExemptPlanStkAs As DataTable = eInCardPointExcludeExemptPlanStkAsCmd.ExecuteDataTable(eRscMaster)

                ' Same replacement for the exempt plan's exclude list. A failed delete is
                ' recorded, and the inserts still follow.
                Using sqlDeleteInCardPointExcludeExemptPlanStockAs As New SqlCommand
                    sqlDeleteInCardPointExcludeExemptPlanStockAs.CommandType = CommandType.Text
                    ' All exclude rows of this plan are removed before the server's rows are
                    ' inserted.
                    sqlDeleteInCardPointExcludeExemptPlanStockAs.CommandText = "DELETE AcINCardPointExemptExcludeStockAs WHERE AcINCardPointExemptID = @AcINCardPointExemptID"
                    sqlDeleteInCardPointExcludeExemptPlanStockAs.CommandTimeout = 120

                    With sqlDeleteInCardPointExcludeExemptPlanStockAs.Parameters
                        .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = dRow.Item("AcINCardPointExemptID").ToString
                    End With

                    ' The delete blocks before the inserts begin.
                    eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlDeleteInCardPointExcludeExemptPlanStockAs).Result

                    If eInsertErrMsg.Count > 0 Then
                        eRscMaster.Add(eInsertErrMsg.Text)
                    End If
                End Using

                ' Inserts refill the exclude list from the server rows.
                For Each rowSAs As DataRow In dtInCardPointExcludeExemptPlanStkAs.Rows
                    Using sqlInCardPointExcludeExemptPlanStkAs As New SqlCommand
                        sqlInCardPointExcludeExemptPlanStkAs.CommandType = CommandType.StoredProcedure
                        ' Each exclude row goes through its own local procedure call.
                        sqlInCardPointExcludeExemptPlanStkAs.CommandText = "pfSyncAcINCardPointExemptExcludeStockAsAddNewUpdateExists"
                        sqlInCardPointExcludeExemptPlanStkAs.CommandTimeout = 120

                        With sqlInCardPointExcludeExemptPlanStkAs.Parameters
                            ' The exclude row ID is the key the procedure receives.
                            .Add("@AcINCardPointExemptExcludeStockAsID", SqlDbType.NVarChar).Value = rowSAs.Item("AcINCardPointExemptExcludeStockAsID").ToString
                            .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = rowSAs.Item("AcINCardPointExemptID").ToString
                            .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(rowSAs.Item("ItemNo"))
                            .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(rowSAs.Item("ItemDisplaySeq"))
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = rowSAs.Item("AcCompanyID").ToString
                            .Add("@AcStockID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockID").ToString
                            .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockUOMID").ToString
                            .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockCategoryID").ToString
                            .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = rowSAs.Item("AcStockBrandID").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = rowSAs.Item("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowSAs.Item("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = rowSAs.Item("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(rowSAs.Item("EditDate"))
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(rowSAs.Item("Stamp"))
                        End With

                        ' Each exclude insert's result is checked on its own.
                        eInsertErrMsg = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlInCardPointExcludeExemptPlanStkAs).Result

                        If eInsertErrMsg.Count > 0 Then
                            eRscMaster.Add(eInsertErrMsg.Text)
                        End If
                    End Using
                Next
            End Using
        Next

        ' eRscMaster is the list passed in from SynchronizeData, so errors from the bonus-plan and
        ' earlier sections also block this pruning, not only errors raised inside this method.
        If eRscMaster.Count = 0 Then
            'Delete old record
            Dim eInCardPointExemptPlanDeleteCmd As New SmartSQLClientCommand("Select AcINCardPointExemptID From AcINCardPointExempt")
            ' This reads every local exempt plan ID, and errors of this local read are also passed
            ' to eRscMaster.
            Dim dtInCardPointExemptDeleted As DataTable = eInCardPointExemptPlanDeleteCmd.ExecuteDataTable(eRscMaster)
            For Each rowDelete As DataRow In dtInCardPointExemptDeleted.Rows
                ' This SmartCommand is not executed; it only supplies filter text with the local
                ' ID set as its parameter.
                Dim eSmartCmd As New SmartCommand("AcINCardPointExemptID=@AcINCardPointExemptID#s")
                eSmartCmd.SetParameter("AcINCardPointExemptID", rowDelete.Item("AcINCardPointExemptID").ToString)
                ' Same GenerateScript(False) filter form as in the bonus-plan pruning. An ID
                ' missing from the location's exempt list marks the local plan for deletion.
                Dim rowData As DataRow() = dtInCardPointExemptPlanM.Select(eSmartCmd.GenerateScript(False))
                ' No match means the location's exempt list from the server no longer holds this
                ' ID.
                If rowData.Length = 0 Then
                    Dim strPlan As New StringBuilder
                    ' Child tables go first and the master row last, all in one batch.
                    strPlan.AppendLine("Delete AcINCardPointExemptExcludeStockAs Where AcINCardPointExemptID=@AcINCardPointExemptID#s")
                    strPlan.AppendLine("Delete AcINCardPointExemptStockAs Where AcINCardPointExemptID=@AcINCardPointExemptID#s")
                    strPlan.AppendLine("Delete AcINCardPointExemptLocationAs Where AcINCardPointExemptID=@AcINCardPointExemptID#s")
                    ' The master row comes last, after its exclude, stock and store rows.
                    strPlan.AppendLine("Delete AcINCardPointExempt Where AcINCardPointExemptID=@AcINCardPointExemptID#s")

                    ' All four deletes run as one command sharing one parameter.
                    Dim eInCardPointExemptPlanDeleteCmd2 As New SmartSQLClientCommand(strPlan.ToString)
                    eInCardPointExemptPlanDeleteCmd2.SetParameter("AcINCardPointExemptID", rowDelete.Item("AcINCardPointExemptID").ToString)
                    ' A failed delete is recorded in the caller's eRscMaster and shows in its End
                    ' log.
                    eInCardPointExemptPlanDeleteCmd2.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uploads local registration log rows not yet synced, in RecordID order, and marks each as
    ''' synced only after the server accepts it. It runs only on POS builds from 2024.3 Build 0019.
    ''' Below that, nothing is uploaded or logged.
    ''' </summary>
    Private Sub SyncSysLogINcardRegistration(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        ' The label is set before the version test, so on older POS builds it still shows this
        ' text although nothing else happens.
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Prepare INcard log registration upload..."))

        ' The same string comparison as the other version tests in this file applies; the POS
        ' version alone decides here.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0019" Then
            ' ISNULL(IsSync,'N') treats a NULL flag as not synced, so rows written without a flag
            ' are picked up.
            Dim eCommand As New SmartSQLClientCommand("SELECT * FROM SysLogINcardRegistration WHERE ISNULL(IsSync,'N') = 'N' ORDER BY RecordID")
            ' The rows are read from the local database and ordered by RecordID, so the lowest
            ' RecordID is uploaded first.
            Dim dt As DataTable = eCommand.ExecuteDataTable()
            ' irowTotal drives both the bar maximum and the label's denominator.
            Dim irowTotal As Integer = dt.Rows.Count
            Dim irowSeq As Integer = 0

            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar's range is the number of unsynced rows; with zero rows the loop does not
            ' run, but Start and End are still logged.
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, irowTotal)

            ' Start and End are written to both the file log and the database log under the same
            ' batch ID.
            SmartFileLogger.Instance.WriteToLog(String.Format("Start INCard Registration Log ({0}) records", irowTotal.ToString), String.Format("{0} ({1})", "INCard Registration Upload", Me.SyncProcessBatchID), "", "")
            ' The database logger also takes AcClientSocketSyncID and SyncProcessBatchID, tying
            ' the entry to this sync. The file logger gets empty strings in those places.
            SmartDBLogger.Instance.WriteToLog(String.Format("Start INCard Registration Log ({0}) records", irowTotal.ToString), String.Format("{0} ({1})", "INCard Registration Upload", Me.SyncProcessBatchID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)

            For Each row As DataRow In dt.Rows
                ' irowSeq counts from 1 and feeds only the progress label.
                irowSeq = irowSeq + 1

                ' The bar advances once per record, before that record is uploaded.
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                ' The label shows the current RecordID and a running count, e.g. "[1045]..3/20"
                ' for the third of 20 rows.
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync INcard registration [{0}]..{1}/{2}", row("RecordID").ToString, irowSeq.ToString, irowTotal.ToString))
                ' DoEvents lets the label and bar repaint before the server call blocks.
                Application.DoEvents()

                ' The insert runs on the server through pfSyncSysLogINcardRegistrationInsert and
                ' carries the local RecordID along.
                Dim eRegisterCmd As New SmartCommand("EXEC dbo.pfSyncSysLogINcardRegistrationInsert @RecordID#n, @RegistrationDate#t, @RegistrationTime#t, @LocationID#s, @TerminalID#s, @CashierID#s, @MemberNo#s, @Reason#s")

                ' RecordID is converted to Int32; the same value keys the flag update below.
                eRegisterCmd.SetParameter("RecordID", Convert.ToInt32(row("RecordID")))
                ' A null registration date or time is sent as 1899-01-01 rather than NULL.
                eRegisterCmd.SetParameter("RegistrationDate", If(IsDBNull(row("RegistrationDate")), New DateTime(1899, 1, 1), Convert.ToDateTime(row("RegistrationDate"))))
                eRegisterCmd.SetParameter("RegistrationTime", If(IsDBNull(row("RegistrationTime")), New DateTime(1899, 1, 1), Convert.ToDateTime(row("RegistrationTime"))))
                ' Text fields use ToString, so a DBNull value goes up as an empty string.
                eRegisterCmd.SetParameter("LocationID", row("LocationID").ToString)
                eRegisterCmd.SetParameter("TerminalID", row("TerminalID").ToString)
                eRegisterCmd.SetParameter("CashierID", row("CashierID").ToString)
                eRegisterCmd.SetParameter("MemberNo", row("MemberNo").ToString)
                eRegisterCmd.SetParameter("Reason", row("Reason").ToString)

                Dim strSql As New StringBuilder()
                ' The statement is turned into script text by GenerateScript and then executed
                ' through a separate SmartCommand.
                strSql.AppendLine(eRegisterCmd.GenerateScript(eRegisterCmd.SQL, True))

                ' A fresh list per row means the Catch below reports only this row's exception.
                Dim eErrMsg As New SmartAccErrMsgList()
                ' The Try covers one row at a time. An exception on one record is logged with its
                ' RecordID, and the loop moves on to the next.
                Try
                    ' The generated script text is run as its own SmartCommand against the server.
                    Dim eInsertCmd As New SmartCommand(strSql.ToString)
                    Dim eInsertErrMsg As New SmartAccErrMsgList
                    ' Errors go into the local eInsertErrMsg rather than into erscMaster, so the
                    ' outcome can decide whether the row is flagged as synced.
                    eInsertCmd.ExecuteNonQueryCommand(eInsertErrMsg)
                    ' IsSync becomes 'Y' only when the server insert reported no errors. A failed
                    ' row stays 'N' and is picked up again on the next run.
                    If eInsertErrMsg.Count = 0 Then
                        ' Only this RecordID is flagged, so one success never marks other rows.
                        Dim eUpdateCmd As New SmartSQLClientCommand("UPDATE SysLogINcardRegistration SET IsSync='Y' WHERE RecordID=@RecordID#n")
                        eUpdateCmd.SetParameter("RecordID", Convert.ToInt32(row("RecordID")))
                        ' The flag update reports into erscMaster. A failure here leaves the row
                        ' at 'N', so it is selected and sent again on the next run.
                        eUpdateCmd.ExecuteNonQueryCommandAsync(erscMaster)
                    Else
                        ' The RecordID prefix keeps each failure traceable in the combined error
                        ' text; the trailing line break separates entries.
                        erscMaster.Add(String.Format("RecordID: {0} - {1}{2}", row("RecordID").ToString, eInsertErrMsg.Text, vbCrLf))
                    End If

                Catch ex As Exception
                    ' The full exception text, including the stack, goes into this row's list.
                    eErrMsg.Add(ex.ToString)
                    ' The RecordID prefix and trailing line break match the format used for
                    ' reported insert errors.
                    erscMaster.Add(String.Format("RecordID: {0} - {1}{2}", row("RecordID").ToString, eErrMsg.Text, vbCrLf))
                End Try
            Next

            ' erscMaster comes in ByRef and may already hold errors from the caller, so this End
            ' entry can include text not produced by this method.
            If erscMaster.Count > 0 Then
                ' The whole error text follows a line break after the heading, and the same text
                ' goes to both the file log and the database log.
                SmartFileLogger.Instance.WriteToLog(String.Format("End INCard Registration Log {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "INCard Registration Upload", Me.SyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog(String.Format("End INCard Registration Log {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "INCard Registration Upload", Me.SyncProcessBatchID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
            Else
                ' A clean run logs a bare End entry to both the file log and the database log
                ' under the same title.
                SmartFileLogger.Instance.WriteToLog("End INCard Registration Log", String.Format("{0} ({1})", "INCard Registration Upload", Me.SyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog("End INCard Registration Log", String.Format("{0} ({1})", "INCard Registration Upload", Me.SyncProcessBatchID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
            End If
        End If
    End Sub

#End Region

End Class
