' Declares the fields of a screen derived from smartScreenBase: a DevExpress tab control with a
' sync-process page and a command-center page, one child control per synchronised data area, and
' buttons to process all updates, process all uploads, and enable or disable a timer thread. Every
' control field is declared WithEvents, so handlers with Handles clauses bind to whichever
' instance the field currently holds. Dispose releases the designer component container before
' handing off to the base screen.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class cli40040DownloadUpload
    Inherits smartScreenBase

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The main tab control and its two pages, xtpSyncProcess and xtpCommandCenter, declared
    ''' further down.
    ''' </summary>
    Friend WithEvents xtabMain As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents xtpSyncProcess As DevExpress.XtraTab.XtraTabPage
    ''' <summary>
    ''' Each sync child control has its own field typed to its own class. WithEvents means that
    ''' assigning a new instance to a field detaches Handles-bound handlers from the old instance
    ''' and attaches them to the new one. Setting a field to Nothing leaves those handlers with no
    ''' source.
    ''' </summary>
    Friend WithEvents myCli90010SyncDiscountType As cli90010SyncDiscountType
    Friend WithEvents myCli90020SyncPaymentType As cli90020SyncPaymentType
    Friend WithEvents myCli90030SyncCashCountType As cli90030SyncCashCountType
    Friend WithEvents myCli90040SyncDiscountReason As cli90040SyncDiscountReason
    Friend WithEvents myCli90050SyncDRATAZONews As cli90050SyncDRATAZONews
    Friend WithEvents myCli90060SyncPOSMenu As cli90060SyncPOSMenu
    Friend WithEvents myCli90070SyncStock As cli90070SyncStock
    Friend WithEvents myCli90080SyncPOSModifier As cli90080SyncPOSModifier
    Friend WithEvents myCli90130SyncTimeAttendance As cli90130SyncTimeAttendance
    Friend WithEvents myCli90150SyncCashCount As cli90150SyncCashCount
    Friend WithEvents myCli90170SyncStaffMeal As cli90170SyncStaffMeal
    Friend WithEvents xtpCommandCenter As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents myCli90090SyncPromotion As cli90090SyncPromotion
    Friend WithEvents myCli90160SyncCashInOut As cli90160SyncCashInOut
    Friend WithEvents myCli90120SyncStockImage As cli90120SyncStockImage
    Friend WithEvents myCli90100SyncPOSUser As cli90100SyncPOSUser
    ''' <summary>
    ''' Bulk action buttons for the whole set of sync controls: one for all updates and one for all
    ''' uploads.
    ''' </summary>
    Friend WithEvents btnProcessAllUpdates As SimpleButton
    Friend WithEvents btnProcessAllUpload As SimpleButton
    Friend WithEvents myCli90180SyncGHLCardType As cli90180SyncGHLCardType
    Friend WithEvents myCli90110SyncMember As cli90110SyncMember
    Friend WithEvents myCli90190SyncConfirmSales As cli90190SyncConfirmSales
    Friend WithEvents myCli90200SyncVoucher As cli90200SyncVoucher
    Friend WithEvents myCli90210SyncClientSocketScript As cli90210SyncClientSocketScript
    Friend WithEvents myCli90220SyncPOSConfiguration As cli90220SyncPOSConfiguration
    Friend WithEvents myCli90230SyncSalesman As cli90230SyncSalesman
    Friend WithEvents myCli90240SyncINCardSetting As cli90240SyncINCardSetting
    Friend WithEvents myCli90250SyncMIFARESetting As cli90250SyncMIFARESetting
    Friend WithEvents myCli90260SyncShoppe2GoStore As cli90260SyncShoppe2GoStore
    Friend WithEvents myCli90270SyncPOSUpdate As cli90270SyncPOSUpdate
    Friend WithEvents myCli90310SyncReferral As cli90310SyncReferral
    Friend WithEvents myCli90300SyncSurvey As cli90300SyncSurvey
    Friend WithEvents myCli90280SyncPOSSetting As cli90280SyncPOSSetting
    Friend WithEvents myCli90290SyncPOSReportFormat As cli90290SyncPOSReportFormat
    Friend WithEvents myCli90330SyncLalamove As cli90330SyncLalamove
    Friend WithEvents myCli90340SyncRazerEWallet As cli90340SyncRazerEWallet
    Friend WithEvents myCli90350SyncRazerInvoice As cli90350SyncRazerInvoice
    Friend WithEvents myCli90360SyncRazerRMS As cli90360SyncRazerRMS
    Friend WithEvents myCli90370SyncPOSReceiptEmail As cli90370SyncPOSReceiptEmail
    Friend WithEvents myCli90380SyncPOSLogCreditCard As cli90380SyncPOSLogCreditCard
    Friend WithEvents myCli90390SyncPOSLogRazerRMS As cli90390SyncPOSLogRazerRMS
    Friend WithEvents myCli90400SyncINCardCouponBatch As cli90400SyncINCardCouponBatch
    Friend WithEvents myCli90410SyncAcTax As cli90410SyncAcTax
    Friend WithEvents myCli90140SyncCashSales As cli90140SyncCashSales
    Friend WithEvents myCli90420SyncPOSTerminalShift As cli90420SyncPOSTerminalShift
    ''' <summary>
    ''' This pair of buttons disables and enables the timer thread.
    ''' </summary>
    Friend WithEvents btnTimerThreadDisable As SimpleButton
    Friend WithEvents btnTimerThreadEnable As SimpleButton
    Friend WithEvents myCli90430SyncXilnexSetting As cli90430SyncXilnexSetting
    Friend WithEvents myCli90440SyncPOSDataBackup As cli90440SyncPOSDataBackup
    Friend WithEvents myCli90450SyncXilnexSalesSubmit As cli90450SyncXilnexSalesSubmit

    ''' <summary>
    ''' Private flag for whether the form has been opened. Like any Boolean field, it starts as
    ''' False until code sets it.
    ''' </summary>
    Private FIsFormOpened As Boolean

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' components stays Nothing when no designer-managed components were created, so the check
        ' prevents a NullReferenceException. Disposing is False on the finalizer path, where other
        ' managed objects must not be touched.
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        ' Runs whether disposing is True or False, so the base screen always gets to release its
        ' own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
