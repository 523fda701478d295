' Schedules and switches off the screen's sync components, which are the form fields named
' myCli9xxxxSync..., and handles the form's open and close. Two batch methods mark each eligible
' component for a manual run ten seconds ahead, and the two buttons call them and then show the
' sync process tab. Nothing here runs a sync itself; the work is requested only by writing each
' component's Process... members. On Shown the screen runs its setup calls, turns off every
' component's settings and only then sets IsFormOpened. On closing it clears that flag before
' setting every component's EnabledSyncThreadToken to False.
Imports SmartAccLibrary
Imports SmartAccLibrary.BOClientLibrary
Imports SmartIMSClientSocket.SmartSyncControl
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.Common
Imports RemObjects.SDK
Imports System.IO.Compression
Imports Newtonsoft.Json

Partial Public Class cli40040DownloadUpload
    Inherits smartScreenBase

    ''' <summary>
    ''' Requests a manual run from the components in the upload group. A component qualifies only
    ''' when it is idle and auto-run is on, so a running or disabled one is left as it is and this
    ''' call is ignored for it. The same four-line pattern repeats per component, so adding a
    ''' component to this group means copying one whole With block.
    ''' </summary>
    Private Sub ProcessAllUploadsNow()
        ' In VB, Not binds tighter than And, and the comparison binds tighter still, so this reads
        ' as (Not running) And (auto-run = True). And does not short-circuit, so both properties
        ' are read even when the first is already False. Example: running = True gives False
        ' straight away, so nothing is written; running = False with auto-run = False is also
        ' skipped.
        With myCli90130SyncTimeAttendance
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                ' Clearing ProcessIsDownloadAll means a button-triggered run never asks for the
                ' download-all mode, even if an earlier run had set it.
                .ProcessIsDownloadAll = False
                ' Now is local time, read again in each block, so each component gets its own
                ' deadline. Example: a click at 14:00:00.000 sets 14:00:10.000 here, and blocks
                ' further down may get a few milliseconds later. Because of the ten-second offset
                ' the run starts later and not at once.
                .ProcessNextRunTime = Now.AddSeconds(10)
                ' Marks the run as user-requested, so the component can tell it apart from a
                ' scheduled run, in the same way as every other block here.
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' The cash count component sits in this upload group only. The update method below has no
        ' block for it.
        With myCli90150SyncCashCount
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90140SyncCashSales
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' Staff meal is another upload-only component. Its conditions and values are the same as
        ' in the blocks above.
        With myCli90170SyncStaffMeal
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' The POS user component also appears in ProcessAllUpdatesNow, so both buttons can
        ' schedule it. A second click within ten seconds, while it is still idle, simply moves its
        ' deadline to ten seconds after that click.
        With myCli90100SyncPOSUser
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' Member is also in both groups. Like POS user, the later of the two button clicks sets
        ' its next run time.
        With myCli90110SyncMember
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' Confirm sales is only in the upload group.
        With myCli90190SyncConfirmSales
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' Voucher is scheduled by both batch methods.
        With myCli90200SyncVoucher
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90220SyncPOSConfiguration
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' Salesman is the fifth component that both groups share, after time attendance, POS user,
        ' member and voucher.
        With myCli90230SyncSalesman
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90380SyncPOSLogCreditCard
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90390SyncPOSLogRazerRMS
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' Terminal shift, the data backup below and the Xilnex sales submit at the end of this
        ' method are upload-only. Their blocks follow the same rule: skip if running or if
        ' auto-run is off.
        With myCli90420SyncPOSTerminalShift
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90440SyncPOSDataBackup
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' This is the last block of the upload group. Fifteen components are checked in total, and
        ' a component that is not listed here is not affected by the upload button.
        With myCli90450SyncXilnexSalesSubmit
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
    End Sub

    ''' <summary>
    ''' Requests a manual run from the components in the update group, using the same eligibility
    ''' test and the same three writes as ProcessAllUploadsNow. A component already running keeps
    ''' its current run and is not queued again. The block order only sets the order of the writes,
    ''' and so the tiny differences between the deadlines.
    ''' </summary>
    Private Sub ProcessAllUpdatesNow()
        ' Discount type is the first of the update group's blocks, which mostly follow the numeric
        ' order of the field names.
        With myCli90010SyncDiscountType
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90020SyncPaymentType
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90030SyncCashCountType
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90040SyncDiscountReason
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' The blocks up to the stock image one each write the same three properties, so one
        ' component failing the check does not stop the later ones from being scheduled.
        With myCli90050SyncDRATAZONews
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90060SyncPOSMenu
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90070SyncStock
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90080SyncPOSModifier
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' Time attendance comes between the modifier and promotion blocks, out of numeric order.
        ' It also belongs to the upload group, so either button can schedule it.
        With myCli90130SyncTimeAttendance
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90090SyncPromotion
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90120SyncStockImage
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' POS user and member are here again, having been scheduled in the upload method as well.
        With myCli90100SyncPOSUser
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90110SyncMember
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90180SyncGHLCardType
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90200SyncVoucher
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' The client socket script component is only in the update group. Its ten-second delay
        ' works like every other block here.
        With myCli90210SyncClientSocketScript
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90230SyncSalesman
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90240SyncINCardSetting
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90250SyncMIFARESetting
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' The blocks from here down to the Xilnex setting one are update-only, except salesman
        ' above, which is shared.
        With myCli90260SyncShoppe2GoStore
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90280SyncPOSSetting
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90290SyncPOSReportFormat
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90300SyncSurvey
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90310SyncReferral
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' POS update comes after referral and not between the 90260 and 90280 blocks. Only the
        ' order of the writes depends on this.
        With myCli90270SyncPOSUpdate
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90330SyncLalamove
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90340SyncRazerEWallet
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90350SyncRazerInvoice
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90360SyncRazerRMS
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90370SyncPOSReceiptEmail
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90400SyncINCardCouponBatch
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        With myCli90410SyncAcTax
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
        ' The last update-group block. Thirty-three components are checked here, and the cash
        ' in/out component is in neither batch method.
        With myCli90430SyncXilnexSetting
            If Not .ProcessIsRunning And .ProcessAutoRunEnabled = True Then
                .ProcessIsDownloadAll = False
                .ProcessNextRunTime = Now.AddSeconds(10)
                .ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
            End If
        End With
    End Sub

    ''' <summary>
    ''' Schedules the update group and then switches to the sync process tab, whether or not any
    ''' component qualified. A click therefore always moves the user to that tab, even if every
    ''' component was busy or disabled.
    ''' </summary>
    Private Sub btnProcessAllUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcessAllUpdates.Click
        ProcessAllUpdatesNow()
        xtabMain.SelectedTabPage = xtpSyncProcess
    End Sub

    ''' <summary>
    ''' Upload counterpart of the handler above. The tab switch comes after the scheduling, so the
    ''' page is shown with the new next run times already written.
    ''' </summary>
    Private Sub btnProcessAllUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcessAllUpload.Click
        ProcessAllUploadsNow()
        xtabMain.SelectedTabPage = xtpSyncProcess
    End Sub

    ''' <summary>
    ''' Runs the setup once the form is visible and not during Load. The order matters because
    ''' IsFormOpened must stay False until every step before it has returned.
    ''' </summary>
    Private Sub cli40040DownloadUpload_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' In the designer the sync components are not meant to be driven, so leaving here stops
        ' all setup calls and logging at design time.
        If Me.DesignMode = True Then Exit Sub
        InitSynchronize()
        ' This entry is written from Shown, after InitSynchronize has returned. Its place in the
        ' log marks the end of that call, not the form's Load event.
        SmartFileLogger.Instance.WriteToLog("Form Load", "Download/Upload Screen", "", "")
        UpdateBackEndIntegration()

        ' Turns off the settings of every sync component through the shared helper below. If one
        ' component throws, the helper logs the error and the remaining components keep their
        ' settings.
        SetSettingEnable(False)

        ' Set only after the setup calls above return. If any of them throws, the exception leaves
        ' this handler and the flag stays False.
        IsFormOpened = True
        SmartFileLogger.Instance.WriteToLog("Form Shown", "Download/Upload Screen", "", "")
    End Sub

    ''' <summary>
    ''' Closing reverses the Shown setup in a fixed order: the flag is cleared first, then every
    ''' component's token is turned off.
    ''' </summary>
    Private Sub cli40040DownloadUpload_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Clearing the flag before the tokens means any code that checks IsFormOpened already sees
        ' the form as closing while the components are being switched off.
        IsFormOpened = False
        SetSyncThreadTimerEnabled(False)
    End Sub

    ''' <summary>
    ''' Writes one value to EnabledSyncThreadToken on all 44 component fields, including cash
    ''' in/out, which neither batch method touches. The writes are in straight sequence inside one
    ''' Try, so an exception from any property setter skips every component after it in the list.
    ''' </summary>
    Sub SetSyncThreadTimerEnabled(paramIsEnabled As Boolean)
        Try
            ' The writes follow the same component order as SetSettingEnable, so a component added
            ' to one list should be added to the other at the same position.
            myCli90010SyncDiscountType.EnabledSyncThreadToken = paramIsEnabled
            myCli90020SyncPaymentType.EnabledSyncThreadToken = paramIsEnabled
            myCli90030SyncCashCountType.EnabledSyncThreadToken = paramIsEnabled
            myCli90040SyncDiscountReason.EnabledSyncThreadToken = paramIsEnabled
            myCli90050SyncDRATAZONews.EnabledSyncThreadToken = paramIsEnabled
            myCli90060SyncPOSMenu.EnabledSyncThreadToken = paramIsEnabled
            myCli90070SyncStock.EnabledSyncThreadToken = paramIsEnabled
            myCli90080SyncPOSModifier.EnabledSyncThreadToken = paramIsEnabled
            ' From here the order leaves numeric sequence (90130, 90150, 90140, ...). Only the
            ' order in which components are switched changes, along with which ones are skipped if
            ' a setter throws.
            myCli90130SyncTimeAttendance.EnabledSyncThreadToken = paramIsEnabled
            myCli90150SyncCashCount.EnabledSyncThreadToken = paramIsEnabled
            myCli90140SyncCashSales.EnabledSyncThreadToken = paramIsEnabled
            myCli90170SyncStaffMeal.EnabledSyncThreadToken = paramIsEnabled
            myCli90090SyncPromotion.EnabledSyncThreadToken = paramIsEnabled
            ' Cash in/out is switched here even though neither batch method schedules it, so
            ' closing the form still turns off its token.
            myCli90160SyncCashInOut.EnabledSyncThreadToken = paramIsEnabled
            myCli90120SyncStockImage.EnabledSyncThreadToken = paramIsEnabled
            myCli90100SyncPOSUser.EnabledSyncThreadToken = paramIsEnabled
            myCli90110SyncMember.EnabledSyncThreadToken = paramIsEnabled
            myCli90180SyncGHLCardType.EnabledSyncThreadToken = paramIsEnabled
            myCli90190SyncConfirmSales.EnabledSyncThreadToken = paramIsEnabled
            myCli90200SyncVoucher.EnabledSyncThreadToken = paramIsEnabled
            myCli90210SyncClientSocketScript.EnabledSyncThreadToken = paramIsEnabled
            myCli90220SyncPOSConfiguration.EnabledSyncThreadToken = paramIsEnabled
            myCli90230SyncSalesman.EnabledSyncThreadToken = paramIsEnabled
            myCli90240SyncINCardSetting.EnabledSyncThreadToken = paramIsEnabled
            myCli90250SyncMIFARESetting.EnabledSyncThreadToken = paramIsEnabled
            myCli90260SyncShoppe2GoStore.EnabledSyncThreadToken = paramIsEnabled
            ' POS update is in numeric place here, unlike in ProcessAllUpdatesNow. The order has
            ' no effect on the value written.
            myCli90270SyncPOSUpdate.EnabledSyncThreadToken = paramIsEnabled
            myCli90280SyncPOSSetting.EnabledSyncThreadToken = paramIsEnabled
            myCli90290SyncPOSReportFormat.EnabledSyncThreadToken = paramIsEnabled
            myCli90300SyncSurvey.EnabledSyncThreadToken = paramIsEnabled
            myCli90310SyncReferral.EnabledSyncThreadToken = paramIsEnabled
            myCli90330SyncLalamove.EnabledSyncThreadToken = paramIsEnabled
            myCli90340SyncRazerEWallet.EnabledSyncThreadToken = paramIsEnabled
            myCli90350SyncRazerInvoice.EnabledSyncThreadToken = paramIsEnabled
            myCli90360SyncRazerRMS.EnabledSyncThreadToken = paramIsEnabled
            myCli90370SyncPOSReceiptEmail.EnabledSyncThreadToken = paramIsEnabled
            myCli90380SyncPOSLogCreditCard.EnabledSyncThreadToken = paramIsEnabled
            myCli90390SyncPOSLogRazerRMS.EnabledSyncThreadToken = paramIsEnabled
            myCli90400SyncINCardCouponBatch.EnabledSyncThreadToken = paramIsEnabled
            myCli90410SyncAcTax.EnabledSyncThreadToken = paramIsEnabled
            myCli90420SyncPOSTerminalShift.EnabledSyncThreadToken = paramIsEnabled
            myCli90430SyncXilnexSetting.EnabledSyncThreadToken = paramIsEnabled
            myCli90440SyncPOSDataBackup.EnabledSyncThreadToken = paramIsEnabled
            ' The last write. Reaching it means every component got the same token value.
            myCli90450SyncXilnexSalesSubmit.EnabledSyncThreadToken = paramIsEnabled
        Catch ex As Exception
            ' The log entry reuses the context label "SetSettingEnable", so a failure here and a
            ' failure in SetSettingEnable look alike in the log. Only the message text tells them
            ' apart. The exception is swallowed, so FormClosing goes on and the form still closes.
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed. {0}", ex.Message), "SetSettingEnable", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards one flag to each component's own SetSettingEnable, in the same order as
    ''' SetSyncThreadTimerEnabled. Shown calls it with False, and no other caller appears here.
    ''' </summary>
    Sub SetSettingEnable(IsEnable As Boolean)
        Try
            ' Each call is separate and has no return value, so the result of one component does
            ' not decide whether the next is called. Only an exception ends the sequence.
            myCli90010SyncDiscountType.SetSettingEnable(IsEnable)
            myCli90020SyncPaymentType.SetSettingEnable(IsEnable)
            myCli90030SyncCashCountType.SetSettingEnable(IsEnable)
            myCli90040SyncDiscountReason.SetSettingEnable(IsEnable)
            myCli90050SyncDRATAZONews.SetSettingEnable(IsEnable)
            myCli90060SyncPOSMenu.SetSettingEnable(IsEnable)
            myCli90070SyncStock.SetSettingEnable(IsEnable)
            myCli90080SyncPOSModifier.SetSettingEnable(IsEnable)
            myCli90130SyncTimeAttendance.SetSettingEnable(IsEnable)
            myCli90150SyncCashCount.SetSettingEnable(IsEnable)
            myCli90140SyncCashSales.SetSettingEnable(IsEnable)
            myCli90170SyncStaffMeal.SetSettingEnable(IsEnable)
            myCli90090SyncPromotion.SetSettingEnable(IsEnable)
            ' Cash in/out is included here as well, so its settings follow the same flag as every
            ' scheduled component.
            myCli90160SyncCashInOut.SetSettingEnable(IsEnable)
            myCli90120SyncStockImage.SetSettingEnable(IsEnable)
            myCli90100SyncPOSUser.SetSettingEnable(IsEnable)
            myCli90110SyncMember.SetSettingEnable(IsEnable)
            myCli90180SyncGHLCardType.SetSettingEnable(IsEnable)
            myCli90190SyncConfirmSales.SetSettingEnable(IsEnable)
            myCli90200SyncVoucher.SetSettingEnable(IsEnable)
            myCli90210SyncClientSocketScript.SetSettingEnable(IsEnable)
            myCli90220SyncPOSConfiguration.SetSettingEnable(IsEnable)
            myCli90230SyncSalesman.SetSettingEnable(IsEnable)
            myCli90240SyncINCardSetting.SetSettingEnable(IsEnable)
            myCli90250SyncMIFARESetting.SetSettingEnable(IsEnable)
            myCli90260SyncShoppe2GoStore.SetSettingEnable(IsEnable)
            ' POS update keeps its numeric position in this list too.
            myCli90270SyncPOSUpdate.SetSettingEnable(IsEnable)
            myCli90280SyncPOSSetting.SetSettingEnable(IsEnable)
            myCli90290SyncPOSReportFormat.SetSettingEnable(IsEnable)
            myCli90300SyncSurvey.SetSettingEnable(IsEnable)
            myCli90310SyncReferral.SetSettingEnable(IsEnable)
            myCli90330SyncLalamove.SetSettingEnable(IsEnable)
            myCli90340SyncRazerEWallet.SetSettingEnable(IsEnable)
            myCli90350SyncRazerInvoice.SetSettingEnable(IsEnable)
            myCli90360SyncRazerRMS.SetSettingEnable(IsEnable)
            myCli90370SyncPOSReceiptEmail.SetSettingEnable(IsEnable)
            myCli90380SyncPOSLogCreditCard.SetSettingEnable(IsEnable)
            myCli90390SyncPOSLogRazerRMS.SetSettingEnable(IsEnable)
            myCli90400SyncINCardCouponBatch.SetSettingEnable(IsEnable)
            myCli90410SyncAcTax.SetSettingEnable(IsEnable)
            myCli90420SyncPOSTerminalShift.SetSettingEnable(IsEnable)
            myCli90430SyncXilnexSetting.SetSettingEnable(IsEnable)
            myCli90440SyncPOSDataBackup.SetSettingEnable(IsEnable)
            ' The last call. If the list finishes without an exception, every component got the
            ' same IsEnable value.
            myCli90450SyncXilnexSalesSubmit.SetSettingEnable(IsEnable)
        Catch ex As Exception
            ' Logs only the exception message, not its type or stack, and then returns normally. A
            ' caller such as the Shown handler therefore cannot tell whether every component was
            ' updated.
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed. {0}", ex.Message), "SetSettingEnable", "", "")
        End Try
    End Sub

End Class
