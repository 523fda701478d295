Partial Class cli40040DownloadUpload
    Inherits SmartIMSClientSocket.smartScreenBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli40040DownloadUpload))
        xtabMain = New DevExpress.XtraTab.XtraTabControl()
        xtpSyncProcess = New DevExpress.XtraTab.XtraTabPage()
        myCli90440SyncPOSDataBackup = New cli90440SyncPOSDataBackup()
        myCli90430SyncXilnexSetting = New cli90430SyncXilnexSetting()
        myCli90420SyncPOSTerminalShift = New cli90420SyncPOSTerminalShift()
        myCli90140SyncCashSales = New cli90140SyncCashSales()
        myCli90410SyncAcTax = New cli90410SyncAcTax()
        myCli90400SyncINCardCouponBatch = New cli90400SyncINCardCouponBatch()
        myCli90390SyncPOSLogRazerRMS = New cli90390SyncPOSLogRazerRMS()
        myCli90380SyncPOSLogCreditCard = New cli90380SyncPOSLogCreditCard()
        myCli90370SyncPOSReceiptEmail = New cli90370SyncPOSReceiptEmail()
        myCli90360SyncRazerRMS = New cli90360SyncRazerRMS()
        myCli90350SyncRazerInvoice = New cli90350SyncRazerInvoice()
        myCli90340SyncRazerEWallet = New cli90340SyncRazerEWallet()
        myCli90330SyncLalamove = New cli90330SyncLalamove()
        myCli90290SyncPOSReportFormat = New cli90290SyncPOSReportFormat()
        myCli90280SyncPOSSetting = New cli90280SyncPOSSetting()
        myCli90300SyncSurvey = New cli90300SyncSurvey()
        myCli90310SyncReferral = New cli90310SyncReferral()
        myCli90270SyncPOSUpdate = New cli90270SyncPOSUpdate()
        myCli90260SyncShoppe2GoStore = New cli90260SyncShoppe2GoStore()
        myCli90250SyncMIFARESetting = New cli90250SyncMIFARESetting()
        myCli90240SyncINCardSetting = New cli90240SyncINCardSetting()
        myCli90230SyncSalesman = New cli90230SyncSalesman()
        myCli90220SyncPOSConfiguration = New cli90220SyncPOSConfiguration()
        myCli90210SyncClientSocketScript = New cli90210SyncClientSocketScript()
        myCli90200SyncVoucher = New cli90200SyncVoucher()
        myCli90190SyncConfirmSales = New cli90190SyncConfirmSales()
        myCli90110SyncMember = New cli90110SyncMember()
        myCli90180SyncGHLCardType = New cli90180SyncGHLCardType()
        myCli90100SyncPOSUser = New cli90100SyncPOSUser()
        myCli90120SyncStockImage = New cli90120SyncStockImage()
        myCli90160SyncCashInOut = New cli90160SyncCashInOut()
        myCli90090SyncPromotion = New cli90090SyncPromotion()
        myCli90170SyncStaffMeal = New cli90170SyncStaffMeal()
        myCli90150SyncCashCount = New cli90150SyncCashCount()
        myCli90130SyncTimeAttendance = New cli90130SyncTimeAttendance()
        myCli90080SyncPOSModifier = New cli90080SyncPOSModifier()
        myCli90070SyncStock = New cli90070SyncStock()
        myCli90060SyncPOSMenu = New cli90060SyncPOSMenu()
        myCli90050SyncDRATAZONews = New cli90050SyncDRATAZONews()
        myCli90040SyncDiscountReason = New cli90040SyncDiscountReason()
        myCli90030SyncCashCountType = New cli90030SyncCashCountType()
        myCli90020SyncPaymentType = New cli90020SyncPaymentType()
        myCli90010SyncDiscountType = New cli90010SyncDiscountType()
        xtpCommandCenter = New DevExpress.XtraTab.XtraTabPage()
        btnTimerThreadDisable = New DevExpress.XtraEditors.SimpleButton()
        btnTimerThreadEnable = New DevExpress.XtraEditors.SimpleButton()
        btnProcessAllUpdates = New DevExpress.XtraEditors.SimpleButton()
        btnProcessAllUpload = New DevExpress.XtraEditors.SimpleButton()
        myCli90450SyncXilnexSalesSubmit = New cli90450SyncXilnexSalesSubmit()
        CType(xtabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        xtabMain.SuspendLayout()
        xtpSyncProcess.SuspendLayout()
        xtpCommandCenter.SuspendLayout()
        SuspendLayout()
        ' 
        ' xtabMain
        ' 
        xtabMain.Dock = DockStyle.Fill
        xtabMain.HeaderLocation = DevExpress.XtraTab.TabHeaderLocation.Bottom
        xtabMain.Location = New Point(0, 0)
        xtabMain.Name = "xtabMain"
        xtabMain.SelectedTabPage = xtpSyncProcess
        xtabMain.Size = New Size(1016, 749)
        xtabMain.TabIndex = 0
        xtabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {xtpSyncProcess, xtpCommandCenter})
        ' 
        ' xtpSyncProcess
        ' 
        xtpSyncProcess.AutoScroll = True
        xtpSyncProcess.Controls.Add(myCli90450SyncXilnexSalesSubmit)
        xtpSyncProcess.Controls.Add(myCli90440SyncPOSDataBackup)
        xtpSyncProcess.Controls.Add(myCli90430SyncXilnexSetting)
        xtpSyncProcess.Controls.Add(myCli90420SyncPOSTerminalShift)
        xtpSyncProcess.Controls.Add(myCli90140SyncCashSales)
        xtpSyncProcess.Controls.Add(myCli90410SyncAcTax)
        xtpSyncProcess.Controls.Add(myCli90400SyncINCardCouponBatch)
        xtpSyncProcess.Controls.Add(myCli90390SyncPOSLogRazerRMS)
        xtpSyncProcess.Controls.Add(myCli90380SyncPOSLogCreditCard)
        xtpSyncProcess.Controls.Add(myCli90370SyncPOSReceiptEmail)
        xtpSyncProcess.Controls.Add(myCli90360SyncRazerRMS)
        xtpSyncProcess.Controls.Add(myCli90350SyncRazerInvoice)
        xtpSyncProcess.Controls.Add(myCli90340SyncRazerEWallet)
        xtpSyncProcess.Controls.Add(myCli90330SyncLalamove)
        xtpSyncProcess.Controls.Add(myCli90290SyncPOSReportFormat)
        xtpSyncProcess.Controls.Add(myCli90280SyncPOSSetting)
        xtpSyncProcess.Controls.Add(myCli90300SyncSurvey)
        xtpSyncProcess.Controls.Add(myCli90310SyncReferral)
        xtpSyncProcess.Controls.Add(myCli90270SyncPOSUpdate)
        xtpSyncProcess.Controls.Add(myCli90260SyncShoppe2GoStore)
        xtpSyncProcess.Controls.Add(myCli90250SyncMIFARESetting)
        xtpSyncProcess.Controls.Add(myCli90240SyncINCardSetting)
        xtpSyncProcess.Controls.Add(myCli90230SyncSalesman)
        xtpSyncProcess.Controls.Add(myCli90220SyncPOSConfiguration)
        xtpSyncProcess.Controls.Add(myCli90210SyncClientSocketScript)
        xtpSyncProcess.Controls.Add(myCli90200SyncVoucher)
        xtpSyncProcess.Controls.Add(myCli90190SyncConfirmSales)
        xtpSyncProcess.Controls.Add(myCli90110SyncMember)
        xtpSyncProcess.Controls.Add(myCli90180SyncGHLCardType)
        xtpSyncProcess.Controls.Add(myCli90100SyncPOSUser)
        xtpSyncProcess.Controls.Add(myCli90120SyncStockImage)
        xtpSyncProcess.Controls.Add(myCli90160SyncCashInOut)
        xtpSyncProcess.Controls.Add(myCli90090SyncPromotion)
        xtpSyncProcess.Controls.Add(myCli90170SyncStaffMeal)
        xtpSyncProcess.Controls.Add(myCli90150SyncCashCount)
        xtpSyncProcess.Controls.Add(myCli90130SyncTimeAttendance)
        xtpSyncProcess.Controls.Add(myCli90080SyncPOSModifier)
        xtpSyncProcess.Controls.Add(myCli90070SyncStock)
        xtpSyncProcess.Controls.Add(myCli90060SyncPOSMenu)
        xtpSyncProcess.Controls.Add(myCli90050SyncDRATAZONews)
        xtpSyncProcess.Controls.Add(myCli90040SyncDiscountReason)
        xtpSyncProcess.Controls.Add(myCli90030SyncCashCountType)
        xtpSyncProcess.Controls.Add(myCli90020SyncPaymentType)
        xtpSyncProcess.Controls.Add(myCli90010SyncDiscountType)
        xtpSyncProcess.Name = "xtpSyncProcess"
        xtpSyncProcess.Size = New Size(1014, 724)
        xtpSyncProcess.Text = "Synchronize Process"
        ' 
        ' myCli90440SyncPOSDataBackup
        ' 
        myCli90440SyncPOSDataBackup.AcClientSocketSyncID = "POSDataBackup"
        myCli90440SyncPOSDataBackup.EnabledSyncThreadToken = True
        myCli90440SyncPOSDataBackup.Location = New Point(382, 1501)
        myCli90440SyncPOSDataBackup.Name = "myCli90440SyncPOSDataBackup"
        myCli90440SyncPOSDataBackup.ProcessAutoRunEnabled = False
        myCli90440SyncPOSDataBackup.ProcessAutoRunInMinute = 30
        myCli90440SyncPOSDataBackup.ProcessEndTime = New Date(CLng(0))
        myCli90440SyncPOSDataBackup.ProcessIsDownloadAll = False
        myCli90440SyncPOSDataBackup.ProcessIsRunning = False
        myCli90440SyncPOSDataBackup.ProcessLog = Nothing
        myCli90440SyncPOSDataBackup.ProcessLogDetail = Nothing
        myCli90440SyncPOSDataBackup.ProcessNextRunTime = New Date(2022, 5, 23, 18, 26, 45, 175)
        myCli90440SyncPOSDataBackup.ProcessStartTime = New Date(CLng(0))
        myCli90440SyncPOSDataBackup.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90440SyncPOSDataBackup.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90440SyncPOSDataBackup.Size = New Size(552, 180)
        myCli90440SyncPOSDataBackup.TabIndex = 42
        ' 
        ' myCli90430SyncXilnexSetting
        ' 
        myCli90430SyncXilnexSetting.AcClientSocketSyncID = "XilnexSetting"
        myCli90430SyncXilnexSetting.EnabledSyncThreadToken = True
        myCli90430SyncXilnexSetting.Location = New Point(754, 1315)
        myCli90430SyncXilnexSetting.Name = "myCli90430SyncXilnexSetting"
        myCli90430SyncXilnexSetting.ProcessAutoRunEnabled = False
        myCli90430SyncXilnexSetting.ProcessAutoRunInMinute = 30
        myCli90430SyncXilnexSetting.ProcessEndTime = New Date(CLng(0))
        myCli90430SyncXilnexSetting.ProcessIsDownloadAll = False
        myCli90430SyncXilnexSetting.ProcessIsRunning = False
        myCli90430SyncXilnexSetting.ProcessLog = Nothing
        myCli90430SyncXilnexSetting.ProcessLogDetail = Nothing
        myCli90430SyncXilnexSetting.ProcessNextRunTime = New Date(2021, 12, 10, 15, 1, 38, 653)
        myCli90430SyncXilnexSetting.ProcessStartTime = New Date(CLng(0))
        myCli90430SyncXilnexSetting.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90430SyncXilnexSetting.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90430SyncXilnexSetting.Size = New Size(180, 180)
        myCli90430SyncXilnexSetting.TabIndex = 40
        ' 
        ' myCli90420SyncPOSTerminalShift
        ' 
        myCli90420SyncPOSTerminalShift.AcClientSocketSyncID = "POSTerminalShift"
        myCli90420SyncPOSTerminalShift.EnabledSyncThreadToken = True
        myCli90420SyncPOSTerminalShift.Location = New Point(568, 11)
        myCli90420SyncPOSTerminalShift.Name = "myCli90420SyncPOSTerminalShift"
        myCli90420SyncPOSTerminalShift.ProcessAutoRunEnabled = False
        myCli90420SyncPOSTerminalShift.ProcessAutoRunInMinute = 30
        myCli90420SyncPOSTerminalShift.ProcessEndTime = New Date(CLng(0))
        myCli90420SyncPOSTerminalShift.ProcessIsDownloadAll = False
        myCli90420SyncPOSTerminalShift.ProcessIsRunning = False
        myCli90420SyncPOSTerminalShift.ProcessLog = Nothing
        myCli90420SyncPOSTerminalShift.ProcessLogDetail = Nothing
        myCli90420SyncPOSTerminalShift.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 742)
        myCli90420SyncPOSTerminalShift.ProcessStartTime = New Date(CLng(0))
        myCli90420SyncPOSTerminalShift.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90420SyncPOSTerminalShift.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90420SyncPOSTerminalShift.Size = New Size(180, 180)
        myCli90420SyncPOSTerminalShift.TabIndex = 36
        ' 
        ' myCli90140SyncCashSales
        ' 
        myCli90140SyncCashSales.AcClientSocketSyncID = "CashSales"
        myCli90140SyncCashSales.EnabledSyncThreadToken = True
        myCli90140SyncCashSales.Location = New Point(11, 11)
        myCli90140SyncCashSales.Name = "myCli90140SyncCashSales"
        myCli90140SyncCashSales.ProcessAutoRunEnabled = False
        myCli90140SyncCashSales.ProcessAutoRunInMinute = 1
        myCli90140SyncCashSales.ProcessEndTime = New Date(CLng(0))
        myCli90140SyncCashSales.ProcessIsDownloadAll = False
        myCli90140SyncCashSales.ProcessIsRunning = False
        myCli90140SyncCashSales.ProcessLog = Nothing
        myCli90140SyncCashSales.ProcessLogDetail = Nothing
        myCli90140SyncCashSales.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 791)
        myCli90140SyncCashSales.ProcessStartTime = New Date(CLng(0))
        myCli90140SyncCashSales.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90140SyncCashSales.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90140SyncCashSales.Size = New Size(180, 180)
        myCli90140SyncCashSales.TabIndex = 0
        ' 
        ' myCli90410SyncAcTax
        ' 
        myCli90410SyncAcTax.AcClientSocketSyncID = "AcTax"
        myCli90410SyncAcTax.EnabledSyncThreadToken = True
        myCli90410SyncAcTax.Location = New Point(11, 1315)
        myCli90410SyncAcTax.Name = "myCli90410SyncAcTax"
        myCli90410SyncAcTax.ProcessAutoRunEnabled = False
        myCli90410SyncAcTax.ProcessAutoRunInMinute = 30
        myCli90410SyncAcTax.ProcessEndTime = New Date(CLng(0))
        myCli90410SyncAcTax.ProcessIsDownloadAll = False
        myCli90410SyncAcTax.ProcessIsRunning = False
        myCli90410SyncAcTax.ProcessLog = Nothing
        myCli90410SyncAcTax.ProcessLogDetail = Nothing
        myCli90410SyncAcTax.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 820)
        myCli90410SyncAcTax.ProcessStartTime = New Date(CLng(0))
        myCli90410SyncAcTax.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90410SyncAcTax.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90410SyncAcTax.Size = New Size(180, 180)
        myCli90410SyncAcTax.TabIndex = 36
        ' 
        ' myCli90400SyncINCardCouponBatch
        ' 
        myCli90400SyncINCardCouponBatch.AcClientSocketSyncID = "INCardCouponBatch"
        myCli90400SyncINCardCouponBatch.EnabledSyncThreadToken = True
        myCli90400SyncINCardCouponBatch.Location = New Point(754, 757)
        myCli90400SyncINCardCouponBatch.Name = "myCli90400SyncINCardCouponBatch"
        myCli90400SyncINCardCouponBatch.ProcessAutoRunEnabled = False
        myCli90400SyncINCardCouponBatch.ProcessAutoRunInMinute = 30
        myCli90400SyncINCardCouponBatch.ProcessEndTime = New Date(CLng(0))
        myCli90400SyncINCardCouponBatch.ProcessIsDownloadAll = False
        myCli90400SyncINCardCouponBatch.ProcessIsRunning = False
        myCli90400SyncINCardCouponBatch.ProcessLog = Nothing
        myCli90400SyncINCardCouponBatch.ProcessLogDetail = Nothing
        myCli90400SyncINCardCouponBatch.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 850)
        myCli90400SyncINCardCouponBatch.ProcessStartTime = New Date(CLng(0))
        myCli90400SyncINCardCouponBatch.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90400SyncINCardCouponBatch.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90400SyncINCardCouponBatch.Size = New Size(180, 180)
        myCli90400SyncINCardCouponBatch.TabIndex = 25
        ' 
        ' myCli90390SyncPOSLogRazerRMS
        ' 
        myCli90390SyncPOSLogRazerRMS.AcClientSocketSyncID = "POSLogRazerRMS"
        myCli90390SyncPOSLogRazerRMS.EnabledSyncThreadToken = True
        myCli90390SyncPOSLogRazerRMS.Location = New Point(382, 1315)
        myCli90390SyncPOSLogRazerRMS.Name = "myCli90390SyncPOSLogRazerRMS"
        myCli90390SyncPOSLogRazerRMS.ProcessAutoRunEnabled = False
        myCli90390SyncPOSLogRazerRMS.ProcessAutoRunInMinute = 30
        myCli90390SyncPOSLogRazerRMS.ProcessEndTime = New Date(CLng(0))
        myCli90390SyncPOSLogRazerRMS.ProcessIsDownloadAll = False
        myCli90390SyncPOSLogRazerRMS.ProcessIsRunning = False
        myCli90390SyncPOSLogRazerRMS.ProcessLog = Nothing
        myCli90390SyncPOSLogRazerRMS.ProcessLogDetail = Nothing
        myCli90390SyncPOSLogRazerRMS.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 936)
        myCli90390SyncPOSLogRazerRMS.ProcessStartTime = New Date(CLng(0))
        myCli90390SyncPOSLogRazerRMS.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90390SyncPOSLogRazerRMS.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90390SyncPOSLogRazerRMS.Size = New Size(180, 180)
        myCli90390SyncPOSLogRazerRMS.TabIndex = 38
        ' 
        ' myCli90380SyncPOSLogCreditCard
        ' 
        myCli90380SyncPOSLogCreditCard.AcClientSocketSyncID = "POSLogCreditCard"
        myCli90380SyncPOSLogCreditCard.EnabledSyncThreadToken = True
        myCli90380SyncPOSLogCreditCard.Location = New Point(196, 1315)
        myCli90380SyncPOSLogCreditCard.Name = "myCli90380SyncPOSLogCreditCard"
        myCli90380SyncPOSLogCreditCard.ProcessAutoRunEnabled = False
        myCli90380SyncPOSLogCreditCard.ProcessAutoRunInMinute = 30
        myCli90380SyncPOSLogCreditCard.ProcessEndTime = New Date(CLng(0))
        myCli90380SyncPOSLogCreditCard.ProcessIsDownloadAll = False
        myCli90380SyncPOSLogCreditCard.ProcessIsRunning = False
        myCli90380SyncPOSLogCreditCard.ProcessLog = Nothing
        myCli90380SyncPOSLogCreditCard.ProcessLogDetail = Nothing
        myCli90380SyncPOSLogCreditCard.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 983)
        myCli90380SyncPOSLogCreditCard.ProcessStartTime = New Date(CLng(0))
        myCli90380SyncPOSLogCreditCard.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90380SyncPOSLogCreditCard.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90380SyncPOSLogCreditCard.Size = New Size(180, 180)
        myCli90380SyncPOSLogCreditCard.TabIndex = 37
        ' 
        ' myCli90370SyncPOSReceiptEmail
        ' 
        myCli90370SyncPOSReceiptEmail.AcClientSocketSyncID = "POSReceiptEmail"
        myCli90370SyncPOSReceiptEmail.EnabledSyncThreadToken = True
        myCli90370SyncPOSReceiptEmail.Location = New Point(754, 1129)
        myCli90370SyncPOSReceiptEmail.Name = "myCli90370SyncPOSReceiptEmail"
        myCli90370SyncPOSReceiptEmail.ProcessAutoRunEnabled = False
        myCli90370SyncPOSReceiptEmail.ProcessAutoRunInMinute = 30
        myCli90370SyncPOSReceiptEmail.ProcessEndTime = New Date(CLng(0))
        myCli90370SyncPOSReceiptEmail.ProcessIsDownloadAll = False
        myCli90370SyncPOSReceiptEmail.ProcessIsRunning = False
        myCli90370SyncPOSReceiptEmail.ProcessLog = Nothing
        myCli90370SyncPOSReceiptEmail.ProcessLogDetail = Nothing
        myCli90370SyncPOSReceiptEmail.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 991)
        myCli90370SyncPOSReceiptEmail.ProcessStartTime = New Date(CLng(0))
        myCli90370SyncPOSReceiptEmail.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90370SyncPOSReceiptEmail.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90370SyncPOSReceiptEmail.Size = New Size(180, 180)
        myCli90370SyncPOSReceiptEmail.TabIndex = 35
        ' 
        ' myCli90360SyncRazerRMS
        ' 
        myCli90360SyncRazerRMS.AcClientSocketSyncID = "RazerRMS"
        myCli90360SyncRazerRMS.EnabledSyncThreadToken = True
        myCli90360SyncRazerRMS.Location = New Point(568, 1129)
        myCli90360SyncRazerRMS.Name = "myCli90360SyncRazerRMS"
        myCli90360SyncRazerRMS.ProcessAutoRunEnabled = False
        myCli90360SyncRazerRMS.ProcessAutoRunInMinute = 30
        myCli90360SyncRazerRMS.ProcessEndTime = New Date(CLng(0))
        myCli90360SyncRazerRMS.ProcessIsDownloadAll = False
        myCli90360SyncRazerRMS.ProcessIsRunning = False
        myCli90360SyncRazerRMS.ProcessLog = Nothing
        myCli90360SyncRazerRMS.ProcessLogDetail = Nothing
        myCli90360SyncRazerRMS.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 41, 27)
        myCli90360SyncRazerRMS.ProcessStartTime = New Date(CLng(0))
        myCli90360SyncRazerRMS.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90360SyncRazerRMS.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90360SyncRazerRMS.Size = New Size(180, 180)
        myCli90360SyncRazerRMS.TabIndex = 34
        ' 
        ' myCli90350SyncRazerInvoice
        ' 
        myCli90350SyncRazerInvoice.AcClientSocketSyncID = "RazerInvoice"
        myCli90350SyncRazerInvoice.EnabledSyncThreadToken = True
        myCli90350SyncRazerInvoice.Location = New Point(382, 1128)
        myCli90350SyncRazerInvoice.Name = "myCli90350SyncRazerInvoice"
        myCli90350SyncRazerInvoice.ProcessAutoRunEnabled = False
        myCli90350SyncRazerInvoice.ProcessAutoRunInMinute = 30
        myCli90350SyncRazerInvoice.ProcessEndTime = New Date(CLng(0))
        myCli90350SyncRazerInvoice.ProcessIsDownloadAll = False
        myCli90350SyncRazerInvoice.ProcessIsRunning = False
        myCli90350SyncRazerInvoice.ProcessLog = Nothing
        myCli90350SyncRazerInvoice.ProcessLogDetail = Nothing
        myCli90350SyncRazerInvoice.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 41, 51)
        myCli90350SyncRazerInvoice.ProcessStartTime = New Date(CLng(0))
        myCli90350SyncRazerInvoice.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90350SyncRazerInvoice.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90350SyncRazerInvoice.Size = New Size(180, 180)
        myCli90350SyncRazerInvoice.TabIndex = 33
        ' 
        ' myCli90340SyncRazerEWallet
        ' 
        myCli90340SyncRazerEWallet.AcClientSocketSyncID = "RazerEWallet"
        myCli90340SyncRazerEWallet.EnabledSyncThreadToken = True
        myCli90340SyncRazerEWallet.Location = New Point(196, 1128)
        myCli90340SyncRazerEWallet.Name = "myCli90340SyncRazerEWallet"
        myCli90340SyncRazerEWallet.ProcessAutoRunEnabled = False
        myCli90340SyncRazerEWallet.ProcessAutoRunInMinute = 30
        myCli90340SyncRazerEWallet.ProcessEndTime = New Date(CLng(0))
        myCli90340SyncRazerEWallet.ProcessIsDownloadAll = False
        myCli90340SyncRazerEWallet.ProcessIsRunning = False
        myCli90340SyncRazerEWallet.ProcessLog = Nothing
        myCli90340SyncRazerEWallet.ProcessLogDetail = Nothing
        myCli90340SyncRazerEWallet.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 41, 68)
        myCli90340SyncRazerEWallet.ProcessStartTime = New Date(CLng(0))
        myCli90340SyncRazerEWallet.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90340SyncRazerEWallet.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90340SyncRazerEWallet.Size = New Size(180, 180)
        myCli90340SyncRazerEWallet.TabIndex = 32
        ' 
        ' myCli90330SyncLalamove
        ' 
        myCli90330SyncLalamove.AcClientSocketSyncID = "Lalamove"
        myCli90330SyncLalamove.EnabledSyncThreadToken = True
        myCli90330SyncLalamove.Location = New Point(11, 1129)
        myCli90330SyncLalamove.Name = "myCli90330SyncLalamove"
        myCli90330SyncLalamove.ProcessAutoRunEnabled = False
        myCli90330SyncLalamove.ProcessAutoRunInMinute = 30
        myCli90330SyncLalamove.ProcessEndTime = New Date(CLng(0))
        myCli90330SyncLalamove.ProcessIsDownloadAll = False
        myCli90330SyncLalamove.ProcessIsRunning = False
        myCli90330SyncLalamove.ProcessLog = Nothing
        myCli90330SyncLalamove.ProcessLogDetail = Nothing
        myCli90330SyncLalamove.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 41, 109)
        myCli90330SyncLalamove.ProcessStartTime = New Date(CLng(0))
        myCli90330SyncLalamove.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90330SyncLalamove.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90330SyncLalamove.Size = New Size(180, 180)
        myCli90330SyncLalamove.TabIndex = 31
        ' 
        ' myCli90290SyncPOSReportFormat
        ' 
        myCli90290SyncPOSReportFormat.AcClientSocketSyncID = "POSReportFormat"
        myCli90290SyncPOSReportFormat.EnabledSyncThreadToken = True
        myCli90290SyncPOSReportFormat.Location = New Point(382, 942)
        myCli90290SyncPOSReportFormat.Name = "myCli90290SyncPOSReportFormat"
        myCli90290SyncPOSReportFormat.ProcessAutoRunEnabled = False
        myCli90290SyncPOSReportFormat.ProcessAutoRunInMinute = 30
        myCli90290SyncPOSReportFormat.ProcessEndTime = New Date(CLng(0))
        myCli90290SyncPOSReportFormat.ProcessIsDownloadAll = False
        myCli90290SyncPOSReportFormat.ProcessIsRunning = False
        myCli90290SyncPOSReportFormat.ProcessLog = Nothing
        myCli90290SyncPOSReportFormat.ProcessLogDetail = Nothing
        myCli90290SyncPOSReportFormat.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 154)
        myCli90290SyncPOSReportFormat.ProcessStartTime = New Date(CLng(0))
        myCli90290SyncPOSReportFormat.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90290SyncPOSReportFormat.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90290SyncPOSReportFormat.Size = New Size(180, 180)
        myCli90290SyncPOSReportFormat.TabIndex = 28
        ' 
        ' myCli90280SyncPOSSetting
        ' 
        myCli90280SyncPOSSetting.AcClientSocketSyncID = "POSSetting"
        myCli90280SyncPOSSetting.EnabledSyncThreadToken = True
        myCli90280SyncPOSSetting.Location = New Point(196, 943)
        myCli90280SyncPOSSetting.Name = "myCli90280SyncPOSSetting"
        myCli90280SyncPOSSetting.ProcessAutoRunEnabled = False
        myCli90280SyncPOSSetting.ProcessAutoRunInMinute = 30
        myCli90280SyncPOSSetting.ProcessEndTime = New Date(CLng(0))
        myCli90280SyncPOSSetting.ProcessIsDownloadAll = False
        myCli90280SyncPOSSetting.ProcessIsRunning = False
        myCli90280SyncPOSSetting.ProcessLog = Nothing
        myCli90280SyncPOSSetting.ProcessLogDetail = Nothing
        myCli90280SyncPOSSetting.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 171)
        myCli90280SyncPOSSetting.ProcessStartTime = New Date(CLng(0))
        myCli90280SyncPOSSetting.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90280SyncPOSSetting.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90280SyncPOSSetting.Size = New Size(180, 180)
        myCli90280SyncPOSSetting.TabIndex = 27
        ' 
        ' myCli90300SyncSurvey
        ' 
        myCli90300SyncSurvey.AcClientSocketSyncID = "Survey"
        myCli90300SyncSurvey.EnabledSyncThreadToken = True
        myCli90300SyncSurvey.Location = New Point(568, 943)
        myCli90300SyncSurvey.Name = "myCli90300SyncSurvey"
        myCli90300SyncSurvey.ProcessAutoRunEnabled = False
        myCli90300SyncSurvey.ProcessAutoRunInMinute = 30
        myCli90300SyncSurvey.ProcessEndTime = New Date(CLng(0))
        myCli90300SyncSurvey.ProcessIsDownloadAll = False
        myCli90300SyncSurvey.ProcessIsRunning = False
        myCli90300SyncSurvey.ProcessLog = Nothing
        myCli90300SyncSurvey.ProcessLogDetail = Nothing
        myCli90300SyncSurvey.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 194)
        myCli90300SyncSurvey.ProcessStartTime = New Date(CLng(0))
        myCli90300SyncSurvey.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90300SyncSurvey.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90300SyncSurvey.Size = New Size(180, 180)
        myCli90300SyncSurvey.TabIndex = 29
        ' 
        ' myCli90310SyncReferral
        ' 
        myCli90310SyncReferral.AcClientSocketSyncID = "Referral"
        myCli90310SyncReferral.EnabledSyncThreadToken = True
        myCli90310SyncReferral.Location = New Point(754, 943)
        myCli90310SyncReferral.Name = "myCli90310SyncReferral"
        myCli90310SyncReferral.ProcessAutoRunEnabled = False
        myCli90310SyncReferral.ProcessAutoRunInMinute = 30
        myCli90310SyncReferral.ProcessEndTime = New Date(CLng(0))
        myCli90310SyncReferral.ProcessIsDownloadAll = False
        myCli90310SyncReferral.ProcessIsRunning = False
        myCli90310SyncReferral.ProcessLog = Nothing
        myCli90310SyncReferral.ProcessLogDetail = Nothing
        myCli90310SyncReferral.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 226)
        myCli90310SyncReferral.ProcessStartTime = New Date(CLng(0))
        myCli90310SyncReferral.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90310SyncReferral.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90310SyncReferral.Size = New Size(180, 180)
        myCli90310SyncReferral.TabIndex = 30
        ' 
        ' myCli90270SyncPOSUpdate
        ' 
        myCli90270SyncPOSUpdate.AcClientSocketSyncID = "POSUpdate"
        myCli90270SyncPOSUpdate.EnabledSyncThreadToken = True
        myCli90270SyncPOSUpdate.Location = New Point(11, 1501)
        myCli90270SyncPOSUpdate.Name = "myCli90270SyncPOSUpdate"
        myCli90270SyncPOSUpdate.ProcessAutoRunEnabled = False
        myCli90270SyncPOSUpdate.ProcessAutoRunInMinute = 30
        myCli90270SyncPOSUpdate.ProcessEndTime = New Date(CLng(0))
        myCli90270SyncPOSUpdate.ProcessIsDownloadAll = False
        myCli90270SyncPOSUpdate.ProcessIsRunning = False
        myCli90270SyncPOSUpdate.ProcessLog = Nothing
        myCli90270SyncPOSUpdate.ProcessLogDetail = Nothing
        myCli90270SyncPOSUpdate.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 257)
        myCli90270SyncPOSUpdate.ProcessStartTime = New Date(CLng(0))
        myCli90270SyncPOSUpdate.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90270SyncPOSUpdate.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90270SyncPOSUpdate.Size = New Size(365, 300)
        myCli90270SyncPOSUpdate.TabIndex = 41
        ' 
        ' myCli90260SyncShoppe2GoStore
        ' 
        myCli90260SyncShoppe2GoStore.AcClientSocketSyncID = "Shoppe2GoStore"
        myCli90260SyncShoppe2GoStore.EnabledSyncThreadToken = True
        myCli90260SyncShoppe2GoStore.Location = New Point(11, 943)
        myCli90260SyncShoppe2GoStore.Name = "myCli90260SyncShoppe2GoStore"
        myCli90260SyncShoppe2GoStore.ProcessAutoRunEnabled = False
        myCli90260SyncShoppe2GoStore.ProcessAutoRunInMinute = 30
        myCli90260SyncShoppe2GoStore.ProcessEndTime = New Date(CLng(0))
        myCli90260SyncShoppe2GoStore.ProcessIsDownloadAll = False
        myCli90260SyncShoppe2GoStore.ProcessIsRunning = False
        myCli90260SyncShoppe2GoStore.ProcessLog = Nothing
        myCli90260SyncShoppe2GoStore.ProcessLogDetail = Nothing
        myCli90260SyncShoppe2GoStore.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 324)
        myCli90260SyncShoppe2GoStore.ProcessStartTime = New Date(CLng(0))
        myCli90260SyncShoppe2GoStore.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90260SyncShoppe2GoStore.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90260SyncShoppe2GoStore.Size = New Size(180, 180)
        myCli90260SyncShoppe2GoStore.TabIndex = 26
        ' 
        ' myCli90250SyncMIFARESetting
        ' 
        myCli90250SyncMIFARESetting.AcClientSocketSyncID = "MIFARESetting"
        myCli90250SyncMIFARESetting.EnabledSyncThreadToken = True
        myCli90250SyncMIFARESetting.Location = New Point(382, 1687)
        myCli90250SyncMIFARESetting.Name = "myCli90250SyncMIFARESetting"
        myCli90250SyncMIFARESetting.ProcessAutoRunEnabled = False
        myCli90250SyncMIFARESetting.ProcessAutoRunInMinute = 30
        myCli90250SyncMIFARESetting.ProcessEndTime = New Date(CLng(0))
        myCli90250SyncMIFARESetting.ProcessIsDownloadAll = False
        myCli90250SyncMIFARESetting.ProcessIsRunning = False
        myCli90250SyncMIFARESetting.ProcessLog = Nothing
        myCli90250SyncMIFARESetting.ProcessLogDetail = Nothing
        myCli90250SyncMIFARESetting.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 352)
        myCli90250SyncMIFARESetting.ProcessStartTime = New Date(CLng(0))
        myCli90250SyncMIFARESetting.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90250SyncMIFARESetting.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90250SyncMIFARESetting.Size = New Size(180, 180)
        myCli90250SyncMIFARESetting.TabIndex = 40
        myCli90250SyncMIFARESetting.Visible = False
        ' 
        ' myCli90240SyncINCardSetting
        ' 
        myCli90240SyncINCardSetting.AcClientSocketSyncID = "INCardSetting"
        myCli90240SyncINCardSetting.EnabledSyncThreadToken = True
        myCli90240SyncINCardSetting.Location = New Point(568, 757)
        myCli90240SyncINCardSetting.Name = "myCli90240SyncINCardSetting"
        myCli90240SyncINCardSetting.ProcessAutoRunEnabled = False
        myCli90240SyncINCardSetting.ProcessAutoRunInMinute = 30
        myCli90240SyncINCardSetting.ProcessEndTime = New Date(CLng(0))
        myCli90240SyncINCardSetting.ProcessIsDownloadAll = False
        myCli90240SyncINCardSetting.ProcessIsRunning = False
        myCli90240SyncINCardSetting.ProcessLog = Nothing
        myCli90240SyncINCardSetting.ProcessLogDetail = Nothing
        myCli90240SyncINCardSetting.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 384)
        myCli90240SyncINCardSetting.ProcessStartTime = New Date(CLng(0))
        myCli90240SyncINCardSetting.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90240SyncINCardSetting.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90240SyncINCardSetting.Size = New Size(180, 180)
        myCli90240SyncINCardSetting.TabIndex = 24
        ' 
        ' myCli90230SyncSalesman
        ' 
        myCli90230SyncSalesman.AcClientSocketSyncID = "Salesman"
        myCli90230SyncSalesman.EnabledSyncThreadToken = True
        myCli90230SyncSalesman.Location = New Point(382, 757)
        myCli90230SyncSalesman.Name = "myCli90230SyncSalesman"
        myCli90230SyncSalesman.ProcessAutoRunEnabled = False
        myCli90230SyncSalesman.ProcessAutoRunInMinute = 60
        myCli90230SyncSalesman.ProcessEndTime = New Date(CLng(0))
        myCli90230SyncSalesman.ProcessIsDownloadAll = False
        myCli90230SyncSalesman.ProcessIsRunning = False
        myCli90230SyncSalesman.ProcessLog = Nothing
        myCli90230SyncSalesman.ProcessLogDetail = Nothing
        myCli90230SyncSalesman.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 429)
        myCli90230SyncSalesman.ProcessStartTime = New Date(CLng(0))
        myCli90230SyncSalesman.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90230SyncSalesman.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90230SyncSalesman.Size = New Size(180, 180)
        myCli90230SyncSalesman.TabIndex = 23
        ' 
        ' myCli90220SyncPOSConfiguration
        ' 
        myCli90220SyncPOSConfiguration.AcClientSocketSyncID = "POSConfiguration"
        myCli90220SyncPOSConfiguration.EnabledSyncThreadToken = True
        myCli90220SyncPOSConfiguration.Location = New Point(754, 199)
        myCli90220SyncPOSConfiguration.Name = "myCli90220SyncPOSConfiguration"
        myCli90220SyncPOSConfiguration.ProcessAutoRunEnabled = False
        myCli90220SyncPOSConfiguration.ProcessAutoRunInMinute = 60
        myCli90220SyncPOSConfiguration.ProcessEndTime = New Date(CLng(0))
        myCli90220SyncPOSConfiguration.ProcessIsDownloadAll = False
        myCli90220SyncPOSConfiguration.ProcessIsRunning = False
        myCli90220SyncPOSConfiguration.ProcessLog = Nothing
        myCli90220SyncPOSConfiguration.ProcessLogDetail = Nothing
        myCli90220SyncPOSConfiguration.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 465)
        myCli90220SyncPOSConfiguration.ProcessStartTime = New Date(CLng(0))
        myCli90220SyncPOSConfiguration.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90220SyncPOSConfiguration.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90220SyncPOSConfiguration.Size = New Size(180, 180)
        myCli90220SyncPOSConfiguration.TabIndex = 9
        ' 
        ' myCli90210SyncClientSocketScript
        ' 
        myCli90210SyncClientSocketScript.AcClientSocketSyncID = "ClientSocketScript"
        myCli90210SyncClientSocketScript.EnabledSyncThreadToken = True
        myCli90210SyncClientSocketScript.Location = New Point(10, 571)
        myCli90210SyncClientSocketScript.Name = "myCli90210SyncClientSocketScript"
        myCli90210SyncClientSocketScript.ProcessAutoRunEnabled = False
        myCli90210SyncClientSocketScript.ProcessAutoRunInMinute = 60
        myCli90210SyncClientSocketScript.ProcessEndTime = New Date(CLng(0))
        myCli90210SyncClientSocketScript.ProcessIsDownloadAll = False
        myCli90210SyncClientSocketScript.ProcessIsRunning = False
        myCli90210SyncClientSocketScript.ProcessLog = Nothing
        myCli90210SyncClientSocketScript.ProcessLogDetail = Nothing
        myCli90210SyncClientSocketScript.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 497)
        myCli90210SyncClientSocketScript.ProcessStartTime = New Date(CLng(0))
        myCli90210SyncClientSocketScript.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90210SyncClientSocketScript.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90210SyncClientSocketScript.Size = New Size(180, 180)
        myCli90210SyncClientSocketScript.TabIndex = 15
        ' 
        ' myCli90200SyncVoucher
        ' 
        myCli90200SyncVoucher.AcClientSocketSyncID = "Voucher"
        myCli90200SyncVoucher.EnabledSyncThreadToken = True
        myCli90200SyncVoucher.Location = New Point(754, 571)
        myCli90200SyncVoucher.Name = "myCli90200SyncVoucher"
        myCli90200SyncVoucher.ProcessAutoRunEnabled = False
        myCli90200SyncVoucher.ProcessAutoRunInMinute = 60
        myCli90200SyncVoucher.ProcessEndTime = New Date(CLng(0))
        myCli90200SyncVoucher.ProcessIsDownloadAll = False
        myCli90200SyncVoucher.ProcessIsRunning = False
        myCli90200SyncVoucher.ProcessLog = Nothing
        myCli90200SyncVoucher.ProcessLogDetail = Nothing
        myCli90200SyncVoucher.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 529)
        myCli90200SyncVoucher.ProcessStartTime = New Date(CLng(0))
        myCli90200SyncVoucher.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90200SyncVoucher.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90200SyncVoucher.Size = New Size(180, 180)
        myCli90200SyncVoucher.TabIndex = 20
        ' 
        ' myCli90190SyncConfirmSales
        ' 
        myCli90190SyncConfirmSales.AcClientSocketSyncID = "ConfirmSales"
        myCli90190SyncConfirmSales.EnabledSyncThreadToken = True
        myCli90190SyncConfirmSales.Location = New Point(754, 11)
        myCli90190SyncConfirmSales.Name = "myCli90190SyncConfirmSales"
        myCli90190SyncConfirmSales.ProcessAutoRunEnabled = False
        myCli90190SyncConfirmSales.ProcessAutoRunInMinute = 60
        myCli90190SyncConfirmSales.ProcessEndTime = New Date(CLng(0))
        myCli90190SyncConfirmSales.ProcessIsDownloadAll = False
        myCli90190SyncConfirmSales.ProcessIsRunning = False
        myCli90190SyncConfirmSales.ProcessLog = Nothing
        myCli90190SyncConfirmSales.ProcessLogDetail = Nothing
        myCli90190SyncConfirmSales.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 592)
        myCli90190SyncConfirmSales.ProcessStartTime = New Date(CLng(0))
        myCli90190SyncConfirmSales.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90190SyncConfirmSales.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90190SyncConfirmSales.Size = New Size(180, 180)
        myCli90190SyncConfirmSales.TabIndex = 4
        ' 
        ' myCli90110SyncMember
        ' 
        myCli90110SyncMember.AcClientSocketSyncID = "Member"
        myCli90110SyncMember.EnabledSyncThreadToken = True
        myCli90110SyncMember.Location = New Point(568, 571)
        myCli90110SyncMember.Name = "myCli90110SyncMember"
        myCli90110SyncMember.ProcessAutoRunEnabled = False
        myCli90110SyncMember.ProcessAutoRunInMinute = 60
        myCli90110SyncMember.ProcessEndTime = New Date(2011, 11, 2, 14, 43, 14, 869)
        myCli90110SyncMember.ProcessIsDownloadAll = False
        myCli90110SyncMember.ProcessIsRunning = False
        myCli90110SyncMember.ProcessLog = Nothing
        myCli90110SyncMember.ProcessLogDetail = "Success. Time Elapsed : 0.0000 secs"
        myCli90110SyncMember.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 602)
        myCli90110SyncMember.ProcessStartTime = New Date(2011, 11, 2, 14, 43, 14, 869)
        myCli90110SyncMember.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90110SyncMember.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90110SyncMember.Size = New Size(180, 180)
        myCli90110SyncMember.TabIndex = 18
        ' 
        ' myCli90180SyncGHLCardType
        ' 
        myCli90180SyncGHLCardType.AcClientSocketSyncID = "POSGHLCardType"
        myCli90180SyncGHLCardType.EnabledSyncThreadToken = True
        myCli90180SyncGHLCardType.Location = New Point(11, 757)
        myCli90180SyncGHLCardType.Name = "myCli90180SyncGHLCardType"
        myCli90180SyncGHLCardType.ProcessAutoRunEnabled = False
        myCli90180SyncGHLCardType.ProcessAutoRunInMinute = 60
        myCli90180SyncGHLCardType.ProcessEndTime = New Date(CLng(0))
        myCli90180SyncGHLCardType.ProcessIsDownloadAll = False
        myCli90180SyncGHLCardType.ProcessIsRunning = False
        myCli90180SyncGHLCardType.ProcessLog = Nothing
        myCli90180SyncGHLCardType.ProcessLogDetail = Nothing
        myCli90180SyncGHLCardType.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 664)
        myCli90180SyncGHLCardType.ProcessStartTime = New Date(CLng(0))
        myCli90180SyncGHLCardType.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90180SyncGHLCardType.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90180SyncGHLCardType.Size = New Size(180, 180)
        myCli90180SyncGHLCardType.TabIndex = 21
        ' 
        ' myCli90100SyncPOSUser
        ' 
        myCli90100SyncPOSUser.AcClientSocketSyncID = "POSUser"
        myCli90100SyncPOSUser.EnabledSyncThreadToken = True
        myCli90100SyncPOSUser.Location = New Point(382, 571)
        myCli90100SyncPOSUser.Name = "myCli90100SyncPOSUser"
        myCli90100SyncPOSUser.ProcessAutoRunEnabled = False
        myCli90100SyncPOSUser.ProcessAutoRunInMinute = 1
        myCli90100SyncPOSUser.ProcessEndTime = New Date(CLng(0))
        myCli90100SyncPOSUser.ProcessIsDownloadAll = False
        myCli90100SyncPOSUser.ProcessIsRunning = False
        myCli90100SyncPOSUser.ProcessLog = Nothing
        myCli90100SyncPOSUser.ProcessLogDetail = Nothing
        myCli90100SyncPOSUser.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 696)
        myCli90100SyncPOSUser.ProcessStartTime = New Date(CLng(0))
        myCli90100SyncPOSUser.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90100SyncPOSUser.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90100SyncPOSUser.Size = New Size(180, 180)
        myCli90100SyncPOSUser.TabIndex = 17
        ' 
        ' myCli90120SyncStockImage
        ' 
        myCli90120SyncStockImage.AcClientSocketSyncID = "StockImage"
        myCli90120SyncStockImage.EnabledSyncThreadToken = True
        myCli90120SyncStockImage.Location = New Point(196, 757)
        myCli90120SyncStockImage.Name = "myCli90120SyncStockImage"
        myCli90120SyncStockImage.ProcessAutoRunEnabled = False
        myCli90120SyncStockImage.ProcessAutoRunInMinute = 1
        myCli90120SyncStockImage.ProcessEndTime = New Date(CLng(0))
        myCli90120SyncStockImage.ProcessIsDownloadAll = False
        myCli90120SyncStockImage.ProcessIsRunning = False
        myCli90120SyncStockImage.ProcessLog = Nothing
        myCli90120SyncStockImage.ProcessLogDetail = Nothing
        myCli90120SyncStockImage.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 742)
        myCli90120SyncStockImage.ProcessStartTime = New Date(CLng(0))
        myCli90120SyncStockImage.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90120SyncStockImage.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90120SyncStockImage.Size = New Size(180, 180)
        myCli90120SyncStockImage.TabIndex = 22
        ' 
        ' myCli90160SyncCashInOut
        ' 
        myCli90160SyncCashInOut.AcClientSocketSyncID = "CashInOut"
        myCli90160SyncCashInOut.EnabledSyncThreadToken = True
        myCli90160SyncCashInOut.Location = New Point(382, 10)
        myCli90160SyncCashInOut.Name = "myCli90160SyncCashInOut"
        myCli90160SyncCashInOut.ProcessAutoRunEnabled = False
        myCli90160SyncCashInOut.ProcessAutoRunInMinute = 1
        myCli90160SyncCashInOut.ProcessEndTime = New Date(CLng(0))
        myCli90160SyncCashInOut.ProcessIsDownloadAll = False
        myCli90160SyncCashInOut.ProcessIsRunning = False
        myCli90160SyncCashInOut.ProcessLog = Nothing
        myCli90160SyncCashInOut.ProcessLogDetail = Nothing
        myCli90160SyncCashInOut.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 791)
        myCli90160SyncCashInOut.ProcessStartTime = New Date(CLng(0))
        myCli90160SyncCashInOut.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90160SyncCashInOut.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90160SyncCashInOut.Size = New Size(180, 180)
        myCli90160SyncCashInOut.TabIndex = 2
        ' 
        ' myCli90090SyncPromotion
        ' 
        myCli90090SyncPromotion.AcClientSocketSyncID = "Promotion"
        myCli90090SyncPromotion.EnabledSyncThreadToken = True
        myCli90090SyncPromotion.Location = New Point(196, 199)
        myCli90090SyncPromotion.Name = "myCli90090SyncPromotion"
        myCli90090SyncPromotion.ProcessAutoRunEnabled = False
        myCli90090SyncPromotion.ProcessAutoRunInMinute = 1
        myCli90090SyncPromotion.ProcessEndTime = New Date(CLng(0))
        myCli90090SyncPromotion.ProcessIsDownloadAll = False
        myCli90090SyncPromotion.ProcessIsRunning = False
        myCli90090SyncPromotion.ProcessLog = Nothing
        myCli90090SyncPromotion.ProcessLogDetail = Nothing
        myCli90090SyncPromotion.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 820)
        myCli90090SyncPromotion.ProcessStartTime = New Date(CLng(0))
        myCli90090SyncPromotion.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90090SyncPromotion.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90090SyncPromotion.Size = New Size(180, 180)
        myCli90090SyncPromotion.TabIndex = 6
        ' 
        ' myCli90170SyncStaffMeal
        ' 
        myCli90170SyncStaffMeal.AcClientSocketSyncID = "StaffMeal"
        myCli90170SyncStaffMeal.EnabledSyncThreadToken = True
        myCli90170SyncStaffMeal.Location = New Point(568, 1687)
        myCli90170SyncStaffMeal.Name = "myCli90170SyncStaffMeal"
        myCli90170SyncStaffMeal.ProcessAutoRunEnabled = False
        myCli90170SyncStaffMeal.ProcessAutoRunInMinute = 1
        myCli90170SyncStaffMeal.ProcessEndTime = New Date(CLng(0))
        myCli90170SyncStaffMeal.ProcessIsDownloadAll = False
        myCli90170SyncStaffMeal.ProcessIsRunning = False
        myCli90170SyncStaffMeal.ProcessLog = Nothing
        myCli90170SyncStaffMeal.ProcessLogDetail = Nothing
        myCli90170SyncStaffMeal.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 884)
        myCli90170SyncStaffMeal.ProcessStartTime = New Date(CLng(0))
        myCli90170SyncStaffMeal.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90170SyncStaffMeal.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90170SyncStaffMeal.Size = New Size(180, 180)
        myCli90170SyncStaffMeal.TabIndex = 39
        myCli90170SyncStaffMeal.Visible = False
        ' 
        ' myCli90150SyncCashCount
        ' 
        myCli90150SyncCashCount.AcClientSocketSyncID = "CashCount"
        myCli90150SyncCashCount.EnabledSyncThreadToken = True
        myCli90150SyncCashCount.Location = New Point(196, 10)
        myCli90150SyncCashCount.Name = "myCli90150SyncCashCount"
        myCli90150SyncCashCount.ProcessAutoRunEnabled = False
        myCli90150SyncCashCount.ProcessAutoRunInMinute = 1
        myCli90150SyncCashCount.ProcessEndTime = New Date(CLng(0))
        myCli90150SyncCashCount.ProcessIsDownloadAll = False
        myCli90150SyncCashCount.ProcessIsRunning = False
        myCli90150SyncCashCount.ProcessLog = Nothing
        myCli90150SyncCashCount.ProcessLogDetail = Nothing
        myCli90150SyncCashCount.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 914)
        myCli90150SyncCashCount.ProcessStartTime = New Date(CLng(0))
        myCli90150SyncCashCount.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90150SyncCashCount.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90150SyncCashCount.Size = New Size(180, 180)
        myCli90150SyncCashCount.TabIndex = 1
        ' 
        ' myCli90130SyncTimeAttendance
        ' 
        myCli90130SyncTimeAttendance.AcClientSocketSyncID = "TimeAttendance"
        myCli90130SyncTimeAttendance.EnabledSyncThreadToken = True
        myCli90130SyncTimeAttendance.Location = New Point(754, 385)
        myCli90130SyncTimeAttendance.Name = "myCli90130SyncTimeAttendance"
        myCli90130SyncTimeAttendance.ProcessAutoRunEnabled = False
        myCli90130SyncTimeAttendance.ProcessAutoRunInMinute = 1
        myCli90130SyncTimeAttendance.ProcessEndTime = New Date(CLng(0))
        myCli90130SyncTimeAttendance.ProcessIsDownloadAll = False
        myCli90130SyncTimeAttendance.ProcessIsRunning = False
        myCli90130SyncTimeAttendance.ProcessLog = Nothing
        myCli90130SyncTimeAttendance.ProcessLogDetail = Nothing
        myCli90130SyncTimeAttendance.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 976)
        myCli90130SyncTimeAttendance.ProcessStartTime = New Date(CLng(0))
        myCli90130SyncTimeAttendance.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90130SyncTimeAttendance.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90130SyncTimeAttendance.Size = New Size(180, 180)
        myCli90130SyncTimeAttendance.TabIndex = 14
        ' 
        ' myCli90080SyncPOSModifier
        ' 
        myCli90080SyncPOSModifier.AcClientSocketSyncID = "POSModifier"
        myCli90080SyncPOSModifier.EnabledSyncThreadToken = True
        myCli90080SyncPOSModifier.Location = New Point(568, 199)
        myCli90080SyncPOSModifier.Name = "myCli90080SyncPOSModifier"
        myCli90080SyncPOSModifier.ProcessAutoRunEnabled = False
        myCli90080SyncPOSModifier.ProcessAutoRunInMinute = 1
        myCli90080SyncPOSModifier.ProcessEndTime = New Date(CLng(0))
        myCli90080SyncPOSModifier.ProcessIsDownloadAll = False
        myCli90080SyncPOSModifier.ProcessIsRunning = False
        myCli90080SyncPOSModifier.ProcessLog = Nothing
        myCli90080SyncPOSModifier.ProcessLogDetail = Nothing
        myCli90080SyncPOSModifier.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 983)
        myCli90080SyncPOSModifier.ProcessStartTime = New Date(CLng(0))
        myCli90080SyncPOSModifier.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90080SyncPOSModifier.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90080SyncPOSModifier.Size = New Size(180, 180)
        myCli90080SyncPOSModifier.TabIndex = 8
        ' 
        ' myCli90070SyncStock
        ' 
        myCli90070SyncStock.AcClientSocketSyncID = "Stock"
        myCli90070SyncStock.EnabledSyncThreadToken = True
        myCli90070SyncStock.Location = New Point(11, 199)
        myCli90070SyncStock.Name = "myCli90070SyncStock"
        myCli90070SyncStock.ProcessAutoRunEnabled = False
        myCli90070SyncStock.ProcessAutoRunInMinute = 1
        myCli90070SyncStock.ProcessEndTime = New Date(CLng(0))
        myCli90070SyncStock.ProcessIsDownloadAll = False
        myCli90070SyncStock.ProcessIsRunning = False
        myCli90070SyncStock.ProcessLog = Nothing
        myCli90070SyncStock.ProcessLogDetail = Nothing
        myCli90070SyncStock.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 41, 6)
        myCli90070SyncStock.ProcessStartTime = New Date(CLng(0))
        myCli90070SyncStock.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90070SyncStock.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90070SyncStock.Size = New Size(180, 180)
        myCli90070SyncStock.TabIndex = 5
        ' 
        ' myCli90060SyncPOSMenu
        ' 
        myCli90060SyncPOSMenu.AcClientSocketSyncID = "POSMenu"
        myCli90060SyncPOSMenu.EnabledSyncThreadToken = True
        myCli90060SyncPOSMenu.Location = New Point(382, 199)
        myCli90060SyncPOSMenu.Name = "myCli90060SyncPOSMenu"
        myCli90060SyncPOSMenu.ProcessAutoRunEnabled = False
        myCli90060SyncPOSMenu.ProcessAutoRunInMinute = 1
        myCli90060SyncPOSMenu.ProcessEndTime = New Date(CLng(0))
        myCli90060SyncPOSMenu.ProcessIsDownloadAll = False
        myCli90060SyncPOSMenu.ProcessIsRunning = False
        myCli90060SyncPOSMenu.ProcessLog = Nothing
        myCli90060SyncPOSMenu.ProcessLogDetail = Nothing
        myCli90060SyncPOSMenu.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 41, 62)
        myCli90060SyncPOSMenu.ProcessStartTime = New Date(CLng(0))
        myCli90060SyncPOSMenu.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90060SyncPOSMenu.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90060SyncPOSMenu.Size = New Size(180, 180)
        myCli90060SyncPOSMenu.TabIndex = 7
        ' 
        ' myCli90050SyncDRATAZONews
        ' 
        myCli90050SyncDRATAZONews.AcClientSocketSyncID = "POSNews"
        myCli90050SyncDRATAZONews.EnabledSyncThreadToken = True
        myCli90050SyncDRATAZONews.Location = New Point(196, 571)
        myCli90050SyncDRATAZONews.Name = "myCli90050SyncDRATAZONews"
        myCli90050SyncDRATAZONews.ProcessAutoRunEnabled = False
        myCli90050SyncDRATAZONews.ProcessAutoRunInMinute = 1
        myCli90050SyncDRATAZONews.ProcessEndTime = New Date(CLng(0))
        myCli90050SyncDRATAZONews.ProcessIsDownloadAll = False
        myCli90050SyncDRATAZONews.ProcessIsRunning = False
        myCli90050SyncDRATAZONews.ProcessLog = Nothing
        myCli90050SyncDRATAZONews.ProcessLogDetail = Nothing
        myCli90050SyncDRATAZONews.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 41, 88)
        myCli90050SyncDRATAZONews.ProcessStartTime = New Date(CLng(0))
        myCli90050SyncDRATAZONews.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90050SyncDRATAZONews.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90050SyncDRATAZONews.Size = New Size(180, 180)
        myCli90050SyncDRATAZONews.TabIndex = 16
        ' 
        ' myCli90040SyncDiscountReason
        ' 
        myCli90040SyncDiscountReason.AcClientSocketSyncID = "POSDiscountReason"
        myCli90040SyncDiscountReason.EnabledSyncThreadToken = True
        myCli90040SyncDiscountReason.Location = New Point(568, 385)
        myCli90040SyncDiscountReason.Name = "myCli90040SyncDiscountReason"
        myCli90040SyncDiscountReason.ProcessAutoRunEnabled = False
        myCli90040SyncDiscountReason.ProcessAutoRunInMinute = 1
        myCli90040SyncDiscountReason.ProcessEndTime = New Date(CLng(0))
        myCli90040SyncDiscountReason.ProcessIsDownloadAll = False
        myCli90040SyncDiscountReason.ProcessIsRunning = False
        myCli90040SyncDiscountReason.ProcessLog = Nothing
        myCli90040SyncDiscountReason.ProcessLogDetail = Nothing
        myCli90040SyncDiscountReason.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 154)
        myCli90040SyncDiscountReason.ProcessStartTime = New Date(CLng(0))
        myCli90040SyncDiscountReason.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90040SyncDiscountReason.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90040SyncDiscountReason.Size = New Size(180, 180)
        myCli90040SyncDiscountReason.TabIndex = 13
        ' 
        ' myCli90030SyncCashCountType
        ' 
        myCli90030SyncCashCountType.AcClientSocketSyncID = "POSCashCountType"
        myCli90030SyncCashCountType.EnabledSyncThreadToken = True
        myCli90030SyncCashCountType.Location = New Point(382, 385)
        myCli90030SyncCashCountType.Name = "myCli90030SyncCashCountType"
        myCli90030SyncCashCountType.ProcessAutoRunEnabled = False
        myCli90030SyncCashCountType.ProcessAutoRunInMinute = 1
        myCli90030SyncCashCountType.ProcessEndTime = New Date(CLng(0))
        myCli90030SyncCashCountType.ProcessIsDownloadAll = False
        myCli90030SyncCashCountType.ProcessIsRunning = False
        myCli90030SyncCashCountType.ProcessLog = Nothing
        myCli90030SyncCashCountType.ProcessLogDetail = Nothing
        myCli90030SyncCashCountType.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 186)
        myCli90030SyncCashCountType.ProcessStartTime = New Date(CLng(0))
        myCli90030SyncCashCountType.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90030SyncCashCountType.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90030SyncCashCountType.Size = New Size(180, 180)
        myCli90030SyncCashCountType.TabIndex = 12
        ' 
        ' myCli90020SyncPaymentType
        ' 
        myCli90020SyncPaymentType.AcClientSocketSyncID = "POSPaymentType"
        myCli90020SyncPaymentType.EnabledSyncThreadToken = True
        myCli90020SyncPaymentType.Location = New Point(11, 385)
        myCli90020SyncPaymentType.Name = "myCli90020SyncPaymentType"
        myCli90020SyncPaymentType.ProcessAutoRunEnabled = False
        myCli90020SyncPaymentType.ProcessAutoRunInMinute = 60
        myCli90020SyncPaymentType.ProcessEndTime = New Date(CLng(0))
        myCli90020SyncPaymentType.ProcessIsDownloadAll = False
        myCli90020SyncPaymentType.ProcessIsRunning = False
        myCli90020SyncPaymentType.ProcessLog = Nothing
        myCli90020SyncPaymentType.ProcessLogDetail = Nothing
        myCli90020SyncPaymentType.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 216)
        myCli90020SyncPaymentType.ProcessStartTime = New Date(CLng(0))
        myCli90020SyncPaymentType.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90020SyncPaymentType.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90020SyncPaymentType.Size = New Size(180, 180)
        myCli90020SyncPaymentType.TabIndex = 10
        ' 
        ' myCli90010SyncDiscountType
        ' 
        myCli90010SyncDiscountType.AcClientSocketSyncID = "POSDiscountType"
        myCli90010SyncDiscountType.EnabledSyncThreadToken = True
        myCli90010SyncDiscountType.Location = New Point(196, 385)
        myCli90010SyncDiscountType.Name = "myCli90010SyncDiscountType"
        myCli90010SyncDiscountType.ProcessAutoRunEnabled = False
        myCli90010SyncDiscountType.ProcessAutoRunInMinute = 60
        myCli90010SyncDiscountType.ProcessEndTime = New Date(CLng(0))
        myCli90010SyncDiscountType.ProcessIsDownloadAll = False
        myCli90010SyncDiscountType.ProcessIsRunning = False
        myCli90010SyncDiscountType.ProcessLog = Nothing
        myCli90010SyncDiscountType.ProcessLogDetail = Nothing
        myCli90010SyncDiscountType.ProcessNextRunTime = New Date(2022, 5, 25, 11, 29, 40, 226)
        myCli90010SyncDiscountType.ProcessStartTime = New Date(CLng(0))
        myCli90010SyncDiscountType.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90010SyncDiscountType.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90010SyncDiscountType.Size = New Size(180, 180)
        myCli90010SyncDiscountType.TabIndex = 11
        ' 
        ' xtpCommandCenter
        ' 
        xtpCommandCenter.Controls.Add(btnTimerThreadDisable)
        xtpCommandCenter.Controls.Add(btnTimerThreadEnable)
        xtpCommandCenter.Controls.Add(btnProcessAllUpdates)
        xtpCommandCenter.Controls.Add(btnProcessAllUpload)
        xtpCommandCenter.Name = "xtpCommandCenter"
        xtpCommandCenter.Size = New Size(1014, 724)
        xtpCommandCenter.Text = "Command Center"
        ' 
        ' btnTimerThreadDisable
        ' 
        btnTimerThreadDisable.Appearance.Font = New Font("Tahoma", 16F)
        btnTimerThreadDisable.Appearance.Options.UseFont = True
        btnTimerThreadDisable.ImageOptions.Image = CType(resources.GetObject("btnTimerThreadDisable.ImageOptions.Image"), Image)
        btnTimerThreadDisable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        btnTimerThreadDisable.Location = New Point(345, 151)
        btnTimerThreadDisable.Name = "btnTimerThreadDisable"
        btnTimerThreadDisable.Size = New Size(272, 73)
        btnTimerThreadDisable.TabIndex = 46
        btnTimerThreadDisable.Text = "Disable Timer Thread"
        ' 
        ' btnTimerThreadEnable
        ' 
        btnTimerThreadEnable.Appearance.Font = New Font("Tahoma", 16F)
        btnTimerThreadEnable.Appearance.Options.UseFont = True
        btnTimerThreadEnable.ImageOptions.Image = CType(resources.GetObject("btnTimerThreadEnable.ImageOptions.Image"), Image)
        btnTimerThreadEnable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        btnTimerThreadEnable.Location = New Point(25, 151)
        btnTimerThreadEnable.Name = "btnTimerThreadEnable"
        btnTimerThreadEnable.Size = New Size(272, 73)
        btnTimerThreadEnable.TabIndex = 45
        btnTimerThreadEnable.Text = "Enable Timer Thread"
        ' 
        ' btnProcessAllUpdates
        ' 
        btnProcessAllUpdates.Appearance.Font = New Font("Tahoma", 16F)
        btnProcessAllUpdates.Appearance.Options.UseFont = True
        btnProcessAllUpdates.ImageOptions.Image = My.Resources.Resources.data_down
        btnProcessAllUpdates.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        btnProcessAllUpdates.Location = New Point(345, 37)
        btnProcessAllUpdates.Name = "btnProcessAllUpdates"
        btnProcessAllUpdates.Size = New Size(272, 73)
        btnProcessAllUpdates.TabIndex = 8
        btnProcessAllUpdates.Text = "Process All Downloads Now"
        ' 
        ' btnProcessAllUpload
        ' 
        btnProcessAllUpload.Appearance.Font = New Font("Tahoma", 16F)
        btnProcessAllUpload.Appearance.Options.UseFont = True
        btnProcessAllUpload.ImageOptions.Image = My.Resources.Resources.data_up
        btnProcessAllUpload.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        btnProcessAllUpload.Location = New Point(25, 37)
        btnProcessAllUpload.Name = "btnProcessAllUpload"
        btnProcessAllUpload.Size = New Size(272, 73)
        btnProcessAllUpload.TabIndex = 7
        btnProcessAllUpload.Text = "Process All Uploads Now"
        ' 
        ' myCli90450SyncXilnexSalesSubmit
        ' 
        myCli90450SyncXilnexSalesSubmit.AcClientSocketSyncID = "XilnexSalesSubmit"
        myCli90450SyncXilnexSalesSubmit.EnabledSyncThreadToken = True
        myCli90450SyncXilnexSalesSubmit.Location = New Point(568, 1315)
        myCli90450SyncXilnexSalesSubmit.Name = "myCli90450SyncXilnexSalesSubmit"
        myCli90450SyncXilnexSalesSubmit.ProcessAutoRunEnabled = False
        myCli90450SyncXilnexSalesSubmit.ProcessAutoRunInMinute = 30
        myCli90450SyncXilnexSalesSubmit.ProcessEndTime = New Date(CLng(0))
        myCli90450SyncXilnexSalesSubmit.ProcessIsDownloadAll = False
        myCli90450SyncXilnexSalesSubmit.ProcessIsRunning = False
        myCli90450SyncXilnexSalesSubmit.ProcessLog = Nothing
        myCli90450SyncXilnexSalesSubmit.ProcessLogDetail = Nothing
        myCli90450SyncXilnexSalesSubmit.ProcessNextRunTime = New Date(2022, 5, 23, 18, 26, 45, 175)
        myCli90450SyncXilnexSalesSubmit.ProcessStartTime = New Date(CLng(0))
        myCli90450SyncXilnexSalesSubmit.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        myCli90450SyncXilnexSalesSubmit.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        myCli90450SyncXilnexSalesSubmit.Size = New Size(180, 180)
        myCli90450SyncXilnexSalesSubmit.TabIndex = 39
        ' 
        ' cli40040DownloadUpload
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        ClientSize = New Size(1016, 749)
        Controls.Add(xtabMain)
        IconOptions.Icon = CType(resources.GetObject("cli40040DownloadUpload.IconOptions.Icon"), Icon)
        Name = "cli40040DownloadUpload"
        StartPosition = FormStartPosition.CenterParent
        Text = "Download/Upload Process"
        CType(xtabMain, System.ComponentModel.ISupportInitialize).EndInit()
        xtabMain.ResumeLayout(False)
        xtpSyncProcess.ResumeLayout(False)
        xtpCommandCenter.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
End Class
