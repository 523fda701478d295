''' <summary>
''' Base user control for one client-socket sync task. It keeps the task's schedule, timings,
''' status, log and trigger mode in properties, and derived controls override its empty hooks to do
''' the real work. A run is marked by pairs of calls: DoSyncTask and DoProcessFinalized set and
''' clear ProcessIsRunning. SetProcessStart and SetProcessEnd stamp the start and end times.
''' SetProcessStart and AfterProcessFinalized raise and clear a shared flag, but only when the sync
''' ID is the text "CashSales". The four Do…Now methods turn a user request into a manual trigger by
''' moving the next run time to the current moment.
''' </summary>
Public Class SmartSyncControl
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Only the backing field uses this enum here, so a new control reports Success (0) until other
    ''' code sets a status.
    ''' </summary>
    Public Enum ProcessStatusEnum
        Success = 0
        Failed = 1
    End Enum

    ''' <summary>
    ''' Auto is 0, the field's default, so a new control reports Auto until one of the Do…Now
    ''' methods switches it to a manual mode.
    ''' </summary>
    Public Enum ProcessTriggerMethodEnum
        Auto = 0
        Manual = 1
        ManualDownloadAll = 2
    End Enum

    ''' <summary>
    ''' NONE is listed last but has value 0. AcClientSocketSyncID is a String, and the comparisons
    ''' below test it against member names written as text, such as "CashSales".
    ''' </summary>
    Public Enum AcClientSocketSyncIDEnum
        POSCashCountType = 1
        POSDiscountReason = 2
        POSDiscountType = 3
        POSGHLCardType = 4
        POSMenu = 5
        POSModifier = 6
        POSNews = 7
        POSPaymentType = 8
        Promotion = 9
        Stock = 10
        StockImage = 11
        POSUser = 12
        TimeAttendance = 13
        StaffMeal = 14
        CashCount = 15
        CashInOut = 16
        CashSales = 17
        Member = 18
        ConfirmSales = 19
        Voucher = 20
        ClientSocketScript = 21
        POSConfiguration = 22
        Salesman = 23
        INCardSetting = 24
        AcTax = 25
        MIFARESetting = 26
        Shoppe2GoStore = 27
        POSUpdate = 28
        POSSetting = 29
        POSReportFormat = 30
        Survey = 31
        Referral = 32
        POSCashBankIn = 33
        Lalamove = 34
        RazerEWallet = 35
        RazerInvoice = 36
        RazerRMS = 37
        POSReceiptEmail = 38
        POSLogCreditCard = 39
        POSLogRazerRMS = 40
        INCardCouponBatch = 41
        POSTerminalShift = 42
        XilnexSetting = 43
        POSDataBackup = 44
        XilnexSalesSubmit = 45
        NONE = 0
    End Enum

    ''' <summary>
    ''' Shared by every instance, so any control can see whether the CashSales task is between
    ''' SetProcessStart and AfterProcessFinalized.
    ''' </summary>
    Public Shared Property IsSyncTask_CashSales_Running() As Boolean

    Private FProcessAutoRunEnabled As Boolean
    Private FProcessAutoRunInMinute As Integer
    Private FProcessNextRunTime As DateTime
    Private FProcessStartTime As DateTime
    Private FProcessEndTime As DateTime
    ''' <summary>
    ''' Must not be Nothing, because SetProcessStart and AfterProcessFinalized call Equals on it and
    ''' would throw a NullReferenceException.
    ''' </summary>
    Private FAcClientSocketSyncID As String
    Private FProcessLogDetail As String
    Private FProcessLog As SmartAccErrMsgList
    Private FProcessStatus As ProcessStatusEnum
    Private FProcessTriggerMethod As ProcessTriggerMethodEnum
    Private FProcessIsDownloadAll As Boolean
    Private FProcessIsRunning As Boolean


    Public Property ProcessAutoRunEnabled() As Boolean
        Get
            Return FProcessAutoRunEnabled
        End Get
        Set(value As Boolean)
            FProcessAutoRunEnabled = value
        End Set
    End Property

    Public Property ProcessAutoRunInMinute() As Integer
        Get
            Return FProcessAutoRunInMinute
        End Get
        Set(value As Integer)
            FProcessAutoRunInMinute = value
        End Set
    End Property

    Public Property ProcessNextRunTime() As DateTime
        Get
            Return FProcessNextRunTime
        End Get
        Set(value As DateTime)
            FProcessNextRunTime = value
        End Set
    End Property

    Public Property ProcessStartTime() As DateTime
        Get
            Return FProcessStartTime
        End Get
        Set(value As DateTime)
            FProcessStartTime = value
        End Set
    End Property

    Public Property ProcessEndTime() As DateTime
        Get
            Return FProcessEndTime
        End Get
        Set(value As DateTime)
            FProcessEndTime = value
        End Set
    End Property

    Public Property ProcessIsDownloadAll() As Boolean
        Get
            Return FProcessIsDownloadAll
        End Get
        Set(value As Boolean)
            FProcessIsDownloadAll = value
        End Set
    End Property

    Public Property ProcessLogDetail() As String
        Get
            Return FProcessLogDetail
        End Get
        Set(value As String)
            FProcessLogDetail = value
        End Set
    End Property

    Public Property ProcessLog() As SmartAccErrMsgList
        Get
            Return FProcessLog
        End Get
        Set(value As SmartAccErrMsgList)
            FProcessLog = value
        End Set
    End Property

    Public Property ProcessStatus() As ProcessStatusEnum
        Get
            Return FProcessStatus
        End Get
        Set(value As ProcessStatusEnum)
            FProcessStatus = value
        End Set
    End Property

    Public Property ProcessTriggerMethod() As ProcessTriggerMethodEnum
        Get
            Return FProcessTriggerMethod
        End Get
        Set(value As ProcessTriggerMethodEnum)
            FProcessTriggerMethod = value
        End Set
    End Property

    Public Property ProcessIsRunning() As Boolean
        Get
            Return FProcessIsRunning
        End Get
        Set(value As Boolean)
            FProcessIsRunning = value
        End Set
    End Property

    Public Property AcClientSocketSyncID() As String
        Get
            Return FAcClientSocketSyncID
        End Get
        Set(value As String)
            FAcClientSocketSyncID = value
        End Set
    End Property


    Public Sub New()
        Me.InitializeComponent()
        ' Starting with an empty string rather than Nothing keeps the Equals calls in
        ' SetProcessStart and AfterProcessFinalized from throwing.
        AcClientSocketSyncID = String.Empty
        ProcessNextRunTime = Now()
        ProcessAutoRunInMinute = 60
    End Sub

    ''' <summary>
    ''' The base only marks the run as started. DoProcessFinalized is the matching call that clears
    ''' the flag.
    ''' </summary>
    Protected Overridable Sub DoSyncTask()
        ProcessIsRunning = True
    End Sub

    ''' <summary>
    ''' The batch ID parameter is not used in the base, so it is there for overrides.
    ''' </summary>
    Protected Overridable Sub SetProcessStart(Optional paramSyncProcessBatchID As String = "")
        Me.ProcessStartTime = Now()
        ' String.Equals is ordinal and case-sensitive, so an ID such as "cashsales" does not raise
        ' the shared flag.
        If FAcClientSocketSyncID.Equals("CashSales") Then
            IsSyncTask_CashSales_Running = True
        End If

        ' DoEvents handles pending window messages so the UI can repaint, but other event handlers
        ' may run in the middle of this call.
        Application.DoEvents()
    End Sub

    Protected Overridable Sub SetProcessEnd()
        Me.ProcessEndTime = Now()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' BeforeProcess, StartProcess and AfterProcess do nothing in the base, so a derived control
    ''' only overrides the stages it needs.
    ''' </summary>
    Protected Overridable Sub BeforeProcess()

    End Sub

    Protected Overridable Sub StartProcess()

    End Sub

    Protected Overridable Sub AfterProcess()

    End Sub

    Public Overridable Sub DoProcessFinalized()
        ProcessIsRunning = False
    End Sub

    ''' <summary>
    ''' This clears the shared CashSales flag separately from DoProcessFinalized, so callers must
    ''' run both to fully end a CashSales run.
    ''' </summary>
    Public Overridable Sub AfterProcessFinalized()
        If FAcClientSocketSyncID.Equals("CashSales") Then
            IsSyncTask_CashSales_Running = False
        End If
    End Sub

    ''' <summary>
    ''' DoUploadNow, DoProcessNow and DoUpdateNow all do the same thing: clear download-all, make
    ''' the task due now and record a manual trigger.
    ''' </summary>
    Protected Overridable Sub DoUploadNow()
        ProcessIsDownloadAll = False
        ProcessNextRunTime = Now()
        ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
    End Sub

    Protected Overridable Sub DoProcessNow()
        ProcessIsDownloadAll = False
        ProcessNextRunTime = Now()
        ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
    End Sub

    Protected Overridable Sub DoUpdateNow()
        ProcessIsDownloadAll = False
        ProcessNextRunTime = Now()
        ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
    End Sub

    ''' <summary>
    ''' This is the only path that sets ProcessIsDownloadAll to True, paired with the
    ''' ManualDownloadAll trigger.
    ''' </summary>
    Protected Overridable Sub DoDownloadAllNow()
        ProcessIsDownloadAll = True
        ProcessNextRunTime = Now()
        ProcessTriggerMethod = ProcessTriggerMethodEnum.ManualDownloadAll
    End Sub


End Class
