' Copies a POS terminal's configuration between two sets of tables, keyed by AcClientSocketID. The
' plain tables (AcDefAcc, SysCompanyProfile, SysSetting and others) are read and written through
' SmartSQLClientCommand. Their per-socket AcPOSCfg* copies are read and written through
' SmartCommand. SynchronizeData is the entry point: it reads the IsRequestUpload flag and then
' either applies the AcPOSCfg copies to the plain tables in one combined script, or runs the
' DoSync* methods in a fixed order, each pushing every plain-table row into an AddNewUpdateExists
' procedure. All methods share the ByRef list eRscMaster, which collects error text instead of
' stopping the run, and SynchronizeData sets the progress bar's maximum to the step count of the
' branch it picks. DoSyncAcClientSocketPOSServerInfo separately mirrors POS server connection rows
' in both directions and leaves its first result set in the field dtServerData.
Imports System.Data.SqlTypes
Imports System.IO
Partial Public Class SyncPOSConfiguration
    Inherits SmartSync
    ''' <summary>
    ''' The constructor body runs no query; it only records DownloadAll in IsFreshDownloadAll, so
    ''' all database work starts in SynchronizeData.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Entry point. It reports progress through the InvokeIfRequired_pbarMaster helpers and pumps
    ''' window messages with Application.DoEvents between steps. It returns nothing; the caller
    ''' learns the outcome from eRscMaster, which is passed ByRef and only ever appended to here.
    ''' Because every branch test looks at eRscMaster.Count, entries already in the list when the
    ''' caller passes it change which work is done.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The batch ID is written in both the start and end entries, so the two lines of one run
        ' can be paired in the log.
        SmartFileLogger.Instance().WriteToLog("Start", $"POS Configuration Download ({SyncProcessBatchID})", "", "")

        'Verify if it is customize
        Dim CommandCek As New SmartCommand("Select IsRequestUpload From AcPOSCfgAcDefAcc Where AcClientSocketID=@AcClientSocketID#s")
        ' AcClientSocketID filters every AcPOSCfg read and write in this class, so each client
        ' socket sees and changes only its own configuration rows.
        CommandCek.SetParameter("AcClientsocketID", AcClientSocketID)
        ' A failed query does not throw here; the error is added to eRscMaster and checked on the
        ' next line.
        Dim DataCek As DataTable = CommandCek.ExecuteDataTable(eRscMaster)
        ' This test counts every entry in eRscMaster, including any the caller put there before
        ' the call. For example, if the list arrives holding one earlier message, Count is 1 and
        ' both sync branches are skipped, so control goes straight to the end log, which then
        ' includes that message.
        If eRscMaster.Count > 0 Then

        Else
            ' Only the text "Y" in the first column of the first row selects the apply-back
            ' branch. A missing row, a null or any other value (for example "N") falls through to
            ' the default upload branch further down.
            If DataCek.Rows.Count > 0 AndAlso DataCek.Rows(0)(0).ToString = "Y" Then
                'Normal iPOS Posted table, copy direct
                Dim CommandAcDefAcc As New SmartCommand("Select * From AcPOSCfgAcDefAcc Where AcClientSocketID=@AcClientSocketID#s")
                CommandAcDefAcc.SetParameter("AcClientSocketID", AcClientSocketID)
                ' All four reads share eRscMaster and none of them checks the others, so a later
                ' read still runs after an earlier one has failed. The single Count test below
                ' then rejects the whole set.
                Dim DataAcDefAcc As DataTable = CommandAcDefAcc.ExecuteDataTable(eRscMaster)
                Dim CommandSysCompanyProfile As New SmartCommand("Select * From AcPOSCfgSysCompanyProfile Where AcClientSocketID=@AcClientSocketID#s")
                CommandSysCompanyProfile.SetParameter("AcClientSocketID", AcClientSocketID)
                Dim DataSysCompanyProfile As DataTable = CommandSysCompanyProfile.ExecuteDataTable(eRscMaster)
                Dim CommandSysSetting As New SmartCommand("Select * From AcPOSCfgSysSetting Where AcClientSocketID=@AcClientSocketID#s")
                CommandSysSetting.SetParameter("AcClientSocketID", AcClientSocketID)
                Dim DataSysSetting As DataTable = CommandSysSetting.ExecuteDataTable(eRscMaster)
                Dim CommandSysTerminalSetting As New SmartCommand("Select * From AcPOSCfgSysTerminalSetting Where AcClientSocketID=@AcClientSocketID#s")
                CommandSysTerminalSetting.SetParameter("AcClientSocketID", AcClientSocketID)
                Dim DataSysTerminalSetting As DataTable = CommandSysTerminalSetting.ExecuteDataTable(eRscMaster)
                ' Nothing is written unless all four reads succeeded. On failure the
                ' IsRequestUpload flag stays "Y", so the next run chooses this branch again.
                If eRscMaster.Count = 0 Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                    ' The maximum of 5 matches the steps that follow: one advance after each of
                    ' the four table loops and one after the flag is cleared. On a script failure
                    ' the bar is set straight to the maximum instead.
                    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 5)

                    ' A separate list for the combined script, so the decision whether to clear
                    ' the flag depends only on this script's own outcome. Its text is copied into
                    ' eRscMaster on failure.
                    Dim eExecute As New SmartAccErrMsgList
                    ' Collects the generated Exec statements for all four tables. Nothing runs
                    ' against the database until the whole batch is built and executed as one
                    ' command after the last loop.
                    Dim strBuilder As New Text.StringBuilder
                    For Each DataRow As DataRow In DataAcDefAcc.Rows
                        ' Each AcPOSCfgAcDefAcc row becomes one update-only call carrying just the
                        ' default card id and card group. The other columns read by the SELECT *
                        ' are not sent by this branch.
                        Dim Command As New SmartSQLClientCommand("Exec pfSyncAcDefAccUpdateOnly @DefaultCardId#s,@DefaultCardGroup#s")
                        Command.SetParameter("DefaultCardId", DataRow("DefaultCardId").ToString)
                        Command.SetParameter("DefaultCardGroup", DataRow("DefaultCardGroup").ToString)


                        ' GenerateScript renders the command with its parameter values as script
                        ' text. AppendLine puts each statement on its own line so the batch stays
                        ' a sequence of separate Exec calls.
                        strBuilder.AppendLine(Command.GenerateScript(Command.SQL))
                    Next

                    ' First step of five. DoEvents lets the progress bar repaint before the next
                    ' loop begins.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()


                    For Each DataRow As DataRow In DataSysCompanyProfile.Rows
                        ' The company profile is sent with only the edit fields, not the created
                        ' fields. EditDate is declared with the #t marker but, like the other
                        ' values, is filled from the column's text.
                        Dim Command As New SmartSQLClientCommand("Exec pfSyncSysCompanyProfileUpdateOnly @CompanyName#s,@ROCNo#s,@Address1#s,@Address2#s,@Address3#s,@Address4#s,@TelNo#s,@FaxNo#s,@EmailAddress#s,@WebSite#s,@EditedBy#s,@EditDate#t")
                        Command.SetParameter("CompanyName", DataRow("CompanyName").ToString)
                        Command.SetParameter("ROCNo", DataRow("ROCNo").ToString)
                        Command.SetParameter("Address1", DataRow("Address1").ToString)
                        Command.SetParameter("Address2", DataRow("Address2").ToString)
                        Command.SetParameter("Address3", DataRow("Address3").ToString)
                        Command.SetParameter("Address4", DataRow("Address4").ToString)
                        Command.SetParameter("TelNo", DataRow("TelNo").ToString)
                        Command.SetParameter("FaxNo", DataRow("FaxNo").ToString)
                        Command.SetParameter("EmailAddress", DataRow("EmailAddress").ToString)
                        Command.SetParameter("WebSite", DataRow("WebSite").ToString)
                        Command.SetParameter("EditedBy", DataRow("EditedBy").ToString)
                        Command.SetParameter("EditDate", DataRow("EditDate").ToString)

                        ' Same accumulation as above: one rendered Exec line per
                        ' AcPOSCfgSysCompanyProfile row.
                        strBuilder.AppendLine(Command.GenerateScript(Command.SQL))
                    Next

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    For Each DataRow As DataRow In DataSysSetting.Rows
                        ' The placeholder list and the SetParameter calls below must name the same
                        ' parameters. All are marked #s and filled with text, including the
                        ' numeric-looking and time-looking settings.
                        Dim Command As New SmartSQLClientCommand("Exec pfSyncSysSettingUpdateOnly @TaxType#s,@ItemIncludeTax#s,@Tax#s,@Tax1#s,@Tax1TakeAway#s,@sSMTrxType#s,@sSMItemPrompt#s,@sAlertMemDateIsDue#s,@DepositType#s,@sCheckUserCredit#s,@iTypeCheckUserCredit#s" &
                                                                 ",@sCheckUserCreditOnHold#s,@IsRoundCent#s,@IsTable#s,@IsPax#s,@ValidateTable#s,@IsGoSalesAfterSelectTable#s,@DelHoldControl#s,@ChgLastQtyControl#s,@CompulsoryCancelItemReason#s,@sUseDefaultDiscount#s,@IsForceDiscountReason#s,@QtyHoldControl#s" &
                                                                 ",@AlertPrice#s,@StockDisAllowZero#s,@IsAllowOutOfStockOrder#s,@IsAllowRefundBill#s,@IsAllowZeroPayment#s,@IsSalesPerson#s,@AddUserToSM#s,@UserToSm#s,@IsBillDisc#s,@BillDiscExclItemDisc#s" &
                                                                 ",@IsAllowTradeIn#s,@HoldPrint#s,@IsDivertPrinter#s,@IsPromptHold#s,@HoldPrintMulti#s,@IsPayPrintMulti#s,@PrintByQty#s,@KitchenWaitLstPrint#s,@KitchenPrgLstPrint#s,@TranTable#s,@KitchenWaitTime#s" &
                                                                 ",@KitchenProgressTime#s,@KitchenWaitLstOrder#s,@KitchenSendItemAfterPay#s,@BusinessCutOffTime#s,@sCheckHoldSale#s,@sCheckClockOut#s,@sOnlyAllowSwipe#s,@IsCtrlReserveTblBef#s" &
                                                                 ",@TimeReserveBef#s,@IsCtrlReserveTblAft#s,@TimeReserveAft#s,@IsKioskDisplayNotes#s,@KioskRefreshTime#s,@IsAllowAuditTrack#s,@IsVisibleButton#s,@DrawerCreditCard#s,@DrawerCashInOut#s" &
                                                                 ",@DrawerCashCount#s,@ScrollText#s,@IsWeighing#s,@WeightPrefixFrom#s,@WeightPrefixTo#s,@WeightBarcodeFrom#s,@WeightBarcodeTo#s,@WeightQtyAmtFrom#s,@WeightQtyAmtTo#s,@WeightPrefixQty#s" &
                                                                 ",@WeightQtyDec#s,@WeightPrefixAmt#s,@WeightAmtDec#s,@IsTax1CompoundTax#s")

                        ' Every value is the column converted with ToString, so a database null is
                        ' sent as an empty string rather than as a null parameter.
                        Command.SetParameter("TaxType", DataRow("TaxType").ToString)
                        Command.SetParameter("ItemIncludeTax", DataRow("ItemIncludeTax").ToString)
                        Command.SetParameter("Tax", DataRow("Tax").ToString)
                        Command.SetParameter("Tax1", DataRow("Tax1").ToString)
                        Command.SetParameter("Tax1TakeAway", DataRow("Tax1TakeAway").ToString)
                        Command.SetParameter("sSMTrxType", DataRow("sSMTrxType").ToString)
                        Command.SetParameter("sSMItemPrompt", DataRow("sSMItemPrompt").ToString)
                        Command.SetParameter("sAlertMemDateIsDue", DataRow("sAlertMemDateIsDue").ToString)
                        Command.SetParameter("DepositType", DataRow("DepositType").ToString)
                        Command.SetParameter("sCheckUserCredit", DataRow("sCheckUserCredit").ToString)
                        Command.SetParameter("iTypeCheckUserCredit", DataRow("iTypeCheckUserCredit").ToString)
                        Command.SetParameter("sCheckUserCreditOnHold", DataRow("sCheckUserCreditOnHold").ToString)
                        Command.SetParameter("IsRoundCent", DataRow("IsRoundCent").ToString)
                        Command.SetParameter("IsTable", DataRow("IsTable").ToString)
                        Command.SetParameter("IsPax", DataRow("IsPax").ToString)
                        Command.SetParameter("ValidateTable", DataRow("ValidateTable").ToString)
                        Command.SetParameter("IsGoSalesAfterSelectTable", DataRow("IsGoSalesAfterSelectTable").ToString)
                        Command.SetParameter("DelHoldControl", DataRow("DelHoldControl").ToString)
                        Command.SetParameter("ChgLastQtyControl", DataRow("ChgLastQtyControl").ToString)
                        Command.SetParameter("CompulsoryCancelItemReason", DataRow("CompulsoryCancelItemReason").ToString)
                        Command.SetParameter("sUseDefaultDiscount", DataRow("sUseDefaultDiscount").ToString)
                        Command.SetParameter("IsForceDiscountReason", DataRow("IsForceDiscountReason").ToString)
                        Command.SetParameter("QtyHoldControl", DataRow("QtyHoldControl").ToString)
                        Command.SetParameter("AlertPrice", DataRow("AlertPrice").ToString)
                        Command.SetParameter("StockDisAllowZero", DataRow("StockDisAllowZero").ToString)
                        Command.SetParameter("IsAllowOutOfStockOrder", DataRow("IsAllowOutOfStockOrder").ToString)
                        Command.SetParameter("IsAllowRefundBill", DataRow("IsAllowRefundBill").ToString)
                        Command.SetParameter("IsAllowZeroPayment", DataRow("IsAllowZeroPayment").ToString)
                        Command.SetParameter("IsSalesPerson", DataRow("IsSalesPerson").ToString)
                        Command.SetParameter("AddUserToSM", DataRow("AddUserToSM").ToString)
                        Command.SetParameter("UserToSm", DataRow("UserToSm").ToString)
                        Command.SetParameter("IsBillDisc", DataRow("IsBillDisc").ToString)
                        Command.SetParameter("BillDiscExclItemDisc", DataRow("BillDiscExclItemDisc").ToString)
                        Command.SetParameter("IsAllowTradeIn", DataRow("IsAllowTradeIn").ToString)
                        Command.SetParameter("HoldPrint", DataRow("HoldPrint").ToString)
                        Command.SetParameter("IsDivertPrinter", DataRow("IsDivertPrinter").ToString)
                        Command.SetParameter("IsPromptHold", DataRow("IsPromptHold").ToString)
                        Command.SetParameter("HoldPrintMulti", DataRow("HoldPrintMulti").ToString)
                        Command.SetParameter("IsPayPrintMulti", DataRow("IsPayPrintMulti").ToString)
                        Command.SetParameter("PrintByQty", DataRow("PrintByQty").ToString)
                        Command.SetParameter("KitchenWaitLstPrint", DataRow("KitchenWaitLstPrint").ToString)
                        Command.SetParameter("KitchenPrgLstPrint", DataRow("KitchenPrgLstPrint").ToString)
                        Command.SetParameter("TranTable", DataRow("TranTable").ToString)
                        Command.SetParameter("KitchenWaitTime", DataRow("KitchenWaitTime").ToString)
                        Command.SetParameter("KitchenProgressTime", DataRow("KitchenProgressTime").ToString)
                        Command.SetParameter("KitchenWaitLstOrder", DataRow("KitchenWaitLstOrder").ToString)
                        Command.SetParameter("KitchenSendItemAfterPay", DataRow("KitchenSendItemAfterPay").ToString)
                        Command.SetParameter("BusinessCutOffTime", DataRow("BusinessCutOffTime").ToString)
                        Command.SetParameter("sCheckHoldSale", DataRow("sCheckHoldSale").ToString)
                        Command.SetParameter("sCheckClockOut", DataRow("sCheckClockOut").ToString)
                        Command.SetParameter("sOnlyAllowSwipe", DataRow("sOnlyAllowSwipe").ToString)
                        Command.SetParameter("IsCtrlReserveTblBef", DataRow("IsCtrlReserveTblBef").ToString)
                        Command.SetParameter("TimeReserveBef", DataRow("TimeReserveBef").ToString)
                        Command.SetParameter("IsCtrlReserveTblAft", DataRow("IsCtrlReserveTblAft").ToString)
                        Command.SetParameter("TimeReserveAft", DataRow("TimeReserveAft").ToString)
                        Command.SetParameter("IsKioskDisplayNotes", DataRow("IsKioskDisplayNotes").ToString)
                        Command.SetParameter("KioskRefreshTime", DataRow("KioskRefreshTime").ToString)
                        Command.SetParameter("IsAllowAuditTrack", DataRow("IsAllowAuditTrack").ToString)
                        Command.SetParameter("IsVisibleButton", DataRow("IsVisibleButton").ToString)
                        Command.SetParameter("DrawerCreditCard", DataRow("DrawerCreditCard").ToString)
                        Command.SetParameter("DrawerCashInOut", DataRow("DrawerCashInOut").ToString)
                        Command.SetParameter("DrawerCashCount", DataRow("DrawerCashCount").ToString)
                        Command.SetParameter("ScrollText", DataRow("ScrollText").ToString)
                        Command.SetParameter("IsWeighing", DataRow("IsWeighing").ToString)
                        Command.SetParameter("WeightPrefixFrom", DataRow("WeightPrefixFrom").ToString)
                        Command.SetParameter("WeightPrefixTo", DataRow("WeightPrefixTo").ToString)
                        Command.SetParameter("WeightBarcodeFrom", DataRow("WeightBarcodeFrom").ToString)
                        Command.SetParameter("WeightBarcodeTo", DataRow("WeightBarcodeTo").ToString)
                        Command.SetParameter("WeightQtyAmtFrom", DataRow("WeightQtyAmtFrom").ToString)
                        Command.SetParameter("WeightQtyAmtTo", DataRow("WeightQtyAmtTo").ToString)
                        Command.SetParameter("WeightPrefixQty", DataRow("WeightPrefixQty").ToString)
                        Command.SetParameter("WeightQtyDec", DataRow("WeightQtyDec").ToString)
                        Command.SetParameter("WeightPrefixAmt", DataRow("WeightPrefixAmt").ToString)
                        Command.SetParameter("WeightAmtDec", DataRow("WeightAmtDec").ToString)
                        Command.SetParameter("IsTax1CompoundTax", DataRow("IsTax1CompoundTax").ToString)

                        ' Adds one rendered update-only statement per AcPOSCfgSysSetting row to
                        ' the shared batch.
                        strBuilder.AppendLine(Command.GenerateScript(Command.SQL))
                    Next

                    ' Third step of five, after the settings loop.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    For Each DataRow As DataRow In DataSysTerminalSetting.Rows
                        ' Terminal settings are applied by the update-only procedure with no
                        ' terminal parameter in its list, so each AcPOSCfgSysTerminalSetting row's
                        ' values go to the procedure without naming a terminal.
                        Dim Command As New SmartSQLClientCommand("Exec pfSyncSysTerminalSettingUpdateOnly @StartUpScreen#s,@ShutDownWin#s,@AutoLockUser#s,@IsDescription1#s,@IsPayClose#s,@ReceiptPrinting#s,@ScanPaperFeed#s,@IsScanPrintCut#s" &
                                                                 ",@sPromptMultiReceiptRep#s,@Printer#s,@CounterOpenAmount#s,@sIsOpenDrawerAfterOpen#s,@sIsOpenDrawerAfterClose#s,@sIsUseCashCount#s,@IsForceCashCount#s,@sIsPrintCashCount#s,@sIsPrintEOD#s" &
                                                                 ",@sIsPrintDailySummary#s,@sIsPrintDailyCollection#s,@sIsPrintRefund#s,@sIsPrintDailyDetail#s,@iDailyDetailOrderBy#s,@iDailyDetailThenBy#s,@TimeAttendLoginPwdType#s,@sIsUseFloorPlan#s" &
                                                                 ",@Display1#s,@Display2#s,@DisplayClose1#s,@DisplayClose2#s")

                        ' Same ToString rule as the settings loop: nulls become empty strings.
                        Command.SetParameter("StartUpScreen", DataRow("StartUpScreen").ToString)
                        Command.SetParameter("ShutDownWin", DataRow("ShutDownWin").ToString)
                        Command.SetParameter("AutoLockUser", DataRow("AutoLockUser").ToString)
                        Command.SetParameter("IsDescription1", DataRow("IsDescription1").ToString)
                        Command.SetParameter("IsPayClose", DataRow("IsPayClose").ToString)
                        Command.SetParameter("ReceiptPrinting", DataRow("ReceiptPrinting").ToString)
                        Command.SetParameter("ScanPaperFeed", DataRow("ScanPaperFeed").ToString)
                        Command.SetParameter("IsScanPrintCut", DataRow("IsScanPrintCut").ToString)
                        Command.SetParameter("sPromptMultiReceiptRep", DataRow("sPromptMultiReceiptRep").ToString)
                        Command.SetParameter("Printer", DataRow("Printer").ToString)
                        Command.SetParameter("CounterOpenAmount", DataRow("CounterOpenAmount").ToString)
                        Command.SetParameter("sIsOpenDrawerAfterOpen", DataRow("sIsOpenDrawerAfterOpen").ToString)
                        Command.SetParameter("sIsOpenDrawerAfterClose", DataRow("sIsOpenDrawerAfterClose").ToString)
                        Command.SetParameter("sIsUseCashCount", DataRow("sIsUseCashCount").ToString)
                        Command.SetParameter("IsForceCashCount", DataRow("IsForceCashCount").ToString)
                        Command.SetParameter("sIsPrintCashCount", DataRow("sIsPrintCashCount").ToString)
                        Command.SetParameter("sIsPrintEOD", DataRow("sIsPrintEOD").ToString)
                        Command.SetParameter("sIsPrintDailySummary", DataRow("sIsPrintDailySummary").ToString)
                        Command.SetParameter("sIsPrintDailyCollection", DataRow("sIsPrintDailyCollection").ToString)
                        Command.SetParameter("sIsPrintRefund", DataRow("sIsPrintRefund").ToString)
                        Command.SetParameter("sIsPrintDailyDetail", DataRow("sIsPrintDailyDetail").ToString)
                        Command.SetParameter("iDailyDetailOrderBy", DataRow("iDailyDetailOrderBy").ToString)
                        Command.SetParameter("iDailyDetailThenBy", DataRow("iDailyDetailThenBy").ToString)
                        Command.SetParameter("TimeAttendLoginPwdType", DataRow("TimeAttendLoginPwdType").ToString)
                        Command.SetParameter("sIsUseFloorPlan", DataRow("sIsUseFloorPlan").ToString)
                        Command.SetParameter("Display1", DataRow("Display1").ToString)
                        Command.SetParameter("Display2", DataRow("Display2").ToString)
                        Command.SetParameter("DisplayClose1", DataRow("DisplayClose1").ToString)
                        Command.SetParameter("DisplayClose2", DataRow("DisplayClose2").ToString)
                        ' Last statements of the batch; the builder now holds every statement for
                        ' all four tables in table order.
                        strBuilder.AppendLine(Command.GenerateScript(Command.SQL))
                    Next
                    ' Fourth step of five, reached even when every table returned zero rows, in
                    ' which case the batch below is empty.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The whole batch goes out as one command. For example, one AcDefAcc row, one
                    ' profile row, one settings row and three terminal rows make a six-line script
                    ' sent in a single call.
                    Dim fCommand As New SmartSQLClientCommand(strBuilder.ToString)
                    ' Errors from the batch land in eExecute, not in eRscMaster, so they can be
                    ' tested on their own first.
                    fCommand.ExecuteNonQueryCommand(eExecute)


                    ' Only a clean run clears the request. Setting IsRequestUpload to "N" makes
                    ' the next call take the default upload branch, while a failure leaves the
                    ' flag at "Y" so the same apply-back is tried again next time.
                    If eExecute.Count = 0 Then
                        ' GetDate() stamps LastUploadDate with the database server's clock, not
                        ' the client's.
                        Dim UpdateCommand As New SmartCommand("Update AcPOSCfgAcDefAcc Set IsRequestUpload='N',LastUploadDate=GetDate() Where AcClientSocketID=@AcClientSocketID#s")
                        UpdateCommand.SetParameter("AcClientSocketID", AcClientSocketID)
                        UpdateCommand.ExecuteNonQueryCommand(eRscMaster)
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                    Else
                        ' The batch's error text is moved into the caller's list so the end log
                        ' and the caller both see it.
                        eRscMaster.Add(eExecute.Text)
                        ' Jumps the bar to its maximum so the display shows the run as finished
                        ' even though the flag step was skipped.
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                    End If
                End If
            Else
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' Eight steps, one per DoSync call below. The final last-sync update does not
                ' advance the bar.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 8)

                Application.DoEvents()
                ' The DoSync steps run in a fixed order, and none of them checks eRscMaster before
                ' running, so a failure in one step does not stop the later ones.
                DoSyncAcDefAcc(eRscMaster)
                Application.DoEvents()
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                DoSyncSysCompanyProfile(eRscMaster)
                Application.DoEvents()
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                DoSyncSysDocNo(eRscMaster)
                Application.DoEvents()
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' The SysParam step also looks up license keys and, on newer module versions,
                ' writes machine and database diagnostics into AcPOSCfgSysParam.
                DoSyncSysParam(eRscMaster)
                Application.DoEvents()
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                DoSyncSysReportPath(eRscMaster)
                Application.DoEvents()
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                DoSyncSysSetting(eRscMaster)
                Application.DoEvents()
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' Sends only the most recent counter history row, not the whole history.
                DoSyncSysTerminalCounterHist(eRscMaster)
                Application.DoEvents()
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                DoSyncSysTerminalSetting(eRscMaster)
                Application.DoEvents()
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                Application.DoEvents()
                ' Records the last sync date for this socket. It runs after all eight steps
                ' whether or not any of them added errors to eRscMaster.
                Dim Command As New SmartCommand("Exec pfSyncAcPOSConfigAcClientSocketUpdateLastSyncDate @AcClientSocketID#s")
                Command.SetParameter("AcClientSocketID", AcClientSocketID)
                Command.ExecuteNonQueryCommand(eRscMaster)
                Application.DoEvents()
            End If
        End If


        ' The end log carries the accumulated error text when there is any; otherwise it writes a
        ' plain end marker.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"POS Configuration Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", $"POS Configuration Download ({SyncProcessBatchID})", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Uploads every AcDefAcc row into the per-socket AcPOSCfg copy. Each row gets its own script
    ''' and its own execution inside a Try, so a row that throws is recorded and the loop moves on
    ''' to the next row. The AddNewUpdateExists procedure receives AcClientSocketID with every row,
    ''' which keeps one client's rows apart from another's.
    ''' </summary>
    Private Sub DoSyncAcDefAcc(ByRef eRscMaster As SmartAccErrMsgList)
        Dim Command As New SmartSQLClientCommand("Select * from AcDefAcc")
        ' If this read fails, the error goes to eRscMaster and the loop below processes whatever
        ' rows the returned table holds.
        Dim dt As DataTable = Command.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dt.Rows
            Application.DoEvents()
            Dim eScript As New Text.StringBuilder
            ' Parameters marked #n carry numeric columns (points and fast-pay amounts). They are
            ' still filled from the column text, so GenerateScript receives strings for them.
            Dim Command2 As New SmartCommand("Exec pfSyncAcPOSConfigAcDefAccAddNewUpdateExists @AcClientSocketID#s, @DefaultCardId#s, @PwpGrp1#s, @PwpGrp2#s, @PwpGrp3#s, @AllowPoint#s" &
                                             ", @PointExcludeDiscount#s, @Points#n, @PointAmount#n, @FastPay1#n, @FastPay2#n, @FastPay3#n, @FastPay4#n, @FastPay5#n, @FastPay6#n" &
                                             ", @Card1#s, @Card2#s, @Card3#s, @Card4#s, @Card5#s, @Other#s, @Card1PicPath#s, @Card2PicPath#s, @Card3PicPath#s, @Card4PicPath#s" &
                                             ", @Card5PicPath#s, @OtherPicPath#s, @Card1Account#s, @Card2Account#s, @Card3Account#s, @Card4Account#s, @Card5Account#s, @OtherAccount#s" &
                                             ", @DefaultCardGroup#s, @AcTaxIDSupply#s, @AcTaxIDServiceChargeSVT#s, @AcTaxIDSupplySST#s")

            Command2.SetParameter("AcClientSocketID", AcClientSocketID)
            Command2.SetParameter("DefaultCardId", DataRow("DefaultCardId").ToString)
            Command2.SetParameter("PwpGrp1", DataRow("PwpGrp1").ToString)
            Command2.SetParameter("PwpGrp2", DataRow("PwpGrp2").ToString)
            Command2.SetParameter("PwpGrp3", DataRow("PwpGrp3").ToString)
            Command2.SetParameter("AllowPoint", DataRow("AllowPoint").ToString)
            Command2.SetParameter("PointExcludeDiscount", DataRow("PointExcludeDiscount").ToString)
            Command2.SetParameter("Points", DataRow("Points").ToString)
            Command2.SetParameter("PointAmount", DataRow("PointAmount").ToString)
            Command2.SetParameter("FastPay1", DataRow("FastPay1").ToString)
            Command2.SetParameter("FastPay2", DataRow("FastPay2").ToString)
            Command2.SetParameter("FastPay3", DataRow("FastPay3").ToString)
            Command2.SetParameter("FastPay4", DataRow("FastPay4").ToString)
            Command2.SetParameter("FastPay5", DataRow("FastPay5").ToString)
            Command2.SetParameter("FastPay6", DataRow("FastPay6").ToString)
            Command2.SetParameter("Card1", DataRow("Card1").ToString)
            Command2.SetParameter("Card2", DataRow("Card2").ToString)
            Command2.SetParameter("Card3", DataRow("Card3").ToString)
            Command2.SetParameter("Card4", DataRow("Card4").ToString)
            Command2.SetParameter("Card5", DataRow("Card5").ToString)
            Command2.SetParameter("Other", DataRow("Other").ToString)
            Command2.SetParameter("Card1PicPath", DataRow("Card1PicPath").ToString)
            Command2.SetParameter("Card2PicPath", DataRow("Card2PicPath").ToString)
            Command2.SetParameter("Card3PicPath", DataRow("Card3PicPath").ToString)
            Command2.SetParameter("Card4PicPath", DataRow("Card4PicPath").ToString)
            Command2.SetParameter("Card5PicPath", DataRow("Card5PicPath").ToString)
            Command2.SetParameter("OtherPicPath", DataRow("OtherPicPath").ToString)
            Command2.SetParameter("Card1Account", DataRow("Card1Account").ToString)
            Command2.SetParameter("Card2Account", DataRow("Card2Account").ToString)
            Command2.SetParameter("Card3Account", DataRow("Card3Account").ToString)
            Command2.SetParameter("Card4Account", DataRow("Card4Account").ToString)
            Command2.SetParameter("Card5Account", DataRow("Card5Account").ToString)
            Command2.SetParameter("OtherAccount", DataRow("OtherAccount").ToString)
            Command2.SetParameter("DefaultCardGroup", DataRow("DefaultCardGroup").ToString)
            ' The procedure's AcTaxIDSupply argument is filled from the GstSalesTaxCode column;
            ' the names differ between the two sides, so this mapping must be kept if either
            ' column is renamed.
            Command2.SetParameter("AcTaxIDSupply", DataRow("GstSalesTaxCode").ToString)
            Command2.SetParameter("AcTaxIDServiceChargeSVT", DataRow("AcTaxIDServiceChargeSVT").ToString)
            Command2.SetParameter("AcTaxIDSupplySST", DataRow("AcTaxIDSupplySST").ToString)
            ' A fresh builder per row means each execution below carries exactly one statement.
            eScript.AppendLine(Command2.GenerateScript(Command2.SQL, False))

            Dim eResult As New SmartAccErrMsgList
            ' Errors that ExecuteNonQueryCommand reports go straight into eRscMaster. The Catch
            ' covers only thrown exceptions, whose full text is routed through eResult into the
            ' same list.
            Try
                Dim Command3 As New SmartCommand(eScript.ToString)
                Command3.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                eResult.Add(ex.ToString)
                eRscMaster.Add(eResult.Text)
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Uploads SysCompanyProfile rows into the per-socket copy, one execution per row. Unlike the
    ''' other steps, it guards both date columns against null before converting them.
    ''' </summary>
    Private Sub DoSyncSysCompanyProfile(ByRef eRscMaster As SmartAccErrMsgList)
        Dim Command As New SmartSQLClientCommand("Select * from SysCompanyProfile")
        Dim dt As DataTable = Command.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dt.Rows
            ' The defaults are set before the null checks, so a null CreatedDate or EditDate is
            ' sent as this fixed early date rather than failing in Convert.ToDateTime.
            Dim CreatedDate As DateTime = New DateTime(1899, 1, 1)
            Dim EditDate As DateTime = New DateTime(1899, 1, 1)

            ' Convert.ToDateTime is reached only for non-null values, because converting DBNull
            ' would throw.
            If Not IsDBNull(DataRow("CreatedDate")) Then CreatedDate = Convert.ToDateTime(DataRow("CreatedDate"))
            If Not IsDBNull(DataRow("EditDate")) Then EditDate = Convert.ToDateTime(DataRow("EditDate"))

            Application.DoEvents()
            Dim eScript As New Text.StringBuilder
            Dim Command2 As New SmartCommand("Exec pfSyncAcPOSConfigSysCompanyProfileAddNewUpdateExists @AcClientSocketID#s, @CompanyName#s, @ROCNo#s, @Address1#s, @Address2#s, @Address3#s, @Address4#s" &
                                             ", @TelNo#s, @FaxNo#s, @EmailAddress#s, @WebSite#s, @CreatedBy#s, @CreatedDate#t, @EditedBy#s, @EditDate#t, @GSTRegisterNumber#s, @TaxSVTRegistrationNo#s, @TaxSLTRegistrationNo#s")
            Command2.SetParameter("AcClientSocketID", AcClientSocketID)
            Command2.SetParameter("CompanyName", DataRow("CompanyName").ToString)
            Command2.SetParameter("ROCNo", DataRow("ROCNo").ToString)
            Command2.SetParameter("Address1", DataRow("Address1").ToString)
            Command2.SetParameter("Address2", DataRow("Address2").ToString)
            Command2.SetParameter("Address3", DataRow("Address3").ToString)
            Command2.SetParameter("Address4", DataRow("Address4").ToString)
            Command2.SetParameter("TelNo", DataRow("TelNo").ToString)
            Command2.SetParameter("FaxNo", DataRow("FaxNo").ToString)
            Command2.SetParameter("EmailAddress", DataRow("EmailAddress").ToString)
            Command2.SetParameter("WebSite", DataRow("WebSite").ToString)
            Command2.SetParameter("CreatedBy", DataRow("CreatedBy").ToString)
            Command2.SetParameter("CreatedDate", CreatedDate)
            Command2.SetParameter("EditedBy", DataRow("EditedBy").ToString)
            Command2.SetParameter("EditDate", EditDate)
            ' The GSTRegisterNumber argument is filled from the GstCode column; the two sides use
            ' different names for it.
            Command2.SetParameter("GSTRegisterNumber", DataRow("GstCode").ToString)
            Command2.SetParameter("TaxSVTRegistrationNo", DataRow("TaxSVTRegistrationNo").ToString)
            Command2.SetParameter("TaxSLTRegistrationNo", DataRow("TaxSLTRegistrationNo").ToString)
            ' Uses the GenerateScript overload without an SQL argument, unlike most other steps;
            ' the rendered text is executed the same way below.
            eScript.AppendLine(Command2.GenerateScript(False))

            Dim eResult As New SmartAccErrMsgList
            Try
                Dim Command3 As New SmartCommand(eScript.ToString)
                Command3.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                eResult.Add(ex.ToString)
                eRscMaster.Add(eResult.Text)
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Uploads every SysDocNo row (terminal, document group and type, last number) into the
    ''' per-socket copy, one execution per row.
    ''' </summary>
    Private Sub DoSyncSysDocNo(ByRef eRscMaster As SmartAccErrMsgList)
        Dim Command As New SmartSQLClientCommand("Select * from SysDocNo")
        Dim dt As DataTable = Command.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dt.Rows
            Application.DoEvents()
            Dim eScript As New Text.StringBuilder
            Dim Command2 As New SmartCommand("Exec pfSyncAcPOSConfigSysDocNoAddNewUpdateExists @AcClientSocketID#s, @Terminal#s, @DocumentGroup#s, @DocumentType#s" &
                                             ", @Description#s, @LastNumber#s, @EditBy#s, @EditDate#t ")
            Command2.SetParameter("AcClientSocketID", AcClientSocketID)
            Command2.SetParameter("Terminal", DataRow("Terminal").ToString)
            Command2.SetParameter("DocumentGroup", DataRow("DocumentGroup").ToString)
            Command2.SetParameter("DocumentType", DataRow("DocumentType").ToString)
            Command2.SetParameter("Description", DataRow("Description").ToString)
            ' LastNumber is sent as text, marked #s, so the receiving procedure gets the column's
            ' string form.
            Command2.SetParameter("LastNumber", DataRow("LastNumber").ToString)
            Command2.SetParameter("EditBy", DataRow("EditBy").ToString)
            ' Expects EditDate to hold a date, since Convert.ToDateTime throws on DBNull. This
            ' conversion sits before the per-row Try, so an exception here is not caught by it.
            Command2.SetParameter("EditDate", Convert.ToDateTime(DataRow("EditDate")))
            eScript.AppendLine(Command2.GenerateScript(Command2.SQL, False))

            Dim eResult As New SmartAccErrMsgList
            Try
                Dim Command3 As New SmartCommand(eScript.ToString)
                Command3.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                eResult.Add(ex.ToString)
                eRscMaster.Add(eResult.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uploads SysParam rows and, for each row, attaches license keys and a fixed version text,
    ''' then on newer module versions writes a machine diagnostics summary into
    ''' AcPOSCfgSysParam.Remark. The license lookup and the diagnostics both run once per row, so a
    ''' table with N rows repeats them N times.
    ''' </summary>
    Private Sub DoSyncSysParam(ByRef eRscMaster As SmartAccErrMsgList)
        Dim Command As New SmartSQLClientCommand("Select * from SysParam")
        Dim dt As DataTable = Command.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dt.Rows
            Application.DoEvents()
            Dim eScript As New Text.StringBuilder
            Dim Command2 As New SmartCommand("Exec pfSyncAcPOSConfigSysParamAddNewUpdateExists @AcClientSocketID#s, @ParamCode#s, @ParamValue#s" &
                                             ", @EditBy#s, @EditDate#t, @CurrentVersion#s, @UpgradeDate#t, @iCenterClientSocketParamValue#s,@ProductSerialKey#s,@ProductCoverSerialKey#s,@ProductCoverExpiryDate#d")
            Command2.SetParameter("AcClientSocketID", AcClientSocketID)
            Command2.SetParameter("ParamCode", DataRow("ParamCode").ToString)
            Command2.SetParameter("ParamValue", DataRow("ParamValue").ToString)
            Command2.SetParameter("EditBy", DataRow("EditBy").ToString)
            ' EditDate and UpgradeDate are converted without a null check and before any Try, so
            ' both columns are expected to hold dates.
            Command2.SetParameter("EditDate", Convert.ToDateTime(DataRow("EditDate")))
            Command2.SetParameter("CurrentVersion", DataRow("CurrentVersion").ToString)
            Command2.SetParameter("UpgradeDate", Convert.ToDateTime(DataRow("UpgradeDate")))
            ' This argument is a fixed version text built into this code, not a value read from
            ' the row.
            Command2.SetParameter("iCenterClientSocketParamValue", "2025.3 Build 0002")
            Dim ProductSerialKey As String = String.Empty
            Dim CoverProductSerialKey As String = String.Empty
            ' These defaults are what gets sent when the product lookup fails, throws or finds no
            ' activated license: empty keys and a far-future cover expiry.
            Dim CoverExpiryDate As Date = New Date(3000, 1, 1)
            ' Any exception in the license lookup is discarded, so a license problem never stops
            ' the row upload; the defaults above are sent instead.
            Try
                Dim eResult As New SmartAccErrMsgList
                ' Takes the product name from the AcSmartUpdater row with the highest
                ' ProductVersion. Errors from this query go to a local list that is never read.
                Dim CommandC As New SmartSQLClientCommand("Select Top 1 ProductName From AcSmartUpdater Order By ProductVersion Desc")
                Dim dt1 As DataTable = CommandC.ExecuteDataTable(eResult)
                If dt1.Rows.Count > 0 Then
                    ' Names are compared lower-cased, so casing in AcSmartUpdater does not matter.
                    ' For example, a name stored in capitals still matches the second branch when
                    ' its lower-case form equals that branch's text.
                    If dt1.Rows(0)(0).ToString.ToLower = "touchpos" Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    ElseIf dt1.Rows(0)(0).ToString.ToLower = "touchfnb" Then
                        SmartLicenseData.FindLicenseInfo("TouchFNB")
                    ElseIf dt1.Rows(0)(0).ToString.ToLower = "touchpos_caring" Then
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                    Else
                        ' For any other product name, the first license name is tried. If
                        ' SmartLicenseInfo reports it inactive, the second license name is tried
                        ' in its place.
                        SmartLicenseData.FindLicenseInfo("TouchPOS")
                        If Not SmartLicenseInfo.Instance.ProductIsActivate Then
                            SmartLicenseData.FindLicenseInfo("TouchFNB")
                        End If
                    End If

                    ' Keys and expiry are copied only from an activated license. Otherwise the
                    ' empty keys and default expiry from above remain.
                    If SmartLicenseData.Instance.ProductIsActivate Then
                        ProductSerialKey = SmartLicenseData.Instance.ProductSerialKey
                        CoverProductSerialKey = SmartLicenseData.Instance.CoverProductSerialKey
                        CoverExpiryDate = SmartLicenseData.Instance.CoverExpiryDate
                    End If
                End If
            Catch ex As Exception
            End Try
            Command2.SetParameter("ProductSerialKey", ProductSerialKey)
            Command2.SetParameter("ProductCoverSerialKey", CoverProductSerialKey)
            ' The cover expiry is declared with the #d marker and passed as a Date, unlike most
            ' values in this file, which are passed as text.
            Command2.SetParameter("ProductCoverExpiryDate", CoverExpiryDate)

            ' The statement is built after the license fields are set, so it always includes them,
            ' defaulted or real.
            eScript.AppendLine(Command2.GenerateScript(False))

            Dim eResult2 As New SmartAccErrMsgList
            ' As in the other steps, reported errors go to eRscMaster directly and thrown
            ' exceptions are added through eResult2.
            Try
                Dim Command3 As New SmartCommand(eScript.ToString)
                Command3.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                eResult2.Add(ex.ToString)
                eRscMaster.Add(eResult2.Text)
            End Try

            ' The diagnostics block is wrapped in a Try whose exceptions are discarded, so a
            ' counter, drive or query failure only drops the summary and never adds an error.
            ' Errors reported by the final Remark update still go to eRscMaster.
            Try
                ' The version check is an ordinary string comparison, character by character. It
                ' orders versions correctly only while every part keeps the same zero-padded
                ' width. For example, "2024.3 Build 0000 Hotfix 0001" is greater than "2024.2
                ' Build 0005 Hotfix 0009" because the sixth character, "3", beats "2".
                If SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.3 Build 0000 Hotfix 0000" Then
                    Dim sServerInfo As New System.Text.StringBuilder
                    sServerInfo.AppendLine("Name: " & My.Computer.Name.ToString)
                    sServerInfo.AppendLine("OS: " & My.Computer.Info.OSFullName.ToString)
                    ' Bytes are divided by 1024 three times to give GB, and the percentage is free
                    ' over total times 100. For example, 8589934592 bytes gives 8.00 GB, and 4 GB
                    ' free of 16 GB gives 25.00%. N2 formatting follows the current culture's
                    ' separators.
                    sServerInfo.AppendLine("Memory: " & CDec(My.Computer.Info.AvailablePhysicalMemory / 1024 / 1024 / 1024).ToString("N2") & " GB free of " & CDec(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024 / 1024).ToString("N2") & " GB (" & CDec((My.Computer.Info.AvailablePhysicalMemory / My.Computer.Info.TotalPhysicalMemory) * 100).ToString("N2") & "%)")
                    sServerInfo.AppendLine("Disk Drive")

                    For Each drive As DriveInfo In My.Computer.FileSystem.Drives
                        ' Drives that are not ready, such as an empty removable drive, are
                        ' skipped, because DriveInfo.TotalSize and TotalFreeSpace throw on them.
                        If Not drive.IsReady Then Continue For
                        ' The same GB and percentage arithmetic as the memory line, applied per
                        ' drive. For example, 50 GB free of 200 GB prints 25.00%.
                        sServerInfo.AppendLine(drive.Name & " " & CDec(drive.TotalFreeSpace / 1024 / 1024 / 1024).ToString("N2") & " GB free of " & CDec(drive.TotalSize / 1024 / 1024 / 1024).ToString("N2") & " GB (" & CDec((drive.TotalFreeSpace / drive.TotalSize) * 100).ToString("N2") & "%)")
                    Next

                    'Do SQL Call
                    Dim commandC As New SmartSQLClientCommand("EXEC sp_spaceused @oneresultset = 1")
                    Dim eSpaceUsed As New SmartAccErrMsgList
                    ' sp_spaceused with @oneresultset = 1 returns a single row holding
                    ' database_name and database_size for the current database. Its errors go to
                    ' eSpaceUsed, which is never read, and the size line is added only when a row
                    ' came back.
                    Dim dt1 As DataTable = commandC.ExecuteDataTable(eSpaceUsed)
                    If Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0 Then
                        sServerInfo.AppendLine("Database size: " & dt1.Rows(0).Item("database_name").ToString & " - " & dt1.Rows(0).Item("database_size").ToString)
                    End If


                    ' Using disposes the performance counter even if reading it throws.
                    Using performanceCounterStartup As New System.Diagnostics.PerformanceCounter("System", "System Up Time")
                        ' The first reading only primes the counter; the second reading is the one
                        ' used.
                        performanceCounterStartup.NextValue()
                        ' The counter value is the uptime in seconds.
                        Dim ts = TimeSpan.FromSeconds(performanceCounterStartup.NextValue())

                        ' The TimeSpan parts are printed separately. For example, 93784 seconds
                        ' prints 1 day 2 hour 3 minute 4 second.
                        sServerInfo.AppendLine("Uptime: " & ts.Days.ToString & " day " & ts.Hours.ToString & " hour " & ts.Minutes.ToString & " minute " & ts.Seconds.ToString & " second")

                    End Using

                    sServerInfo.AppendLine("")
                    ' The local time of this machine, in the current culture's default format,
                    ' marks when the summary was taken.
                    sServerInfo.AppendLine("Log Date: " & Now.ToString)

                    ' The WHERE clause filters only by socket, so every AcPOSCfgSysParam row of
                    ' this socket gets the same Remark. Because this runs inside the row loop, the
                    ' summary is rebuilt and rewritten once per SysParam row, and the last write
                    ' wins.
                    Dim commandU As New SmartCommand("Update AcPOSCfgSysParam Set Remark = @Remark#s Where AcClientSocketID = @AcClientSocketID#s")
                    commandU.SetParameter("Remark", sServerInfo.ToString)
                    commandU.SetParameter("AcClientSocketID", AcClientSocketID)
                    commandU.ExecuteNonQueryCommand(eRscMaster)
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uploads every SysReportPath row (title, procedure name, report path) into the per-socket
    ''' copy, one execution per row.
    ''' </summary>
    Private Sub DoSyncSysReportPath(ByRef eRscMaster As SmartAccErrMsgList)
        Dim Command As New SmartSQLClientCommand("Select * from SysReportPath")
        Dim dt As DataTable = Command.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dt.Rows
            Application.DoEvents()
            Dim eScript As New Text.StringBuilder
            Dim Command2 As New SmartCommand("Exec pfSyncAcPOSConfigSysReportPathAddNewUpdateExists @AcClientSocketID#s, @Title#s, @SPName#s, @ReportPath#s")

            Command2.SetParameter("AcClientSocketID", AcClientSocketID)
            Command2.SetParameter("Title", DataRow("Title").ToString)
            Command2.SetParameter("SPName", DataRow("SPName").ToString)
            Command2.SetParameter("ReportPath", DataRow("ReportPath").ToString)
            eScript.AppendLine(Command2.GenerateScript(Command2.SQL, False))

            Dim eResult As New SmartAccErrMsgList
            Try
                Dim Command3 As New SmartCommand(eScript.ToString)
                Command3.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                eResult.Add(ex.ToString)
                eRscMaster.Add(eResult.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uploads each SysSetting row. The procedure's argument list is assembled piece by piece
    ''' because two optional tails are added only when the installed versions are new enough. The
    ''' placeholder text and the SetParameter calls are guarded by the same conditions, so the two
    ''' always match.
    ''' </summary>
    Private Sub DoSyncSysSetting(ByRef eRscMaster As SmartAccErrMsgList)
        Dim Command As New SmartSQLClientCommand("Select * from SysSetting")
        Dim dt As DataTable = Command.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dt.Rows
            Application.DoEvents()
            Dim eScript As New Text.StringBuilder
            Dim strQuery As New Text.StringBuilder
            ' Each fragment ends with a comma, or the next one starts with one, so the line breaks
            ' that AppendLine adds always fall between arguments.
            strQuery.AppendLine("Exec pfSyncAcPOSConfigSysSettingAddNewUpdateExists @AcClientSocketID#s, @DownCounter#s, @DownHost#s, @Downport#n, @DownDbName#s, @DownUserName#s, ")
            strQuery.AppendLine("@DownPassword#s, @UpCounter#s, @UpHost#s, @UpPort#n, @UpDbName#s, @UpUserName#s, @UpPassword#s, @KioskPassMain#s, @KioskPassExit#s, @IsRoundCent#s, ")
            strQuery.AppendLine("@IsPayPrintMulti#s, @IsTable#s, @IsWeighing#s, @WeightPrefixAmt#s, @WeightPrefixQty#s, @WeightAmtDec#n, @WeightPrefixFrom#n, @WeightPrefixTo#n, @WeightBarcodeFrom#n, ")
            strQuery.AppendLine("@WeightBarcodeTo#n, @WeightQtyAmtTo#n, @WeightQtyAmtFrom#n, @WeightQtyDec#n, @PwpIsAllowDiff#s, @PwpDiffQty#n, @PwpIsAllowSame#s, @Tax1#n, @HoldPrintMulti#s, ")
            strQuery.AppendLine("@HoldPrint#n, @Tax#n, @TaxType#n, @IsPromptHold#s, @Tax1TakeAway#s, @UserTime#n, @MemberTime#n, @TranTable#s, @ItemIncludeTax#s, @DrawerCreditCard#s, ")
            strQuery.AppendLine("@DrawerCashInOut#s, @DrawerCashCount#s, @DelHoldControl#s, @AlertPrice#s, @ValidateTable#s, @KitchenWaitTime#n, @KitchenProgressTime#n, @KitchenWaitLstPrint#s, ")
            strQuery.AppendLine("@KitchenPrgLstPrint#s, @KitchenWaitLstOrder#s, @AddUserToSM#s, @UserToSm#n, @QtyHoldControl#s, @DisplayLogo#s, @ScrollText#s, @IsCrCardDualReceipt#s, @ChgLastQtyControl#s, ")
            strQuery.AppendLine("@IsCtrlReserveTblBef#s, @IsCtrlReserveTblAft#s, @TimeReserveBef#n, @TimeReserveAft#n, @KitchenSendItemAfterPay#s, @MemPurQtyPerDay#n, @IsMemPurQtyPerDay#s, @IsAllowMemConTrx#s, ")
            strQuery.AppendLine("@IsAllowAuditTrack#s, @StockDisAllowZero#s, @iMemDiscNStkPromoType#n, @iMemDiscNPWPType#n, @sMemDiscNQtyDiscType#s, @sMemDiscNMixNMatchType#s, @sMemDiscNBuy1Free1Type#s, @iDrataZoVersion#n, ")
            strQuery.AppendLine("@IsKioskDisplayNotes#s, @KioskRefreshTime#n, @IsNewInstall#s, @IsVisibleButton#s, @iRefreshRetrieve#n, @sMsgMemDiscExMinPrice#s, @sUseMinPriceForMemDisc#s, @sCheckUserCreditOnHold#s, ")
            strQuery.AppendLine("@sCheckUserCredit#s, @iTypeCheckUserCredit#n, @DepositType#n, @sSMTrxType#n, @sSMItemPrompt#s, @sEnableMultiVoucher#s, @sAlertMemDateIsDue#s, @IsPax#s, @IsSalesPerson#s, ")
            strQuery.AppendLine("@IsGoSalesAfterSelectTable#s, @sOnGST#s, @dGSTPercent#n, @sCheckHoldSale#s, @sCheckClockOut#s, @sTrackNum#s, @sTrackStart#s, @sTrackEnd#s, @sTrackColumn#s, @sFieldSeparator#s, ")
            strQuery.AppendLine("@sOnlyAllowSwipe#s, @IsAllowRefundBill#s, @IsAllowZeroPayment#s, @IsAllowOutOfStockOrder#s, @sCreditCardStart#s, @sCreditCardEnd#s, @IsMaskCardNum#s, @sMTrackNum#s, @sMTrackStart#s, ")
            strQuery.AppendLine("@sMTrackEnd#s, @sMTrackColumn#s, @sMFieldSeparator#s, @sCreditCardColumn#s, @sCreditCardSeparator#s, @sUseDefaultDiscount#s, @IsForceDiscountReason#s, @BusinessCutOffTime#s, ")
            strQuery.AppendLine("@BusinessCutOffDate#s, @IsDivertPrinter#s, @CompulsoryCancelItemReason#s, @cardStartchar#s, @cardEndChar#s, @cardNumChar#s, @cardNameChar#s, @sManualReadFr#s, @sManualReadTo#s,  ")
            strQuery.AppendLine("@sMManualReadFr#s, @sMManualReadTo#s, @LoginBackgroundPicPath#s, @IsEnableCCTV#s, @CCTVIntegrationMethod#s, @CCTVMonitorFileName#s, @CCTVPrinterName#s, @PrintByQty#s, @InCardMechantId#s, ")
            strQuery.AppendLine("@IsBillDisc#s, @BillDiscExclItemDisc#s, @InCardMode#s, @InCardTransactionUrl#s, @IncardRegistrationUrl#s, @InCardTransactionUrlTest#s, @IncardRegistrationUrlTest#s, @IsAllowTradeIn#s, ")
            strQuery.AppendLine("@InCardTransactionUrlOther#s, @IsKeepIncompleteSales#s, @IsGstEnable#s, @GSTEffectiveDate#d, @IsTax1CompoundTax#s, ")
            strQuery.AppendLine("@GSTEffectiveToDate#d, @IsEnableSVT#s, @SVTEffectiveFromDate#d, @SVTEffectiveToDate#d, @IsEnableSLT#s, @SLTEffectiveFromDate#d, @SLTEffectiveToDate#d ")
            ' When the module version passes this string comparison, seven extra arguments are
            ' appended after the tax dates. The same test guards their SetParameter calls further
            ' down, so placeholders and values appear together.
            If SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                strQuery.AppendLine(", @Shoppe2GoTerminal#s, @AcStockIDShipping#s, @AcStockUOMIDShipping#s, @IsEnableShoppe2GoDeliveryApp#s, @Shoppe2GoIsAutoRefresh#s, @Shoppe2GoAutoRefreshIn#n, @Shoppe2GoAutoRefreshTimeFormat#s")
            End If
            ' Both version tests must pass for the e-invoice arguments. And evaluates both sides,
            ' which here only means both properties are read. The same pair of tests guards the
            ' matching SetParameter calls.
            If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0010" Then
                strQuery.AppendLine(", @IsEnableEInvoiceMYS#s, @EInvoiceMYSEffectiveFromDate#d, @EInvoiceMYSEffectiveToDate#d")
            End If

            ' The command is created only after the text is complete, so it sees every appended
            ' placeholder.
            Dim Command2 As New SmartCommand(strQuery.ToString)

            With Command2
                ' Each value is the column's ToString result; nulls become empty strings,
                ' including columns marked #n.
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("DownCounter", DataRow("DownCounter").ToString)
                .SetParameter("DownHost", DataRow("DownHost").ToString)
                .SetParameter("Downport", DataRow("Downport").ToString)
                .SetParameter("DownDbName", DataRow("DownDbName").ToString)
                .SetParameter("DownUserName", DataRow("DownUserName").ToString)
                .SetParameter("DownPassword", DataRow("DownPassword").ToString)
                .SetParameter("UpCounter", DataRow("UpCounter").ToString)
                .SetParameter("UpHost", DataRow("UpHost").ToString)
                .SetParameter("UpPort", DataRow("UpPort").ToString)
                .SetParameter("UpDbName", DataRow("UpDbName").ToString)
                .SetParameter("UpUserName", DataRow("UpUserName").ToString)
                .SetParameter("UpPassword", DataRow("UpPassword").ToString)
                .SetParameter("KioskPassMain", DataRow("KioskPassMain").ToString)
                .SetParameter("KioskPassExit", DataRow("KioskPassExit").ToString)
                .SetParameter("IsRoundCent", DataRow("IsRoundCent").ToString)
                .SetParameter("IsPayPrintMulti", DataRow("IsPayPrintMulti").ToString)
                .SetParameter("IsTable", DataRow("IsTable").ToString)
                .SetParameter("IsWeighing", DataRow("IsWeighing").ToString)
                .SetParameter("WeightPrefixAmt", DataRow("WeightPrefixAmt").ToString)
                .SetParameter("WeightPrefixQty", DataRow("WeightPrefixQty").ToString)
                .SetParameter("WeightAmtDec", DataRow("WeightAmtDec").ToString)
                .SetParameter("WeightPrefixFrom", DataRow("WeightPrefixFrom").ToString)
                .SetParameter("WeightPrefixTo", DataRow("WeightPrefixTo").ToString)
                .SetParameter("WeightBarcodeFrom", DataRow("WeightBarcodeFrom").ToString)
                .SetParameter("WeightBarcodeTo", DataRow("WeightBarcodeTo").ToString)
                .SetParameter("WeightQtyAmtTo", DataRow("WeightQtyAmtTo").ToString)
                .SetParameter("WeightQtyAmtFrom", DataRow("WeightQtyAmtFrom").ToString)
                .SetParameter("WeightQtyDec", DataRow("WeightQtyDec").ToString)
                .SetParameter("PwpIsAllowDiff", DataRow("PwpIsAllowDiff").ToString)
                .SetParameter("PwpDiffQty", DataRow("PwpDiffQty").ToString)
                .SetParameter("PwpIsAllowSame", DataRow("PwpIsAllowSame").ToString)
                .SetParameter("Tax1", DataRow("Tax1").ToString)
                .SetParameter("HoldPrintMulti", DataRow("HoldPrintMulti").ToString)
                .SetParameter("HoldPrint", DataRow("HoldPrint").ToString)
                .SetParameter("Tax", DataRow("Tax").ToString)
                .SetParameter("TaxType", DataRow("TaxType").ToString)
                .SetParameter("IsPromptHold", DataRow("IsPromptHold").ToString)
                .SetParameter("Tax1TakeAway", DataRow("Tax1TakeAway").ToString)
                .SetParameter("UserTime", DataRow("UserTime").ToString)
                .SetParameter("MemberTime", DataRow("MemberTime").ToString)
                .SetParameter("TranTable", DataRow("TranTable").ToString)
                .SetParameter("ItemIncludeTax", DataRow("ItemIncludeTax").ToString)
                .SetParameter("DrawerCreditCard", DataRow("DrawerCreditCard").ToString)
                .SetParameter("DrawerCashInOut", DataRow("DrawerCashInOut").ToString)
                .SetParameter("DrawerCashCount", DataRow("DrawerCashCount").ToString)
                .SetParameter("DelHoldControl", DataRow("DelHoldControl").ToString)
                .SetParameter("AlertPrice", DataRow("AlertPrice").ToString)
                .SetParameter("ValidateTable", DataRow("ValidateTable").ToString)
                .SetParameter("KitchenWaitTime", DataRow("KitchenWaitTime").ToString)
                .SetParameter("KitchenProgressTime", DataRow("KitchenProgressTime").ToString)
                .SetParameter("KitchenWaitLstPrint", DataRow("KitchenWaitLstPrint").ToString)
                .SetParameter("KitchenPrgLstPrint", DataRow("KitchenPrgLstPrint").ToString)
                .SetParameter("KitchenWaitLstOrder", DataRow("KitchenWaitLstOrder").ToString)
                .SetParameter("AddUserToSM", DataRow("AddUserToSM").ToString)
                .SetParameter("UserToSm", DataRow("UserToSm").ToString)
                .SetParameter("QtyHoldControl", DataRow("QtyHoldControl").ToString)
                .SetParameter("DisplayLogo", DataRow("DisplayLogo").ToString)
                .SetParameter("ScrollText", DataRow("ScrollText").ToString)
                .SetParameter("IsCrCardDualReceipt", DataRow("IsCrCardDualReceipt").ToString)
                .SetParameter("ChgLastQtyControl", DataRow("ChgLastQtyControl").ToString)
                .SetParameter("IsCtrlReserveTblBef", DataRow("IsCtrlReserveTblBef").ToString)
                .SetParameter("IsCtrlReserveTblAft", DataRow("IsCtrlReserveTblAft").ToString)
                .SetParameter("TimeReserveBef", DataRow("TimeReserveBef").ToString)
                .SetParameter("TimeReserveAft", DataRow("TimeReserveAft").ToString)
                .SetParameter("KitchenSendItemAfterPay", DataRow("KitchenSendItemAfterPay").ToString)
                .SetParameter("MemPurQtyPerDay", DataRow("MemPurQtyPerDay").ToString)
                .SetParameter("IsMemPurQtyPerDay", DataRow("IsMemPurQtyPerDay").ToString)
                .SetParameter("IsAllowMemConTrx", DataRow("IsAllowMemConTrx").ToString)
                .SetParameter("IsAllowAuditTrack", DataRow("IsAllowAuditTrack").ToString)
                .SetParameter("StockDisAllowZero", DataRow("StockDisAllowZero").ToString)
                .SetParameter("iMemDiscNStkPromoType", DataRow("iMemDiscNStkPromoType").ToString)
                .SetParameter("iMemDiscNPWPType", DataRow("iMemDiscNPWPType").ToString)
                .SetParameter("sMemDiscNQtyDiscType", DataRow("sMemDiscNQtyDiscType").ToString)
                .SetParameter("sMemDiscNMixNMatchType", DataRow("sMemDiscNMixNMatchType").ToString)
                .SetParameter("sMemDiscNBuy1Free1Type", DataRow("sMemDiscNBuy1Free1Type").ToString)
                .SetParameter("iDrataZoVersion", DataRow("iDrataZoVersion").ToString)
                .SetParameter("IsKioskDisplayNotes", DataRow("IsKioskDisplayNotes").ToString)
                .SetParameter("KioskRefreshTime", DataRow("KioskRefreshTime").ToString)
                .SetParameter("IsNewInstall", DataRow("IsNewInstall").ToString)
                .SetParameter("IsVisibleButton", DataRow("IsVisibleButton").ToString)
                .SetParameter("iRefreshRetrieve", DataRow("iRefreshRetrieve").ToString)
                .SetParameter("sMsgMemDiscExMinPrice", DataRow("sMsgMemDiscExMinPrice").ToString)
                .SetParameter("sUseMinPriceForMemDisc", DataRow("sUseMinPriceForMemDisc").ToString)
                .SetParameter("sCheckUserCreditOnHold", DataRow("sCheckUserCreditOnHold").ToString)
                .SetParameter("sCheckUserCredit", DataRow("sCheckUserCredit").ToString)
                .SetParameter("iTypeCheckUserCredit", DataRow("iTypeCheckUserCredit").ToString)
                .SetParameter("DepositType", DataRow("DepositType").ToString)
                .SetParameter("sSMTrxType", DataRow("sSMTrxType").ToString)
                .SetParameter("sSMItemPrompt", DataRow("sSMItemPrompt").ToString)
                .SetParameter("sEnableMultiVoucher", DataRow("sEnableMultiVoucher").ToString)
                .SetParameter("sAlertMemDateIsDue", DataRow("sAlertMemDateIsDue").ToString)
                .SetParameter("IsPax", DataRow("IsPax").ToString)
                .SetParameter("IsSalesPerson", DataRow("IsSalesPerson").ToString)
                .SetParameter("IsGoSalesAfterSelectTable", DataRow("IsGoSalesAfterSelectTable").ToString)
                .SetParameter("sOnGST", DataRow("sOnGST").ToString)
                .SetParameter("dGSTPercent", DataRow("dGSTPercent").ToString)
                .SetParameter("sCheckHoldSale", DataRow("sCheckHoldSale").ToString)
                .SetParameter("sCheckClockOut", DataRow("sCheckClockOut").ToString)
                .SetParameter("sTrackNum", DataRow("sTrackNum").ToString)
                .SetParameter("sTrackStart", DataRow("sTrackStart").ToString)
                .SetParameter("sTrackEnd", DataRow("sTrackEnd").ToString)
                .SetParameter("sTrackColumn", DataRow("sTrackColumn").ToString)
                .SetParameter("sFieldSeparator", DataRow("sFieldSeparator").ToString)
                .SetParameter("sOnlyAllowSwipe", DataRow("sOnlyAllowSwipe").ToString)
                .SetParameter("IsAllowRefundBill", DataRow("IsAllowRefundBill").ToString)
                .SetParameter("IsAllowZeroPayment", DataRow("IsAllowZeroPayment").ToString)
                .SetParameter("IsAllowOutOfStockOrder", DataRow("IsAllowOutOfStockOrder").ToString)
                .SetParameter("sCreditCardStart", DataRow("sCreditCardStart").ToString)
                .SetParameter("sCreditCardEnd", DataRow("sCreditCardEnd").ToString)
                .SetParameter("IsMaskCardNum", DataRow("IsMaskCardNum").ToString)
                .SetParameter("sMTrackNum", DataRow("sMTrackNum").ToString)
                .SetParameter("sMTrackStart", DataRow("sMTrackStart").ToString)
                .SetParameter("sMTrackEnd", DataRow("sMTrackEnd").ToString)
                .SetParameter("sMTrackColumn", DataRow("sMTrackColumn").ToString)
                .SetParameter("sMFieldSeparator", DataRow("sMFieldSeparator").ToString)
                .SetParameter("sCreditCardColumn", DataRow("sCreditCardColumn").ToString)
                .SetParameter("sCreditCardSeparator", DataRow("sCreditCardSeparator").ToString)
                .SetParameter("sUseDefaultDiscount", DataRow("sUseDefaultDiscount").ToString)
                .SetParameter("IsForceDiscountReason", DataRow("IsForceDiscountReason").ToString)
                .SetParameter("BusinessCutOffTime", DataRow("BusinessCutOffTime").ToString)
                .SetParameter("BusinessCutOffDate", DataRow("BusinessCutOffDate").ToString)
                .SetParameter("IsDivertPrinter", DataRow("IsDivertPrinter").ToString)
                .SetParameter("CompulsoryCancelItemReason", DataRow("CompulsoryCancelItemReason").ToString)
                .SetParameter("cardStartchar", DataRow("cardStartchar").ToString)
                .SetParameter("cardEndChar", DataRow("cardEndChar").ToString)
                .SetParameter("cardNumChar", DataRow("cardNumChar").ToString)
                .SetParameter("cardNameChar", DataRow("cardNameChar").ToString)
                .SetParameter("sManualReadFr", DataRow("sManualReadFr").ToString)
                .SetParameter("sManualReadTo", DataRow("sManualReadTo").ToString)
                .SetParameter("sMManualReadFr", DataRow("sMManualReadFr").ToString)
                .SetParameter("sMManualReadTo", DataRow("sMManualReadTo").ToString)
                .SetParameter("LoginBackgroundPicPath", DataRow("LoginBackgroundPicPath").ToString)
                .SetParameter("IsEnableCCTV", DataRow("IsEnableCCTV").ToString)
                .SetParameter("CCTVIntegrationMethod", DataRow("CCTVIntegrationMethod").ToString)
                .SetParameter("CCTVMonitorFileName", DataRow("CCTVMonitorFileName").ToString)
                .SetParameter("CCTVPrinterName", DataRow("CCTVPrinterName").ToString)
                .SetParameter("PrintByQty", DataRow("PrintByQty").ToString)
                .SetParameter("InCardMechantId", DataRow("InCardMechantId").ToString)
                .SetParameter("IsBillDisc", DataRow("IsBillDisc").ToString)
                .SetParameter("BillDiscExclItemDisc", DataRow("BillDiscExclItemDisc").ToString)
                .SetParameter("InCardMode", DataRow("InCardMode").ToString)
                .SetParameter("InCardTransactionUrl", DataRow("InCardTransactionUrl").ToString)
                .SetParameter("IncardRegistrationUrl", DataRow("IncardRegistrationUrl").ToString)
                .SetParameter("InCardTransactionUrlTest", DataRow("InCardTransactionUrlTest").ToString)
                .SetParameter("IncardRegistrationUrlTest", DataRow("IncardRegistrationUrlTest").ToString)
                .SetParameter("IsAllowTradeIn", DataRow("IsAllowTradeIn").ToString)
                .SetParameter("InCardTransactionUrlOther", DataRow("InCardTransactionUrlOther").ToString)
                .SetParameter("IsKeepIncompleteSales", DataRow("IsKeepIncompleteSales").ToString)
                .SetParameter("IsGSTEnable", DataRow("IsGSTEnable").ToString)
                ' The effective-from date is passed as the column's text, while the effective-to
                ' date below goes through a null check and a conversion.
                .SetParameter("GSTEffectiveDate", DataRow("GSTEffectiveDate").ToString)
                .SetParameter("IsTax1CompoundTax", DataRow("IsTax1CompoundTax").ToString)
                ' A null GSTEffectiveToDate is replaced with a far-future date, so the range is
                ' sent as open-ended instead of failing the conversion.
                If IsDBNull(DataRow("GSTEffectiveToDate")) Then

                    .SetParameter("GSTEffectiveToDate", New Date(3000, 1, 1))

                Else
                    .SetParameter("GSTEffectiveToDate", Convert.ToDateTime(DataRow("GSTEffectiveToDate")))
                End If
                .SetParameter("IsEnableSVT", DataRow("IsEnableSVT").ToString)
                ' The SVT and SLT date columns are converted without a null check, so they are
                ' expected to hold dates.
                .SetParameter("SVTEffectiveFromDate", Convert.ToDateTime(DataRow("SVTEffectiveFromDate")))
                .SetParameter("SVTEffectiveToDate", Convert.ToDateTime(DataRow("SVTEffectiveToDate")))
                .SetParameter("IsEnableSLT", DataRow("IsEnableSLT").ToString)
                .SetParameter("SLTEffectiveFromDate", Convert.ToDateTime(DataRow("SLTEffectiveFromDate")))
                .SetParameter("SLTEffectiveToDate", Convert.ToDateTime(DataRow("SLTEffectiveToDate")))
                ' Mirrors the placeholder guard above. If only one of the two tests were changed,
                ' the statement and its values would go out of step.
                If SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                    .SetParameter("Shoppe2GoTerminal", DataRow("Shoppe2GoTerminal").ToString)
                    .SetParameter("AcStockIDShipping", DataRow("AcStockIDShipping").ToString)
                    .SetParameter("AcStockUOMIDShipping", DataRow("AcStockUOMIDShipping").ToString)
                    .SetParameter("IsEnableShoppe2GoDeliveryApp", DataRow("IsEnableShoppe2GoDeliveryApp").ToString)
                    .SetParameter("Shoppe2GoIsAutoRefresh", DataRow("Shoppe2GoIsAutoRefresh").ToString)
                    ' This value is converted to an integer, so the column must hold a number; a
                    ' null or non-numeric value throws outside the per-row Try.
                    .SetParameter("Shoppe2GoAutoRefreshIn", Convert.ToInt32(DataRow("Shoppe2GoAutoRefreshIn")))
                    .SetParameter("Shoppe2GoAutoRefreshTimeFormat", DataRow("Shoppe2GoAutoRefreshTimeFormat").ToString)
                End If
                ' The e-invoice values are set only under the same double version test that added
                ' their placeholders.
                If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0010" Then
                    .SetParameter("IsEnableEInvoiceMYS", DataRow("IsEnableEInvoiceMYS").ToString)
                    .SetParameter("EInvoiceMYSEffectiveFromDate", Convert.ToDateTime(DataRow("EInvoiceMYSEffectiveFromDate")))
                    .SetParameter("EInvoiceMYSEffectiveToDate", Convert.ToDateTime(DataRow("EInvoiceMYSEffectiveToDate")))
                End If
            End With

            ' The rendered statement for this row is executed on its own, as in the other steps.
            eScript.AppendLine(Command2.GenerateScript(Command2.SQL, False))

            Dim eResult As New SmartAccErrMsgList
            Try
                Dim Command3 As New SmartCommand(eScript.ToString)
                Command3.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                eResult.Add(ex.ToString)
                eRscMaster.Add(eResult.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uploads only the newest counter history row, chosen by CounterOpenTime descending. An empty
    ''' table means no call is made.
    ''' </summary>
    Private Sub DoSyncSysTerminalCounterHist(ByRef eRscMaster As SmartAccErrMsgList)
        Dim Command As New SmartSQLClientCommand("Select Top 1 * from SysTerminalCounterHist ORDER BY CounterOpenTime Desc")
        Dim dt As DataTable = Command.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dt.Rows
            Application.DoEvents()
            Dim eScript As New Text.StringBuilder
            Dim Command2 As New SmartCommand("Exec pfSyncAcPOSConfigSysTerminalCounterHistAddNewUpdateExists @AcClientSocketID#s, @Terminal#s, @sCounterStatus#s" &
                                             ", @CounterOpenBy#s, @CounterOpenTime#t, @CounterCloseBy#s, @CounterCloseTime#t, @CounterOpenAmount#n")
            Command2.SetParameter("AcClientSocketID", AcClientSocketID)
            Command2.SetParameter("Terminal", DataRow("Terminal").ToString)
            Command2.SetParameter("sCounterStatus", DataRow("sCounterStatus").ToString)
            Command2.SetParameter("CounterOpenBy", DataRow("CounterOpenBy").ToString)
            ' Open and close times are passed as text even though their placeholders carry the #t
            ' marker.
            Command2.SetParameter("CounterOpenTime", DataRow("CounterOpenTime").ToString)
            Command2.SetParameter("CounterCloseBy", DataRow("CounterCloseBy").ToString)
            Command2.SetParameter("CounterCloseTime", DataRow("CounterCloseTime").ToString)
            Command2.SetParameter("CounterOpenAmount", DataRow("CounterOpenAmount").ToString)
            eScript.AppendLine(Command2.GenerateScript(Command2.SQL, False))

            Dim eResult As New SmartAccErrMsgList
            Try
                Dim Command3 As New SmartCommand(eScript.ToString)
                Command3.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                eResult.Add(ex.ToString)
                eRscMaster.Add(eResult.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uploads each SysTerminalSetting row with its display, drawer, payment-port and printing
    ''' settings. The argument list gets an optional tail on newer versions, guarded the same way as
    ''' in the settings step.
    ''' </summary>
    Private Sub DoSyncSysTerminalSetting(ByRef eRscMaster As SmartAccErrMsgList)
        Dim Command As New SmartSQLClientCommand("Select * from SysTerminalSetting")
        Dim dt As DataTable = Command.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dt.Rows
            Application.DoEvents()
            Dim eScript As New Text.StringBuilder

            ' The builder starts with the base argument list. The optional tail below begins with
            ' a comma, so it continues the same argument list.
            Dim strQuery As New Text.StringBuilder("Exec pfSyncAcPOSConfigSysTerminalSettingAddNewUpdateExists @AcClientSocketID#s, @Terminal#s, @IsDescription1#s, @IsPayClose#s" &
                                                   ", @JobNo#s, @IsLinkDrawer#s, @DrawerPort#s, @DrawerCommand#s, @IsLinkDisplay#s, @Display1#s, @Display2#s, @DisplayReset#n" &
                                                   ", @DisplayClose1#s, @DisplayClose2#s, @DisplayPort#s, @ReceiptPrinting#n, @StartupScreen#n, @ShutDownWin#s, @Menu#s, @OpeningAmt#n" &
                                                   ", @AutoLockUser#s, @IsRetail#s, @Printer#s, @IsLinkScreenDisplay#s, @DisPlayPosition#n, @IsScanPrintCut#s, @ScanPaperFeed#n" &
                                                   ", @TimeAttendLoginPwdType#s, @IsAdvTimeAttendType#s, @IsKioskVisibleQty#s, @sDisplayManualSetting#s" &
                                                   ", @sDisplayBaudRate#s, @sDisplayDataBit#s, @sDisplayStopBit#s, @GHLIsLink#s, @GHLComPortName#s, @GHLComPortBaudRate#s" &
                                                   ", @GHLComPortDataBits#s, @GHLComPortStopBits#s, @GHLComPortParity#s, @GHLComPortFlowControl#s, @GHLBankCharges#n" &
                                                   ", @GHLTransactionResponseTimeOut#n, @sPromptMultiReceiptRep#s, @sIsUseFloorPlan#s, @sIsUseOpenCounter#s" &
                                                   ", @sIsOpenDrawerAfterOpen#s, @sIsOpenDrawerAfterClose#s, @sIsPrintDailySummary#s, @sIsPrintDailyDetail#s" &
                                                   ", @iDailyDetailOrderBy#n, @iDailyDetailThenBy#n, @sIsPrintDailyCollection#s, @sIsPrintRefund#s, @sIsPrintDepositCollection#s" &
                                                   ", @sIsUseCashCount#s, @sIsPrintCashCount#s, @sCounterStatus#s, @CounterOpenBy#s, @CounterOpenTime#t, @CounterCloseBy#s" &
                                                   ", @CounterCloseTime#t, @CounterOpenAmount#n, @IsForceCashCount#s, @CounterPrefix#s, @sIsPrintEOD#s, @InCardTerminalId#s" &
                                                   ", @InCardSecureCode#s, @sDisplayParity#s, @InCardMacAddress#s, @MifareComPortName#s, @DisplayLine1#s, @DisplayLine2#s")

            ' Check if POS version is >= 2024.2 Build 0000 and DynaMod version is >= 2025.1 Build 0000 Hotfix 0010
            If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0010" Then
                ' The tail is appended only under the double version test, and the same test
                ' guards ProgramName and ProgramParamValue below.
                strQuery.AppendLine(", @ProgramName#s, @ProgramParamValue#s")
            End If
            Dim Command2 As New SmartCommand(strQuery.ToString)

            With Command2
                ' Values are taken as text from the row, so nulls become empty strings.
                .SetParameter("AcClientSocketID", AcClientSocketID)
                .SetParameter("Terminal", DataRow("Terminal").ToString)
                .SetParameter("IsDescription1", DataRow("IsDescription1").ToString)
                .SetParameter("IsPayClose", DataRow("IsPayClose").ToString)
                .SetParameter("JobNo", DataRow("JobNo").ToString)
                .SetParameter("IsLinkDrawer", DataRow("IsLinkDrawer").ToString)
                .SetParameter("DrawerPort", DataRow("DrawerPort").ToString)
                .SetParameter("DrawerCommand", DataRow("DrawerCommand").ToString)
                .SetParameter("IsLinkDisplay", DataRow("IsLinkDisplay").ToString)
                .SetParameter("Display1", DataRow("Display1").ToString)
                .SetParameter("Display2", DataRow("Display2").ToString)
                .SetParameter("DisplayReset", DataRow("DisplayReset").ToString)
                .SetParameter("DisplayClose1", DataRow("DisplayClose1").ToString)
                .SetParameter("DisplayClose2", DataRow("DisplayClose2").ToString)
                .SetParameter("DisplayPort", DataRow("DisplayPort").ToString)
                .SetParameter("ReceiptPrinting", DataRow("ReceiptPrinting").ToString)
                .SetParameter("StartupScreen", DataRow("StartupScreen").ToString)
                .SetParameter("ShutDownWin", DataRow("ShutDownWin").ToString)
                .SetParameter("Menu", DataRow("Menu").ToString)
                .SetParameter("OpeningAmt", DataRow("OpeningAmt").ToString)
                .SetParameter("AutoLockUser", DataRow("AutoLockUser").ToString)
                .SetParameter("IsRetail", DataRow("IsRetail").ToString)
                .SetParameter("Printer", DataRow("Printer").ToString)
                .SetParameter("IsLinkScreenDisplay", DataRow("IsLinkScreenDisplay").ToString)
                .SetParameter("DisPlayPosition", DataRow("DisPlayPosition").ToString)
                .SetParameter("IsScanPrintCut", DataRow("IsScanPrintCut").ToString)
                .SetParameter("ScanPaperFeed", DataRow("ScanPaperFeed").ToString)
                .SetParameter("TimeAttendLoginPwdType", DataRow("TimeAttendLoginPwdType").ToString)
                .SetParameter("IsAdvTimeAttendType", DataRow("IsAdvTimeAttendType").ToString)
                .SetParameter("IsKioskVisibleQty", DataRow("IsKioskVisibleQty").ToString)
                .SetParameter("sDisplayManualSetting", DataRow("sDisplayManualSetting").ToString)
                .SetParameter("sDisplayBaudRate", DataRow("sDisplayBaudRate").ToString)
                .SetParameter("sDisplayDataBit", DataRow("sDisplayDataBit").ToString)
                .SetParameter("sDisplayStopBit", DataRow("sDisplayStopBit").ToString)
                .SetParameter("GHLIsLink", DataRow("GHLIsLink").ToString)
                .SetParameter("GHLComPortName", DataRow("GHLComPortName").ToString)
                .SetParameter("GHLComPortBaudRate", DataRow("GHLComPortBaudRate").ToString)
                .SetParameter("GHLComPortDataBits", DataRow("GHLComPortDataBits").ToString)
                .SetParameter("GHLComPortStopBits", DataRow("GHLComPortStopBits").ToString)
                .SetParameter("GHLComPortParity", DataRow("GHLComPortParity").ToString)
                .SetParameter("GHLComPortFlowControl", DataRow("GHLComPortFlowControl").ToString)
                .SetParameter("GHLBankCharges", DataRow("GHLBankCharges").ToString)
                .SetParameter("GHLTransactionResponseTimeOut", DataRow("GHLTransactionResponseTimeOut").ToString)
                .SetParameter("sPromptMultiReceiptRep", DataRow("sPromptMultiReceiptRep").ToString)
                .SetParameter("sIsUseFloorPlan", DataRow("sIsUseFloorPlan").ToString)
                .SetParameter("sIsUseOpenCounter", DataRow("sIsUseOpenCounter").ToString)
                .SetParameter("sIsOpenDrawerAfterOpen", DataRow("sIsOpenDrawerAfterOpen").ToString)
                .SetParameter("sIsOpenDrawerAfterClose", DataRow("sIsOpenDrawerAfterClose").ToString)
                .SetParameter("sIsPrintDailySummary", DataRow("sIsPrintDailySummary").ToString)
                .SetParameter("sIsPrintDailyDetail", DataRow("sIsPrintDailyDetail").ToString)
                .SetParameter("iDailyDetailOrderBy", DataRow("iDailyDetailOrderBy").ToString)
                .SetParameter("iDailyDetailThenBy", DataRow("iDailyDetailThenBy").ToString)
                .SetParameter("sIsPrintDailyCollection", DataRow("sIsPrintDailyCollection").ToString)
                .SetParameter("sIsPrintRefund", DataRow("sIsPrintRefund").ToString)
                .SetParameter("sIsPrintDepositCollection", DataRow("sIsPrintDepositCollection").ToString)
                .SetParameter("sIsUseCashCount", DataRow("sIsUseCashCount").ToString)
                .SetParameter("sIsPrintCashCount", DataRow("sIsPrintCashCount").ToString)
                .SetParameter("sCounterStatus", DataRow("sCounterStatus").ToString)
                .SetParameter("CounterOpenBy", DataRow("CounterOpenBy").ToString)
                ' Counter times are passed as the column's text even though their placeholders
                ' carry the #t marker.
                .SetParameter("CounterOpenTime", DataRow("CounterOpenTime").ToString)
                .SetParameter("CounterCloseBy", DataRow("CounterCloseBy").ToString)
                .SetParameter("CounterCloseTime", DataRow("CounterCloseTime").ToString)
                .SetParameter("CounterOpenAmount", DataRow("CounterOpenAmount").ToString)
                .SetParameter("IsForceCashCount", DataRow("IsForceCashCount").ToString)
                .SetParameter("CounterPrefix", DataRow("CounterPrefix").ToString)
                .SetParameter("sIsPrintEOD", DataRow("sIsPrintEOD").ToString)
                .SetParameter("InCardTerminalId", DataRow("InCardTerminalId").ToString)
                .SetParameter("InCardSecureCode", DataRow("InCardSecureCode").ToString)
                .SetParameter("sDisplayParity", DataRow("sDisplayParity").ToString)
                .SetParameter("InCardMacAddress", DataRow("InCardMacAddress").ToString)
                .SetParameter("MifareComPortName", DataRow("MifareComPortName").ToString)
                .SetParameter("DisplayLine1", DataRow("DisplayLine1").ToString)
                .SetParameter("DisplayLine2", DataRow("DisplayLine2").ToString)

                ' Check if POS version is >= 2024.2 Build 0000 and DynaMod version is >= 2025.1 Build 0000 Hotfix 0010
                If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0010" Then
                    ' Set only when the matching placeholders were added above.
                    .SetParameter("ProgramName", DataRow("ProgramName").ToString)
                    .SetParameter("ProgramParamValue", DataRow("ProgramParamValue").ToString)
                End If
            End With


            ' Each terminal row is rendered and executed separately, so one terminal's failure
            ' does not block the others.
            eScript.AppendLine(Command2.GenerateScript(Command2.SQL, False))

            Dim eResult As New SmartAccErrMsgList
            Try
                Dim Command3 As New SmartCommand(eScript.ToString)
                Command3.ExecuteNonQueryCommand(eRscMaster)
            Catch ex As Exception
                eResult.Add(ex.ToString)
                eRscMaster.Add(eResult.Text)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Mirrors POS server connection details in two phases. First, rows returned by
    ''' pfSyncAcClientSocketPOSServerSelect update the matching AcClientSocket records, and each row
    ''' that updated without error is marked synced. Then every AcClientSocket record of this
    ''' machine's location is pushed back through an add-or-update procedure. Errors from both
    ''' phases go into eRscMaster.
    ''' </summary>
    Private Sub DoSyncAcClientSocketPOSServerInfo(ByRef eRscMaster As SmartAccErrMsgList)
        ' The location ID is read first, but only the second phase uses it.
        Dim AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        Dim Command As New SmartSQLClientCommand("EXEC pfSyncAcClientSocketPOSServerSelect")
        ' The result is kept in the field dtServerData rather than a local variable, so it stays
        ' available on the instance after this method returns.
        dtServerData = Command.ExecuteDataTable(eRscMaster)

        '------- Begin Backend ServerInfo to POSCfg -------
        For Each DataRow As DataRow In dtServerData.Rows
            Application.DoEvents()
            ' The socket ID comes from each source row, so this phase can update any socket's
            ' record, not only this client's own AcClientSocketID.
            Dim AcSocketID As String = DataRow("AcClientSocketID").ToString
            Dim eScript As New Text.StringBuilder
            Dim Command2 As New SmartCommand("UPDATE AcClientSocket SET IsPOSServer = @IsPOSServer#s, POSDatabaseInstance = @POSDatabaseInstance#s" &
                                             ", POSDatabaseName = @POSDatabaseName#s, POSDatabaseUserName = @POSDatabaseUserName#s, POSDatabasePassword = @POSDatabasePassword#s, TerminalID=@TerminalID#s WHERE AcClientSocketID = @AcClientSocketID#s")
            Command2.SetParameter("AcClientSocketID", AcSocketID)
            Command2.SetParameter("IsPOSServer", DataRow("IsPOSServer").ToString)
            Command2.SetParameter("POSDatabaseInstance", DataRow("POSDatabaseInstance").ToString)
            Command2.SetParameter("POSDatabaseName", DataRow("POSDatabaseName").ToString)
            Command2.SetParameter("POSDatabaseUserName", DataRow("POSDatabaseUserName").ToString)
            Command2.SetParameter("POSDatabasePassword", DataRow("POSDatabasePassword").ToString)
            Command2.SetParameter("TerminalID", DataRow("TerminalID").ToString)
            ' A fresh builder per row keeps each update separate, so the sync mark below applies
            ' to one row at a time.
            eScript.AppendLine(Command2.GenerateScript(False))

            Dim eResult As New SmartAccErrMsgList
            Try
                Dim sm As New SmartCommand(eScript.ToString)
                ' The error count is read just before the update so that errors already in
                ' eRscMaster from earlier steps or rows are excluded from the check below.
                Dim vErrCountBefore As Integer = eRscMaster.Count
                sm.ExecuteNonQueryCommand(eRscMaster)
                ' The row is marked as synced only when its own update added no error to
                ' eRscMaster.
                If eRscMaster.Count = vErrCountBefore Then
                    Dim Command3 As New SmartCommand("Exec pfSyncAcClientSocketPOSServerUpdateSync @AcClientSocketID#s")
                    Command3.SetParameter("AcClientSocketID", AcSocketID)
                    ' Result blocks until the asynchronous call completes, so eResult holds that
                    ' call's errors before they are copied and before the next row starts.
                    eResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(Command3.GenerateScript(False)).Result
                    If eResult.Count > 0 Then eRscMaster.Add(eResult.Text)
                End If
            Catch ex As Exception
                ' A thrown exception also skips the sync mark for this row, since the mark comes
                ' after the update inside the same Try.
                eResult.Add(ex.ToString)
                eRscMaster.Add(eResult.Text)
            End Try
        Next

        'Begin ServerInfo to AcClientSocket and PosCfgAcClientSocket
        Dim CommandAcSocketPos As New SmartCommand("SELECT AcClientSocketID, AcLocationID, TerminalID, IsPOSServer, POSDatabaseInstance, POSDatabaseName, POSDatabaseUserName, POSDatabasePassword FROM AcClientSocket WHERE AcLocationID = @AcLocationID#s")
        ' Selects every socket record of this location, including records that the first phase
        ' just updated.
        CommandAcSocketPos.SetParameter("AcLocationID", AcLocationID)
        Dim dtAcSocketPos As DataTable
        ' Errors from this read go to eRscMaster, and the loop then runs over whatever rows the
        ' returned table holds.
        dtAcSocketPos = CommandAcSocketPos.ExecuteDataTable(eRscMaster)

        For Each DataRow As DataRow In dtAcSocketPos.Rows
            ' Each location record is passed with all its connection fields to an add-or-update
            ' procedure on the SmartSQLClientCommand side.
            Dim Command3 As New SmartSQLClientCommand("pfSyncAcClientSocketPOSServerAddNewUpdateExists @AcClientSocketID#s, @AcLocationID#s, @TerminalID#s, @IsPOSServer#s, @POSDatabaseInstance#s, @POSDatabaseName#s, @POSDatabaseUserName#s, @POSDatabasePassword#s ")
            Command3.SetParameter("AcClientSocketID", DataRow("AcClientSocketID").ToString)
            Command3.SetParameter("AcLocationID", DataRow("AcLocationID").ToString)
            Command3.SetParameter("TerminalID", DataRow("TerminalID").ToString)
            Command3.SetParameter("IsPOSServer", DataRow("IsPOSServer").ToString)
            Command3.SetParameter("POSDatabaseInstance", DataRow("POSDatabaseInstance").ToString)
            Command3.SetParameter("POSDatabaseName", DataRow("POSDatabaseName").ToString)
            Command3.SetParameter("POSDatabaseUserName", DataRow("POSDatabaseUserName").ToString)
            Command3.SetParameter("POSDatabasePassword", DataRow("POSDatabasePassword").ToString)
            ' 2.	Get Cost to LocationID isPOSServer Y in Sale DB and write to AcClientSocket and PosCfgAcClientSocket
            Dim sp As New SmartAccErrMsgList
            ' Errors reported into the local list sp are copied into eRscMaster as one text entry
            ' per socket record.
            Command3.ExecuteNonQueryCommandAsync(sp)
            If sp.Count > 0 Then eRscMaster.Add(sp.Text)
        Next
    End Sub

End Class
