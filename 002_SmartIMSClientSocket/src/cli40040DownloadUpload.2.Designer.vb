<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli40040DownloadUpload
    Inherits SmartIMSClientSocket.smartScreenBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli40040DownloadUpload))
        Me.xtabMain = New DevExpress.XtraTab.XtraTabControl
        Me.xtpSyncProcess = New DevExpress.XtraTab.XtraTabPage
        Me.myCli90480SyncSysTerminalHist = New SmartIMSClientSocket.cli90480SyncSysTerminalHist
        Me.myCli90470SyncGrabFoodMenuBatch = New SmartIMSClientSocket.cli90470SyncGrabFoodMenuBatch
        Me.myCli90460SyncEInvoiceSetting = New SmartIMSClientSocket.cli90460SyncEInvoiceSetting
        Me.myCli90280SyncPOSSetting = New SmartIMSClientSocket.cli90280SyncPOSSetting
        Me.myCli90350SyncRazerInvoice = New SmartIMSClientSocket.cli90350SyncRazerInvoice
        Me.myCli90440SyncPOSLogRazerRMS = New SmartIMSClientSocket.cli90440SyncPOSLogRazerRMS
        Me.myCli90430SyncRazerRMS = New SmartIMSClientSocket.cli90430SyncRazerRMS
        Me.myCli90420SyncPOSEReceipt = New SmartIMSClientSocket.cli90420SyncPosEReceipt
        Me.myCli90410SyncNotice2GoStore = New SmartIMSClientSocket.cli90410SyncNotice2GoStore
        Me.myCli90380SyncPOSLogCreditCard = New SmartIMSClientSocket.cli90380SyncPOSLogCreditCard
        Me.myCli90400SyncINCardCouponBatch = New SmartIMSClientSocket.cli90400SyncINCardCouponBatch
        Me.myCli90290SyncPOSReportFormat = New SmartIMSClientSocket.cli90290SyncPOSReportFormat
        Me.myCli90270SyncPOSUpdate = New SmartIMSClientSocket.cli90270SyncPOSUpdate
        Me.myCli90260SyncShoppe2GoStore = New SmartIMSClientSocket.cli90260SyncShoppe2GoStore
        Me.myCli90250SyncMIFARESetting = New SmartIMSClientSocket.cli90250SyncMIFARESetting
        Me.myCli90240SyncINCardSetting = New SmartIMSClientSocket.cli90240SyncINCardSetting
        Me.myCli90230SyncSalesman = New SmartIMSClientSocket.cli90230SyncSalesman
        Me.myCli90220SyncPOSConfiguration = New SmartIMSClientSocket.cli90220SyncPOSConfiguration
        Me.myCli90210SyncClientSocketScript = New SmartIMSClientSocket.cli90210SyncClientSocketScript
        Me.myCli90200SyncVoucher = New SmartIMSClientSocket.cli90200SyncVoucher
        Me.myCli90190SyncConfirmSales = New SmartIMSClientSocket.cli90190SyncConfirmSales
        Me.myCli90110SyncMember = New SmartIMSClientSocket.cli90110SyncMember
        Me.myCli90180SyncGHLCardType = New SmartIMSClientSocket.cli90180SyncGHLCardType
        Me.myCli90100SyncPOSUser = New SmartIMSClientSocket.cli90100SyncPOSUser
        Me.myCli90120SyncStockImage = New SmartIMSClientSocket.cli90120SyncStockImage
        Me.myCli90160SyncCashInOut = New SmartIMSClientSocket.cli90160SyncCashInOut
        Me.myCli90090SyncPromotion = New SmartIMSClientSocket.cli90090SyncPromotion
        Me.myCli90170SyncStaffMeal = New SmartIMSClientSocket.cli90170SyncStaffMeal
        Me.myCli90140SyncCashSales = New SmartIMSClientSocket.cli90140SyncCashSales
        Me.myCli90150SyncCashCount = New SmartIMSClientSocket.cli90150SyncCashCount
        Me.myCli90130SyncTimeAttendance = New SmartIMSClientSocket.cli90130SyncTimeAttendance
        Me.myCli90080SyncPOSModifier = New SmartIMSClientSocket.cli90080SyncPOSModifier
        Me.myCli90070SyncStock = New SmartIMSClientSocket.cli90070SyncStock
        Me.myCli90060SyncPOSMenu = New SmartIMSClientSocket.cli90060SyncPOSMenu
        Me.myCli90050SyncDRATAZONews = New SmartIMSClientSocket.cli90050SyncDRATAZONews
        Me.myCli90040SyncDiscountReason = New SmartIMSClientSocket.cli90040SyncDiscountReason
        Me.myCli90030SyncCashCountType = New SmartIMSClientSocket.cli90030SyncCashCountType
        Me.myCli90020SyncPaymentType = New SmartIMSClientSocket.cli90020SyncPaymentType
        Me.myCli90010SyncDiscountType = New SmartIMSClientSocket.cli90010SyncDiscountType
        Me.xtpCommandCenter = New DevExpress.XtraTab.XtraTabPage
        Me.btnTimerThreadDisable = New DevExpress.XtraEditors.SimpleButton
        Me.btnTimerThreadEnable = New DevExpress.XtraEditors.SimpleButton
        Me.btnProcessAllUpdates = New DevExpress.XtraEditors.SimpleButton
        Me.btnProcessAllUpload = New DevExpress.XtraEditors.SimpleButton
        CType(Me.xtabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.xtabMain.SuspendLayout()
        Me.xtpSyncProcess.SuspendLayout()
        Me.xtpCommandCenter.SuspendLayout()
        Me.SuspendLayout()
        '
        'xtabMain
        '
        Me.xtabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xtabMain.HeaderLocation = DevExpress.XtraTab.TabHeaderLocation.Bottom
        Me.xtabMain.Location = New System.Drawing.Point(0, 0)
        Me.xtabMain.Name = "xtabMain"
        Me.xtabMain.SelectedTabPage = Me.xtpSyncProcess
        Me.xtabMain.Size = New System.Drawing.Size(1016, 749)
        Me.xtabMain.TabIndex = 0
        Me.xtabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.xtpSyncProcess, Me.xtpCommandCenter})
        '
        'xtpSyncProcess
        '
        Me.xtpSyncProcess.AutoScroll = True
        Me.xtpSyncProcess.Controls.Add(Me.myCli90480SyncSysTerminalHist)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90470SyncGrabFoodMenuBatch)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90460SyncEInvoiceSetting)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90280SyncPOSSetting)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90350SyncRazerInvoice)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90440SyncPOSLogRazerRMS)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90430SyncRazerRMS)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90420SyncPOSEReceipt)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90410SyncNotice2GoStore)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90380SyncPOSLogCreditCard)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90400SyncINCardCouponBatch)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90290SyncPOSReportFormat)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90270SyncPOSUpdate)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90260SyncShoppe2GoStore)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90250SyncMIFARESetting)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90240SyncINCardSetting)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90230SyncSalesman)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90220SyncPOSConfiguration)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90210SyncClientSocketScript)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90200SyncVoucher)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90190SyncConfirmSales)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90110SyncMember)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90180SyncGHLCardType)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90100SyncPOSUser)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90120SyncStockImage)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90160SyncCashInOut)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90090SyncPromotion)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90170SyncStaffMeal)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90140SyncCashSales)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90150SyncCashCount)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90130SyncTimeAttendance)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90080SyncPOSModifier)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90070SyncStock)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90060SyncPOSMenu)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90050SyncDRATAZONews)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90040SyncDiscountReason)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90030SyncCashCountType)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90020SyncPaymentType)
        Me.xtpSyncProcess.Controls.Add(Me.myCli90010SyncDiscountType)
        Me.xtpSyncProcess.Name = "xtpSyncProcess"
        Me.xtpSyncProcess.Size = New System.Drawing.Size(1014, 724)
        Me.xtpSyncProcess.Text = "Synchronize Process"
        '
        'myCli90480SyncSysTerminalHist
        '
        Me.myCli90480SyncSysTerminalHist.AcClientSocketSyncID = "SysTerminalHist"
        Me.myCli90480SyncSysTerminalHist.EnabledSyncThreadToken = True
        Me.myCli90480SyncSysTerminalHist.Location = New System.Drawing.Point(382, 1312)
        Me.myCli90480SyncSysTerminalHist.Name = "myCli90480SyncSysTerminalHist"
        Me.myCli90480SyncSysTerminalHist.ProcessAutoRunEnabled = False
        Me.myCli90480SyncSysTerminalHist.ProcessAutoRunInMinute = 30
        Me.myCli90480SyncSysTerminalHist.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90480SyncSysTerminalHist.ProcessIsDownloadAll = False
        Me.myCli90480SyncSysTerminalHist.ProcessIsRunning = False
        Me.myCli90480SyncSysTerminalHist.ProcessLog = Nothing
        Me.myCli90480SyncSysTerminalHist.ProcessLogDetail = Nothing
        Me.myCli90480SyncSysTerminalHist.ProcessNextRunTime = New Date(2012, 5, 3, 12, 5, 26, 954)
        Me.myCli90480SyncSysTerminalHist.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90480SyncSysTerminalHist.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90480SyncSysTerminalHist.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90480SyncSysTerminalHist.Size = New System.Drawing.Size(180, 180)
        Me.myCli90480SyncSysTerminalHist.TabIndex = 39
        '
        'myCli90470SyncGrabFoodMenuBatch
        '
        Me.myCli90470SyncGrabFoodMenuBatch.AcClientSocketSyncID = "GrabFoodMenuBatch"
        Me.myCli90470SyncGrabFoodMenuBatch.EnabledSyncThreadToken = True
        Me.myCli90470SyncGrabFoodMenuBatch.Location = New System.Drawing.Point(195, 1312)
        Me.myCli90470SyncGrabFoodMenuBatch.Name = "myCli90470SyncGrabFoodMenuBatch"
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessAutoRunEnabled = False
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessAutoRunInMinute = 30
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessIsDownloadAll = False
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessIsRunning = False
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessLog = Nothing
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessLogDetail = Nothing
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessNextRunTime = New Date(2022, 5, 25, 11, 40, 20, 404)
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90470SyncGrabFoodMenuBatch.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90470SyncGrabFoodMenuBatch.Size = New System.Drawing.Size(180, 180)
        Me.myCli90470SyncGrabFoodMenuBatch.TabIndex = 38
        '
        'myCli90460SyncEInvoiceSetting
        '
        Me.myCli90460SyncEInvoiceSetting.AcClientSocketSyncID = "EInvoiceSetting"
        Me.myCli90460SyncEInvoiceSetting.EnabledSyncThreadToken = True
        Me.myCli90460SyncEInvoiceSetting.Location = New System.Drawing.Point(381, 1126)
        Me.myCli90460SyncEInvoiceSetting.Name = "myCli90460SyncEInvoiceSetting"
        Me.myCli90460SyncEInvoiceSetting.ProcessAutoRunEnabled = False
        Me.myCli90460SyncEInvoiceSetting.ProcessAutoRunInMinute = 30
        Me.myCli90460SyncEInvoiceSetting.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90460SyncEInvoiceSetting.ProcessIsDownloadAll = False
        Me.myCli90460SyncEInvoiceSetting.ProcessIsRunning = False
        Me.myCli90460SyncEInvoiceSetting.ProcessLog = Nothing
        Me.myCli90460SyncEInvoiceSetting.ProcessLogDetail = Nothing
        Me.myCli90460SyncEInvoiceSetting.ProcessNextRunTime = New Date(2021, 12, 10, 15, 1, 38, 653)
        Me.myCli90460SyncEInvoiceSetting.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90460SyncEInvoiceSetting.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90460SyncEInvoiceSetting.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90460SyncEInvoiceSetting.Size = New System.Drawing.Size(180, 180)
        Me.myCli90460SyncEInvoiceSetting.TabIndex = 37
        '
        'myCli90280SyncPOSSetting
        '
        Me.myCli90280SyncPOSSetting.AcClientSocketSyncID = "POSSetting"
        Me.myCli90280SyncPOSSetting.EnabledSyncThreadToken = True
        Me.myCli90280SyncPOSSetting.Location = New System.Drawing.Point(195, 1126)
        Me.myCli90280SyncPOSSetting.Name = "myCli90280SyncPOSSetting"
        Me.myCli90280SyncPOSSetting.ProcessAutoRunEnabled = False
        Me.myCli90280SyncPOSSetting.ProcessAutoRunInMinute = 30
        Me.myCli90280SyncPOSSetting.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90280SyncPOSSetting.ProcessIsDownloadAll = False
        Me.myCli90280SyncPOSSetting.ProcessIsRunning = False
        Me.myCli90280SyncPOSSetting.ProcessLog = Nothing
        Me.myCli90280SyncPOSSetting.ProcessLogDetail = Nothing
        Me.myCli90280SyncPOSSetting.ProcessNextRunTime = New Date(2021, 12, 10, 15, 1, 38, 653)
        Me.myCli90280SyncPOSSetting.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90280SyncPOSSetting.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90280SyncPOSSetting.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90280SyncPOSSetting.Size = New System.Drawing.Size(180, 180)
        Me.myCli90280SyncPOSSetting.TabIndex = 36
        '
        'myCli90350SyncRazerInvoice
        '
        Me.myCli90350SyncRazerInvoice.AcClientSocketSyncID = "RazerInvoice"
        Me.myCli90350SyncRazerInvoice.EnabledSyncThreadToken = True
        Me.myCli90350SyncRazerInvoice.Location = New System.Drawing.Point(12, 1312)
        Me.myCli90350SyncRazerInvoice.Name = "myCli90350SyncRazerInvoice"
        Me.myCli90350SyncRazerInvoice.ProcessAutoRunEnabled = False
        Me.myCli90350SyncRazerInvoice.ProcessAutoRunInMinute = 30
        Me.myCli90350SyncRazerInvoice.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90350SyncRazerInvoice.ProcessIsDownloadAll = False
        Me.myCli90350SyncRazerInvoice.ProcessIsRunning = False
        Me.myCli90350SyncRazerInvoice.ProcessLog = Nothing
        Me.myCli90350SyncRazerInvoice.ProcessLogDetail = Nothing
        Me.myCli90350SyncRazerInvoice.ProcessNextRunTime = New Date(2022, 4, 13, 17, 16, 14, 460)
        Me.myCli90350SyncRazerInvoice.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90350SyncRazerInvoice.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90350SyncRazerInvoice.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90350SyncRazerInvoice.Size = New System.Drawing.Size(180, 180)
        Me.myCli90350SyncRazerInvoice.TabIndex = 34
        '
        'myCli90440SyncPOSLogRazerRMS
        '
        Me.myCli90440SyncPOSLogRazerRMS.AcClientSocketSyncID = "POSLogRazerRMS"
        Me.myCli90440SyncPOSLogRazerRMS.EnabledSyncThreadToken = True
        Me.myCli90440SyncPOSLogRazerRMS.Location = New System.Drawing.Point(568, 1125)
        Me.myCli90440SyncPOSLogRazerRMS.Name = "myCli90440SyncPOSLogRazerRMS"
        Me.myCli90440SyncPOSLogRazerRMS.ProcessAutoRunEnabled = False
        Me.myCli90440SyncPOSLogRazerRMS.ProcessAutoRunInMinute = 30
        Me.myCli90440SyncPOSLogRazerRMS.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90440SyncPOSLogRazerRMS.ProcessIsDownloadAll = False
        Me.myCli90440SyncPOSLogRazerRMS.ProcessIsRunning = False
        Me.myCli90440SyncPOSLogRazerRMS.ProcessLog = Nothing
        Me.myCli90440SyncPOSLogRazerRMS.ProcessLogDetail = Nothing
        Me.myCli90440SyncPOSLogRazerRMS.ProcessNextRunTime = New Date(2012, 5, 3, 12, 5, 26, 954)
        Me.myCli90440SyncPOSLogRazerRMS.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90440SyncPOSLogRazerRMS.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90440SyncPOSLogRazerRMS.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90440SyncPOSLogRazerRMS.Size = New System.Drawing.Size(180, 180)
        Me.myCli90440SyncPOSLogRazerRMS.TabIndex = 33
        '
        'myCli90430SyncRazerRMS
        '
        Me.myCli90430SyncRazerRMS.AcClientSocketSyncID = "RazerRMS"
        Me.myCli90430SyncRazerRMS.EnabledSyncThreadToken = True
        Me.myCli90430SyncRazerRMS.Location = New System.Drawing.Point(755, 1126)
        Me.myCli90430SyncRazerRMS.Name = "myCli90430SyncRazerRMS"
        Me.myCli90430SyncRazerRMS.ProcessAutoRunEnabled = False
        Me.myCli90430SyncRazerRMS.ProcessAutoRunInMinute = 30
        Me.myCli90430SyncRazerRMS.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90430SyncRazerRMS.ProcessIsDownloadAll = False
        Me.myCli90430SyncRazerRMS.ProcessIsRunning = False
        Me.myCli90430SyncRazerRMS.ProcessLog = Nothing
        Me.myCli90430SyncRazerRMS.ProcessLogDetail = Nothing
        Me.myCli90430SyncRazerRMS.ProcessNextRunTime = New Date(2012, 10, 23, 11, 34, 51, 254)
        Me.myCli90430SyncRazerRMS.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90430SyncRazerRMS.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90430SyncRazerRMS.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90430SyncRazerRMS.Size = New System.Drawing.Size(180, 180)
        Me.myCli90430SyncRazerRMS.TabIndex = 32
        '
        'myCli90420SyncPOSEReceipt
        '
        Me.myCli90420SyncPOSEReceipt.AcClientSocketSyncID = "POSEReceipt"
        Me.myCli90420SyncPOSEReceipt.EnabledSyncThreadToken = True
        Me.myCli90420SyncPOSEReceipt.Location = New System.Drawing.Point(12, 1126)
        Me.myCli90420SyncPOSEReceipt.Name = "myCli90420SyncPOSEReceipt"
        Me.myCli90420SyncPOSEReceipt.ProcessAutoRunEnabled = False
        Me.myCli90420SyncPOSEReceipt.ProcessAutoRunInMinute = 30
        Me.myCli90420SyncPOSEReceipt.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90420SyncPOSEReceipt.ProcessIsDownloadAll = False
        Me.myCli90420SyncPOSEReceipt.ProcessIsRunning = False
        Me.myCli90420SyncPOSEReceipt.ProcessLog = Nothing
        Me.myCli90420SyncPOSEReceipt.ProcessLogDetail = Nothing
        Me.myCli90420SyncPOSEReceipt.ProcessNextRunTime = New Date(2017, 10, 6, 15, 19, 3, 224)
        Me.myCli90420SyncPOSEReceipt.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90420SyncPOSEReceipt.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90420SyncPOSEReceipt.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90420SyncPOSEReceipt.Size = New System.Drawing.Size(180, 180)
        Me.myCli90420SyncPOSEReceipt.TabIndex = 31
        '
        'myCli90410SyncNotice2GoStore
        '
        Me.myCli90410SyncNotice2GoStore.AcClientSocketSyncID = "Notice2GoStore"
        Me.myCli90410SyncNotice2GoStore.EnabledSyncThreadToken = True
        Me.myCli90410SyncNotice2GoStore.Location = New System.Drawing.Point(755, 940)
        Me.myCli90410SyncNotice2GoStore.Name = "myCli90410SyncNotice2GoStore"
        Me.myCli90410SyncNotice2GoStore.ProcessAutoRunEnabled = False
        Me.myCli90410SyncNotice2GoStore.ProcessAutoRunInMinute = 30
        Me.myCli90410SyncNotice2GoStore.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90410SyncNotice2GoStore.ProcessIsDownloadAll = False
        Me.myCli90410SyncNotice2GoStore.ProcessIsRunning = False
        Me.myCli90410SyncNotice2GoStore.ProcessLog = Nothing
        Me.myCli90410SyncNotice2GoStore.ProcessLogDetail = Nothing
        Me.myCli90410SyncNotice2GoStore.ProcessNextRunTime = New Date(2017, 10, 6, 15, 19, 3, 224)
        Me.myCli90410SyncNotice2GoStore.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90410SyncNotice2GoStore.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90410SyncNotice2GoStore.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90410SyncNotice2GoStore.Size = New System.Drawing.Size(180, 180)
        Me.myCli90410SyncNotice2GoStore.TabIndex = 30
        '
        'myCli90380SyncPOSLogCreditCard
        '
        Me.myCli90380SyncPOSLogCreditCard.AcClientSocketSyncID = "POSLogCreditCard"
        Me.myCli90380SyncPOSLogCreditCard.EnabledSyncThreadToken = True
        Me.myCli90380SyncPOSLogCreditCard.Location = New System.Drawing.Point(568, 939)
        Me.myCli90380SyncPOSLogCreditCard.Name = "myCli90380SyncPOSLogCreditCard"
        Me.myCli90380SyncPOSLogCreditCard.ProcessAutoRunEnabled = False
        Me.myCli90380SyncPOSLogCreditCard.ProcessAutoRunInMinute = 30
        Me.myCli90380SyncPOSLogCreditCard.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90380SyncPOSLogCreditCard.ProcessIsDownloadAll = False
        Me.myCli90380SyncPOSLogCreditCard.ProcessIsRunning = False
        Me.myCli90380SyncPOSLogCreditCard.ProcessLog = Nothing
        Me.myCli90380SyncPOSLogCreditCard.ProcessLogDetail = Nothing
        Me.myCli90380SyncPOSLogCreditCard.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 677)
        Me.myCli90380SyncPOSLogCreditCard.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90380SyncPOSLogCreditCard.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90380SyncPOSLogCreditCard.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90380SyncPOSLogCreditCard.Size = New System.Drawing.Size(180, 180)
        Me.myCli90380SyncPOSLogCreditCard.TabIndex = 28
        '
        'myCli90400SyncINCardCouponBatch
        '
        Me.myCli90400SyncINCardCouponBatch.AcClientSocketSyncID = "INCardCouponBatch"
        Me.myCli90400SyncINCardCouponBatch.EnabledSyncThreadToken = True
        Me.myCli90400SyncINCardCouponBatch.Location = New System.Drawing.Point(755, 754)
        Me.myCli90400SyncINCardCouponBatch.Name = "myCli90400SyncINCardCouponBatch"
        Me.myCli90400SyncINCardCouponBatch.ProcessAutoRunEnabled = False
        Me.myCli90400SyncINCardCouponBatch.ProcessAutoRunInMinute = 30
        Me.myCli90400SyncINCardCouponBatch.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90400SyncINCardCouponBatch.ProcessIsDownloadAll = False
        Me.myCli90400SyncINCardCouponBatch.ProcessIsRunning = False
        Me.myCli90400SyncINCardCouponBatch.ProcessLog = Nothing
        Me.myCli90400SyncINCardCouponBatch.ProcessLogDetail = Nothing
        Me.myCli90400SyncINCardCouponBatch.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 707)
        Me.myCli90400SyncINCardCouponBatch.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90400SyncINCardCouponBatch.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90400SyncINCardCouponBatch.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90400SyncINCardCouponBatch.Size = New System.Drawing.Size(180, 180)
        Me.myCli90400SyncINCardCouponBatch.TabIndex = 24
        '
        'myCli90290SyncPOSReportFormat
        '
        Me.myCli90290SyncPOSReportFormat.AcClientSocketSyncID = "POSReportFormat"
        Me.myCli90290SyncPOSReportFormat.EnabledSyncThreadToken = True
        Me.myCli90290SyncPOSReportFormat.Location = New System.Drawing.Point(382, 940)
        Me.myCli90290SyncPOSReportFormat.Name = "myCli90290SyncPOSReportFormat"
        Me.myCli90290SyncPOSReportFormat.ProcessAutoRunEnabled = False
        Me.myCli90290SyncPOSReportFormat.ProcessAutoRunInMinute = 30
        Me.myCli90290SyncPOSReportFormat.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90290SyncPOSReportFormat.ProcessIsDownloadAll = False
        Me.myCli90290SyncPOSReportFormat.ProcessIsRunning = False
        Me.myCli90290SyncPOSReportFormat.ProcessLog = Nothing
        Me.myCli90290SyncPOSReportFormat.ProcessLogDetail = Nothing
        Me.myCli90290SyncPOSReportFormat.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 768)
        Me.myCli90290SyncPOSReportFormat.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90290SyncPOSReportFormat.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90290SyncPOSReportFormat.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90290SyncPOSReportFormat.Size = New System.Drawing.Size(180, 180)
        Me.myCli90290SyncPOSReportFormat.TabIndex = 27
        '
        'myCli90270SyncPOSUpdate
        '
        Me.myCli90270SyncPOSUpdate.AcClientSocketSyncID = "POSUpdate"
        Me.myCli90270SyncPOSUpdate.EnabledSyncThreadToken = True
        Me.myCli90270SyncPOSUpdate.Location = New System.Drawing.Point(12, 1498)
        Me.myCli90270SyncPOSUpdate.Name = "myCli90270SyncPOSUpdate"
        Me.myCli90270SyncPOSUpdate.ProcessAutoRunEnabled = False
        Me.myCli90270SyncPOSUpdate.ProcessAutoRunInMinute = 30
        Me.myCli90270SyncPOSUpdate.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90270SyncPOSUpdate.ProcessIsDownloadAll = False
        Me.myCli90270SyncPOSUpdate.ProcessIsRunning = False
        Me.myCli90270SyncPOSUpdate.ProcessLog = Nothing
        Me.myCli90270SyncPOSUpdate.ProcessLogDetail = Nothing
        Me.myCli90270SyncPOSUpdate.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 826)
        Me.myCli90270SyncPOSUpdate.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90270SyncPOSUpdate.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90270SyncPOSUpdate.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90270SyncPOSUpdate.Size = New System.Drawing.Size(365, 300)
        Me.myCli90270SyncPOSUpdate.TabIndex = 29
        '
        'myCli90260SyncShoppe2GoStore
        '
        Me.myCli90260SyncShoppe2GoStore.AcClientSocketSyncID = "Shoppe2GoStore"
        Me.myCli90260SyncShoppe2GoStore.EnabledSyncThreadToken = True
        Me.myCli90260SyncShoppe2GoStore.Location = New System.Drawing.Point(196, 940)
        Me.myCli90260SyncShoppe2GoStore.Name = "myCli90260SyncShoppe2GoStore"
        Me.myCli90260SyncShoppe2GoStore.ProcessAutoRunEnabled = False
        Me.myCli90260SyncShoppe2GoStore.ProcessAutoRunInMinute = 30
        Me.myCli90260SyncShoppe2GoStore.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90260SyncShoppe2GoStore.ProcessIsDownloadAll = False
        Me.myCli90260SyncShoppe2GoStore.ProcessIsRunning = False
        Me.myCli90260SyncShoppe2GoStore.ProcessLog = Nothing
        Me.myCli90260SyncShoppe2GoStore.ProcessLogDetail = Nothing
        Me.myCli90260SyncShoppe2GoStore.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 864)
        Me.myCli90260SyncShoppe2GoStore.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90260SyncShoppe2GoStore.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90260SyncShoppe2GoStore.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90260SyncShoppe2GoStore.Size = New System.Drawing.Size(180, 180)
        Me.myCli90260SyncShoppe2GoStore.TabIndex = 26
        '
        'myCli90250SyncMIFARESetting
        '
        Me.myCli90250SyncMIFARESetting.AcClientSocketSyncID = "MIFARESetting"
        Me.myCli90250SyncMIFARESetting.EnabledSyncThreadToken = True
        Me.myCli90250SyncMIFARESetting.Location = New System.Drawing.Point(10, 940)
        Me.myCli90250SyncMIFARESetting.Name = "myCli90250SyncMIFARESetting"
        Me.myCli90250SyncMIFARESetting.ProcessAutoRunEnabled = False
        Me.myCli90250SyncMIFARESetting.ProcessAutoRunInMinute = 30
        Me.myCli90250SyncMIFARESetting.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90250SyncMIFARESetting.ProcessIsDownloadAll = False
        Me.myCli90250SyncMIFARESetting.ProcessIsRunning = False
        Me.myCli90250SyncMIFARESetting.ProcessLog = Nothing
        Me.myCli90250SyncMIFARESetting.ProcessLogDetail = Nothing
        Me.myCli90250SyncMIFARESetting.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 897)
        Me.myCli90250SyncMIFARESetting.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90250SyncMIFARESetting.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90250SyncMIFARESetting.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90250SyncMIFARESetting.Size = New System.Drawing.Size(180, 180)
        Me.myCli90250SyncMIFARESetting.TabIndex = 25
        '
        'myCli90240SyncINCardSetting
        '
        Me.myCli90240SyncINCardSetting.AcClientSocketSyncID = "INCardSetting"
        Me.myCli90240SyncINCardSetting.EnabledSyncThreadToken = True
        Me.myCli90240SyncINCardSetting.Location = New System.Drawing.Point(568, 754)
        Me.myCli90240SyncINCardSetting.Name = "myCli90240SyncINCardSetting"
        Me.myCli90240SyncINCardSetting.ProcessAutoRunEnabled = False
        Me.myCli90240SyncINCardSetting.ProcessAutoRunInMinute = 30
        Me.myCli90240SyncINCardSetting.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90240SyncINCardSetting.ProcessIsDownloadAll = False
        Me.myCli90240SyncINCardSetting.ProcessIsRunning = False
        Me.myCli90240SyncINCardSetting.ProcessLog = Nothing
        Me.myCli90240SyncINCardSetting.ProcessLogDetail = Nothing
        Me.myCli90240SyncINCardSetting.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 910)
        Me.myCli90240SyncINCardSetting.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90240SyncINCardSetting.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90240SyncINCardSetting.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90240SyncINCardSetting.Size = New System.Drawing.Size(180, 180)
        Me.myCli90240SyncINCardSetting.TabIndex = 23
        '
        'myCli90230SyncSalesman
        '
        Me.myCli90230SyncSalesman.AcClientSocketSyncID = "Salesman"
        Me.myCli90230SyncSalesman.EnabledSyncThreadToken = True
        Me.myCli90230SyncSalesman.Location = New System.Drawing.Point(382, 754)
        Me.myCli90230SyncSalesman.Name = "myCli90230SyncSalesman"
        Me.myCli90230SyncSalesman.ProcessAutoRunEnabled = False
        Me.myCli90230SyncSalesman.ProcessAutoRunInMinute = 60
        Me.myCli90230SyncSalesman.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90230SyncSalesman.ProcessIsDownloadAll = False
        Me.myCli90230SyncSalesman.ProcessIsRunning = False
        Me.myCli90230SyncSalesman.ProcessLog = Nothing
        Me.myCli90230SyncSalesman.ProcessLogDetail = Nothing
        Me.myCli90230SyncSalesman.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 952)
        Me.myCli90230SyncSalesman.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90230SyncSalesman.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90230SyncSalesman.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90230SyncSalesman.Size = New System.Drawing.Size(180, 180)
        Me.myCli90230SyncSalesman.TabIndex = 22
        '
        'myCli90220SyncPOSConfiguration
        '
        Me.myCli90220SyncPOSConfiguration.AcClientSocketSyncID = "POSConfiguration"
        Me.myCli90220SyncPOSConfiguration.EnabledSyncThreadToken = True
        Me.myCli90220SyncPOSConfiguration.Location = New System.Drawing.Point(755, 382)
        Me.myCli90220SyncPOSConfiguration.Name = "myCli90220SyncPOSConfiguration"
        Me.myCli90220SyncPOSConfiguration.ProcessAutoRunEnabled = False
        Me.myCli90220SyncPOSConfiguration.ProcessAutoRunInMinute = 60
        Me.myCli90220SyncPOSConfiguration.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90220SyncPOSConfiguration.ProcessIsDownloadAll = False
        Me.myCli90220SyncPOSConfiguration.ProcessIsRunning = False
        Me.myCli90220SyncPOSConfiguration.ProcessLog = Nothing
        Me.myCli90220SyncPOSConfiguration.ProcessLogDetail = Nothing
        Me.myCli90220SyncPOSConfiguration.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 979)
        Me.myCli90220SyncPOSConfiguration.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90220SyncPOSConfiguration.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90220SyncPOSConfiguration.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90220SyncPOSConfiguration.Size = New System.Drawing.Size(180, 180)
        Me.myCli90220SyncPOSConfiguration.TabIndex = 14
        '
        'myCli90210SyncClientSocketScript
        '
        Me.myCli90210SyncClientSocketScript.AcClientSocketSyncID = "ClientSocketScript"
        Me.myCli90210SyncClientSocketScript.EnabledSyncThreadToken = True
        Me.myCli90210SyncClientSocketScript.Location = New System.Drawing.Point(11, 568)
        Me.myCli90210SyncClientSocketScript.Name = "myCli90210SyncClientSocketScript"
        Me.myCli90210SyncClientSocketScript.ProcessAutoRunEnabled = False
        Me.myCli90210SyncClientSocketScript.ProcessAutoRunInMinute = 60
        Me.myCli90210SyncClientSocketScript.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90210SyncClientSocketScript.ProcessIsDownloadAll = False
        Me.myCli90210SyncClientSocketScript.ProcessIsRunning = False
        Me.myCli90210SyncClientSocketScript.ProcessLog = Nothing
        Me.myCli90210SyncClientSocketScript.ProcessLogDetail = Nothing
        Me.myCli90210SyncClientSocketScript.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 33)
        Me.myCli90210SyncClientSocketScript.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90210SyncClientSocketScript.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90210SyncClientSocketScript.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90210SyncClientSocketScript.Size = New System.Drawing.Size(180, 180)
        Me.myCli90210SyncClientSocketScript.TabIndex = 15
        '
        'myCli90200SyncVoucher
        '
        Me.myCli90200SyncVoucher.AcClientSocketSyncID = "Voucher"
        Me.myCli90200SyncVoucher.EnabledSyncThreadToken = True
        Me.myCli90200SyncVoucher.Location = New System.Drawing.Point(755, 568)
        Me.myCli90200SyncVoucher.Name = "myCli90200SyncVoucher"
        Me.myCli90200SyncVoucher.ProcessAutoRunEnabled = False
        Me.myCli90200SyncVoucher.ProcessAutoRunInMinute = 60
        Me.myCli90200SyncVoucher.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90200SyncVoucher.ProcessIsDownloadAll = False
        Me.myCli90200SyncVoucher.ProcessIsRunning = False
        Me.myCli90200SyncVoucher.ProcessLog = Nothing
        Me.myCli90200SyncVoucher.ProcessLogDetail = Nothing
        Me.myCli90200SyncVoucher.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 56)
        Me.myCli90200SyncVoucher.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90200SyncVoucher.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90200SyncVoucher.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90200SyncVoucher.Size = New System.Drawing.Size(180, 180)
        Me.myCli90200SyncVoucher.TabIndex = 19
        '
        'myCli90190SyncConfirmSales
        '
        Me.myCli90190SyncConfirmSales.AcClientSocketSyncID = "ConfirmSales"
        Me.myCli90190SyncConfirmSales.EnabledSyncThreadToken = True
        Me.myCli90190SyncConfirmSales.Location = New System.Drawing.Point(754, 196)
        Me.myCli90190SyncConfirmSales.Name = "myCli90190SyncConfirmSales"
        Me.myCli90190SyncConfirmSales.ProcessAutoRunEnabled = False
        Me.myCli90190SyncConfirmSales.ProcessAutoRunInMinute = 60
        Me.myCli90190SyncConfirmSales.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90190SyncConfirmSales.ProcessIsDownloadAll = False
        Me.myCli90190SyncConfirmSales.ProcessIsRunning = False
        Me.myCli90190SyncConfirmSales.ProcessLog = Nothing
        Me.myCli90190SyncConfirmSales.ProcessLogDetail = Nothing
        Me.myCli90190SyncConfirmSales.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 84)
        Me.myCli90190SyncConfirmSales.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90190SyncConfirmSales.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90190SyncConfirmSales.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90190SyncConfirmSales.Size = New System.Drawing.Size(180, 180)
        Me.myCli90190SyncConfirmSales.TabIndex = 9
        '
        'myCli90110SyncMember
        '
        Me.myCli90110SyncMember.AcClientSocketSyncID = "Member"
        Me.myCli90110SyncMember.EnabledSyncThreadToken = True
        Me.myCli90110SyncMember.Location = New System.Drawing.Point(569, 568)
        Me.myCli90110SyncMember.Name = "myCli90110SyncMember"
        Me.myCli90110SyncMember.ProcessAutoRunEnabled = False
        Me.myCli90110SyncMember.ProcessAutoRunInMinute = 60
        Me.myCli90110SyncMember.ProcessEndTime = New Date(2011, 11, 2, 14, 43, 14, 869)
        Me.myCli90110SyncMember.ProcessIsDownloadAll = False
        Me.myCli90110SyncMember.ProcessIsRunning = False
        Me.myCli90110SyncMember.ProcessLog = Nothing
        Me.myCli90110SyncMember.ProcessLogDetail = "Success. Time Elapsed : 0.0000 secs"
        Me.myCli90110SyncMember.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 103)
        Me.myCli90110SyncMember.ProcessStartTime = New Date(2011, 11, 2, 14, 43, 14, 869)
        Me.myCli90110SyncMember.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90110SyncMember.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90110SyncMember.Size = New System.Drawing.Size(180, 180)
        Me.myCli90110SyncMember.TabIndex = 18
        '
        'myCli90180SyncGHLCardType
        '
        Me.myCli90180SyncGHLCardType.AcClientSocketSyncID = "POSGHLCardType"
        Me.myCli90180SyncGHLCardType.EnabledSyncThreadToken = True
        Me.myCli90180SyncGHLCardType.Location = New System.Drawing.Point(10, 754)
        Me.myCli90180SyncGHLCardType.Name = "myCli90180SyncGHLCardType"
        Me.myCli90180SyncGHLCardType.ProcessAutoRunEnabled = False
        Me.myCli90180SyncGHLCardType.ProcessAutoRunInMinute = 60
        Me.myCli90180SyncGHLCardType.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90180SyncGHLCardType.ProcessIsDownloadAll = False
        Me.myCli90180SyncGHLCardType.ProcessIsRunning = False
        Me.myCli90180SyncGHLCardType.ProcessLog = Nothing
        Me.myCli90180SyncGHLCardType.ProcessLogDetail = Nothing
        Me.myCli90180SyncGHLCardType.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 128)
        Me.myCli90180SyncGHLCardType.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90180SyncGHLCardType.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90180SyncGHLCardType.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90180SyncGHLCardType.Size = New System.Drawing.Size(180, 180)
        Me.myCli90180SyncGHLCardType.TabIndex = 20
        '
        'myCli90100SyncPOSUser
        '
        Me.myCli90100SyncPOSUser.AcClientSocketSyncID = "POSUser"
        Me.myCli90100SyncPOSUser.EnabledSyncThreadToken = True
        Me.myCli90100SyncPOSUser.Location = New System.Drawing.Point(383, 568)
        Me.myCli90100SyncPOSUser.Name = "myCli90100SyncPOSUser"
        Me.myCli90100SyncPOSUser.ProcessAutoRunEnabled = False
        Me.myCli90100SyncPOSUser.ProcessAutoRunInMinute = 1
        Me.myCli90100SyncPOSUser.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90100SyncPOSUser.ProcessIsDownloadAll = False
        Me.myCli90100SyncPOSUser.ProcessIsRunning = False
        Me.myCli90100SyncPOSUser.ProcessLog = Nothing
        Me.myCli90100SyncPOSUser.ProcessLogDetail = Nothing
        Me.myCli90100SyncPOSUser.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 165)
        Me.myCli90100SyncPOSUser.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90100SyncPOSUser.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90100SyncPOSUser.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90100SyncPOSUser.Size = New System.Drawing.Size(180, 180)
        Me.myCli90100SyncPOSUser.TabIndex = 17
        '
        'myCli90120SyncStockImage
        '
        Me.myCli90120SyncStockImage.AcClientSocketSyncID = "StockImage"
        Me.myCli90120SyncStockImage.EnabledSyncThreadToken = True
        Me.myCli90120SyncStockImage.Location = New System.Drawing.Point(196, 754)
        Me.myCli90120SyncStockImage.Name = "myCli90120SyncStockImage"
        Me.myCli90120SyncStockImage.ProcessAutoRunEnabled = False
        Me.myCli90120SyncStockImage.ProcessAutoRunInMinute = 1
        Me.myCli90120SyncStockImage.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90120SyncStockImage.ProcessIsDownloadAll = False
        Me.myCli90120SyncStockImage.ProcessIsRunning = False
        Me.myCli90120SyncStockImage.ProcessLog = Nothing
        Me.myCli90120SyncStockImage.ProcessLogDetail = Nothing
        Me.myCli90120SyncStockImage.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 196)
        Me.myCli90120SyncStockImage.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90120SyncStockImage.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90120SyncStockImage.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90120SyncStockImage.Size = New System.Drawing.Size(180, 180)
        Me.myCli90120SyncStockImage.TabIndex = 21
        '
        'myCli90160SyncCashInOut
        '
        Me.myCli90160SyncCashInOut.AcClientSocketSyncID = "CashInOut"
        Me.myCli90160SyncCashInOut.EnabledSyncThreadToken = True
        Me.myCli90160SyncCashInOut.Location = New System.Drawing.Point(382, 10)
        Me.myCli90160SyncCashInOut.Name = "myCli90160SyncCashInOut"
        Me.myCli90160SyncCashInOut.ProcessAutoRunEnabled = False
        Me.myCli90160SyncCashInOut.ProcessAutoRunInMinute = 1
        Me.myCli90160SyncCashInOut.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90160SyncCashInOut.ProcessIsDownloadAll = False
        Me.myCli90160SyncCashInOut.ProcessIsRunning = False
        Me.myCli90160SyncCashInOut.ProcessLog = Nothing
        Me.myCli90160SyncCashInOut.ProcessLogDetail = Nothing
        Me.myCli90160SyncCashInOut.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 241)
        Me.myCli90160SyncCashInOut.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90160SyncCashInOut.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90160SyncCashInOut.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90160SyncCashInOut.Size = New System.Drawing.Size(180, 180)
        Me.myCli90160SyncCashInOut.TabIndex = 2
        '
        'myCli90090SyncPromotion
        '
        Me.myCli90090SyncPromotion.AcClientSocketSyncID = "Promotion"
        Me.myCli90090SyncPromotion.EnabledSyncThreadToken = True
        Me.myCli90090SyncPromotion.Location = New System.Drawing.Point(196, 196)
        Me.myCli90090SyncPromotion.Name = "myCli90090SyncPromotion"
        Me.myCli90090SyncPromotion.ProcessAutoRunEnabled = False
        Me.myCli90090SyncPromotion.ProcessAutoRunInMinute = 1
        Me.myCli90090SyncPromotion.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90090SyncPromotion.ProcessIsDownloadAll = False
        Me.myCli90090SyncPromotion.ProcessIsRunning = False
        Me.myCli90090SyncPromotion.ProcessLog = Nothing
        Me.myCli90090SyncPromotion.ProcessLogDetail = Nothing
        Me.myCli90090SyncPromotion.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 271)
        Me.myCli90090SyncPromotion.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90090SyncPromotion.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90090SyncPromotion.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90090SyncPromotion.Size = New System.Drawing.Size(180, 180)
        Me.myCli90090SyncPromotion.TabIndex = 6
        '
        'myCli90170SyncStaffMeal
        '
        Me.myCli90170SyncStaffMeal.AcClientSocketSyncID = "StaffMeal"
        Me.myCli90170SyncStaffMeal.EnabledSyncThreadToken = True
        Me.myCli90170SyncStaffMeal.Location = New System.Drawing.Point(754, 10)
        Me.myCli90170SyncStaffMeal.Name = "myCli90170SyncStaffMeal"
        Me.myCli90170SyncStaffMeal.ProcessAutoRunEnabled = False
        Me.myCli90170SyncStaffMeal.ProcessAutoRunInMinute = 1
        Me.myCli90170SyncStaffMeal.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90170SyncStaffMeal.ProcessIsDownloadAll = False
        Me.myCli90170SyncStaffMeal.ProcessIsRunning = False
        Me.myCli90170SyncStaffMeal.ProcessLog = Nothing
        Me.myCli90170SyncStaffMeal.ProcessLogDetail = Nothing
        Me.myCli90170SyncStaffMeal.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 44, 303)
        Me.myCli90170SyncStaffMeal.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90170SyncStaffMeal.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90170SyncStaffMeal.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90170SyncStaffMeal.Size = New System.Drawing.Size(180, 180)
        Me.myCli90170SyncStaffMeal.TabIndex = 4
        '
        'myCli90140SyncCashSales
        '
        Me.myCli90140SyncCashSales.AcClientSocketSyncID = "CashSales"
        Me.myCli90140SyncCashSales.EnabledSyncThreadToken = True
        Me.myCli90140SyncCashSales.Location = New System.Drawing.Point(10, 10)
        Me.myCli90140SyncCashSales.Name = "myCli90140SyncCashSales"
        Me.myCli90140SyncCashSales.ProcessAutoRunEnabled = False
        Me.myCli90140SyncCashSales.ProcessAutoRunInMinute = 1
        Me.myCli90140SyncCashSales.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90140SyncCashSales.ProcessIsDownloadAll = False
        Me.myCli90140SyncCashSales.ProcessIsRunning = False
        Me.myCli90140SyncCashSales.ProcessLog = Nothing
        Me.myCli90140SyncCashSales.ProcessLogDetail = Nothing
        Me.myCli90140SyncCashSales.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 333)
        Me.myCli90140SyncCashSales.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90140SyncCashSales.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90140SyncCashSales.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90140SyncCashSales.Size = New System.Drawing.Size(180, 180)
        Me.myCli90140SyncCashSales.TabIndex = 0
        '
        'myCli90150SyncCashCount
        '
        Me.myCli90150SyncCashCount.AcClientSocketSyncID = "CashCount"
        Me.myCli90150SyncCashCount.EnabledSyncThreadToken = True
        Me.myCli90150SyncCashCount.Location = New System.Drawing.Point(196, 10)
        Me.myCli90150SyncCashCount.Name = "myCli90150SyncCashCount"
        Me.myCli90150SyncCashCount.ProcessAutoRunEnabled = False
        Me.myCli90150SyncCashCount.ProcessAutoRunInMinute = 1
        Me.myCli90150SyncCashCount.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90150SyncCashCount.ProcessIsDownloadAll = False
        Me.myCli90150SyncCashCount.ProcessIsRunning = False
        Me.myCli90150SyncCashCount.ProcessLog = Nothing
        Me.myCli90150SyncCashCount.ProcessLogDetail = Nothing
        Me.myCli90150SyncCashCount.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 386)
        Me.myCli90150SyncCashCount.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90150SyncCashCount.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90150SyncCashCount.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90150SyncCashCount.Size = New System.Drawing.Size(180, 180)
        Me.myCli90150SyncCashCount.TabIndex = 1
        '
        'myCli90130SyncTimeAttendance
        '
        Me.myCli90130SyncTimeAttendance.AcClientSocketSyncID = "TimeAttendance"
        Me.myCli90130SyncTimeAttendance.EnabledSyncThreadToken = True
        Me.myCli90130SyncTimeAttendance.Location = New System.Drawing.Point(568, 10)
        Me.myCli90130SyncTimeAttendance.Name = "myCli90130SyncTimeAttendance"
        Me.myCli90130SyncTimeAttendance.ProcessAutoRunEnabled = False
        Me.myCli90130SyncTimeAttendance.ProcessAutoRunInMinute = 1
        Me.myCli90130SyncTimeAttendance.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90130SyncTimeAttendance.ProcessIsDownloadAll = False
        Me.myCli90130SyncTimeAttendance.ProcessIsRunning = False
        Me.myCli90130SyncTimeAttendance.ProcessLog = Nothing
        Me.myCli90130SyncTimeAttendance.ProcessLogDetail = Nothing
        Me.myCli90130SyncTimeAttendance.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 410)
        Me.myCli90130SyncTimeAttendance.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90130SyncTimeAttendance.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90130SyncTimeAttendance.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90130SyncTimeAttendance.Size = New System.Drawing.Size(180, 180)
        Me.myCli90130SyncTimeAttendance.TabIndex = 3
        '
        'myCli90080SyncPOSModifier
        '
        Me.myCli90080SyncPOSModifier.AcClientSocketSyncID = "POSModifier"
        Me.myCli90080SyncPOSModifier.EnabledSyncThreadToken = True
        Me.myCli90080SyncPOSModifier.Location = New System.Drawing.Point(568, 196)
        Me.myCli90080SyncPOSModifier.Name = "myCli90080SyncPOSModifier"
        Me.myCli90080SyncPOSModifier.ProcessAutoRunEnabled = False
        Me.myCli90080SyncPOSModifier.ProcessAutoRunInMinute = 1
        Me.myCli90080SyncPOSModifier.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90080SyncPOSModifier.ProcessIsDownloadAll = False
        Me.myCli90080SyncPOSModifier.ProcessIsRunning = False
        Me.myCli90080SyncPOSModifier.ProcessLog = Nothing
        Me.myCli90080SyncPOSModifier.ProcessLogDetail = Nothing
        Me.myCli90080SyncPOSModifier.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 443)
        Me.myCli90080SyncPOSModifier.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90080SyncPOSModifier.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90080SyncPOSModifier.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90080SyncPOSModifier.Size = New System.Drawing.Size(180, 180)
        Me.myCli90080SyncPOSModifier.TabIndex = 8
        '
        'myCli90070SyncStock
        '
        Me.myCli90070SyncStock.AcClientSocketSyncID = "Stock"
        Me.myCli90070SyncStock.EnabledSyncThreadToken = True
        Me.myCli90070SyncStock.Location = New System.Drawing.Point(10, 196)
        Me.myCli90070SyncStock.Name = "myCli90070SyncStock"
        Me.myCli90070SyncStock.ProcessAutoRunEnabled = False
        Me.myCli90070SyncStock.ProcessAutoRunInMinute = 1
        Me.myCli90070SyncStock.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90070SyncStock.ProcessIsDownloadAll = False
        Me.myCli90070SyncStock.ProcessIsRunning = False
        Me.myCli90070SyncStock.ProcessLog = Nothing
        Me.myCli90070SyncStock.ProcessLogDetail = Nothing
        Me.myCli90070SyncStock.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 510)
        Me.myCli90070SyncStock.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90070SyncStock.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90070SyncStock.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90070SyncStock.Size = New System.Drawing.Size(180, 180)
        Me.myCli90070SyncStock.TabIndex = 5
        '
        'myCli90060SyncPOSMenu
        '
        Me.myCli90060SyncPOSMenu.AcClientSocketSyncID = "POSMenu"
        Me.myCli90060SyncPOSMenu.EnabledSyncThreadToken = True
        Me.myCli90060SyncPOSMenu.Location = New System.Drawing.Point(382, 196)
        Me.myCli90060SyncPOSMenu.Name = "myCli90060SyncPOSMenu"
        Me.myCli90060SyncPOSMenu.ProcessAutoRunEnabled = False
        Me.myCli90060SyncPOSMenu.ProcessAutoRunInMinute = 1
        Me.myCli90060SyncPOSMenu.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90060SyncPOSMenu.ProcessIsDownloadAll = False
        Me.myCli90060SyncPOSMenu.ProcessIsRunning = False
        Me.myCli90060SyncPOSMenu.ProcessLog = Nothing
        Me.myCli90060SyncPOSMenu.ProcessLogDetail = Nothing
        Me.myCli90060SyncPOSMenu.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 554)
        Me.myCli90060SyncPOSMenu.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90060SyncPOSMenu.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90060SyncPOSMenu.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90060SyncPOSMenu.Size = New System.Drawing.Size(180, 180)
        Me.myCli90060SyncPOSMenu.TabIndex = 7
        '
        'myCli90050SyncDRATAZONews
        '
        Me.myCli90050SyncDRATAZONews.AcClientSocketSyncID = "POSNews"
        Me.myCli90050SyncDRATAZONews.EnabledSyncThreadToken = True
        Me.myCli90050SyncDRATAZONews.Location = New System.Drawing.Point(197, 568)
        Me.myCli90050SyncDRATAZONews.Name = "myCli90050SyncDRATAZONews"
        Me.myCli90050SyncDRATAZONews.ProcessAutoRunEnabled = False
        Me.myCli90050SyncDRATAZONews.ProcessAutoRunInMinute = 1
        Me.myCli90050SyncDRATAZONews.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90050SyncDRATAZONews.ProcessIsDownloadAll = False
        Me.myCli90050SyncDRATAZONews.ProcessIsRunning = False
        Me.myCli90050SyncDRATAZONews.ProcessLog = Nothing
        Me.myCli90050SyncDRATAZONews.ProcessLogDetail = Nothing
        Me.myCli90050SyncDRATAZONews.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 575)
        Me.myCli90050SyncDRATAZONews.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90050SyncDRATAZONews.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90050SyncDRATAZONews.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90050SyncDRATAZONews.Size = New System.Drawing.Size(180, 180)
        Me.myCli90050SyncDRATAZONews.TabIndex = 16
        '
        'myCli90040SyncDiscountReason
        '
        Me.myCli90040SyncDiscountReason.AcClientSocketSyncID = "POSDiscountReason"
        Me.myCli90040SyncDiscountReason.EnabledSyncThreadToken = True
        Me.myCli90040SyncDiscountReason.Location = New System.Drawing.Point(569, 382)
        Me.myCli90040SyncDiscountReason.Name = "myCli90040SyncDiscountReason"
        Me.myCli90040SyncDiscountReason.ProcessAutoRunEnabled = False
        Me.myCli90040SyncDiscountReason.ProcessAutoRunInMinute = 1
        Me.myCli90040SyncDiscountReason.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90040SyncDiscountReason.ProcessIsDownloadAll = False
        Me.myCli90040SyncDiscountReason.ProcessIsRunning = False
        Me.myCli90040SyncDiscountReason.ProcessLog = Nothing
        Me.myCli90040SyncDiscountReason.ProcessLogDetail = Nothing
        Me.myCli90040SyncDiscountReason.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 604)
        Me.myCli90040SyncDiscountReason.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90040SyncDiscountReason.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90040SyncDiscountReason.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90040SyncDiscountReason.Size = New System.Drawing.Size(180, 180)
        Me.myCli90040SyncDiscountReason.TabIndex = 13
        '
        'myCli90030SyncCashCountType
        '
        Me.myCli90030SyncCashCountType.AcClientSocketSyncID = "POSCashCountType"
        Me.myCli90030SyncCashCountType.EnabledSyncThreadToken = True
        Me.myCli90030SyncCashCountType.Location = New System.Drawing.Point(383, 382)
        Me.myCli90030SyncCashCountType.Name = "myCli90030SyncCashCountType"
        Me.myCli90030SyncCashCountType.ProcessAutoRunEnabled = False
        Me.myCli90030SyncCashCountType.ProcessAutoRunInMinute = 1
        Me.myCli90030SyncCashCountType.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90030SyncCashCountType.ProcessIsDownloadAll = False
        Me.myCli90030SyncCashCountType.ProcessIsRunning = False
        Me.myCli90030SyncCashCountType.ProcessLog = Nothing
        Me.myCli90030SyncCashCountType.ProcessLogDetail = Nothing
        Me.myCli90030SyncCashCountType.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 615)
        Me.myCli90030SyncCashCountType.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90030SyncCashCountType.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90030SyncCashCountType.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90030SyncCashCountType.Size = New System.Drawing.Size(180, 180)
        Me.myCli90030SyncCashCountType.TabIndex = 12
        '
        'myCli90020SyncPaymentType
        '
        Me.myCli90020SyncPaymentType.AcClientSocketSyncID = "POSPaymentType"
        Me.myCli90020SyncPaymentType.EnabledSyncThreadToken = True
        Me.myCli90020SyncPaymentType.Location = New System.Drawing.Point(11, 382)
        Me.myCli90020SyncPaymentType.Name = "myCli90020SyncPaymentType"
        Me.myCli90020SyncPaymentType.ProcessAutoRunEnabled = False
        Me.myCli90020SyncPaymentType.ProcessAutoRunInMinute = 60
        Me.myCli90020SyncPaymentType.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90020SyncPaymentType.ProcessIsDownloadAll = False
        Me.myCli90020SyncPaymentType.ProcessIsRunning = False
        Me.myCli90020SyncPaymentType.ProcessLog = Nothing
        Me.myCli90020SyncPaymentType.ProcessLogDetail = Nothing
        Me.myCli90020SyncPaymentType.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 667)
        Me.myCli90020SyncPaymentType.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90020SyncPaymentType.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90020SyncPaymentType.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90020SyncPaymentType.Size = New System.Drawing.Size(180, 180)
        Me.myCli90020SyncPaymentType.TabIndex = 10
        '
        'myCli90010SyncDiscountType
        '
        Me.myCli90010SyncDiscountType.AcClientSocketSyncID = "POSDiscountType"
        Me.myCli90010SyncDiscountType.EnabledSyncThreadToken = True
        Me.myCli90010SyncDiscountType.Location = New System.Drawing.Point(197, 382)
        Me.myCli90010SyncDiscountType.Name = "myCli90010SyncDiscountType"
        Me.myCli90010SyncDiscountType.ProcessAutoRunEnabled = False
        Me.myCli90010SyncDiscountType.ProcessAutoRunInMinute = 60
        Me.myCli90010SyncDiscountType.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90010SyncDiscountType.ProcessIsDownloadAll = False
        Me.myCli90010SyncDiscountType.ProcessIsRunning = False
        Me.myCli90010SyncDiscountType.ProcessLog = Nothing
        Me.myCli90010SyncDiscountType.ProcessLogDetail = Nothing
        Me.myCli90010SyncDiscountType.ProcessNextRunTime = New Date(2022, 6, 14, 17, 26, 43, 711)
        Me.myCli90010SyncDiscountType.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90010SyncDiscountType.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90010SyncDiscountType.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90010SyncDiscountType.Size = New System.Drawing.Size(180, 180)
        Me.myCli90010SyncDiscountType.TabIndex = 11
        '
        'xtpCommandCenter
        '
        Me.xtpCommandCenter.Controls.Add(Me.btnTimerThreadDisable)
        Me.xtpCommandCenter.Controls.Add(Me.btnTimerThreadEnable)
        Me.xtpCommandCenter.Controls.Add(Me.btnProcessAllUpdates)
        Me.xtpCommandCenter.Controls.Add(Me.btnProcessAllUpload)
        Me.xtpCommandCenter.Name = "xtpCommandCenter"
        Me.xtpCommandCenter.Size = New System.Drawing.Size(1014, 724)
        Me.xtpCommandCenter.Text = "Command Center"
        '
        'btnTimerThreadDisable
        '
        Me.btnTimerThreadDisable.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.btnTimerThreadDisable.Appearance.Options.UseFont = True
        Me.btnTimerThreadDisable.ImageOptions.Image = CType(resources.GetObject("btnTimerThreadDisable.ImageOptions.Image"), System.Drawing.Image)
        Me.btnTimerThreadDisable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btnTimerThreadDisable.Location = New System.Drawing.Point(345, 159)
        Me.btnTimerThreadDisable.Name = "btnTimerThreadDisable"
        Me.btnTimerThreadDisable.Size = New System.Drawing.Size(272, 73)
        Me.btnTimerThreadDisable.TabIndex = 3
        Me.btnTimerThreadDisable.Text = "Disable Timer Thread"
        '
        'btnTimerThreadEnable
        '
        Me.btnTimerThreadEnable.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.btnTimerThreadEnable.Appearance.Options.UseFont = True
        Me.btnTimerThreadEnable.ImageOptions.Image = CType(resources.GetObject("btnTimerThreadEnable.ImageOptions.Image"), System.Drawing.Image)
        Me.btnTimerThreadEnable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btnTimerThreadEnable.Location = New System.Drawing.Point(25, 159)
        Me.btnTimerThreadEnable.Name = "btnTimerThreadEnable"
        Me.btnTimerThreadEnable.Size = New System.Drawing.Size(272, 73)
        Me.btnTimerThreadEnable.TabIndex = 2
        Me.btnTimerThreadEnable.Text = "Enable Timer Thread"
        '
        'btnProcessAllUpdates
        '
        Me.btnProcessAllUpdates.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.btnProcessAllUpdates.Appearance.Options.UseFont = True
        Me.btnProcessAllUpdates.ImageOptions.Image = My.Resources.Resources.data_down
        Me.btnProcessAllUpdates.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btnProcessAllUpdates.Location = New System.Drawing.Point(345, 37)
        Me.btnProcessAllUpdates.Name = "btnProcessAllUpdates"
        Me.btnProcessAllUpdates.Size = New System.Drawing.Size(272, 73)
        Me.btnProcessAllUpdates.TabIndex = 1
        Me.btnProcessAllUpdates.Text = "Process All Downloads Now"
        '
        'btnProcessAllUpload
        '
        Me.btnProcessAllUpload.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.btnProcessAllUpload.Appearance.Options.UseFont = True
        Me.btnProcessAllUpload.ImageOptions.Image = My.Resources.Resources.data_up
        Me.btnProcessAllUpload.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btnProcessAllUpload.Location = New System.Drawing.Point(25, 37)
        Me.btnProcessAllUpload.Name = "btnProcessAllUpload"
        Me.btnProcessAllUpload.Size = New System.Drawing.Size(272, 73)
        Me.btnProcessAllUpload.TabIndex = 0
        Me.btnProcessAllUpload.Text = "Process All Uploads Now"
        '
        'cli40040DownloadUpload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(1016, 749)
        Me.Controls.Add(Me.xtabMain)
        Me.IconOptions.Icon = CType(resources.GetObject("cli40040DownloadUpload.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "cli40040DownloadUpload"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Download/Upload Process"
        CType(Me.xtabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.xtabMain.ResumeLayout(False)
        Me.xtpSyncProcess.ResumeLayout(False)
        Me.xtpCommandCenter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents myCli90410SyncNotice2GoStore As SmartIMSClientSocket.cli90410SyncNotice2GoStore
    Friend WithEvents myCli90420SyncPOSEReceipt As SmartIMSClientSocket.cli90420SyncPosEReceipt
    Friend WithEvents myCli90430SyncRazerRMS As SmartIMSClientSocket.cli90430SyncRazerRMS
    Friend WithEvents myCli90440SyncPOSLogRazerRMS As SmartIMSClientSocket.cli90440SyncPOSLogRazerRMS
    Friend WithEvents myCli90460SyncEInvoiceSetting As SmartIMSClientSocket.cli90460SyncEInvoiceSetting
    Friend WithEvents myCli90470SyncGrabFoodMenuBatch As SmartIMSClientSocket.cli90470SyncGrabFoodMenuBatch
    Friend WithEvents myCli90480SyncSysTerminalHist As SmartIMSClientSocket.cli90480SyncSysTerminalHist
End Class
