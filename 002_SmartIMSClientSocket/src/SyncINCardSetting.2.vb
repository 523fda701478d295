Option Explicit On
''' <summary>
''' Syncs the INCard loyalty settings for one terminal.
''' </summary>
Public Class SyncINCardSetting
    Inherits SmartSync

    ''' <summary>
    ''' Stores the caller's choice on the IsFreshDownloadAll property inherited from SmartSync. The
    ''' constructor touches no database, so the flag is in place before SynchronizeData or any other
    ''' sync step can run.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Downloads the INCard settings for this terminal's location into the local database in this
    ''' order: company rules, card products, prepaid products, stamps, stamp links, packages,
    ''' package links, then point-exemption plans when the versions allow. Errors are added to
    ''' eRscMaster, and the pruning steps read that list.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The start entry is written before the terminal check, so it shows in the log even on a
        ' machine that leaves the method at that check.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "INCard Setting Download", SyncProcessBatchID), "", "")

        ' This location id is the filter for every company-scoped read below and for the
        ' point-exemption rows.
        Dim strCurrentLocation As String = SmartSQLClient.Instance().GetPOSCounterUpload
        ' One command variable is reused for the terminal check, every SmartSQLClientCommand
        ' upsert and the pruning deletes. Each use builds a new object, so no statement or
        ' parameter from an earlier use carries over.
        Dim cmd As SmartSQLClientCommand
        Dim dtINCardSettingAs As DataTable
        ' Declared once and then given a new StringBuilder for each company row, so statements
        ' built for one row never leak into the next.
        Dim sbSQL As System.Text.StringBuilder
        Dim dtTermSetting As DataTable

        'Exit if not Terminal machine

        cmd = New SmartSQLClientCommand("Select Top 1 InCardTerminalId From SysTerminalSetting Where IsNull(InCardTerminalId,'')<>''")
        ' This read uses the same command class as the upserts, so it checks the local terminal
        ' settings, not the download source. A row whose InCardTerminalId is NULL does not count,
        ' because IsNull maps NULL to an empty value before the comparison.
        dtTermSetting = cmd.ExecuteDataTable
        ' The method stops when no local terminal row has an InCardTerminalId. The bar is pushed
        ' to its maximum so this step still shows as complete.
        If dtTermSetting.Rows.Count <= 0 Then
            ' Only the position is moved on this path. The maximum is left at whatever the bar
            ' already held, and nothing else is synced or pruned.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            Exit Sub
        End If
        ' Company rules come only from the company that owns the current location. The rows are
        ' upserted one by one and are never pruned.
        Dim cmdSmart As New SmartCommand("Select * From AcINCardCompanySystemSetting inc Where Exists (Select 1 From AcLocation loc Where inc.AcCompanyID=loc.AcCompanyID And loc.AcLocationID=@AcLocationID#s)")
        ' The name is passed without the #s marker that follows it in the statement text, and the
        ' same pattern holds for every SetParameter call in this file.
        cmdSmart.SetParameter("AcLocationID", strCurrentLocation)
        ' dtServerData is not declared in this method, so the company rows stay on the instance
        ' after the loop. A failed read adds its error to eRscMaster, and that error later blocks
        ' every pruning step.
        dtServerData = cmdSmart.ExecuteDataTable(eRscMaster)
        ' The bar is reset for each table: position 0, with the maximum set to that table's row
        ' count.
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' With zero company rows the maximum becomes 0 and the loop body never runs, so the bar
        ' stays at 0 until the next section resets it.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each dRow As DataRow In dtServerData.Rows
            ' Each row moves the bar up by one from its current position, so it reaches the
            ' maximum on the last row. For example, with 3 rows the maximum is 3 and the positions
            ' run 1, 2, 3.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets the form repaint the progress bar between rows, since the loop runs on the
            ' calling thread.
            Windows.Forms.Application.DoEvents()

            ' A fresh builder is needed for each row because AppendLine only adds text. Reusing
            ' the old builder would send the previous row's whole If/Insert/Update block again
            ' ahead of this one.
            sbSQL = New Text.StringBuilder
            ' Versions are compared as text, character by character, not as numbers. For example,
            ' "2025.2 Build 0009" >= "2025.2 Build 0010" is False because '0' sorts before '1' at
            ' the third build digit. The order holds only while each part keeps the same width,
            ' and both the POS and the DynaMod value must pass for a branch to be taken.
            If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                ' AcCompanyID is the key for both the insert and the update. The update leaves
                ' CreateBy and CreateDate alone, so a row already on the terminal keeps its own
                ' creation fields.
                sbSQL.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                ' Insert ... Select pairs columns with values by position, not by name, so the
                ' column list and the Select list must stay in the same order. Adding a column
                ' means touching the column list, the Select list, the Update Set list and a
                ' SetParameter call, in every branch that should carry it.
                sbSQL.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp, IsEnableNewMemberChangeDefaultPassword, IsEnableNewTranPromptScanINCardMember, INCardNumberCouponAwardForNonMember, IsPointExcludeRenewal, IsEnableNewMemberInputINCardNumber,IsINCardRemarkAsPhysicalCardNumber) ")
                ' Only @CreateDate and @EditDate carry the #t marker. Every other value uses #s,
                ' even though all of them are bound below as strings.
                sbSQL.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s, @IsEnableNewMemberChangeDefaultPassword#s, @IsEnableNewTranPromptScanINCardMember#s, @INCardNumberCouponAwardForNonMember#s, @IsPointExcludeRenewal#s, @IsEnableNewMemberInputINCardNumber#s, @IsINCardRemarkAsPhysicalCardNumber#s ")
                sbSQL.AppendLine("End Else Begin ")
                sbSQL.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s, IsEnableNewMemberChangeDefaultPassword=@IsEnableNewMemberChangeDefaultPassword#s, IsEnableNewTranPromptScanINCardMember = @IsEnableNewTranPromptScanINCardMember#s, INCardNumberCouponAwardForNonMember = @INCardNumberCouponAwardForNonMember#s, IsPointExcludeRenewal = @IsPointExcludeRenewal#s, IsEnableNewMemberInputINCardNumber = @IsEnableNewMemberInputINCardNumber#s, IsINCardRemarkAsPhysicalCardNumber = @IsINCardRemarkAsPhysicalCardNumber#s ")
                sbSQL.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                ' The text holds both the insert and the update, and the If Not Exists test picks
                ' one at run time. One command therefore serves a company that is new to the
                ' terminal and one already present.
                cmd = New SmartSQLClientCommand(sbSQL.ToString)
                ' ToString turns a DBNull into an empty string, so a NULL in the source reaches
                ' these columns as text, not as NULL.
                cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
                cmd.SetParameter("IsEnableMaxUseCountPerDay", dRow("IsEnableMaxUseCountPerDay").ToString)
                cmd.SetParameter("MaxUseCountPerDay", dRow("MaxUseCountPerDay").ToString)
                cmd.SetParameter("INCardPointMethod", dRow("INCardPointMethod").ToString)
                cmd.SetParameter("IsAutoInCardNumber", dRow("IsAutoInCardNumber").ToString)
                cmd.SetParameter("IsUsePOSPointCalc", dRow("IsUsePOSPointCalc").ToString)
                cmd.SetParameter("IsPointExcludeVoucher", dRow("IsPointExcludeVoucher").ToString)
                cmd.SetParameter("IsEnableSendBarcodeForSalesUpload", dRow("IsEnableSendBarcodeForSalesUpload").ToString)
                cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
                ' Date values go through ToString like the rest, so they are formatted with the
                ' current culture and reach the statement as text, not as DateTime values.
                cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
                cmd.SetParameter("EditBy", dRow("EditBy").ToString)
                cmd.SetParameter("EditDate", dRow("EditDate").ToString)
                cmd.SetParameter("Stamp", dRow("Stamp").ToString)
                ' Parameters are bound by name, so this one can sit out of column order.
                cmd.SetParameter("IsINCardRemarkAsPhysicalCardNumber", dRow("IsINCardRemarkAsPhysicalCardNumber").ToString)
                cmd.SetParameter("IsEnableNewMemberChangeDefaultPassword", dRow("IsEnableNewMemberChangeDefaultPassword").ToString)
                cmd.SetParameter("IsEnableNewTranPromptScanINCardMember", dRow("IsEnableNewTranPromptScanINCardMember").ToString)
                cmd.SetParameter("INCardNumberCouponAwardForNonMember", dRow("INCardNumberCouponAwardForNonMember").ToString)
                cmd.SetParameter("IsPointExcludeRenewal", dRow("IsPointExcludeRenewal").ToString)
                cmd.SetParameter("IsEnableNewMemberInputINCardNumber", dRow("IsEnableNewMemberInputINCardNumber").ToString)
                ' Errors from this write join the shared list. A failed company write therefore
                ' also stops the stamp-link prune, the package-link prune and the plan prune later
                ' in the run.
                cmd.ExecuteNonQueryCommandAsync(eRscMaster)

            ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0006" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2023.3 Build 0000 Hotfix 0004" Then
                ' Same statement as the branch above, without IsINCardRemarkAsPhysicalCardNumber.
                sbSQL.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                ' A column left out of the Insert gets the table's default on a new row. On an
                ' existing row the Update leaves it unchanged, so a value written by a newer
                ' branch on an earlier run stays as it was.
                sbSQL.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp, IsEnableNewMemberChangeDefaultPassword, IsEnableNewTranPromptScanINCardMember, INCardNumberCouponAwardForNonMember, IsPointExcludeRenewal, IsEnableNewMemberInputINCardNumber) ")
                sbSQL.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s, @IsEnableNewMemberChangeDefaultPassword#s, @IsEnableNewTranPromptScanINCardMember#s, @INCardNumberCouponAwardForNonMember#s, @IsPointExcludeRenewal#s, @IsEnableNewMemberInputINCardNumber#s ")
                sbSQL.AppendLine("End Else Begin ")
                sbSQL.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s, IsEnableNewMemberChangeDefaultPassword=@IsEnableNewMemberChangeDefaultPassword#s, IsEnableNewTranPromptScanINCardMember = @IsEnableNewTranPromptScanINCardMember#s, INCardNumberCouponAwardForNonMember = @INCardNumberCouponAwardForNonMember#s, IsPointExcludeRenewal = @IsPointExcludeRenewal#s, IsEnableNewMemberInputINCardNumber = @IsEnableNewMemberInputINCardNumber#s ")
                sbSQL.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                cmd = New SmartSQLClientCommand(sbSQL.ToString)
                cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
                cmd.SetParameter("IsEnableMaxUseCountPerDay", dRow("IsEnableMaxUseCountPerDay").ToString)
                cmd.SetParameter("MaxUseCountPerDay", dRow("MaxUseCountPerDay").ToString)
                cmd.SetParameter("INCardPointMethod", dRow("INCardPointMethod").ToString)
                cmd.SetParameter("IsAutoInCardNumber", dRow("IsAutoInCardNumber").ToString)
                cmd.SetParameter("IsUsePOSPointCalc", dRow("IsUsePOSPointCalc").ToString)
                cmd.SetParameter("IsPointExcludeVoucher", dRow("IsPointExcludeVoucher").ToString)
                cmd.SetParameter("IsEnableSendBarcodeForSalesUpload", dRow("IsEnableSendBarcodeForSalesUpload").ToString)
                cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
                cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
                cmd.SetParameter("EditBy", dRow("EditBy").ToString)
                cmd.SetParameter("EditDate", dRow("EditDate").ToString)
                cmd.SetParameter("Stamp", dRow("Stamp").ToString)
                cmd.SetParameter("IsEnableNewMemberChangeDefaultPassword", dRow("IsEnableNewMemberChangeDefaultPassword").ToString)
                cmd.SetParameter("IsEnableNewTranPromptScanINCardMember", dRow("IsEnableNewTranPromptScanINCardMember").ToString)
                cmd.SetParameter("INCardNumberCouponAwardForNonMember", dRow("INCardNumberCouponAwardForNonMember").ToString)
                cmd.SetParameter("IsPointExcludeRenewal", dRow("IsPointExcludeRenewal").ToString)
                cmd.SetParameter("IsEnableNewMemberInputINCardNumber", dRow("IsEnableNewMemberInputINCardNumber").ToString)
                cmd.ExecuteNonQueryCommandAsync(eRscMaster)

            ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2022.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.2 Build 0000 Hotfix 0000" Then
                ' Same statement as the branch above, without IsEnableNewMemberInputINCardNumber.
                sbSQL.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                ' Compared with the base set at the end, this branch adds four columns:
                ' IsEnableNewMemberChangeDefaultPassword, IsEnableNewTranPromptScanINCardMember,
                ' INCardNumberCouponAwardForNonMember and IsPointExcludeRenewal.
                sbSQL.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp, IsEnableNewMemberChangeDefaultPassword, IsEnableNewTranPromptScanINCardMember, INCardNumberCouponAwardForNonMember, IsPointExcludeRenewal) ")
                sbSQL.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s, @IsEnableNewMemberChangeDefaultPassword#s, @IsEnableNewTranPromptScanINCardMember#s, @INCardNumberCouponAwardForNonMember#s, @IsPointExcludeRenewal#s ")
                sbSQL.AppendLine("End Else Begin ")
                sbSQL.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s, IsEnableNewMemberChangeDefaultPassword=@IsEnableNewMemberChangeDefaultPassword#s, IsEnableNewTranPromptScanINCardMember = @IsEnableNewTranPromptScanINCardMember#s, INCardNumberCouponAwardForNonMember = @INCardNumberCouponAwardForNonMember#s, IsPointExcludeRenewal = @IsPointExcludeRenewal#s ")
                sbSQL.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                cmd = New SmartSQLClientCommand(sbSQL.ToString)
                cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
                cmd.SetParameter("IsEnableMaxUseCountPerDay", dRow("IsEnableMaxUseCountPerDay").ToString)
                cmd.SetParameter("MaxUseCountPerDay", dRow("MaxUseCountPerDay").ToString)
                cmd.SetParameter("INCardPointMethod", dRow("INCardPointMethod").ToString)
                cmd.SetParameter("IsAutoInCardNumber", dRow("IsAutoInCardNumber").ToString)
                cmd.SetParameter("IsUsePOSPointCalc", dRow("IsUsePOSPointCalc").ToString)
                cmd.SetParameter("IsPointExcludeVoucher", dRow("IsPointExcludeVoucher").ToString)
                cmd.SetParameter("IsEnableSendBarcodeForSalesUpload", dRow("IsEnableSendBarcodeForSalesUpload").ToString)
                cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
                cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
                cmd.SetParameter("EditBy", dRow("EditBy").ToString)
                cmd.SetParameter("EditDate", dRow("EditDate").ToString)
                cmd.SetParameter("Stamp", dRow("Stamp").ToString)
                cmd.SetParameter("IsEnableNewMemberChangeDefaultPassword", dRow("IsEnableNewMemberChangeDefaultPassword").ToString)
                cmd.SetParameter("IsEnableNewTranPromptScanINCardMember", dRow("IsEnableNewTranPromptScanINCardMember").ToString)
                cmd.SetParameter("INCardNumberCouponAwardForNonMember", dRow("INCardNumberCouponAwardForNonMember").ToString)
                cmd.SetParameter("IsPointExcludeRenewal", dRow("IsPointExcludeRenewal").ToString)
                ' Each branch ends with its own execute call, so exactly one upsert is sent per
                ' company row, whichever branch is taken.
                cmd.ExecuteNonQueryCommandAsync(eRscMaster)
            ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2021.3 Build 0000" Then
                ' This branch tests DynaModVersion, while every other branch in this method tests
                ' DynaModVersionWithHotfix.
                sbSQL.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                ' This branch writes IsEnableNewMemberChangeDefaultPassword and
                ' IsEnableNewTranPromptScanINCardMember on top of the base set, but neither the
                ' coupon column nor the renewal column.
                sbSQL.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp, IsEnableNewMemberChangeDefaultPassword, IsEnableNewTranPromptScanINCardMember) ")
                sbSQL.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s, @IsEnableNewMemberChangeDefaultPassword#s, @IsEnableNewTranPromptScanINCardMember#s ")
                sbSQL.AppendLine("End Else Begin ")
                sbSQL.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s, IsEnableNewMemberChangeDefaultPassword=@IsEnableNewMemberChangeDefaultPassword#s, IsEnableNewTranPromptScanINCardMember=@IsEnableNewTranPromptScanINCardMember#s ")
                sbSQL.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                cmd = New SmartSQLClientCommand(sbSQL.ToString)
                cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
                cmd.SetParameter("IsEnableMaxUseCountPerDay", dRow("IsEnableMaxUseCountPerDay").ToString)
                cmd.SetParameter("MaxUseCountPerDay", dRow("MaxUseCountPerDay").ToString)
                cmd.SetParameter("INCardPointMethod", dRow("INCardPointMethod").ToString)
                cmd.SetParameter("IsAutoInCardNumber", dRow("IsAutoInCardNumber").ToString)
                cmd.SetParameter("IsUsePOSPointCalc", dRow("IsUsePOSPointCalc").ToString)
                cmd.SetParameter("IsPointExcludeVoucher", dRow("IsPointExcludeVoucher").ToString)
                cmd.SetParameter("IsEnableSendBarcodeForSalesUpload", dRow("IsEnableSendBarcodeForSalesUpload").ToString)
                cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
                cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
                cmd.SetParameter("EditBy", dRow("EditBy").ToString)
                cmd.SetParameter("EditDate", dRow("EditDate").ToString)
                cmd.SetParameter("Stamp", dRow("Stamp").ToString)
                cmd.SetParameter("IsEnableNewMemberChangeDefaultPassword", dRow("IsEnableNewMemberChangeDefaultPassword").ToString)
                cmd.SetParameter("IsEnableNewTranPromptScanINCardMember", dRow("IsEnableNewTranPromptScanINCardMember").ToString)
                cmd.ExecuteNonQueryCommandAsync(eRscMaster)
            ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                ' Same statement as the branch above, without
                ' IsEnableNewTranPromptScanINCardMember, INCardNumberCouponAwardForNonMember and
                ' IsPointExcludeRenewal.
                sbSQL.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                ' Only IsEnableNewMemberChangeDefaultPassword is added to the base column set
                ' here.
                sbSQL.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp, IsEnableNewMemberChangeDefaultPassword) ")
                sbSQL.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s, @IsEnableNewMemberChangeDefaultPassword#s ")
                sbSQL.AppendLine("End Else Begin ")
                sbSQL.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s, IsEnableNewMemberChangeDefaultPassword=@IsEnableNewMemberChangeDefaultPassword#s ")
                sbSQL.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                cmd = New SmartSQLClientCommand(sbSQL.ToString)
                cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
                cmd.SetParameter("IsEnableMaxUseCountPerDay", dRow("IsEnableMaxUseCountPerDay").ToString)
                cmd.SetParameter("MaxUseCountPerDay", dRow("MaxUseCountPerDay").ToString)
                cmd.SetParameter("INCardPointMethod", dRow("INCardPointMethod").ToString)
                cmd.SetParameter("IsAutoInCardNumber", dRow("IsAutoInCardNumber").ToString)
                cmd.SetParameter("IsUsePOSPointCalc", dRow("IsUsePOSPointCalc").ToString)
                cmd.SetParameter("IsPointExcludeVoucher", dRow("IsPointExcludeVoucher").ToString)
                cmd.SetParameter("IsEnableSendBarcodeForSalesUpload", dRow("IsEnableSendBarcodeForSalesUpload").ToString)
                cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
                cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
                cmd.SetParameter("EditBy", dRow("EditBy").ToString)
                cmd.SetParameter("EditDate", dRow("EditDate").ToString)
                cmd.SetParameter("Stamp", dRow("Stamp").ToString)
                cmd.SetParameter("IsEnableNewMemberChangeDefaultPassword", dRow("IsEnableNewMemberChangeDefaultPassword").ToString)
                cmd.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                ' Base column set, used when no version test above matches.
                sbSQL.AppendLine("If Not Exists (Select 1 From AcINCardCompanySystemSetting Where AcCompanyID = @AcCompanyID#s) Begin ")
                ' Any pair of versions that fails all four tests above ends here, so this
                ' statement names only the thirteen columns that every branch shares.
                sbSQL.AppendLine("Insert Into AcINCardCompanySystemSetting (AcCompanyID,IsEnableMaxUseCountPerDay,MaxUseCountPerDay,INCardPointMethod,IsAutoInCardNumber,IsUsePOSPointCalc, IsPointExcludeVoucher, IsEnableSendBarcodeForSalesUpload,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
                sbSQL.AppendLine("Select @AcCompanyID#s,@IsEnableMaxUseCountPerDay#s,@MaxUseCountPerDay#s,@INCardPointMethod#s, @IsAutoInCardNumber#s,@IsUsePOSPointCalc#s, @IsPointExcludeVoucher#s, @IsEnableSendBarcodeForSalesUpload#s ,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s ")
                sbSQL.AppendLine("End Else Begin ")
                sbSQL.AppendLine("Update AcINCardCompanySystemSetting Set IsEnableMaxUseCountPerDay=@IsEnableMaxUseCountPerDay#s,MaxUseCountPerDay=@MaxUseCountPerDay#s,INCardPointMethod=@INCardPointMethod#s, IsAutoInCardNumber=@IsAutoInCardNumber#s,IsUsePOSPointCalc=@IsUsePOSPointCalc#s, IsPointExcludeVoucher = @IsPointExcludeVoucher#s, IsEnableSendBarcodeForSalesUpload = @IsEnableSendBarcodeForSalesUpload#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s ")
                sbSQL.AppendLine("Where AcCompanyID=@AcCompanyID#s End")
                cmd = New SmartSQLClientCommand(sbSQL.ToString)
                cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
                cmd.SetParameter("IsEnableMaxUseCountPerDay", dRow("IsEnableMaxUseCountPerDay").ToString)
                cmd.SetParameter("MaxUseCountPerDay", dRow("MaxUseCountPerDay").ToString)
                cmd.SetParameter("INCardPointMethod", dRow("INCardPointMethod").ToString)
                cmd.SetParameter("IsAutoInCardNumber", dRow("IsAutoInCardNumber").ToString)
                cmd.SetParameter("IsUsePOSPointCalc", dRow("IsUsePOSPointCalc").ToString)
                cmd.SetParameter("IsPointExcludeVoucher", dRow("IsPointExcludeVoucher").ToString)
                cmd.SetParameter("IsEnableSendBarcodeForSalesUpload", dRow("IsEnableSendBarcodeForSalesUpload").ToString)
                cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
                cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
                cmd.SetParameter("EditBy", dRow("EditBy").ToString)
                cmd.SetParameter("EditDate", dRow("EditDate").ToString)
                cmd.SetParameter("Stamp", dRow("Stamp").ToString)
                cmd.ExecuteNonQueryCommandAsync(eRscMaster)
            End If

        Next

        ' This read goes through a stored procedure that takes the location id, and each row is
        ' written back through a second stored procedure.
        Dim cmdINCardSettingAs As New SmartCommand("pfSyncAcINCardStockAsSelect @AcLocationID#s")
        ' The same location id drives this read as the company read. Which stock rows come back
        ' for that id is decided inside the procedure.
        cmdINCardSettingAs.SetParameter("AcLocationID", strCurrentLocation)
        dtINCardSettingAs = cmdINCardSettingAs.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar is reset for this table even when the company loop above wrote nothing.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtINCardSettingAs.Rows.Count)




        For Each dRow As DataRow In dtINCardSettingAs.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            ' A plain SqlCommand lets each value be bound with an explicit SqlDbType and as its
            ' raw object, and it is then run through SmartSQLClient. With
            ' CommandType.StoredProcedure the text is only the procedure name, and the parameter
            ' names below must match the procedure's parameters.
            Dim cmdINCardAs As New SqlClient.SqlCommand
            cmdINCardAs.CommandType = CommandType.StoredProcedure
            cmdINCardAs.CommandText = "pfSyncAcINCardStockAsAddNewUpdateExists"

            ' Using disposes the command at the end of each row, also when waiting on .Result
            ' throws.
            Using cmdINCardAs
                With cmdINCardAs
                    ' Values are passed as the raw DataRow objects, so a DBNull reaches the
                    ' procedure as SQL NULL rather than an empty string.
                    .Parameters.Add("@AcINCardStockAsID", SqlDbType.NVarChar).Value = dRow("AcINCardStockAsID")
                    .Parameters.Add("@AcINCardStockAsDesc", SqlDbType.NVarChar).Value = dRow("AcINCardStockAsDesc")
                    .Parameters.Add("@Active", SqlDbType.NVarChar).Value = dRow("Active")
                    .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dRow("AcCompanyID")
                    .Parameters.Add("@AcStockID", SqlDbType.NVarChar).Value = dRow("AcStockID")
                    .Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar).Value = dRow("AcStockUOMID")
                    ' RenewalYear and Stamp are typed Int and POSDisplaySeq is typed Decimal, so
                    ' the downloaded values must convert to those types when the command runs.
                    .Parameters.Add("@RenewalYear", SqlDbType.Int).Value = dRow("RenewalYear")
                    .Parameters.Add("@POSDisplaySeq", SqlDbType.Decimal).Value = dRow("POSDisplaySeq")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dRow("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = dRow("Stamp")
                End With

                Dim rscAdd_stock As New SmartAccErrMsgList
                ' .Result waits for each write to finish before the next row, so rows are written
                ' one at a time in download order.
                rscAdd_stock = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdINCardAs).Result

                ' Row failures are collected into eRscMaster and the loop goes on. The error count
                ' also decides whether the pruning steps run.
                If rscAdd_stock.Count > 0 Then
                    ' The row's messages are copied as text into the shared list. rscAdd_stock
                    ' itself goes out of scope with the iteration.
                    eRscMaster.Add(rscAdd_stock.Text)
                End If
            End Using

        Next

        'sync in card as prepaid
        Dim cmdINCardPrepaidStockAs As New SmartCommand("Select a.* From AcINCardPrepaidStockAs a Where Exists (Select 1 From AcINCardPrepaidStockAs x Join AcLocation loc On x.AcCompanyID = loc.AcCompanyID Where loc.AcLocationID = @AcLocationID#s AND a.AcINCardPrepaidStockAsID = x.AcINCardPrepaidStockAsID)")
        ' Keeps only rows belonging to the company that owns this terminal's location.
        cmdINCardPrepaidStockAs.SetParameter("AcLocationID", strCurrentLocation)
        ' The Exists clause joins the table to itself on the id, so a row is returned when any row
        ' sharing its id belongs to the company of this location.
        Dim dtINCardPrepaidStockAs As DataTable = cmdINCardPrepaidStockAs.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtINCardPrepaidStockAs.Rows.Count)

        For Each dRow As DataRow In dtINCardPrepaidStockAs.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            ' The update leaves AcCompanyID, AcStockID and AcStockUOMID as first inserted. A later
            ' upstream change to those columns does not reach an existing local row.
            cmd = New SmartSQLClientCommand("If Not Exists (Select 1 From AcINCardPrepaidStockAs Where AcINCardPrepaidStockAsID=@AcINCardPrepaidStockAsID#s) Begin Insert Into AcINCardPrepaidStockAs (AcINCardPrepaidStockAsID,AcINCardPrepaidStockAsDesc,Active,AcCompanyID,AcStockID,AcStockUOMID,POSDisplaySeq,CreateBy,CreateDate,EditBy,EditDate,Stamp,PrepaidValue) Select @AcINCardPrepaidStockAsID#s,@AcINCardPrepaidStockAsDesc#s,@Active#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@POSDisplaySeq#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s,@PrepaidValue#s End Else Begin Update AcINCardPrepaidStockAs Set AcINCardPrepaidStockAsDesc=@AcINCardPrepaidStockAsDesc#s,Active=@Active#s,POSDisplaySeq=@POSDisplaySeq#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s,PrepaidValue=@PrepaidValue#s Where AcINCardPrepaidStockAsID=@AcINCardPrepaidStockAsID#s End")
            ' Values go through ToString as in the company rules, so PrepaidValue and
            ' POSDisplaySeq reach the statement as text, and a DBNull reaches it as an empty
            ' string.
            cmd.SetParameter("AcINCardPrepaidStockAsID", dRow("AcINCardPrepaidStockAsID").ToString)
            cmd.SetParameter("AcINCardPrepaidStockAsDesc", dRow("AcINCardPrepaidStockAsDesc").ToString)
            cmd.SetParameter("Active", dRow("Active").ToString)
            cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
            cmd.SetParameter("AcStockID", dRow("AcStockID").ToString)
            cmd.SetParameter("AcStockUOMID", dRow("AcStockUOMID").ToString)
            cmd.SetParameter("POSDisplaySeq", dRow("POSDisplaySeq").ToString)
            cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
            cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
            cmd.SetParameter("EditBy", dRow("EditBy").ToString)
            cmd.SetParameter("EditDate", dRow("EditDate").ToString)
            cmd.SetParameter("Stamp", dRow("Stamp").ToString)
            cmd.SetParameter("PrepaidValue", dRow("PrepaidValue").ToString)
            cmd.ExecuteNonQueryCommandAsync(eRscMaster)

        Next

        'sync in card stamp
        Dim cmdINCardStamp As New SmartCommand("Select * From AcINCardStamp")
        ' Stamps are read without a company or location filter, so every stamp row is copied. They
        ' are written before the stamp links below, which refer to them by AcINCardStampID.
        Dim dtINCardStamp As DataTable = cmdINCardStamp.ExecuteDataTable(eRscMaster)
        ' The bar restarts at 0 for the stamp table, with the maximum set to the number of stamps
        ' read.
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtINCardStamp.Rows.Count)

        For Each dRow As DataRow In dtINCardStamp.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()


            ' A new builder is made for every stamp row, for the same reason as with the company
            ' rows.
            Dim sbStamp As New Text.StringBuilder
            ' This is a plain SqlCommand, so the parameters are bare @ names without the #s or #t
            ' markers used in the SmartSQLClientCommand statements.
            sbStamp.AppendLine("If Not Exists (Select 1 From AcINCardStamp Where AcINCardStampID=@AcINCardStampID) Begin ")
            sbStamp.AppendLine("Insert Into AcINCardStamp(AcINCardStampID,StampName,StampImage,CreateBy,CreateDate,EditBy,EditDate,Stamp,StampEnable,StampStartDate,StampEndDate,GiftConversionQty,GiftExpiryDay,StampDescription)")
            sbStamp.AppendLine("Select @AcINCardStampID,@StampName,@StampImage,@CreateBy,@CreateDate,@EditBy,@EditDate,@Stamp,@StampEnable,@StampStartDate,@StampEndDate,@GiftConversionQty,@GiftExpiryDay,@StampDescription")
            sbStamp.AppendLine("End Else Begin ")
            sbStamp.AppendLine("Update AcINCardStamp Set StampName=@StampName,StampImage=@StampImage,EditBy=@EditBy,EditDate=@EditDate,Stamp=@Stamp,StampEnable=@StampEnable,StampStartDate=@StampStartDate,StampEndDate=@StampEndDate,GiftConversionQty=@GiftConversionQty,GiftExpiryDay=@GiftExpiryDay,StampDescription=@StampDescription ")
            sbStamp.AppendLine("Where AcINCardStampID=@AcINCardStampID End")

            Dim strSQLStamp As String = sbStamp.ToString

            Dim cmdAcINCardStamp As New SqlClient.SqlCommand
            cmdAcINCardStamp.CommandType = CommandType.Text
            ' This text uses bare @ names, which a plain SqlCommand binds directly by the names
            ' added below.
            cmdAcINCardStamp.CommandText = strSQLStamp
            ' The image columns can make these statements slower than the text-only ones, and the
            ' timeout here is 60 seconds.
            cmdAcINCardStamp.CommandTimeout = 60    '1 mins

            ' Each stamp command is disposed when its row is done, including when the write
            ' throws.
            Using cmdAcINCardStamp
                With cmdAcINCardStamp
                    ' Raw values are bound here, so a missing date or description reaches the
                    ' table as NULL, not as text.
                    .Parameters.Add("@AcINCardStampID", SqlDbType.NVarChar).Value = dRow("AcINCardStampID")
                    .Parameters.Add("@StampName", SqlDbType.NVarChar).Value = dRow("StampName")
                    ' StampImage is a byte array and must stay on a typed VarBinary parameter. The
                    ' ToString path used elsewhere would store the type name instead of the image.
                    .Parameters.Add("@StampImage", SqlDbType.VarBinary).Value = dRow("StampImage")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dRow("EditDate")
                    ' Stamp is bound as Int, and the same holds for the package rows and for the
                    ' stock rows that go through the stored procedure.
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = dRow("Stamp")
                    .Parameters.Add("@StampEnable", SqlDbType.NVarChar).Value = dRow("StampEnable")
                    .Parameters.Add("@StampStartDate", SqlDbType.DateTime).Value = dRow("StampStartDate")
                    .Parameters.Add("@StampEndDate", SqlDbType.DateTime).Value = dRow("StampEndDate")
                    ' GiftConversionQty is bound as Decimal and GiftExpiryDay as Int, so the
                    ' downloaded values must convert to those types.
                    .Parameters.Add("@GiftConversionQty", SqlDbType.Decimal).Value = dRow("GiftConversionQty")
                    .Parameters.Add("@GiftExpiryDay", SqlDbType.Int).Value = dRow("GiftExpiryDay")
                    .Parameters.Add("@StampDescription", SqlDbType.NVarChar).Value = dRow("StampDescription")

                End With

                Dim rscAdd_INCardStamp As New SmartAccErrMsgList
                ' Waiting on .Result means every stamp is written before the first stamp link that
                ' refers to it.
                rscAdd_INCardStamp = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdAcINCardStamp).Result

                If rscAdd_INCardStamp.Count > 0 Then
                    ' A failed stamp write is recorded and the loop moves to the next stamp. That
                    ' error still blocks the stamp-link prune further down.
                    eRscMaster.Add(rscAdd_INCardStamp.Text)
                End If
            End Using

        Next

        'sync in card as stamp
        Dim cmdINCardStampStockAs As New SmartCommand("Select a.* From AcINCardStampStockAs a Where Exists (Select 1 From AcINCardStampStockAs x Join AcLocation loc On x.AcCompanyID = loc.AcCompanyID Where loc.AcLocationID = @AcLocationID#s AND a.AcINCardStampStockAsID = x.AcINCardStampStockAsID)")
        ' Same company filter as the prepaid rows, applied to the stamp links.
        cmdINCardStampStockAs.SetParameter("AcLocationID", strCurrentLocation)
        ' This table stays in memory after the loop, and the prune below compares local ids
        ' against it. Replacing or clearing it before then would change which local links get
        ' deleted.
        Dim dtINCardStampStockAs As DataTable = cmdINCardStampStockAs.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtINCardStampStockAs.Rows.Count)

        For Each dRow As DataRow In dtINCardStampStockAs.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()

            ' As with the prepaid rows, AcCompanyID, AcStockID and AcStockUOMID are set only on
            ' insert.
            cmd = New SmartSQLClientCommand("If Not Exists (Select 1 From AcINCardStampStockAs Where AcINCardStampStockAsID = @AcINCardStampStockAsID#s) Begin Insert Into AcINCardStampStockAs (AcINCardStampStockAsID,AcINCardStampID,AcCompanyID,AcStockID,AcStockUOMID,EarnQuantity,RedeemQuantity,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcINCardStampStockAsID#s,@AcINCardStampID#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@EarnQuantity#s,@RedeemQuantity#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s End Else Begin Update AcINCardStampStockAs Set AcINCardStampID=@AcINCardStampID#s,EarnQuantity=@EarnQuantity#s,RedeemQuantity=@RedeemQuantity#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcINCardStampStockAsID=@AcINCardStampStockAsID#s End")
            ' AcINCardStampID is the only key column the update can change, so a link moved to
            ' another stamp upstream follows that move here.
            cmd.SetParameter("AcINCardStampStockAsID", dRow("AcINCardStampStockAsID").ToString)
            cmd.SetParameter("AcINCardStampID", dRow("AcINCardStampID").ToString)
            cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
            cmd.SetParameter("AcStockID", dRow("AcStockID").ToString)
            cmd.SetParameter("AcStockUOMID", dRow("AcStockUOMID").ToString)
            cmd.SetParameter("EarnQuantity", dRow("EarnQuantity").ToString)
            cmd.SetParameter("RedeemQuantity", dRow("RedeemQuantity").ToString)
            cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
            cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
            cmd.SetParameter("EditBy", dRow("EditBy").ToString)
            cmd.SetParameter("EditDate", dRow("EditDate").ToString)
            cmd.SetParameter("Stamp", dRow("Stamp").ToString)

            cmd.ExecuteNonQueryCommandAsync(eRscMaster)
        Next


        If eRscMaster.Count = 0 Then
            ' Pruning runs only while eRscMaster is still empty. Any error recorded earlier in
            ' this run, or passed in by the caller, skips it, so a failed write never leads to
            ' local rows being deleted.
            cmd = New SmartSQLClientCommand("Select AcINCardStampStockAsID From AcINCardStampStockAs")
            ' The ids come from the local table, so a local link that belongs to another company
            ' is also checked. It is absent from the company-filtered download and is therefore
            ' deleted.
            Dim dt As DataTable = cmd.ExecuteDataTable

            For Each dr As DataRow In dt.Rows
                ' Any local link whose id is missing from the downloaded table is deleted. A
                ' download that returns no rows and records no error removes every local row of
                ' this table.
                Dim dr2() As DataRow = dtINCardStampStockAs.Select(String.Format("AcINCardStampStockAsID='{0}'", dr("AcINCardStampStockAsID").ToString))

                ' Select returns a zero-length array when no downloaded row has the id. For
                ' example, local ids A, B and C against a download of A and C leave only B without
                ' a match, so only B is deleted.
                If dr2.Length = 0 Then
                    ' The deletes change the database only. The loop walks the in-memory dt, so
                    ' removing rows does not disturb the iteration.
                    cmd = New SmartSQLClientCommand("Delete AcINCardStampStockAs Where AcINCardStampStockAsID=@AcINCardStampStockAsID#s")
                    cmd.SetParameter("AcINCardStampStockAsID", dr("AcINCardStampStockAsID").ToString)
                    cmd.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            Next
        End If

        'sync in card package
        Dim cmdINCardPackage As New SmartCommand("Select * From AcINCardPackage")
        ' Packages are read without a company or location filter and written before the package
        ' links below, which refer to them by AcINCardPackageID.
        Dim dtINCardPackage As DataTable = cmdINCardPackage.ExecuteDataTable(eRscMaster)
        ' The bar restarts at 0 for the package table, whatever the prune above did.
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtINCardPackage.Rows.Count)

        For Each dRow As DataRow In dtINCardPackage.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()


            ' A new builder is made per package, and its bare @ names are bound by the SqlCommand
            ' created from it.
            Dim sbPackage As New Text.StringBuilder
            sbPackage.AppendLine("If Not Exists (Select 1 From AcINCardPackage Where AcINCardPackageID = @AcINCardPackageID) Begin ")
            sbPackage.AppendLine("Insert Into AcINCardPackage (AcINCardPackageID,AcINCardPackageDesc,PackageCode,PackageImage,CardType,MemberLevel,PriceLevel,DiscountLevel,StampEnable,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
            sbPackage.AppendLine("Select @AcINCardPackageID,@AcINCardPackageDesc,@PackageCode,@PackageImage,@CardType,@MemberLevel,@PriceLevel,@DiscountLevel,@StampEnable,@CreateBy,@CreateDate,@EditBy,@EditDate,@Stamp ")
            sbPackage.AppendLine("End Else Begin ")
            sbPackage.AppendLine("Update AcINCardPackage Set AcINCardPackageDesc=@AcINCardPackageDesc,PackageCode=@PackageCode,PackageImage=@PackageImage,CardType=@CardType,MemberLevel=@MemberLevel,PriceLevel=@PriceLevel,DiscountLevel=@DiscountLevel,StampEnable=@StampEnable,EditBy=@EditBy,EditDate=@EditDate,Stamp=@Stamp ")
            sbPackage.AppendLine("Where AcINCardPackageID=@AcINCardPackageID End")

            Dim strSQLPackage As String = sbPackage.ToString

            ' Package rows carry an image column, so they use the same plain SqlCommand pattern
            ' and the same 60-second timeout as the stamp rows.
            Dim cmdAcINCardPackage As New SqlClient.SqlCommand
            cmdAcINCardPackage.CommandType = CommandType.Text
            cmdAcINCardPackage.CommandText = strSQLPackage
            cmdAcINCardPackage.CommandTimeout = 60    '1 mins

            Using cmdAcINCardPackage
                With cmdAcINCardPackage

                    ' Raw values are bound, so a DBNull in any package field reaches the table as
                    ' NULL.
                    .Parameters.Add("@AcINCardPackageID", SqlDbType.NVarChar).Value = dRow("AcINCardPackageID")
                    .Parameters.Add("@AcINCardPackageDesc", SqlDbType.NVarChar).Value = dRow("AcINCardPackageDesc")
                    .Parameters.Add("@PackageCode", SqlDbType.NVarChar).Value = dRow("PackageCode")
                    ' Same as the stamp image: PackageImage must stay on a typed VarBinary
                    ' parameter, not go through ToString.
                    .Parameters.Add("@PackageImage", SqlDbType.VarBinary).Value = dRow("PackageImage")
                    .Parameters.Add("@CardType", SqlDbType.NVarChar).Value = dRow("CardType")
                    .Parameters.Add("@MemberLevel", SqlDbType.NVarChar).Value = dRow("MemberLevel")
                    .Parameters.Add("@PriceLevel", SqlDbType.NVarChar).Value = dRow("PriceLevel")
                    .Parameters.Add("@DiscountLevel", SqlDbType.NVarChar).Value = dRow("DiscountLevel")
                    .Parameters.Add("@StampEnable", SqlDbType.NVarChar).Value = dRow("StampEnable")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dRow("EditDate")
                    ' Stamp is typed Int, so the downloaded value must convert to an integer when
                    ' the command runs.
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = dRow("Stamp")
                End With

                Dim rscAdd_package As New SmartAccErrMsgList
                ' Each package is written before the next one starts, and all of them are written
                ' before the package links that refer to them.
                rscAdd_package = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdAcINCardPackage).Result

                If rscAdd_package.Count > 0 Then
                    eRscMaster.Add(rscAdd_package.Text)
                End If
            End Using

        Next

        'sync in card as package
        Dim cmdINCardPackageStockAs As New SmartCommand("Select a.* From AcINCardPackageStockAs a Where Exists (Select 1 From AcINCardPackageStockAs x Join AcLocation loc On x.AcCompanyID = loc.AcCompanyID Where loc.AcLocationID = @AcLocationID#s AND a.AcINCardPackageStockAsID = x.AcINCardPackageStockAsID)")
        ' Same company filter as the prepaid rows, applied to the package links.
        cmdINCardPackageStockAs.SetParameter("AcLocationID", strCurrentLocation)
        ' As with the stamp links, this table is kept in memory for the package-link prune after
        ' the loop.
        Dim dtINCardPackageStockAs As DataTable = cmdINCardPackageStockAs.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtINCardPackageStockAs.Rows.Count)

        For Each dRow As DataRow In dtINCardPackageStockAs.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()
            ' A new builder for each link row keeps the previous row's statement out of this one.
            Dim sbSqlPackageStk As New Text.StringBuilder
            sbSqlPackageStk.AppendLine("If Not Exists (Select 1 From AcINCardPackageStockAs Where AcINCardPackageStockAsID = @AcINCardPackageStockAsID#s) Begin ")
            sbSqlPackageStk.AppendLine("Insert Into AcINCardPackageStockAs (AcINCardPackageStockAsID,AcINCardPackageID,AcCompanyID,AcStockID,AcStockUOMID,CreateBy,CreateDate,EditBy,EditDate,Stamp) ")
            sbSqlPackageStk.AppendLine("Select @AcINCardPackageStockAsID#s,@AcINCardPackageID#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s ")
            sbSqlPackageStk.AppendLine("End Else Begin ")
            ' Only AcINCardPackageID and the edit fields change on update; company, stock and UOM
            ' are kept from the first insert.
            sbSqlPackageStk.AppendLine("Update AcINCardPackageStockAs Set AcINCardPackageID=@AcINCardPackageID#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s ")
            sbSqlPackageStk.AppendLine("Where AcINCardPackageStockAsID=@AcINCardPackageStockAsID#s End")
            cmd = New SmartSQLClientCommand(sbSqlPackageStk.ToString)
            cmd.SetParameter("AcINCardPackageStockAsID", dRow("AcINCardPackageStockAsID").ToString)
            cmd.SetParameter("AcINCardPackageID", dRow("AcINCardPackageID").ToString)
            cmd.SetParameter("AcCompanyID", dRow("AcCompanyID").ToString)
            cmd.SetParameter("AcStockID", dRow("AcStockID").ToString)
            cmd.SetParameter("AcStockUOMID", dRow("AcStockUOMID").ToString)
            cmd.SetParameter("CreateBy", dRow("CreateBy").ToString)
            cmd.SetParameter("CreateDate", dRow("CreateDate").ToString)
            cmd.SetParameter("EditBy", dRow("EditBy").ToString)
            cmd.SetParameter("EditDate", dRow("EditDate").ToString)
            cmd.SetParameter("Stamp", dRow("Stamp").ToString)
            cmd.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        ' This prune runs after the stamp-link prune, so an error from those deletes stops it too.
        ' A package or package-link write error also stops it, but cannot undo stamp-link deletes
        ' that have already run.
        If eRscMaster.Count = 0 Then
            ' The local ids are read after all package links have been upserted, so links inserted
            ' in this run find their match in the downloaded table.
            cmd = New SmartSQLClientCommand("Select AcINCardPackageStockAsID From AcINCardPackageStockAs")
            Dim dt As DataTable = cmd.ExecuteDataTable

            For Each dr As DataRow In dt.Rows
                ' Same pruning rule as the stamp links: local rows missing from the download are
                ' deleted.
                Dim dr2() As DataRow = dtINCardPackageStockAs.Select(String.Format("AcINCardPackageStockAsID='{0}'", dr("AcINCardPackageStockAsID").ToString))

                ' For example, local links L1 and L2 against a download holding only L1 give L2 a
                ' zero-length result, and only L2 is deleted.
                If dr2.Length = 0 Then
                    cmd = New SmartSQLClientCommand("Delete AcINCardPackageStockAs Where AcINCardPackageStockAsID=@AcINCardPackageStockAsID#s")
                    cmd.SetParameter("AcINCardPackageStockAsID", dr("AcINCardPackageStockAsID").ToString)
                    cmd.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            Next
        End If

        ' Point-exemption plans are synced only when both versions reach these values. Below them,
        ' the local plan tables are neither written nor pruned.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0002" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0001" Then SyncInCardPointExemptSettings(strCurrentLocation, pbarMaster, eRscMaster)

    End Sub

    ''' <summary>
    ''' Upserts each downloaded point-exemption plan with its location, target and exclude rows,
    ''' then removes local plans that are no longer downloaded. It shares eRscMaster with the
    ''' caller, so errors from earlier sections also block pruning here.
    ''' </summary>
    Private Sub SyncInCardPointExemptSettings(ByVal strLocation As String, ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' The plan list read here is also the reference for the prune at the end of this method. A
        ' local plan that this procedure does not return for the location is deleted there.
        Dim cmdGetOp As New SmartCommand("EXEC pfSyncAcINCardPointExemptSelect @AcLocationID#s ")
        cmdGetOp.SetParameter("AcLocationID", strLocation)
        Dim dt As DataTable = cmdGetOp.ExecuteDataTable(eRscMaster)

        ' The bar counts plans only. The location, target and exclude rows of each plan do not
        ' move it.
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        ' Each plan is handled in full before the next: plan row, location rows, target wipe and
        ' reinsert, then exclude wipe and reinsert.
        For Each dr As DataRow In dt.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Windows.Forms.Application.DoEvents()
            ' rsc is reused for the plan write and for every child write of the same plan. Each
            ' check reads only the latest result, and any errors go into eRscMaster right after
            ' it.
            Dim rsc As SmartAccErrMsgList
            Dim cmdSQL As New SqlClient.SqlCommand
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "pfSyncAcINCardPointExemptAddNewUpdateExists"
            ' Each plan command gets 120 seconds.
            cmdSQL.CommandTimeout = 120
            ' The outer Using disposes the plan command it started with, even though cmdSQL is
            ' later pointed at child commands. Each child command is disposed by its own inner
            ' Using.
            Using cmdSQL
                With cmdSQL
                    ' Ids and text fields go through ToString, so a DBNull becomes an empty string
                    ' here, unlike the dates and Stamp.
                    .Parameters.Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = dr("AcINCardPointExemptID").ToString
                    .Parameters.Add("@AcINCardPointExemptDesc", SqlDbType.NVarChar).Value = dr("AcINCardPointExemptDesc").ToString
                    .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString
                    ' Date and Stamp values are passed as the raw DataRow objects, as in the
                    ' earlier sections, so a DBNull reaches the procedure as SQL NULL.
                    .Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = dr("PlanStartDate")
                    .Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = dr("PlanEndDate")
                    ' IsStoreWide and IsPOSCanDownload are passed to the procedure as text.
                    .Parameters.Add("@IsStoreWide", SqlDbType.NVarChar).Value = dr("IsStoreWide").ToString
                    .Parameters.Add("@IsPOSCanDownload", SqlDbType.NVarChar).Value = dr("IsPOSCanDownload").ToString
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                    ' Stamp is bound as Int from the raw value, so a DBNull passes as NULL rather
                    ' than failing a conversion.
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = dr("Stamp")
                End With

                rsc = New SmartAccErrMsgList
                ' Waiting on .Result means the plan row is written before any of its location,
                ' target or exclude rows.
                rsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdSQL).Result
                ' Plan errors are collected and the child sections still run for the same plan.
                If rsc.Count > 0 Then
                    eRscMaster.Add(rsc.Text)
                End If


                '--Location
                Dim cmdGetLoc As New SmartCommand("Select a.* From AcINCardPointExemptLocationAs a Where a.AcINCardPointExemptID = @AcINCardPointExemptID#s AND a.AcLocationID = @AcLocationID#s")
                ' Only the location rows for this terminal's own location are copied for each
                ' plan.
                cmdGetLoc.SetParameter("AcINCardPointExemptID", dr("AcINCardPointExemptID").ToString)
                ' The location filter is the same strLocation the plan list was read with.
                cmdGetLoc.SetParameter("AcLocationID", strLocation)
                ' An empty result simply skips the inner loop, so nothing is written for location
                ' rows of this plan.
                Dim dtLoc As DataTable = cmdGetLoc.ExecuteDataTable(eRscMaster)

                For Each drLoc As DataRow In dtLoc.Rows

                    ' Each location row gets its own stored-procedure command with the same
                    ' 120-second timeout as the plan.
                    cmdSQL = New SqlClient.SqlCommand
                    cmdSQL.CommandType = CommandType.StoredProcedure
                    cmdSQL.CommandText = "pfSyncAcINCardPointExemptLocationAsAddNewUpdateExists"
                    cmdSQL.CommandTimeout = 120
                    Using cmdSQL
                        With cmdSQL.Parameters
                            ' Text fields use ToString, so a DBNull in them is sent as an empty
                            ' string.
                            .Add("@AcINCardPointExemptLocationAsID", SqlDbType.NVarChar).Value = drLoc("AcINCardPointExemptLocationAsID").ToString
                            .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = drLoc("AcINCardPointExemptID").ToString
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = drLoc("AcCompanyID").ToString
                            .Add("@AcLocationID", SqlDbType.NVarChar).Value = drLoc("AcLocationID").ToString
                            .Add("@IsPlanActive", SqlDbType.NVarChar).Value = drLoc("IsPlanActive").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = drLoc("CreateBy").ToString
                            ' Convert.ToDateTime and Convert.ToInt32 need a value. A DBNull in
                            ' CreateDate, EditDate or Stamp raises an InvalidCastException here
                            ' instead of passing SQL NULL, and nothing in this method catches it.
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drLoc("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = drLoc("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drLoc("EditDate"))
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drLoc("Stamp"))
                        End With
                        ' A failed location row is recorded and the next one is tried, so one bad
                        ' row does not skip the rest of the plan.
                        rsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdSQL).Result
                        If rsc.Count > 0 Then
                            eRscMaster.Add(rsc.Text)
                        End If
                    End Using
                Next


                '--Target
                Dim cmdGetSAs As New SmartCommand("Select a.* From AcINCardPointExemptStockAs a Where a.AcINCardPointExemptID = @AcINCardPointExemptID#s ")
                ' No location filter applies to target rows, so every target row of the plan is
                ' read.
                cmdGetSAs.SetParameter("AcINCardPointExemptID", dr("AcINCardPointExemptID").ToString)
                ' The rows are read before the local wipe runs, so a failed read still lets the
                ' wipe go ahead and leaves the plan with no target rows locally.
                Dim dtSAs As DataTable = cmdGetSAs.ExecuteDataTable(eRscMaster)

                ' The delete uses a bare @ parameter because it goes through a plain SqlCommand,
                ' not through the #s marker of SmartSQLClientCommand.
                cmdSQL = New SqlClient.SqlCommand
                cmdSQL.CommandType = CommandType.Text
                ' The plan's target rows are wiped and rebuilt from the download, so rows removed
                ' from the plan upstream also go away here. Each command runs on its own, so a
                ' failure part-way leaves the plan with only the rows written so far.
                cmdSQL.CommandText = "DELETE AcINCardPointExemptStockAs WHERE AcINCardPointExemptID = @AcINCardPointExemptID"
                cmdSQL.CommandTimeout = 120
                Using cmdSQL
                    With cmdSQL.Parameters
                        ' The plan id is taken from the downloaded plan row, so only that plan's
                        ' targets are wiped.
                        .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = dr("AcINCardPointExemptID").ToString
                    End With
                    ' Waiting on .Result makes the wipe finish before the first reinsert starts.
                    rsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdSQL).Result
                    If rsc.Count > 0 Then
                        eRscMaster.Add(rsc.Text)
                    End If
                End Using

                ' Target rows are reinserted through the stored procedure one by one after the
                ' wipe above.
                For Each DBDr As DataRow In dtSAs.Rows
                    ' Each target row gets its own stored-procedure command, bound with typed
                    ' parameters.
                    cmdSQL = New SqlClient.SqlCommand
                    cmdSQL.CommandType = CommandType.StoredProcedure
                    cmdSQL.CommandText = "pfSyncAcINCardPointExemptStockAsAddNewUpdateExists"
                    cmdSQL.CommandTimeout = 120

                    Using cmdSQL
                        With cmdSQL.Parameters
                            .Add("@AcINCardPointExemptStockAsID", SqlDbType.NVarChar).Value = DBDr("AcINCardPointExemptStockAsID").ToString
                            .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = DBDr("AcINCardPointExemptID").ToString
                            ' ItemNo and ItemDisplaySeq are converted before binding. A value that
                            ' cannot convert throws at this point and ends the whole method,
                            ' because nothing here catches exceptions.
                            .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(DBDr("ItemNo"))
                            .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(DBDr("ItemDisplaySeq"))
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = DBDr("AcCompanyID").ToString
                            .Add("@AcStockID", SqlDbType.NVarChar).Value = DBDr("AcStockID").ToString
                            .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = DBDr("AcStockUOMID").ToString
                            .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = DBDr("AcStockCategoryID").ToString
                            .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = DBDr("AcStockBrandID").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = DBDr("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(DBDr("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = DBDr("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(DBDr("EditDate"))
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(DBDr("Stamp"))
                        End With
                        ' A failed target row is recorded and the loop goes on with the next row.
                        rsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdSQL).Result
                        If rsc.Count > 0 Then
                            eRscMaster.Add(rsc.Text)
                        End If
                    End Using
                Next

                '--Exclude
                Dim cmdGetESAs As New SmartCommand("Select a.* From AcINCardPointExemptExcludeStockAs a Where a.AcINCardPointExemptID = @AcINCardPointExemptID#s ")
                ' As with the targets, every exclude row of the plan is read, with no location
                ' filter.
                cmdGetESAs.SetParameter("AcINCardPointExemptID", dr("AcINCardPointExemptID").ToString)
                Dim dtESAs As DataTable = cmdGetESAs.ExecuteDataTable(eRscMaster)

                ' The exclude wipe is a separate command from the target wipe, so a failure in one
                ' leaves the other list as it was rebuilt.
                cmdSQL = New SqlClient.SqlCommand
                cmdSQL.CommandType = CommandType.Text
                ' Same wipe-and-rebuild rule as the target rows, applied to the exclude list.
                cmdSQL.CommandText = "DELETE AcINCardPointExemptExcludeStockAs WHERE AcINCardPointExemptID = @AcINCardPointExemptID"
                cmdSQL.CommandTimeout = 120
                Using cmdSQL
                    With cmdSQL.Parameters
                        .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = dr("AcINCardPointExemptID").ToString
                    End With
                    ' The exclude wipe finishes before any exclude row is reinserted.
                    rsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdSQL).Result
                    If rsc.Count > 0 Then
                        eRscMaster.Add(rsc.Text)
                    End If
                End Using

                ' Exclude rows are reinserted one by one after their wipe above.
                For Each DBDr As DataRow In dtESAs.Rows
                    ' Each exclude row gets its own command, with the same 120-second timeout and
                    ' typed parameters as the target rows.
                    cmdSQL = New SqlClient.SqlCommand
                    cmdSQL.CommandType = CommandType.StoredProcedure
                    cmdSQL.CommandText = "pfSyncAcINCardPointExemptExcludeStockAsAddNewUpdateExists"
                    cmdSQL.CommandTimeout = 120

                    Using cmdSQL
                        With cmdSQL.Parameters
                            .Add("@AcINCardPointExemptExcludeStockAsID", SqlDbType.NVarChar).Value = DBDr("AcINCardPointExemptExcludeStockAsID").ToString
                            .Add("@AcINCardPointExemptID", SqlDbType.NVarChar).Value = DBDr("AcINCardPointExemptID").ToString
                            ' The same conversions as the target rows apply here, so a missing
                            ' ItemNo or ItemDisplaySeq throws.
                            .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(DBDr("ItemNo"))
                            .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(DBDr("ItemDisplaySeq"))
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = DBDr("AcCompanyID").ToString
                            .Add("@AcStockID", SqlDbType.NVarChar).Value = DBDr("AcStockID").ToString
                            .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = DBDr("AcStockUOMID").ToString
                            .Add("@AcStockCategoryID", SqlDbType.NVarChar).Value = DBDr("AcStockCategoryID").ToString
                            .Add("@AcStockBrandID", SqlDbType.NVarChar).Value = DBDr("AcStockBrandID").ToString
                            .Add("@CreateBy", SqlDbType.NVarChar).Value = DBDr("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(DBDr("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = DBDr("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(DBDr("EditDate"))
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(DBDr("Stamp"))
                        End With
                        ' A failed exclude row is recorded and the next one is tried.
                        rsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdSQL).Result
                        If rsc.Count > 0 Then
                            eRscMaster.Add(rsc.Text)
                        End If
                    End Using
                Next
            End Using

        Next 'Op

        '2. Delete deleted record
        If eRscMaster.Count = 0 Then
            ' Every local plan id missing from the downloaded list is removed along with its child
            ' rows. Only plans are pruned this way; location rows are upserted above and removed
            ' only here, through their plan.
            Dim cmdGetAllID As New SmartSQLClientCommand("Select AcINCardPointExemptID From AcINCardPointExempt")
            ' The local plan ids are listed after every plan and its children have been written,
            ' so plans inserted in this run find their match in the download.
            Dim dtAllID As DataTable = cmdGetAllID.ExecuteDataTable(eRscMaster)
            For Each dr2 As DataRow In dtAllID.Rows
                ' This command is never executed. It only builds the filter text passed to
                ' dt.Select.
                Dim cmdSmart As New SmartCommand("AcINCardPointExemptID=@AcINCardPointExemptID#s")
                cmdSmart.SetParameter("AcINCardPointExemptID", dr2("AcINCardPointExemptID").ToString)
                ' dt still holds the plan list from the first read of this method. For example,
                ' local plans P1 and P2 against a download of only P1 give a zero-length match for
                ' P2 alone.
                Dim dr3() As DataRow = dt.Select(cmdSmart.GenerateScript(False))
                If dr3.Length = 0 Then
                    ' The delete text is built only for a plan that has no match in the download.
                    Dim sbSQL As New System.Text.StringBuilder
                    ' Child tables are cleared before the plan row, so no child row is left
                    ' pointing at a deleted plan.
                    sbSQL.AppendLine("Delete AcINCardPointExemptExcludeStockAs Where AcINCardPointExemptID=@AcINCardPointExemptID#s")
                    sbSQL.AppendLine("Delete AcINCardPointExemptStockAs Where AcINCardPointExemptID=@AcINCardPointExemptID#s")
                    sbSQL.AppendLine("Delete AcINCardPointExemptLocationAs Where AcINCardPointExemptID=@AcINCardPointExemptID#s")
                    sbSQL.AppendLine("Delete AcINCardPointExempt Where AcINCardPointExemptID=@AcINCardPointExemptID#s")
                    ' All four deletes share one parameter and go out as one command, so the plan
                    ' and its child rows are removed in a single call.
                    Dim cmd As New SmartSQLClientCommand(sbSQL.ToString)
                    cmd.SetParameter("AcINCardPointExemptID", dr2("AcINCardPointExemptID").ToString)
                    cmd.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
            Next dr2
        End If ' If eRscMaster.Count = 0 Then

    End Sub

End Class
