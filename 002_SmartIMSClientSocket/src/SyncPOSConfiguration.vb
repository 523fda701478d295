Imports SmartIMSClientSocket.SmartAccLibrary
Imports System.Text
''' <summary>
''' This is the POS configuration sync step. The IsRequestUpload flag in AcPOSCfgAcDefAcc decides
''' the direction: on "Y", the settings stored for this socket are applied locally; otherwise the
''' local tables are sent up.
''' </summary>
Public Class SyncPOSConfiguration
    Inherits SmartSync
    ''' <summary>
    ''' The flag is stored on the inherited IsFreshDownloadAll member.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' eRscMaster collects the errors from every step and decides which later steps run. pbarMaster
    ''' is reset and given a new maximum on each path.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The batch ID in both the start and end entries lets them be matched in the log.
        SmartFileLogger.Instance().WriteToLog("Start", $"{"POS Configuration Download"} ({SyncProcessBatchID})", "", "")
        'SyncAcClientSocketPOSServerInfo
        DoSyncAcClientSocketPOSServerInfo(eRscMaster)

        ' Step 1
        Dim cmdCK As New SmartCommand("Select IsRequestUpload From AcPOSCfgAcDefAcc Where AcClientSocketID=@AcClientSocketID#s")
        ' AcClientSocketID is a member of the class or its base, not a parameter of this method,
        ' so one socket ID filters this read and every AcPOSCfg read and update below. The select
        ' has no Top clause, and the check further down looks only at the first row it returns.
        cmdCK.SetParameter("AcClientsocketID", AcClientSocketID)
        ' An error here leaves eRscMaster non-empty, which skips both paths below.
        Dim dtCK As DataTable = cmdCK.ExecuteDataTable(eRscMaster)

        ' Any error so far, including one from DoSyncAcClientSocketPOSServerInfo, skips both
        ' paths. Only the end-of-run log entry is then written.
        If eRscMaster.Count = 0 Then
            ' Only the first column of the first row is checked. An empty result, or any value
            ' other than "Y", takes the upload path below.
            If dtCK.Rows.Count > 0 AndAlso dtCK.Rows(0)(0).ToString = "Y" Then
                ' Step 2
                Dim cmdAA As New SmartCommand("Select * From AcPOSCfgAcDefAcc Where AcClientSocketID=@AcClientSocketID#s")
                ' Each AcPOSCfg table is read with Select * for the same socket ID. Only the
                ' columns named in the matching SetParameter calls further down are used from the
                ' rows.
                cmdAA.SetParameter("AcClientSocketID", AcClientSocketID)
                ' The four reads run one after another with no check between them, so a later read
                ' still runs after an earlier one fails. The single check that follows then skips
                ' the whole apply step if any of them added an error.
                Dim dtAA As DataTable = cmdAA.ExecuteDataTable(eRscMaster)
                ' Company profile rows for this socket. Each row becomes one call in the shared
                ' script, so two stored rows produce two calls.
                Dim cmdCS As New SmartCommand("Select * From AcPOSCfgSysCompanyProfile Where AcClientSocketID=@AcClientSocketID#s")
                cmdCS.SetParameter("AcClientSocketID", AcClientSocketID)
                Dim dtCS As DataTable = cmdCS.ExecuteDataTable(eRscMaster)
                ' System setting rows for this socket, used by the third loop below.
                Dim cmdSS As New SmartCommand("Select * From AcPOSCfgSysSetting Where AcClientSocketID=@AcClientSocketID#s")
                cmdSS.SetParameter("AcClientSocketID", AcClientSocketID)
                Dim dtSS As DataTable = cmdSS.ExecuteDataTable(eRscMaster)
                ' Terminal setting rows for this socket, used by the fourth loop below.
                Dim cmdTS As New SmartCommand("Select * From AcPOSCfgSysTerminalSetting Where AcClientSocketID=@AcClientSocketID#s")
                cmdTS.SetParameter("AcClientSocketID", AcClientSocketID)
                Dim dtTS As DataTable = cmdTS.ExecuteDataTable(eRscMaster)
                '--------------------------------------------------------------------
                'Do Sync
                If eRscMaster.Count = 0 Then
                    ' The position is set to 0 before the new maximum is applied, so the count
                    ' starts from zero whatever an earlier sync left on the bar that was passed
                    ' in.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    ' The maximum is 5: one step for each of the four table batches, plus one for
                    ' clearing the flag after success. On failure the bar jumps straight to the
                    ' maximum instead.
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 5)

                    ' The script's errors go into a separate list so that its outcome alone
                    ' decides whether the request flag is cleared. Its text is copied into
                    ' eRscMaster only on failure.
                    Dim er As New SmartAccErrMsgList
                    ' One builder collects the statements for all four tables, and they run as a
                    ' single script at the end. Nothing is written until every row has been
                    ' scripted, and a failure anywhere in the script is reported once, through er.
                    Dim sb As New StringBuilder
                    ' Each AcDefAcc row yields one statement that carries only its DefaultCardId
                    ' and DefaultCardGroup. With no rows this loop adds nothing, yet the bar below
                    ' still advances one step.
                    For Each drAA As DataRow In dtAA.Rows
                        ' This runs through SmartSQLClientCommand, the command type the upload
                        ' path uses to read the local tables, while the AcPOSCfg tables above are
                        ' read with SmartCommand.
                        Dim cmdSyncAcDefAcc As New SmartSQLClientCommand("Exec pfSyncAcDefAccUpdateOnly @DefaultCardId#s,@DefaultCardGroup#s")
                        ' DataRow values go through ToString, so a DBNull column becomes an empty
                        ' string here rather than a null parameter value.
                        cmdSyncAcDefAcc.SetParameter("DefaultCardId", drAA("DefaultCardId").ToString)
                        cmdSyncAcDefAcc.SetParameter("DefaultCardGroup", drAA("DefaultCardGroup").ToString)

                        ' GenerateScript puts the parameter values into the SQL text, which is
                        ' what lets the statements be joined into one script. The per-row command
                        ' object is never executed itself.
                        sb.AppendLine(cmdSyncAcDefAcc.GenerateScript(cmdSyncAcDefAcc.SQL))
                    Next
                    ' The next position is read back from the bar's own Position, so each of these
                    ' calls moves it exactly one step. After this first batch it reads 1 of 5, and
                    ' after the fourth batch 4 of 5.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' DoEvents processes pending window messages so the bar repaints. User input
                    ' queued meanwhile is also handled at this point.
                    Application.DoEvents()

                    ' Select * returns every column of AcPOSCfgSysCompanyProfile, but only the
                    ' twelve passed below go into the statement. Any other column, the socket ID
                    ' included, is left out.
                    For Each drCS As DataRow In dtCS.Rows
                        ' The twelve placeholders here pair up by name with the twelve
                        ' SetParameter calls below. No CreatedBy or CreatedDate is passed, unlike
                        ' the upload statement for the same table.
                        Dim cmdSyncSysCompanyProfile As New SmartSQLClientCommand("Exec pfSyncSysCompanyProfileUpdateOnly @CompanyName#s,@ROCNo#s,@Address1#s,@Address2#s,@Address3#s,@Address4#s,@TelNo#s,@FaxNo#s,@EmailAddress#s,@WebSite#s,@EditedBy#s,@EditDate#t")
                        cmdSyncSysCompanyProfile.SetParameter("CompanyName", drCS("CompanyName").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("ROCNo", drCS("ROCNo").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("Address1", drCS("Address1").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("Address2", drCS("Address2").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("Address3", drCS("Address3").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("Address4", drCS("Address4").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("TelNo", drCS("TelNo").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("FaxNo", drCS("FaxNo").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("EmailAddress", drCS("EmailAddress").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("WebSite", drCS("WebSite").ToString)
                        cmdSyncSysCompanyProfile.SetParameter("EditedBy", drCS("EditedBy").ToString)
                        ' EditDate is passed as the text ToString makes from the column, so its
                        ' format follows the current culture of this process. A null EditDate
                        ' arrives as an empty string, while the upload path binds a Date object
                        ' for this column.
                        cmdSyncSysCompanyProfile.SetParameter("EditDate", drCS("EditDate").ToString)

                        ' AppendLine ends each generated statement with a line break, so the
                        ' statements sit on separate lines of the one script.
                        sb.AppendLine(cmdSyncSysCompanyProfile.GenerateScript(cmdSyncSysCompanyProfile.SQL))
                    Next
                    ' Second step: the bar now reads 2 of 5, whether or not the company profile
                    ' loop added any statements.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' Each dtSS row adds a single call carrying seventy-five values to the shared
                    ' script.
                    For Each drSS As DataRow In dtSS.Rows
                        ' Placeholders and SetParameter calls must stay paired one to one. A
                        ' placeholder added without a matching call leaves that value out of the
                        ' generated script.
                        Dim cmdSyncSysSetting As New SmartSQLClientCommand("Exec pfSyncSysSettingUpdateOnly @TaxType#s,@ItemIncludeTax#s,@Tax#s,@Tax1#s,@Tax1TakeAway#s,@sSMTrxType#s,@sSMItemPrompt#s,@sAlertMemDateIsDue#s,@DepositType#s,@sCheckUserCredit#s,@iTypeCheckUserCredit#s,@sCheckUserCreditOnHold#s,@IsRoundCent#s,@IsTable#s,@IsPax#s,@ValidateTable#s,@IsGoSalesAfterSelectTable#s,@DelHoldControl#s,@ChgLastQtyControl#s,@CompulsoryCancelItemReason#s,@sUseDefaultDiscount#s,@IsForceDiscountReason#s,@QtyHoldControl#s,@AlertPrice#s,@StockDisAllowZero#s,@IsAllowOutOfStockOrder#s,@IsAllowRefundBill#s,@IsAllowZeroPayment#s,@IsSalesPerson#s,@AddUserToSM#s,@UserToSm#s,@IsBillDisc#s,@BillDiscExclItemDisc#s,@IsAllowTradeIn#s,@HoldPrint#s,@IsDivertPrinter#s,@IsPromptHold#s,@HoldPrintMulti#s,@IsPayPrintMulti#s,@PrintByQty#s,@KitchenWaitLstPrint#s,@KitchenPrgLstPrint#s,@TranTable#s,@KitchenWaitTime#s,@KitchenProgressTime#s,@KitchenWaitLstOrder#s,@KitchenSendItemAfterPay#s,@BusinessCutOffTime#s,@sCheckHoldSale#s,@sCheckClockOut#s,@sOnlyAllowSwipe#s,@IsCtrlReserveTblBef#s,@TimeReserveBef#s,@IsCtrlReserveTblAft#s,@TimeReserveAft#s,@IsKioskDisplayNotes#s,@KioskRefreshTime#s,@IsAllowAuditTrack#s,@IsVisibleButton#s,@DrawerCreditCard#s,@DrawerCashInOut#s,@DrawerCashCount#s,@ScrollText#s,@IsWeighing#s,@WeightPrefixFrom#s,@WeightPrefixTo#s,@WeightBarcodeFrom#s,@WeightBarcodeTo#s,@WeightQtyAmtFrom#s,@WeightQtyAmtTo#s,@WeightPrefixQty#s,@WeightQtyDec#s,@WeightPrefixAmt#s,@WeightAmtDec#s,@IsTax1CompoundTax#s")
                        ' The seventy-five SetParameter calls from here down to IsTax1CompoundTax
                        ' match the seventy-five placeholders in the statement one for one.
                        cmdSyncSysSetting.SetParameter("TaxType", drSS("TaxType").ToString)
                        cmdSyncSysSetting.SetParameter("ItemIncludeTax", drSS("ItemIncludeTax").ToString)
                        cmdSyncSysSetting.SetParameter("Tax", drSS("Tax").ToString)
                        cmdSyncSysSetting.SetParameter("Tax1", drSS("Tax1").ToString)
                        cmdSyncSysSetting.SetParameter("Tax1TakeAway", drSS("Tax1TakeAway").ToString)
                        cmdSyncSysSetting.SetParameter("sSMTrxType", drSS("sSMTrxType").ToString)
                        cmdSyncSysSetting.SetParameter("sSMItemPrompt", drSS("sSMItemPrompt").ToString)
                        cmdSyncSysSetting.SetParameter("sAlertMemDateIsDue", drSS("sAlertMemDateIsDue").ToString)
                        cmdSyncSysSetting.SetParameter("DepositType", drSS("DepositType").ToString)
                        cmdSyncSysSetting.SetParameter("sCheckUserCredit", drSS("sCheckUserCredit").ToString)
                        cmdSyncSysSetting.SetParameter("iTypeCheckUserCredit", drSS("iTypeCheckUserCredit").ToString)
                        cmdSyncSysSetting.SetParameter("sCheckUserCreditOnHold", drSS("sCheckUserCreditOnHold").ToString)
                        cmdSyncSysSetting.SetParameter("IsRoundCent", drSS("IsRoundCent").ToString)
                        cmdSyncSysSetting.SetParameter("IsTable", drSS("IsTable").ToString)
                        cmdSyncSysSetting.SetParameter("IsPax", drSS("IsPax").ToString)
                        cmdSyncSysSetting.SetParameter("ValidateTable", drSS("ValidateTable").ToString)
                        cmdSyncSysSetting.SetParameter("IsGoSalesAfterSelectTable", drSS("IsGoSalesAfterSelectTable").ToString)
                        cmdSyncSysSetting.SetParameter("DelHoldControl", drSS("DelHoldControl").ToString)
                        cmdSyncSysSetting.SetParameter("ChgLastQtyControl", drSS("ChgLastQtyControl").ToString)
                        cmdSyncSysSetting.SetParameter("CompulsoryCancelItemReason", drSS("CompulsoryCancelItemReason").ToString)
                        cmdSyncSysSetting.SetParameter("sUseDefaultDiscount", drSS("sUseDefaultDiscount").ToString)
                        cmdSyncSysSetting.SetParameter("IsForceDiscountReason", drSS("IsForceDiscountReason").ToString)
                        cmdSyncSysSetting.SetParameter("QtyHoldControl", drSS("QtyHoldControl").ToString)
                        cmdSyncSysSetting.SetParameter("AlertPrice", drSS("AlertPrice").ToString)
                        cmdSyncSysSetting.SetParameter("StockDisAllowZero", drSS("StockDisAllowZero").ToString)
                        cmdSyncSysSetting.SetParameter("IsAllowOutOfStockOrder", drSS("IsAllowOutOfStockOrder").ToString)
                        cmdSyncSysSetting.SetParameter("IsAllowRefundBill", drSS("IsAllowRefundBill").ToString)
                        cmdSyncSysSetting.SetParameter("IsAllowZeroPayment", drSS("IsAllowZeroPayment").ToString)
                        cmdSyncSysSetting.SetParameter("IsSalesPerson", drSS("IsSalesPerson").ToString)
                        cmdSyncSysSetting.SetParameter("AddUserToSM", drSS("AddUserToSM").ToString)
                        cmdSyncSysSetting.SetParameter("UserToSm", drSS("UserToSm").ToString)
                        cmdSyncSysSetting.SetParameter("IsBillDisc", drSS("IsBillDisc").ToString)
                        cmdSyncSysSetting.SetParameter("BillDiscExclItemDisc", drSS("BillDiscExclItemDisc").ToString)
                        cmdSyncSysSetting.SetParameter("IsAllowTradeIn", drSS("IsAllowTradeIn").ToString)
                        cmdSyncSysSetting.SetParameter("HoldPrint", drSS("HoldPrint").ToString)
                        cmdSyncSysSetting.SetParameter("IsDivertPrinter", drSS("IsDivertPrinter").ToString)
                        cmdSyncSysSetting.SetParameter("IsPromptHold", drSS("IsPromptHold").ToString)
                        cmdSyncSysSetting.SetParameter("HoldPrintMulti", drSS("HoldPrintMulti").ToString)
                        cmdSyncSysSetting.SetParameter("IsPayPrintMulti", drSS("IsPayPrintMulti").ToString)
                        cmdSyncSysSetting.SetParameter("PrintByQty", drSS("PrintByQty").ToString)
                        cmdSyncSysSetting.SetParameter("KitchenWaitLstPrint", drSS("KitchenWaitLstPrint").ToString)
                        cmdSyncSysSetting.SetParameter("KitchenPrgLstPrint", drSS("KitchenPrgLstPrint").ToString)
                        cmdSyncSysSetting.SetParameter("TranTable", drSS("TranTable").ToString)
                        cmdSyncSysSetting.SetParameter("KitchenWaitTime", drSS("KitchenWaitTime").ToString)
                        cmdSyncSysSetting.SetParameter("KitchenProgressTime", drSS("KitchenProgressTime").ToString)
                        cmdSyncSysSetting.SetParameter("KitchenWaitLstOrder", drSS("KitchenWaitLstOrder").ToString)
                        cmdSyncSysSetting.SetParameter("KitchenSendItemAfterPay", drSS("KitchenSendItemAfterPay").ToString)
                        cmdSyncSysSetting.SetParameter("BusinessCutOffTime", drSS("BusinessCutOffTime").ToString)
                        cmdSyncSysSetting.SetParameter("sCheckHoldSale", drSS("sCheckHoldSale").ToString)
                        cmdSyncSysSetting.SetParameter("sCheckClockOut", drSS("sCheckClockOut").ToString)
                        cmdSyncSysSetting.SetParameter("sOnlyAllowSwipe", drSS("sOnlyAllowSwipe").ToString)
                        cmdSyncSysSetting.SetParameter("IsCtrlReserveTblBef", drSS("IsCtrlReserveTblBef").ToString)
                        cmdSyncSysSetting.SetParameter("TimeReserveBef", drSS("TimeReserveBef").ToString)
                        cmdSyncSysSetting.SetParameter("IsCtrlReserveTblAft", drSS("IsCtrlReserveTblAft").ToString)
                        cmdSyncSysSetting.SetParameter("TimeReserveAft", drSS("TimeReserveAft").ToString)
                        cmdSyncSysSetting.SetParameter("IsKioskDisplayNotes", drSS("IsKioskDisplayNotes").ToString)
                        cmdSyncSysSetting.SetParameter("KioskRefreshTime", drSS("KioskRefreshTime").ToString)
                        cmdSyncSysSetting.SetParameter("IsAllowAuditTrack", drSS("IsAllowAuditTrack").ToString)
                        cmdSyncSysSetting.SetParameter("IsVisibleButton", drSS("IsVisibleButton").ToString)
                        cmdSyncSysSetting.SetParameter("DrawerCreditCard", drSS("DrawerCreditCard").ToString)
                        cmdSyncSysSetting.SetParameter("DrawerCashInOut", drSS("DrawerCashInOut").ToString)
                        cmdSyncSysSetting.SetParameter("DrawerCashCount", drSS("DrawerCashCount").ToString)
                        cmdSyncSysSetting.SetParameter("ScrollText", drSS("ScrollText").ToString)
                        cmdSyncSysSetting.SetParameter("IsWeighing", drSS("IsWeighing").ToString)
                        cmdSyncSysSetting.SetParameter("WeightPrefixFrom", drSS("WeightPrefixFrom").ToString)
                        cmdSyncSysSetting.SetParameter("WeightPrefixTo", drSS("WeightPrefixTo").ToString)
                        cmdSyncSysSetting.SetParameter("WeightBarcodeFrom", drSS("WeightBarcodeFrom").ToString)
                        cmdSyncSysSetting.SetParameter("WeightBarcodeTo", drSS("WeightBarcodeTo").ToString)
                        cmdSyncSysSetting.SetParameter("WeightQtyAmtFrom", drSS("WeightQtyAmtFrom").ToString)
                        cmdSyncSysSetting.SetParameter("WeightQtyAmtTo", drSS("WeightQtyAmtTo").ToString)
                        cmdSyncSysSetting.SetParameter("WeightPrefixQty", drSS("WeightPrefixQty").ToString)
                        cmdSyncSysSetting.SetParameter("WeightQtyDec", drSS("WeightQtyDec").ToString)
                        cmdSyncSysSetting.SetParameter("WeightPrefixAmt", drSS("WeightPrefixAmt").ToString)
                        cmdSyncSysSetting.SetParameter("WeightAmtDec", drSS("WeightAmtDec").ToString)
                        ' IsTax1CompoundTax is the last placeholder in the statement. A value
                        ' added to the procedure call also needs its own SetParameter line in this
                        ' block.
                        cmdSyncSysSetting.SetParameter("IsTax1CompoundTax", drSS("IsTax1CompoundTax").ToString)

                        ' The system-setting statements follow the company profile statements in
                        ' the script, so the script covers the four tables in the order of the
                        ' loops.
                        sb.AppendLine(cmdSyncSysSetting.GenerateScript(cmdSyncSysSetting.SQL))
                    Next
                    ' Third step: the bar reads 3 of 5.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' This statement passes no terminal or socket column, so each row's call
                    ' carries only its twenty-nine setting values.
                    For Each drTS As DataRow In dtTS.Rows
                        ' The terminal-setting statement is built the same way as the others: one
                        ' statement per row of dtTS, all added to the shared script.
                        Dim cmdSyncSysTerminalSetting As New SmartSQLClientCommand("Exec pfSyncSysTerminalSettingUpdateOnly @StartUpScreen#s,@ShutDownWin#s,@AutoLockUser#s,@IsDescription1#s,@IsPayClose#s,@ReceiptPrinting#s,@ScanPaperFeed#s,@IsScanPrintCut#s,@sPromptMultiReceiptRep#s,@Printer#s,@CounterOpenAmount#s,@sIsOpenDrawerAfterOpen#s,@sIsOpenDrawerAfterClose#s,@sIsUseCashCount#s,@IsForceCashCount#s,@sIsPrintCashCount#s,@sIsPrintEOD#s,@sIsPrintDailySummary#s,@sIsPrintDailyCollection#s,@sIsPrintRefund#s,@sIsPrintDailyDetail#s,@iDailyDetailOrderBy#s,@iDailyDetailThenBy#s,@TimeAttendLoginPwdType#s,@sIsUseFloorPlan#s,@Display1#s,@Display2#s,@DisplayClose1#s,@DisplayClose2#s")
                        ' Twenty-nine SetParameter calls follow, one for each placeholder in the
                        ' statement above.
                        cmdSyncSysTerminalSetting.SetParameter("StartUpScreen", drTS("StartUpScreen").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("ShutDownWin", drTS("ShutDownWin").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("AutoLockUser", drTS("AutoLockUser").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("IsDescription1", drTS("IsDescription1").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("IsPayClose", drTS("IsPayClose").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("ReceiptPrinting", drTS("ReceiptPrinting").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("ScanPaperFeed", drTS("ScanPaperFeed").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("IsScanPrintCut", drTS("IsScanPrintCut").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sPromptMultiReceiptRep", drTS("sPromptMultiReceiptRep").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("Printer", drTS("Printer").ToString)
                        ' CounterOpenAmount is passed as the column's text, so a null amount
                        ' becomes an empty string.
                        cmdSyncSysTerminalSetting.SetParameter("CounterOpenAmount", drTS("CounterOpenAmount").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsOpenDrawerAfterOpen", drTS("sIsOpenDrawerAfterOpen").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsOpenDrawerAfterClose", drTS("sIsOpenDrawerAfterClose").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsUseCashCount", drTS("sIsUseCashCount").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("IsForceCashCount", drTS("IsForceCashCount").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsPrintCashCount", drTS("sIsPrintCashCount").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsPrintEOD", drTS("sIsPrintEOD").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsPrintDailySummary", drTS("sIsPrintDailySummary").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsPrintDailyCollection", drTS("sIsPrintDailyCollection").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsPrintRefund", drTS("sIsPrintRefund").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsPrintDailyDetail", drTS("sIsPrintDailyDetail").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("iDailyDetailOrderBy", drTS("iDailyDetailOrderBy").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("iDailyDetailThenBy", drTS("iDailyDetailThenBy").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("TimeAttendLoginPwdType", drTS("TimeAttendLoginPwdType").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("sIsUseFloorPlan", drTS("sIsUseFloorPlan").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("Display1", drTS("Display1").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("Display2", drTS("Display2").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("DisplayClose1", drTS("DisplayClose1").ToString)
                        cmdSyncSysTerminalSetting.SetParameter("DisplayClose2", drTS("DisplayClose2").ToString)

                        ' After the last pass the builder holds every statement from all four
                        ' loops, in loop order.
                        sb.AppendLine(cmdSyncSysTerminalSetting.GenerateScript(cmdSyncSysTerminalSetting.SQL))
                    Next
                    ' Fourth step: the bar reads 4 of 5, and only a successful script below takes
                    ' it to 5.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The whole builder becomes the text of one command with no parameters bound,
                    ' since every value is already inside the generated statements.
                    Dim cmdStgWeb As New SmartSQLClientCommand(sb.ToString)
                    ' Debug.Print is compiled only into DEBUG builds, so release builds never
                    ' build this text.
                    Debug.Print(cmdStgWeb.GenerateScript(cmdStgWeb.SQL))
                    ' If none of the four tables returned any rows, the script passed here is
                    ' empty.
                    cmdStgWeb.ExecuteNonQueryCommand(er)
                    ' IsRequestUpload is set back to 'N' only when the script succeeded. On
                    ' failure the flag stays 'Y', and the next run takes this path again.
                    If er.Count = 0 Then
                        ' LastUploadDate takes the database server's clock through GetDate(), not
                        ' the client's.
                        Dim cmdUpdate As New SmartCommand("Update AcPOSCfgAcDefAcc Set IsRequestUpload='N',LastUploadDate=GetDate() Where AcClientSocketID=@AcClientSocketID#s")
                        cmdUpdate.SetParameter("AcClientSocketID", AcClientSocketID)
                        ' Errors from this update go straight into eRscMaster and do not undo the
                        ' script that has already run.
                        cmdUpdate.ExecuteNonQueryCommand(eRscMaster)
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                    Else
                        ' er.Text goes in through a single Add call, so a failed script adds one
                        ' entry to eRscMaster however many statements it held.
                        eRscMaster.Add(er.Text)
                        ' Setting the bar to its maximum ends the progress display even though the
                        ' remaining step did not run.
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                    End If
                End If
            Else
                ' The upload path is taken whenever the flag is anything but Y, including when no
                ' AcPOSCfgAcDefAcc row exists for this socket.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The maximum is 8, one step for each DoSync call below.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 8)
                ' DoEvents here lets the reset bar repaint before the first upload step starts.
                Application.DoEvents()

                'Do AcDefAcc
                DoSyncAcDefAcc(eRscMaster)
                ' The eight DoSync calls run in a fixed sequence with no check on eRscMaster
                ' between them, so a failure in one table does not stop the tables after it.
                Application.DoEvents()
                ' Each step advances the bar by one: it reads 1 of 8 after DoSyncAcDefAcc and 8 of
                ' 8 after DoSyncSysTerminalSetting.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                'Do SysCompanyProfile
                DoSyncSysCompanyProfile(eRscMaster)
                Application.DoEvents()
                ' The bar moves only after a step returns, so while a long table is sent it stays
                ' on the previous count.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                'Do SysDocNo
                DoSyncSysDocNo(eRscMaster)
                Application.DoEvents()
                ' The bar reads 3 of 8 after DoSyncSysDocNo.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                'Do SysParam
                DoSyncSysParam(eRscMaster)
                Application.DoEvents()
                ' A DoSync method that throws outside its own Try, such as DoSyncSysParam on a
                ' null date, leaves SynchronizeData at once. The bar then stops at its current
                ' count and the later steps do not run.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                'Do SysReportPath
                DoSyncSysReportPath(eRscMaster)
                Application.DoEvents()
                ' The bar reads 5 of 8 after DoSyncSysReportPath.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                'Do SysSetting
                DoSyncSysSetting(eRscMaster)
                Application.DoEvents()
                ' Depending on the version check inside it, DoSyncSysSetting sends a longer or
                ' shorter statement. Either way it counts as one step here.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                'Do SysTerminalCounterHist
                DoSyncSysTerminalCounterHist(eRscMaster)
                Application.DoEvents()
                ' The counter history step sends at most one row, yet it still takes a full step
                ' of the bar.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                'Do SysTerminalSetting
                DoSyncSysTerminalSetting(eRscMaster)
                Application.DoEvents()
                ' After this call the bar reads 8 of 8, its maximum.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                ' Pumps messages once more before the final server update, so the last progress
                ' step is shown first.
                Application.DoEvents()

                'Update SyncTime
                Dim cmd As New SmartCommand("Exec pfSyncAcPOSConfigAcClientSocketUpdateLastSyncDate @AcClientSocketID#s")
                ' The socket ID is the only argument, so the client passes no timestamp of its
                ' own.
                cmd.SetParameter("AcClientSocketID", AcClientSocketID)
                ' This update runs even when earlier steps have added errors, so the last sync
                ' date is recorded whether or not every row went up. Any error it raises joins the
                ' others in eRscMaster.
                cmd.ExecuteNonQueryCommand(eRscMaster)

                ' A final DoEvents lets the full bar repaint before the end log entry is written.
                Application.DoEvents()
            End If

        End If
        ' The count here includes every error gathered on either path from the first select
        ' onward.
        If eRscMaster.Count > 0 Then
            ' On failure the end entry carries the collected error text after a CR LF pair.
            SmartFileLogger.Instance().WriteToLog($"End{Chr(13)}{Chr(10)}{eRscMaster.Text}", $"{"POS Configuration Download"} ({SyncProcessBatchID})", "", "")
        Else
            ' With no errors, the end entry carries only the word End, matching the plain Start
            ' entry.
            SmartFileLogger.Instance().WriteToLog("End", $"{"POS Configuration Download"} ({SyncProcessBatchID})", "", "")
        End If

    End Sub

#Region "Sync"
    ''' <summary>
    ''' Each local row is sent as its own command, so a failure on one row does not stop the rows
    ''' after it. Command errors land in eRscMaster, and thrown exceptions are caught and added as
    ''' text.
    ''' </summary>
    Private Sub DoSyncAcDefAcc(ByRef eRscMaster As SmartAccErrMsgList)
        ' The local AcDefAcc table is read without a filter, so every row it holds is sent.
        Dim cmdSel As New SmartSQLClientCommand("Select * from AcDefAcc")
        Dim dt As DataTable = cmdSel.ExecuteDataTable(eRscMaster)

        ' Each row gets one statement, one command and one execution, so three local rows mean
        ' three separate calls to the server procedure.
        For Each dr As DataRow In dt.Rows
            ' DoEvents at the top of each pass keeps the window responsive while a long table is
            ' sent.
            Application.DoEvents()

            ' The builder is recreated for each row, so it never holds more than this row's
            ' statement.
            Dim sb As New StringBuilder
            ' The statement has thirty-seven placeholders, starting with this socket's ID, and the
            ' thirty-seven SetParameter calls below bind them.
            Dim cmd As New SmartCommand("Exec pfSyncAcPOSConfigAcDefAccAddNewUpdateExists @AcClientSocketID#s, @DefaultCardId#s, @PwpGrp1#s, @PwpGrp2#s, @PwpGrp3#s, @AllowPoint#s, @PointExcludeDiscount#s, @Points#n, @PointAmount#n, @FastPay1#n, @FastPay2#n, @FastPay3#n, @FastPay4#n, @FastPay5#n, @FastPay6#n, @Card1#s, @Card2#s, @Card3#s, @Card4#s, @Card5#s, @Other#s, @Card1PicPath#s, @Card2PicPath#s, @Card3PicPath#s, @Card4PicPath#s, @Card5PicPath#s, @OtherPicPath#s, @Card1Account#s, @Card2Account#s, @Card3Account#s, @Card4Account#s, @Card5Account#s, @OtherAccount#s, @DefaultCardGroup#s, @AcTaxIDSupply#s, @AcTaxIDServiceChargeSVT#s, @AcTaxIDSupplySST#s")
            With cmd
                ' The socket ID comes from the class member, so every uploaded statement carries
                ' the same ID that the download path filters on.
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("DefaultCardId", dr("DefaultCardId").ToString)
                .SetParameter("PwpGrp1", dr("PwpGrp1").ToString)
                .SetParameter("PwpGrp2", dr("PwpGrp2").ToString)
                .SetParameter("PwpGrp3", dr("PwpGrp3").ToString)
                .SetParameter("AllowPoint", dr("AllowPoint").ToString)
                .SetParameter("PointExcludeDiscount", dr("PointExcludeDiscount").ToString)
                ' The #n placeholders, such as Points and PointAmount, still receive the column's
                ' ToString text, just as the #s ones do.
                .SetParameter("Points", dr("Points").ToString)
                .SetParameter("PointAmount", dr("PointAmount").ToString)
                .SetParameter("FastPay1", dr("FastPay1").ToString)
                .SetParameter("FastPay2", dr("FastPay2").ToString)
                .SetParameter("FastPay3", dr("FastPay3").ToString)
                .SetParameter("FastPay4", dr("FastPay4").ToString)
                .SetParameter("FastPay5", dr("FastPay5").ToString)
                .SetParameter("FastPay6", dr("FastPay6").ToString)
                .SetParameter("Card1", dr("Card1").ToString)
                .SetParameter("Card2", dr("Card2").ToString)
                .SetParameter("Card3", dr("Card3").ToString)
                .SetParameter("Card4", dr("Card4").ToString)
                .SetParameter("Card5", dr("Card5").ToString)
                .SetParameter("Other", dr("Other").ToString)
                .SetParameter("Card1PicPath", dr("Card1PicPath").ToString)
                .SetParameter("Card2PicPath", dr("Card2PicPath").ToString)
                .SetParameter("Card3PicPath", dr("Card3PicPath").ToString)
                .SetParameter("Card4PicPath", dr("Card4PicPath").ToString)
                .SetParameter("Card5PicPath", dr("Card5PicPath").ToString)
                .SetParameter("OtherPicPath", dr("OtherPicPath").ToString)
                .SetParameter("Card1Account", dr("Card1Account").ToString)
                .SetParameter("Card2Account", dr("Card2Account").ToString)
                .SetParameter("Card3Account", dr("Card3Account").ToString)
                .SetParameter("Card4Account", dr("Card4Account").ToString)
                .SetParameter("Card5Account", dr("Card5Account").ToString)
                .SetParameter("OtherAccount", dr("OtherAccount").ToString)
                ' DefaultCardGroup and DefaultCardId are the two values the download path passes
                ' back for this table.
                .SetParameter("DefaultCardGroup", dr("DefaultCardGroup").ToString)
                ' The server parameter AcTaxIDSupply is filled from the local column
                ' GstSalesTaxCode; the names differ.
                .SetParameter("AcTaxIDSupply", dr("GstSalesTaxCode").ToString)
                .SetParameter("AcTaxIDServiceChargeSVT", dr("AcTaxIDServiceChargeSVT").ToString)
                .SetParameter("AcTaxIDSupplySST", dr("AcTaxIDSupplySST").ToString)

                ' The rendered statement, with its values in place, is what gets executed. cmd
                ' itself is not run.
                sb.AppendLine(.GenerateScript(.SQL, False))
            End With

            Dim er As New SmartAccErrMsgList
            ' er is new for each row, so the text added to eRscMaster holds only this row's
            ' exception.
            Try
                ' A second command is made from the rendered text so that the statement runs
                ' exactly as generated.
                Dim cmdSync As New SmartCommand(sb.ToString)
                ' Errors reported by the command go to eRscMaster directly. Only an exception
                ' thrown out of it reaches the Catch.
                cmdSync.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                ' ex.ToString includes the exception type, message and stack trace, so the
                ' recorded entry is longer than the message alone.
                er.Add(ex.ToString)
                eRscMaster.Add(er.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends each local SysCompanyProfile row to the server procedure, one statement and one
    ''' execution per row. Its error handling per row is the same as in DoSyncAcDefAcc.
    ''' </summary>
    Private Sub DoSyncSysCompanyProfile(ByRef eRscMaster As SmartAccErrMsgList)
        ' No filter is applied, so every local company profile row is sent.
        Dim cmdSel As New SmartSQLClientCommand("Select * from SysCompanyProfile")
        Dim dt As DataTable = cmdSel.ExecuteDataTable(eRscMaster)

        For Each dr As DataRow In dt.Rows
            ' CreatedDate and EditDate default to 1 January 1899 and are replaced only when the
            ' column is not null, so both parameters always receive a Date.
            Dim dtCreatedDate As New Date(1899, 1, 1)
            Dim dtEditDate As New Date(1899, 1, 1)
            ' The null check is needed because Convert.ToDateTime throws on DBNull. A value that
            ' is present but cannot be read as a date still throws here, outside the Try.
            If Not IsDBNull(dr("CreatedDate")) Then
                dtCreatedDate = Convert.ToDateTime(dr("CreatedDate"))
            End If
            If Not IsDBNull(dr("EditDate")) Then
                dtEditDate = Convert.ToDateTime(dr("EditDate"))
            End If

            ' DoEvents runs after the date conversions here, while in the other DoSync loops it
            ' comes first. The order does not change the values sent.
            Application.DoEvents()

            Dim sb As New StringBuilder
            ' The statement has eighteen placeholders, each bound by one of the eighteen
            ' SetParameter calls below.
            Dim cmd As New SmartCommand("Exec pfSyncAcPOSConfigSysCompanyProfileAddNewUpdateExists @AcClientSocketID#s, @CompanyName#s, @ROCNo#s, @Address1#s, @Address2#s, @Address3#s, @Address4#s, @TelNo#s, @FaxNo#s, @EmailAddress#s, @WebSite#s, @CreatedBy#s, @CreatedDate#t, @EditedBy#s, @EditDate#t, @GSTRegisterNumber#s, @TaxSVTRegistrationNo#s, @TaxSLTRegistrationNo#s")
            With cmd
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("CompanyName", dr("CompanyName").ToString)
                .SetParameter("ROCNo", dr("ROCNo").ToString)
                .SetParameter("Address1", dr("Address1").ToString)
                .SetParameter("Address2", dr("Address2").ToString)
                .SetParameter("Address3", dr("Address3").ToString)
                .SetParameter("Address4", dr("Address4").ToString)
                .SetParameter("TelNo", dr("TelNo").ToString)
                .SetParameter("FaxNo", dr("FaxNo").ToString)
                .SetParameter("EmailAddress", dr("EmailAddress").ToString)
                .SetParameter("WebSite", dr("WebSite").ToString)
                .SetParameter("CreatedBy", dr("CreatedBy").ToString)
                ' Date objects are bound here, not text, so a null column arrives as the 1899
                ' default rather than as an empty string.
                .SetParameter("CreatedDate", dtCreatedDate)
                .SetParameter("EditedBy", dr("EditedBy").ToString)
                .SetParameter("EditDate", dtEditDate)
                ' The server parameter GSTRegisterNumber is filled from the local column GstCode.
                .SetParameter("GSTRegisterNumber", dr("GstCode").ToString)
                .SetParameter("TaxSVTRegistrationNo", dr("TaxSVTRegistrationNo").ToString)
                .SetParameter("TaxSLTRegistrationNo", dr("TaxSLTRegistrationNo").ToString)
                ' This uses the one-argument GenerateScript overload, where most of the other
                ' DoSync methods pass .SQL as well. The result is appended and executed the same
                ' way.
                sb.AppendLine(.GenerateScript(False))
            End With

            Dim er As New SmartAccErrMsgList
            Try
                Dim cmdSync As New SmartCommand(sb.ToString)
                ' Each profile row runs as its own command, so an error on one row does not stop
                ' the next.
                cmdSync.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                er.Add(ex.ToString)
                eRscMaster.Add(er.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends every local SysDocNo row to the server procedure, one call per row. Each call passes
    ''' the terminal, document group and type, description, last number and edit details.
    ''' </summary>
    Private Sub DoSyncSysDocNo(ByRef eRscMaster As SmartAccErrMsgList)
        ' No filter is applied, so rows for every terminal in the local table are sent.
        Dim cmdSel As New SmartSQLClientCommand("Select * from SysDocNo")
        Dim dt As DataTable = cmdSel.ExecuteDataTable(eRscMaster)

        For Each dr As DataRow In dt.Rows
            Application.DoEvents()

            Dim sb As New StringBuilder
            ' The statement has eight placeholders, bound by the eight SetParameter calls below.
            Dim cmd As New SmartCommand("Exec pfSyncAcPOSConfigSysDocNoAddNewUpdateExists @AcClientSocketID#s, @Terminal#s, @DocumentGroup#s, @DocumentType#s, @Description#s, @LastNumber#s, @EditBy#s, @EditDate#t ")
            With cmd
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("Terminal", dr("Terminal").ToString)
                .SetParameter("DocumentGroup", dr("DocumentGroup").ToString)
                .SetParameter("DocumentType", dr("DocumentType").ToString)
                .SetParameter("Description", dr("Description").ToString)
                ' LastNumber is sent as the column's text, exactly as ToString prints it.
                .SetParameter("LastNumber", dr("LastNumber").ToString)
                .SetParameter("EditBy", dr("EditBy").ToString)
                ' EditDate must not be null here. Convert.ToDateTime throws on DBNull, and this
                ' line sits outside the Try below, so the exception leaves the method.
                .SetParameter("EditDate", Convert.ToDateTime(dr("EditDate")))

                sb.AppendLine(.GenerateScript(.SQL, False))
            End With

            Dim er As New SmartAccErrMsgList
            Try
                Dim cmdSync As New SmartCommand(sb.ToString)
                ' A failing document number row adds its error, and the loop continues with the
                ' next row.
                cmdSync.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                er.Add(ex.ToString)
                eRscMaster.Add(er.Text)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Sends every local SysParam row to the server procedure, one call per row. Seven of the
    ''' values come from the row, and the remaining four are set in code inside the With block.
    ''' </summary>
    Private Sub DoSyncSysParam(ByRef eRscMaster As SmartAccErrMsgList)
        Dim cmdSel As New SmartSQLClientCommand("Select * from SysParam")
        Dim dt As DataTable = cmdSel.ExecuteDataTable(eRscMaster)

        For Each dr As DataRow In dt.Rows
            Application.DoEvents()

            Dim sb As New StringBuilder
            ' The statement has eleven placeholders: seven are filled from the row and four from
            ' values fixed in code.
            Dim cmd As New SmartCommand("Exec pfSyncAcPOSConfigSysParamAddNewUpdateExists @AcClientSocketID#s, @ParamCode#s, @ParamValue#s, @EditBy#s, @EditDate#t, @CurrentVersion#s, @UpgradeDate#t, @iCenterClientSocketParamValue#s,@ProductSerialKey#s,@ProductCoverSerialKey#s,@ProductCoverExpiryDate#d")
            With cmd
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("ParamCode", dr("ParamCode").ToString)
                .SetParameter("ParamValue", dr("ParamValue").ToString)
                .SetParameter("EditBy", dr("EditBy").ToString)
                ' EditDate and UpgradeDate are converted without a null check, and a DBNull throws
                ' before the Try below. SynchronizeData has no handler either, so the remaining
                ' upload steps and the end log entry are then skipped.
                .SetParameter("EditDate", Convert.ToDateTime(dr("EditDate")))
                .SetParameter("CurrentVersion", dr("CurrentVersion").ToString)
                .SetParameter("UpgradeDate", Convert.ToDateTime(dr("UpgradeDate")))
                ' Every row gets this fixed version text, empty serial keys and an expiry of 1
                ' January 3000, whatever the local row holds.
                .SetParameter("iCenterClientSocketParamValue", "2024.3 Build 0008")
                Dim sProductSerialKey As String = String.Empty
                Dim sProductCoverSerialKey As String = String.Empty
                Dim dtCoverExpiryDate As New Date(3000, 1, 1)
                .SetParameter("ProductSerialKey", sProductSerialKey)
                .SetParameter("ProductCoverSerialKey", sProductCoverSerialKey)
                .SetParameter("ProductCoverExpiryDate", dtCoverExpiryDate)

                sb.AppendLine(.GenerateScript(.SQL, False))
            End With

            Dim er As New SmartAccErrMsgList
            Try
                Dim cmdSync As New SmartCommand(sb.ToString)
                ' Each parameter row runs alone, so one failing ParamCode does not keep the others
                ' from being sent.
                cmdSync.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                er.Add(ex.ToString)
                eRscMaster.Add(er.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends every local SysReportPath row to the server procedure one row at a time, with its
    ''' title, procedure name and report path.
    ''' </summary>
    Private Sub DoSyncSysReportPath(ByRef eRscMaster As SmartAccErrMsgList)
        Dim cmdSel As New SmartSQLClientCommand("Select * from SysReportPath")
        Dim dt As DataTable = cmdSel.ExecuteDataTable(eRscMaster)

        For Each dr As DataRow In dt.Rows
            Application.DoEvents()

            Dim sb As New StringBuilder
            ' The statement has four placeholders: the socket ID followed by three values from the
            ' row.
            Dim cmd As New SmartCommand("Exec pfSyncAcPOSConfigSysReportPathAddNewUpdateExists @AcClientSocketID#s, @Title#s, @SPName#s, @ReportPath#s")
            With cmd
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("Title", dr("Title").ToString)
                .SetParameter("SPName", dr("SPName").ToString)
                .SetParameter("ReportPath", dr("ReportPath").ToString)
                sb.AppendLine(.GenerateScript(.SQL, False))
            End With

            Dim er As New SmartAccErrMsgList
            Try
                Dim cmdSync As New SmartCommand(sb.ToString)
                ' As in the other DoSync methods, command errors go straight to eRscMaster and the
                ' loop moves on to the next report path row.
                cmdSync.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                er.Add(ex.ToString)
                eRscMaster.Add(er.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends every local SysSetting row to the server procedure. The statement text is assembled at
    ''' run time, and the updater version check decides whether its optional trailing placeholders
    ''' and their values are included.
    ''' </summary>
    Private Sub DoSyncSysSetting(ByRef eRscMaster As SmartAccErrMsgList)
        Dim cmdSel As New SmartSQLClientCommand("Select * from SysSetting")
        Dim dt As DataTable = cmdSel.ExecuteDataTable(eRscMaster)

        For Each dr As DataRow In dt.Rows
            Application.DoEvents()

            ' sb receives the rendered statement with values in place, while sb1 below holds the
            ' statement text with its placeholders.
            Dim sb As New StringBuilder
            Dim sb1 As New StringBuilder
            ' The procedure call is split across many AppendLine chunks, so the line breaks fall
            ' inside the parameter list. Every @Name here needs a matching SetParameter call
            ' below. The text after '#' belongs to the placeholder only and is not repeated in the
            ' SetParameter name.
            sb1.AppendLine("Exec pfSyncAcPOSConfigSysSettingAddNewUpdateExists @AcClientSocketID#s, @DownCounter#s, @DownHost#s, @Downport#n, @DownDbName#s, @DownUserName#s, ")
            ' Downport is spelt with a lower-case p here and in its SetParameter call, and the two
            ' spellings must keep matching.
            sb1.AppendLine("@DownPassword#s, @UpCounter#s, @UpHost#s, @UpPort#n, @UpDbName#s, @UpUserName#s, @UpPassword#s, @KioskPassMain#s, @KioskPassExit#s, @IsRoundCent#s, ")
            sb1.AppendLine("@IsPayPrintMulti#s, @IsTable#s, @IsWeighing#s, @WeightPrefixAmt#s, @WeightPrefixQty#s, @WeightAmtDec#n, @WeightPrefixFrom#n, @WeightPrefixTo#n, @WeightBarcodeFrom#n, ")
            sb1.AppendLine("@WeightBarcodeTo#n, @WeightQtyAmtTo#n, @WeightQtyAmtFrom#n, @WeightQtyDec#n, @PwpIsAllowDiff#s, @PwpDiffQty#n, @PwpIsAllowSame#s, @Tax1#n, @HoldPrintMulti#s, ")
            sb1.AppendLine("@HoldPrint#n, @Tax#n, @TaxType#n, @IsPromptHold#s, @Tax1TakeAway#s, @UserTime#n, @MemberTime#n, @TranTable#s, @ItemIncludeTax#s, @DrawerCreditCard#s, ")
            sb1.AppendLine("@DrawerCashInOut#s, @DrawerCashCount#s, @DelHoldControl#s, @AlertPrice#s, @ValidateTable#s, @KitchenWaitTime#n, @KitchenProgressTime#n, @KitchenWaitLstPrint#s, ")
            sb1.AppendLine("@KitchenPrgLstPrint#s, @KitchenWaitLstOrder#s, @AddUserToSM#s, @UserToSm#n, @QtyHoldControl#s, @DisplayLogo#s, @ScrollText#s, @IsCrCardDualReceipt#s, @ChgLastQtyControl#s, ")
            sb1.AppendLine("@IsCtrlReserveTblBef#s, @IsCtrlReserveTblAft#s, @TimeReserveBef#n, @TimeReserveAft#n, @KitchenSendItemAfterPay#s, @MemPurQtyPerDay#n, @IsMemPurQtyPerDay#s, @IsAllowMemConTrx#s, ")
            sb1.AppendLine("@IsAllowAuditTrack#s, @StockDisAllowZero#s, @iMemDiscNStkPromoType#n, @iMemDiscNPWPType#n, @sMemDiscNQtyDiscType#s, @sMemDiscNMixNMatchType#s, @sMemDiscNBuy1Free1Type#s, @iDrataZoVersion#n, ")
            sb1.AppendLine("@IsKioskDisplayNotes#s, @KioskRefreshTime#n, @IsNewInstall#s, @IsVisibleButton#s, @iRefreshRetrieve#n, @sMsgMemDiscExMinPrice#s, @sUseMinPriceForMemDisc#s, @sCheckUserCreditOnHold#s, ")
            sb1.AppendLine("@sCheckUserCredit#s, @iTypeCheckUserCredit#n, @DepositType#n, @sSMTrxType#n, @sSMItemPrompt#s, @sEnableMultiVoucher#s, @sAlertMemDateIsDue#s, @IsPax#s, @IsSalesPerson#s, ")
            sb1.AppendLine("@IsGoSalesAfterSelectTable#s, @sOnGST#s, @dGSTPercent#n, @sCheckHoldSale#s, @sCheckClockOut#s, @sTrackNum#s, @sTrackStart#s, @sTrackEnd#s, @sTrackColumn#s, @sFieldSeparator#s, ")
            sb1.AppendLine("@sOnlyAllowSwipe#s, @IsAllowRefundBill#s, @IsAllowZeroPayment#s, @IsAllowOutOfStockOrder#s, @sCreditCardStart#s, @sCreditCardEnd#s, @IsMaskCardNum#s, @sMTrackNum#s, @sMTrackStart#s, ")
            sb1.AppendLine("@sMTrackEnd#s, @sMTrackColumn#s, @sMFieldSeparator#s, @sCreditCardColumn#s, @sCreditCardSeparator#s, @sUseDefaultDiscount#s, @IsForceDiscountReason#s, @BusinessCutOffTime#s, ")
            sb1.AppendLine("@BusinessCutOffDate#s, @IsDivertPrinter#s, @CompulsoryCancelItemReason#s, @cardStartchar#s, @cardEndChar#s, @cardNumChar#s, @cardNameChar#s, @sManualReadFr#s, @sManualReadTo#s,  ")
            sb1.AppendLine("@sMManualReadFr#s, @sMManualReadTo#s, @LoginBackgroundPicPath#s, @IsEnableCCTV#s, @CCTVIntegrationMethod#s, @CCTVMonitorFileName#s, @CCTVPrinterName#s, @PrintByQty#s, @InCardMechantId#s, ")
            sb1.AppendLine("@IsBillDisc#s, @BillDiscExclItemDisc#s, @InCardMode#s, @InCardTransactionUrl#s, @IncardRegistrationUrl#s, @InCardTransactionUrlTest#s, @IncardRegistrationUrlTest#s, @IsAllowTradeIn#s, ")
            ' GSTEffectiveDate is one of the #d placeholders, yet it is bound below from the
            ' column's text. GSTEffectiveToDate is bound as a Date.
            sb1.AppendLine("@InCardTransactionUrlOther#s, @IsKeepIncompleteSales#s, @IsGstEnable#s, @GSTEffectiveDate#d, @IsTax1CompoundTax#s, ")
            ' This chunk ends without a trailing comma, while every earlier chunk ends with one.
            ' The optional block below therefore has to start with its own comma. Any new chunk
            ' added after this line must follow the same rule.
            sb1.AppendLine("@GSTEffectiveToDate#d, @IsEnableSVT#s, @SVTEffectiveFromDate#d, @SVTEffectiveToDate#d, @IsEnableSLT#s, @SLTEffectiveFromDate#d, @SLTEffectiveToDate#d ")
            ' The version check is a plain string comparison, so it is only correct while both
            ' values keep the same fixed-width layout. For example, "2021.2 Build 0000 Hotfix
            ' 0010" passes against "2021.2 Build 0000 Hotfix 0009" because '1' sorts after '0' at
            ' the first differing character. A value such as "2021.10 ..." would fail, because '1'
            ' sorts before '2'.
            If SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                ' AppendLine puts this block on a line of its own, so the leading comma is the
                ' only thing joining it to @SLTEffectiveToDate before it.
                sb1.AppendLine(", @Shoppe2GoTerminal#s, @AcStockIDShipping#s, @AcStockUOMIDShipping#s, @IsEnableShoppe2GoDeliveryApp#s, @Shoppe2GoIsAutoRefresh#s, @Shoppe2GoAutoRefreshIn#n, @Shoppe2GoAutoRefreshTimeFormat#s")
            End If
            ' The command is built from the text assembled above, so parameters can only be bound
            ' to placeholders that made it into that text.
            Dim cmd As New SmartCommand(sb1.ToString)
            ' Each placeholder that made it into sb1 is bound by one SetParameter call in this
            ' block.
            With cmd
                ' The socket ID is again the class member, first in the argument list.
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("DownCounter", dr("DownCounter").ToString)
                .SetParameter("DownHost", dr("DownHost").ToString)
                .SetParameter("Downport", dr("Downport").ToString)
                .SetParameter("DownDbName", dr("DownDbName").ToString)
                .SetParameter("DownUserName", dr("DownUserName").ToString)
                .SetParameter("DownPassword", dr("DownPassword").ToString)
                .SetParameter("UpCounter", dr("UpCounter").ToString)
                .SetParameter("UpHost", dr("UpHost").ToString)
                .SetParameter("UpPort", dr("UpPort").ToString)
                .SetParameter("UpDbName", dr("UpDbName").ToString)
                .SetParameter("UpUserName", dr("UpUserName").ToString)
                .SetParameter("UpPassword", dr("UpPassword").ToString)
                .SetParameter("KioskPassMain", dr("KioskPassMain").ToString)
                .SetParameter("KioskPassExit", dr("KioskPassExit").ToString)
                .SetParameter("IsRoundCent", dr("IsRoundCent").ToString)
                .SetParameter("IsPayPrintMulti", dr("IsPayPrintMulti").ToString)
                .SetParameter("IsTable", dr("IsTable").ToString)
                .SetParameter("IsWeighing", dr("IsWeighing").ToString)
                .SetParameter("WeightPrefixAmt", dr("WeightPrefixAmt").ToString)
                .SetParameter("WeightPrefixQty", dr("WeightPrefixQty").ToString)
                .SetParameter("WeightAmtDec", dr("WeightAmtDec").ToString)
                .SetParameter("WeightPrefixFrom", dr("WeightPrefixFrom").ToString)
                .SetParameter("WeightPrefixTo", dr("WeightPrefixTo").ToString)
                .SetParameter("WeightBarcodeFrom", dr("WeightBarcodeFrom").ToString)
                .SetParameter("WeightBarcodeTo", dr("WeightBarcodeTo").ToString)
                .SetParameter("WeightQtyAmtTo", dr("WeightQtyAmtTo").ToString)
                .SetParameter("WeightQtyAmtFrom", dr("WeightQtyAmtFrom").ToString)
                .SetParameter("WeightQtyDec", dr("WeightQtyDec").ToString)
                .SetParameter("PwpIsAllowDiff", dr("PwpIsAllowDiff").ToString)
                .SetParameter("PwpDiffQty", dr("PwpDiffQty").ToString)
                .SetParameter("PwpIsAllowSame", dr("PwpIsAllowSame").ToString)
                .SetParameter("Tax1", dr("Tax1").ToString)
                .SetParameter("HoldPrintMulti", dr("HoldPrintMulti").ToString)
                .SetParameter("HoldPrint", dr("HoldPrint").ToString)
                .SetParameter("Tax", dr("Tax").ToString)
                .SetParameter("TaxType", dr("TaxType").ToString)
                .SetParameter("IsPromptHold", dr("IsPromptHold").ToString)
                .SetParameter("Tax1TakeAway", dr("Tax1TakeAway").ToString)
                .SetParameter("UserTime", dr("UserTime").ToString)
                .SetParameter("MemberTime", dr("MemberTime").ToString)
                .SetParameter("TranTable", dr("TranTable").ToString)
                .SetParameter("ItemIncludeTax", dr("ItemIncludeTax").ToString)
                .SetParameter("DrawerCreditCard", dr("DrawerCreditCard").ToString)
                .SetParameter("DrawerCashInOut", dr("DrawerCashInOut").ToString)
                .SetParameter("DrawerCashCount", dr("DrawerCashCount").ToString)
                .SetParameter("DelHoldControl", dr("DelHoldControl").ToString)
                .SetParameter("AlertPrice", dr("AlertPrice").ToString)
                .SetParameter("ValidateTable", dr("ValidateTable").ToString)
                .SetParameter("KitchenWaitTime", dr("KitchenWaitTime").ToString)
                .SetParameter("KitchenProgressTime", dr("KitchenProgressTime").ToString)
                .SetParameter("KitchenWaitLstPrint", dr("KitchenWaitLstPrint").ToString)
                .SetParameter("KitchenPrgLstPrint", dr("KitchenPrgLstPrint").ToString)
                .SetParameter("KitchenWaitLstOrder", dr("KitchenWaitLstOrder").ToString)
                .SetParameter("AddUserToSM", dr("AddUserToSM").ToString)
                .SetParameter("UserToSm", dr("UserToSm").ToString)
                .SetParameter("QtyHoldControl", dr("QtyHoldControl").ToString)
                .SetParameter("DisplayLogo", dr("DisplayLogo").ToString)
                .SetParameter("ScrollText", dr("ScrollText").ToString)
                .SetParameter("IsCrCardDualReceipt", dr("IsCrCardDualReceipt").ToString)
                .SetParameter("ChgLastQtyControl", dr("ChgLastQtyControl").ToString)
                .SetParameter("IsCtrlReserveTblBef", dr("IsCtrlReserveTblBef").ToString)
                .SetParameter("IsCtrlReserveTblAft", dr("IsCtrlReserveTblAft").ToString)
                .SetParameter("TimeReserveBef", dr("TimeReserveBef").ToString)
                .SetParameter("TimeReserveAft", dr("TimeReserveAft").ToString)
                .SetParameter("KitchenSendItemAfterPay", dr("KitchenSendItemAfterPay").ToString)
                .SetParameter("MemPurQtyPerDay", dr("MemPurQtyPerDay").ToString)
                .SetParameter("IsMemPurQtyPerDay", dr("IsMemPurQtyPerDay").ToString)
                .SetParameter("IsAllowMemConTrx", dr("IsAllowMemConTrx").ToString)
                .SetParameter("IsAllowAuditTrack", dr("IsAllowAuditTrack").ToString)
                .SetParameter("StockDisAllowZero", dr("StockDisAllowZero").ToString)
                .SetParameter("iMemDiscNStkPromoType", dr("iMemDiscNStkPromoType").ToString)
                .SetParameter("iMemDiscNPWPType", dr("iMemDiscNPWPType").ToString)
                .SetParameter("sMemDiscNQtyDiscType", dr("sMemDiscNQtyDiscType").ToString)
                .SetParameter("sMemDiscNMixNMatchType", dr("sMemDiscNMixNMatchType").ToString)
                .SetParameter("sMemDiscNBuy1Free1Type", dr("sMemDiscNBuy1Free1Type").ToString)
                .SetParameter("iDrataZoVersion", dr("iDrataZoVersion").ToString)
                .SetParameter("IsKioskDisplayNotes", dr("IsKioskDisplayNotes").ToString)
                .SetParameter("KioskRefreshTime", dr("KioskRefreshTime").ToString)
                .SetParameter("IsNewInstall", dr("IsNewInstall").ToString)
                .SetParameter("IsVisibleButton", dr("IsVisibleButton").ToString)
                .SetParameter("iRefreshRetrieve", dr("iRefreshRetrieve").ToString)
                .SetParameter("sMsgMemDiscExMinPrice", dr("sMsgMemDiscExMinPrice").ToString)
                .SetParameter("sUseMinPriceForMemDisc", dr("sUseMinPriceForMemDisc").ToString)
                .SetParameter("sCheckUserCreditOnHold", dr("sCheckUserCreditOnHold").ToString)
                .SetParameter("sCheckUserCredit", dr("sCheckUserCredit").ToString)
                .SetParameter("iTypeCheckUserCredit", dr("iTypeCheckUserCredit").ToString)
                .SetParameter("DepositType", dr("DepositType").ToString)
                .SetParameter("sSMTrxType", dr("sSMTrxType").ToString)
                .SetParameter("sSMItemPrompt", dr("sSMItemPrompt").ToString)
                .SetParameter("sEnableMultiVoucher", dr("sEnableMultiVoucher").ToString)
                .SetParameter("sAlertMemDateIsDue", dr("sAlertMemDateIsDue").ToString)
                .SetParameter("IsPax", dr("IsPax").ToString)
                .SetParameter("IsSalesPerson", dr("IsSalesPerson").ToString)
                .SetParameter("IsGoSalesAfterSelectTable", dr("IsGoSalesAfterSelectTable").ToString)
                .SetParameter("sOnGST", dr("sOnGST").ToString)
                .SetParameter("dGSTPercent", dr("dGSTPercent").ToString)
                .SetParameter("sCheckHoldSale", dr("sCheckHoldSale").ToString)
                .SetParameter("sCheckClockOut", dr("sCheckClockOut").ToString)
                .SetParameter("sTrackNum", dr("sTrackNum").ToString)
                .SetParameter("sTrackStart", dr("sTrackStart").ToString)
                .SetParameter("sTrackEnd", dr("sTrackEnd").ToString)
                .SetParameter("sTrackColumn", dr("sTrackColumn").ToString)
                .SetParameter("sFieldSeparator", dr("sFieldSeparator").ToString)
                .SetParameter("sOnlyAllowSwipe", dr("sOnlyAllowSwipe").ToString)
                .SetParameter("IsAllowRefundBill", dr("IsAllowRefundBill").ToString)
                .SetParameter("IsAllowZeroPayment", dr("IsAllowZeroPayment").ToString)
                .SetParameter("IsAllowOutOfStockOrder", dr("IsAllowOutOfStockOrder").ToString)
                .SetParameter("sCreditCardStart", dr("sCreditCardStart").ToString)
                .SetParameter("sCreditCardEnd", dr("sCreditCardEnd").ToString)
                .SetParameter("IsMaskCardNum", dr("IsMaskCardNum").ToString)
                .SetParameter("sMTrackNum", dr("sMTrackNum").ToString)
                .SetParameter("sMTrackStart", dr("sMTrackStart").ToString)
                .SetParameter("sMTrackEnd", dr("sMTrackEnd").ToString)
                .SetParameter("sMTrackColumn", dr("sMTrackColumn").ToString)
                .SetParameter("sMFieldSeparator", dr("sMFieldSeparator").ToString)
                .SetParameter("sCreditCardColumn", dr("sCreditCardColumn").ToString)
                .SetParameter("sCreditCardSeparator", dr("sCreditCardSeparator").ToString)
                .SetParameter("sUseDefaultDiscount", dr("sUseDefaultDiscount").ToString)
                .SetParameter("IsForceDiscountReason", dr("IsForceDiscountReason").ToString)
                .SetParameter("BusinessCutOffTime", dr("BusinessCutOffTime").ToString)
                ' BusinessCutOffDate is bound as the column's text, so a null value arrives as an
                ' empty string.
                .SetParameter("BusinessCutOffDate", dr("BusinessCutOffDate").ToString)
                .SetParameter("IsDivertPrinter", dr("IsDivertPrinter").ToString)
                .SetParameter("CompulsoryCancelItemReason", dr("CompulsoryCancelItemReason").ToString)
                .SetParameter("cardStartchar", dr("cardStartchar").ToString)
                .SetParameter("cardEndChar", dr("cardEndChar").ToString)
                .SetParameter("cardNumChar", dr("cardNumChar").ToString)
                .SetParameter("cardNameChar", dr("cardNameChar").ToString)
                .SetParameter("sManualReadFr", dr("sManualReadFr").ToString)
                .SetParameter("sManualReadTo", dr("sManualReadTo").ToString)
                .SetParameter("sMManualReadFr", dr("sMManualReadFr").ToString)
                .SetParameter("sMManualReadTo", dr("sMManualReadTo").ToString)
                .SetParameter("LoginBackgroundPicPath", dr("LoginBackgroundPicPath").ToString)
                .SetParameter("IsEnableCCTV", dr("IsEnableCCTV").ToString)
                .SetParameter("CCTVIntegrationMethod", dr("CCTVIntegrationMethod").ToString)
                .SetParameter("CCTVMonitorFileName", dr("CCTVMonitorFileName").ToString)
                .SetParameter("CCTVPrinterName", dr("CCTVPrinterName").ToString)
                .SetParameter("PrintByQty", dr("PrintByQty").ToString)
                .SetParameter("InCardMechantId", dr("InCardMechantId").ToString)
                .SetParameter("IsBillDisc", dr("IsBillDisc").ToString)
                .SetParameter("BillDiscExclItemDisc", dr("BillDiscExclItemDisc").ToString)
                .SetParameter("InCardMode", dr("InCardMode").ToString)
                .SetParameter("InCardTransactionUrl", dr("InCardTransactionUrl").ToString)
                .SetParameter("IncardRegistrationUrl", dr("IncardRegistrationUrl").ToString)
                .SetParameter("InCardTransactionUrlTest", dr("InCardTransactionUrlTest").ToString)
                .SetParameter("IncardRegistrationUrlTest", dr("IncardRegistrationUrlTest").ToString)
                .SetParameter("IsAllowTradeIn", dr("IsAllowTradeIn").ToString)
                .SetParameter("InCardTransactionUrlOther", dr("InCardTransactionUrlOther").ToString)
                .SetParameter("IsKeepIncompleteSales", dr("IsKeepIncompleteSales").ToString)
                .SetParameter("IsGSTEnable", dr("IsGSTEnable").ToString)
                ' GSTEffectiveDate goes as text from ToString, while the five other dates in this
                ' statement are bound as Date values.
                .SetParameter("GSTEffectiveDate", dr("GSTEffectiveDate").ToString)
                .SetParameter("IsTax1CompoundTax", dr("IsTax1CompoundTax").ToString)
                ' A null GSTEffectiveToDate is sent as 1 January 3000, the same date used for
                ' ProductCoverExpiryDate in DoSyncSysParam.
                If IsDBNull(dr("GSTEffectiveToDate")) Then
                    .SetParameter("GSTEffectiveToDate", New Date(3000, 1, 1))
                Else
                    ' A non-null value is converted here, so it must hold something
                    ' Convert.ToDateTime can read. Any other text throws outside the Try.
                    .SetParameter("GSTEffectiveToDate", Convert.ToDateTime(dr("GSTEffectiveToDate")))
                End If
                .SetParameter("IsEnableSVT", dr("IsEnableSVT").ToString)
                ' The four SVT and SLT dates have no null handling, unlike GSTEffectiveToDate. A
                ' DBNull makes Convert.ToDateTime throw outside the Try, and the exception ends
                ' this method.
                .SetParameter("SVTEffectiveFromDate", Convert.ToDateTime(dr("SVTEffectiveFromDate")))
                .SetParameter("SVTEffectiveToDate", Convert.ToDateTime(dr("SVTEffectiveToDate")))
                .SetParameter("IsEnableSLT", dr("IsEnableSLT").ToString)
                .SetParameter("SLTEffectiveFromDate", Convert.ToDateTime(dr("SLTEffectiveFromDate")))
                .SetParameter("SLTEffectiveToDate", Convert.ToDateTime(dr("SLTEffectiveToDate")))
                ' This condition must match the one that built the statement text above. The seven
                ' extra placeholders and their SetParameter calls are added or left out together;
                ' if the two checks ever disagree, the statement and its parameters fall out of
                ' step.
                If SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                    ' Six values of the optional block are passed through ToString like the rest.
                    ' Only the refresh interval is converted to an integer.
                    .SetParameter("Shoppe2GoTerminal", dr("Shoppe2GoTerminal").ToString)
                    .SetParameter("AcStockIDShipping", dr("AcStockIDShipping").ToString)
                    .SetParameter("AcStockUOMIDShipping", dr("AcStockUOMIDShipping").ToString)
                    .SetParameter("IsEnableShoppe2GoDeliveryApp", dr("IsEnableShoppe2GoDeliveryApp").ToString)
                    .SetParameter("Shoppe2GoIsAutoRefresh", dr("Shoppe2GoIsAutoRefresh").ToString)
                    ' Convert.ToInt32 throws on DBNull or on a non-numeric value, and this line
                    ' sits outside the Try.
                    .SetParameter("Shoppe2GoAutoRefreshIn", Convert.ToInt32(dr("Shoppe2GoAutoRefreshIn")))
                    .SetParameter("Shoppe2GoAutoRefreshTimeFormat", dr("Shoppe2GoAutoRefreshTimeFormat").ToString)
                End If
                ' The rendered statement becomes the single line of sb, which is turned back into
                ' text for the command below.
                sb.AppendLine(.GenerateScript(.SQL, False))
            End With

            Dim er As New SmartAccErrMsgList
            Try
                ' Each row's SysSetting statement runs as its own command, as in the other DoSync
                ' methods.
                Dim cmdSync As New SmartCommand(sb.ToString)
                cmdSync.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                er.Add(ex.ToString)
                eRscMaster.Add(er.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends the local terminal counter history to the server procedure. The select below limits it
    ''' to one row.
    ''' </summary>
    Private Sub DoSyncSysTerminalCounterHist(ByRef eRscMaster As SmartAccErrMsgList)
        ' Only the newest counter record, by CounterOpenTime, is sent. An empty table sends
        ' nothing.
        Dim cmdSel As New SmartSQLClientCommand("Select Top 1 * from SysTerminalCounterHist ORDER BY CounterOpenTime Desc")
        Dim dt As DataTable = cmdSel.ExecuteDataTable(eRscMaster)

        ' With Top 1, this loop runs at most once.
        For Each dr As DataRow In dt.Rows
            Application.DoEvents()

            Dim sb As New StringBuilder
            ' The statement has eight placeholders, bound by the eight calls below.
            Dim cmd As New SmartCommand("Exec pfSyncAcPOSConfigSysTerminalCounterHistAddNewUpdateExists @AcClientSocketID#s, @Terminal#s, @sCounterStatus#s, @CounterOpenBy#s, @CounterOpenTime#t, @CounterCloseBy#s, @CounterCloseTime#t, @CounterOpenAmount#n")
            With cmd
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("Terminal", dr("Terminal").ToString)
                .SetParameter("sCounterStatus", dr("sCounterStatus").ToString)
                .SetParameter("CounterOpenBy", dr("CounterOpenBy").ToString)
                ' CounterOpenTime and CounterCloseTime go as their ToString text, so a null
                ' CounterCloseTime sends an empty string.
                .SetParameter("CounterOpenTime", dr("CounterOpenTime").ToString)
                .SetParameter("CounterCloseBy", dr("CounterCloseBy").ToString)
                .SetParameter("CounterCloseTime", dr("CounterCloseTime").ToString)
                .SetParameter("CounterOpenAmount", dr("CounterOpenAmount").ToString)
                sb.AppendLine(.GenerateScript(.SQL, False))
            End With

            Dim er As New SmartAccErrMsgList
            Try
                Dim cmdSync As New SmartCommand(sb.ToString)
                cmdSync.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                er.Add(ex.ToString)
                eRscMaster.Add(er.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends every local SysTerminalSetting row through the server procedure, one call per row with
    ''' seventy-three values.
    ''' </summary>
    Private Sub DoSyncSysTerminalSetting(ByRef eRscMaster As SmartAccErrMsgList)
        Dim cmdSel As New SmartSQLClientCommand("Select * from SysTerminalSetting")
        Dim dt As DataTable = cmdSel.ExecuteDataTable(eRscMaster)

        For Each dr As DataRow In dt.Rows
            Application.DoEvents()

            Dim sb As New StringBuilder
            ' The statement has seventy-three placeholders, each bound by one of the seventy-three
            ' SetParameter calls below. Unlike the download statement for this table, it carries
            ' the socket ID and the Terminal column.
            Dim cmd As New SmartCommand("Exec pfSyncAcPOSConfigSysTerminalSettingAddNewUpdateExists @AcClientSocketID#s, @Terminal#s, @IsDescription1#s, @IsPayClose#s, @JobNo#s, @IsLinkDrawer#s, @DrawerPort#s, @DrawerCommand#s, @IsLinkDisplay#s, @Display1#s, @Display2#s, @DisplayReset#n, @DisplayClose1#s, @DisplayClose2#s, @DisplayPort#s, @ReceiptPrinting#n, @StartupScreen#n, @ShutDownWin#s, @Menu#s, @OpeningAmt#n, @AutoLockUser#s, @IsRetail#s, @Printer#s, @IsLinkScreenDisplay#s, @DisPlayPosition#n, @IsScanPrintCut#s, @ScanPaperFeed#n, @TimeAttendLoginPwdType#s, @IsAdvTimeAttendType#s, @IsKioskVisibleQty#s, @sDisplayManualSetting#s, @sDisplayBaudRate#s, @sDisplayDataBit#s, @sDisplayStopBit#s, @GHLIsLink#s, @GHLComPortName#s, @GHLComPortBaudRate#s, @GHLComPortDataBits#s, @GHLComPortStopBits#s, @GHLComPortParity#s, @GHLComPortFlowControl#s, @GHLBankCharges#n, @GHLTransactionResponseTimeOut#n, @sPromptMultiReceiptRep#s, @sIsUseFloorPlan#s, @sIsUseOpenCounter#s, @sIsOpenDrawerAfterOpen#s, @sIsOpenDrawerAfterClose#s, @sIsPrintDailySummary#s, @sIsPrintDailyDetail#s, @iDailyDetailOrderBy#n, @iDailyDetailThenBy#n, @sIsPrintDailyCollection#s, @sIsPrintRefund#s, @sIsPrintDepositCollection#s, @sIsUseCashCount#s, @sIsPrintCashCount#s, @sCounterStatus#s, @CounterOpenBy#s, @CounterOpenTime#t, @CounterCloseBy#s, @CounterCloseTime#t, @CounterOpenAmount#n, @IsForceCashCount#s, @CounterPrefix#s, @sIsPrintEOD#s, @InCardTerminalId#s, @InCardSecureCode#s, @sDisplayParity#s, @InCardMacAddress#s, @MifareComPortName#s, @DisplayLine1#s, @DisplayLine2#s")
            With cmd
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("Terminal", dr("Terminal").ToString)
                .SetParameter("IsDescription1", dr("IsDescription1").ToString)
                .SetParameter("IsPayClose", dr("IsPayClose").ToString)
                .SetParameter("JobNo", dr("JobNo").ToString)
                .SetParameter("IsLinkDrawer", dr("IsLinkDrawer").ToString)
                .SetParameter("DrawerPort", dr("DrawerPort").ToString)
                .SetParameter("DrawerCommand", dr("DrawerCommand").ToString)
                .SetParameter("IsLinkDisplay", dr("IsLinkDisplay").ToString)
                .SetParameter("Display1", dr("Display1").ToString)
                .SetParameter("Display2", dr("Display2").ToString)
                ' Columns tied to #n placeholders, such as DisplayReset, ReceiptPrinting and
                ' OpeningAmt, are still bound from ToString text.
                .SetParameter("DisplayReset", dr("DisplayReset").ToString)
                .SetParameter("DisplayClose1", dr("DisplayClose1").ToString)
                .SetParameter("DisplayClose2", dr("DisplayClose2").ToString)
                .SetParameter("DisplayPort", dr("DisplayPort").ToString)
                .SetParameter("ReceiptPrinting", dr("ReceiptPrinting").ToString)
                .SetParameter("StartupScreen", dr("StartupScreen").ToString)
                .SetParameter("ShutDownWin", dr("ShutDownWin").ToString)
                .SetParameter("Menu", dr("Menu").ToString)
                .SetParameter("OpeningAmt", dr("OpeningAmt").ToString)
                .SetParameter("AutoLockUser", dr("AutoLockUser").ToString)
                .SetParameter("IsRetail", dr("IsRetail").ToString)
                .SetParameter("Printer", dr("Printer").ToString)
                .SetParameter("IsLinkScreenDisplay", dr("IsLinkScreenDisplay").ToString)
                .SetParameter("DisPlayPosition", dr("DisPlayPosition").ToString)
                .SetParameter("IsScanPrintCut", dr("IsScanPrintCut").ToString)
                .SetParameter("ScanPaperFeed", dr("ScanPaperFeed").ToString)
                .SetParameter("TimeAttendLoginPwdType", dr("TimeAttendLoginPwdType").ToString)
                .SetParameter("IsAdvTimeAttendType", dr("IsAdvTimeAttendType").ToString)
                .SetParameter("IsKioskVisibleQty", dr("IsKioskVisibleQty").ToString)
                .SetParameter("sDisplayManualSetting", dr("sDisplayManualSetting").ToString)
                .SetParameter("sDisplayBaudRate", dr("sDisplayBaudRate").ToString)
                .SetParameter("sDisplayDataBit", dr("sDisplayDataBit").ToString)
                .SetParameter("sDisplayStopBit", dr("sDisplayStopBit").ToString)
                .SetParameter("GHLIsLink", dr("GHLIsLink").ToString)
                .SetParameter("GHLComPortName", dr("GHLComPortName").ToString)
                .SetParameter("GHLComPortBaudRate", dr("GHLComPortBaudRate").ToString)
                .SetParameter("GHLComPortDataBits", dr("GHLComPortDataBits").ToString)
                .SetParameter("GHLComPortStopBits", dr("GHLComPortStopBits").ToString)
                .SetParameter("GHLComPortParity", dr("GHLComPortParity").ToString)
                .SetParameter("GHLComPortFlowControl", dr("GHLComPortFlowControl").ToString)
                .SetParameter("GHLBankCharges", dr("GHLBankCharges").ToString)
                .SetParameter("GHLTransactionResponseTimeOut", dr("GHLTransactionResponseTimeOut").ToString)
                .SetParameter("sPromptMultiReceiptRep", dr("sPromptMultiReceiptRep").ToString)
                .SetParameter("sIsUseFloorPlan", dr("sIsUseFloorPlan").ToString)
                .SetParameter("sIsUseOpenCounter", dr("sIsUseOpenCounter").ToString)
                .SetParameter("sIsOpenDrawerAfterOpen", dr("sIsOpenDrawerAfterOpen").ToString)
                .SetParameter("sIsOpenDrawerAfterClose", dr("sIsOpenDrawerAfterClose").ToString)
                .SetParameter("sIsPrintDailySummary", dr("sIsPrintDailySummary").ToString)
                .SetParameter("sIsPrintDailyDetail", dr("sIsPrintDailyDetail").ToString)
                .SetParameter("iDailyDetailOrderBy", dr("iDailyDetailOrderBy").ToString)
                .SetParameter("iDailyDetailThenBy", dr("iDailyDetailThenBy").ToString)
                .SetParameter("sIsPrintDailyCollection", dr("sIsPrintDailyCollection").ToString)
                .SetParameter("sIsPrintRefund", dr("sIsPrintRefund").ToString)
                .SetParameter("sIsPrintDepositCollection", dr("sIsPrintDepositCollection").ToString)
                .SetParameter("sIsUseCashCount", dr("sIsUseCashCount").ToString)
                .SetParameter("sIsPrintCashCount", dr("sIsPrintCashCount").ToString)
                .SetParameter("sCounterStatus", dr("sCounterStatus").ToString)
                .SetParameter("CounterOpenBy", dr("CounterOpenBy").ToString)
                ' The counter columns of this table are sent as text here, in the same way as in
                ' DoSyncSysTerminalCounterHist.
                .SetParameter("CounterOpenTime", dr("CounterOpenTime").ToString)
                .SetParameter("CounterCloseBy", dr("CounterCloseBy").ToString)
                .SetParameter("CounterCloseTime", dr("CounterCloseTime").ToString)
                .SetParameter("CounterOpenAmount", dr("CounterOpenAmount").ToString)
                .SetParameter("IsForceCashCount", dr("IsForceCashCount").ToString)
                .SetParameter("CounterPrefix", dr("CounterPrefix").ToString)
                .SetParameter("sIsPrintEOD", dr("sIsPrintEOD").ToString)
                .SetParameter("InCardTerminalId", dr("InCardTerminalId").ToString)
                .SetParameter("InCardSecureCode", dr("InCardSecureCode").ToString)
                .SetParameter("sDisplayParity", dr("sDisplayParity").ToString)
                .SetParameter("InCardMacAddress", dr("InCardMacAddress").ToString)
                .SetParameter("MifareComPortName", dr("MifareComPortName").ToString)
                .SetParameter("DisplayLine1", dr("DisplayLine1").ToString)
                .SetParameter("DisplayLine2", dr("DisplayLine2").ToString)
                sb.AppendLine(.GenerateScript(.SQL, False))
            End With

            Dim er As New SmartAccErrMsgList
            Try
                Dim cmdSync As New SmartCommand(sb.ToString)
                ' Each terminal row runs as its own command, so an error on one row still leaves
                ' the others to be sent.
                cmdSync.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                er.Add(ex.ToString)
                eRscMaster.Add(er.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' This runs in two directions. First it copies the server rows returned by
    ''' pfSyncAcClientSocketPOSServerSelect into AcClientSocket and marks each one synced. Then it
    ''' sends every AcClientSocket row for this location back through
    ''' pfSyncAcClientSocketPOSServerAddNewUpdateExists.
    ''' </summary>
    Private Sub DoSyncAcClientSocketPOSServerInfo(ByRef eRscMaster As SmartAccErrMsgList)
        ' The location is read once, before the loop, and used only by the push-back select at the
        ' end.
        Dim AcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload()

        ' The select runs through SmartSQLClientCommand, while the UPDATE that applies each
        ' returned row runs through SmartCommand.
        Dim cmdSel As New SmartSQLClientCommand("EXEC pfSyncAcClientSocketPOSServerSelect")
        ' dtServerData is a class-level member, not a local, so the rows stay in it after this
        ' method returns.
        dtServerData = cmdSel.ExecuteDataTable(eRscMaster)

        ' Rows are applied one at a time, so an error on one row does not stop the rest.
        For Each dr As DataRow In dtServerData.Rows
            Application.DoEvents()
            ' Do update row
            Dim AcClientSocketID As String = dr("AcClientSocketID").ToString()

            ' The builder holds just this row's UPDATE.
            Dim sb As New System.Text.StringBuilder
            ' The UPDATE matches on AcClientSocketID only. A returned row whose ID matches no
            ' AcClientSocket row changes zero rows, which SQL does not treat as an error.
            Dim cmd As New SmartCommand("UPDATE AcClientSocket SET IsPOSServer = @IsPOSServer#s, POSDatabaseInstance = @POSDatabaseInstance#s, POSDatabaseName = @POSDatabaseName#s, POSDatabaseUserName = @POSDatabaseUserName#s, POSDatabasePassword = @POSDatabasePassword#s, TerminalID=@TerminalID#s WHERE AcClientSocketID = @AcClientSocketID#s")
            With cmd
                ' This AcClientSocketID is the local variable taken from the returned row. It
                ' hides the class member of the same name for the rest of the loop, so the sync
                ' call below uses the row's ID as well.
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("IsPOSServer", dr("IsPOSServer").ToString())
                .SetParameter("POSDatabaseInstance", dr("POSDatabaseInstance").ToString())
                .SetParameter("POSDatabaseName", dr("POSDatabaseName").ToString())
                .SetParameter("POSDatabaseUserName", dr("POSDatabaseUserName").ToString())
                .SetParameter("POSDatabasePassword", dr("POSDatabasePassword").ToString())
                .SetParameter("TerminalID", dr("TerminalID").ToString())
                ' This uses the one-argument GenerateScript overload, as DoSyncSysCompanyProfile
                ' does.
                sb.AppendLine(.GenerateScript(False))
            End With

            Dim er As New SmartAccErrMsgList
            Try
                ' Only the generated UPDATE text is executed here. Its errors go to eRscMaster,
                ' which is checked next to decide whether the row is marked synced.
                Dim cmdUpdateRow As New SmartCommand(sb.ToString)
                ' The error count is taken just before the update so that only errors this row
                ' adds are counted. For example, with two earlier errors in eRscMaster, an update
                ' that adds one leaves the count at 3 rather than 2, and the sync call is skipped.
                Dim vErrCountBefore As Integer = eRscMaster.Count
                cmdUpdateRow.ExecuteNonQueryCommand(eRscMaster)

                ' The row is marked as synced only when its own update added no error to
                ' eRscMaster.
                If (eRscMaster.Count = vErrCountBefore) Then
                    'Update Sync data
                    Dim cmdUpdateSync As New SmartCommand("Exec pfSyncAcClientSocketPOSServerUpdateSync @AcClientSocketID#s")
                    ' The row's own ID is passed here, not the class member's.
                    cmdUpdateSync.SetParameter("AcClientSocketID", AcClientSocketID)
                    ' .Result blocks this thread until the task finishes. A failure inside the
                    ' task arrives as an AggregateException, which the Catch below records. The
                    ' returned list replaces er, so only this call's errors are checked next.
                    er = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmdUpdateSync.GenerateScript(False)).Result
                    ' Errors from the sync call are copied as one entry. The row's update has
                    ' already run and is not undone.
                    If er.Count > 0 Then
                        eRscMaster.Add(er.Text)
                    End If
                End If
            Catch ex As Exception
                ' er may already hold the list returned by the sync call, so this exception is
                ' added after those errors.
                er.Add(ex.ToString())
                ' The row's exception is recorded, and the loop moves on to the next returned row.
                eRscMaster.Add(er.Text)
            End Try
        Next

        ' The select runs after the row updates above, so the rows pushed back for this location
        ' already include those changes. AcLocationID comes from GetPOSCounterUpload at the start
        ' of the method.
        Dim cmd4 As New SmartCommand("SELECT AcClientSocketID, AcLocationID, TerminalID, IsPOSServer, POSDatabaseInstance, POSDatabaseName, POSDatabaseUserName, POSDatabasePassword FROM AcClientSocket WHERE AcLocationID = @AcLocationID#s")
        ' Every AcClientSocket row at this location is pushed, not only the rows the loop above
        ' updated.
        cmd4.SetParameter("AcLocationID", AcLocationID)
        ' A failed select adds to eRscMaster, and the row updates made above stay in place.
        Dim dt1 As DataTable = cmd4.ExecuteDataTable(eRscMaster)
        ' Each row becomes one call with eight values: the socket ID, location and terminal, plus
        ' the five POS server fields.
        For Each dr As DataRow In dt1.Rows
            ' Do update row
            Dim cmdUpdateRow As New SmartSQLClientCommand("pfSyncAcClientSocketPOSServerAddNewUpdateExists @AcClientSocketID#s, @AcLocationID#s, @TerminalID#s, @IsPOSServer#s, @POSDatabaseInstance#s, @POSDatabaseName#s, @POSDatabaseUserName#s, @POSDatabasePassword#s ")
            ' All eight values come from the selected row through ToString, so a null column is
            ' sent as an empty string.
            cmdUpdateRow.SetParameter("AcClientSocketID", dr("AcClientSocketID").ToString())
            cmdUpdateRow.SetParameter("AcLocationID", dr("AcLocationID").ToString())
            cmdUpdateRow.SetParameter("TerminalID", dr("TerminalID").ToString())
            cmdUpdateRow.SetParameter("IsPOSServer", dr("IsPOSServer").ToString())
            cmdUpdateRow.SetParameter("POSDatabaseInstance", dr("POSDatabaseInstance").ToString())
            cmdUpdateRow.SetParameter("POSDatabaseName", dr("POSDatabaseName").ToString())
            cmdUpdateRow.SetParameter("POSDatabaseUserName", dr("POSDatabaseUserName").ToString())
            cmdUpdateRow.SetParameter("POSDatabasePassword", dr("POSDatabasePassword").ToString())

            ' A new list for each row keeps that row's errors apart before they are copied to
            ' eRscMaster.
            Dim er As New SmartAccErrMsgList
            cmdUpdateRow.ExecuteNonQueryCommandAsync(er)

            If er.Count > 0 Then
                eRscMaster.Add(er.Text)
            End If
        Next
    End Sub

#End Region
End Class
