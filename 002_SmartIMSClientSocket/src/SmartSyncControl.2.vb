''' <summary>
''' Holds the scheduling and status state for one client-socket sync task and supplies overridable
''' steps that derived tasks fill in. Its state covers an auto-run switch, an interval that defaults
''' to 60 minutes, the next run time, start and end stamps, a status, a trigger method and a running
''' flag. A shared flag is raised in SetProcessStart and lowered in AfterProcessFinalized, but only
''' when the sync ID is exactly "CashSales". The manual trigger methods move the next run time back
''' to now and record how the run was requested.
''' </summary>
Public Class SmartSyncControl


    ''' <summary>
    ''' Numbers the sync kinds from 1 to 51. NONE is 0, which is also the value a field of this enum
    ''' holds before anything assigns it.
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
        Notice2GoStore = 46
        POSEReceipt = 47
        EInvoiceSetting = 48
        GrabFoodMenuBatch = 49
        SysTerminalHist = 50
        POSLogUserActivity = 51
        NONE = 0
    End Enum

    ''' <summary>
    ''' Success is 0, so a new instance reports Success until a status is assigned.
    ''' </summary>
    Public Enum ProcessStatusEnum
        Success
        Failed
    End Enum

    ''' <summary>
    ''' Auto is 0, so a new instance counts as auto-triggered until a manual method runs.
    ''' </summary>
    Public Enum ProcessTriggerMethodEnum
        Auto
        Manual
        ManualDownloadAll
    End Enum


    ''' <summary>
    ''' Shared, so one value covers every instance in the process rather than each task separately.
    ''' </summary>
    Private Shared _IsSyncTask_CashSales_Running As Boolean

    Private FProcessAutoRunEnabled As Boolean
    Private FProcessAutoRunInMinute As Integer
    ''' <summary>
    ''' Set to the time of construction and reset to the current time by each Do...Now trigger.
    ''' </summary>
    Private FProcessNextRunTime As Date
    Private FProcessStartTime As Date
    Private FProcessEndTime As Date

    ''' <summary>
    ''' Kept as text rather than as AcClientSocketSyncIDEnum. The CashSales checks compare it
    ''' case-sensitively with "CashSales", which matches
    ''' AcClientSocketSyncIDEnum.CashSales.ToString().
    ''' </summary>
    Private FAcClientSocketSyncID As String
    Private FProcessLogDetail As String
    Private FProcessLog As SmartAccErrMsgList
    Private FProcessStatus As ProcessStatusEnum
    Private FProcessTriggerMethod As ProcessTriggerMethodEnum

    Private FProcessIsDownloadAll As Boolean
    Private FProcessIsRunning As Boolean


    Public Shared Property IsSyncTask_CashSales_Running() As Boolean
        Get
            Return _IsSyncTask_CashSales_Running
        End Get
        Set(ByVal value As Boolean)
            _IsSyncTask_CashSales_Running = value
        End Set
    End Property


    Public Property ProcessAutoRunEnabled() As Boolean
        Get
            Return FProcessAutoRunEnabled
        End Get
        Set(ByVal value As Boolean)
            FProcessAutoRunEnabled = value
        End Set
    End Property

    Public Property ProcessAutoRunInMinute() As Integer
        Get
            Return FProcessAutoRunInMinute
        End Get
        Set(ByVal value As Integer)
            FProcessAutoRunInMinute = value
        End Set
    End Property

    Public Property ProcessNextRunTime() As Date
        Get
            Return FProcessNextRunTime
        End Get
        Set(ByVal value As Date)
            FProcessNextRunTime = value
        End Set
    End Property

    Public Property ProcessStartTime() As Date
        Get
            Return FProcessStartTime
        End Get
        Set(ByVal value As Date)
            FProcessStartTime = value
        End Set
    End Property

    Public Property ProcessEndTime() As Date
        Get
            Return FProcessEndTime
        End Get
        Set(ByVal value As Date)
            FProcessEndTime = value
        End Set
    End Property

    Public Property ProcessIsDownloadAll() As Boolean
        Get
            Return FProcessIsDownloadAll
        End Get
        Set(ByVal value As Boolean)
            FProcessIsDownloadAll = value
        End Set
    End Property

    Public Property ProcessLogDetail() As String
        Get
            Return FProcessLogDetail
        End Get
        Set(ByVal value As String)
            FProcessLogDetail = value
        End Set
    End Property

    Public Property ProcessLog() As SmartAccErrMsgList
        Get
            Return FProcessLog
        End Get
        Set(ByVal value As SmartAccErrMsgList)
            FProcessLog = value
        End Set
    End Property

    Public Property ProcessStatus() As ProcessStatusEnum
        Get
            Return FProcessStatus
        End Get
        Set(ByVal value As ProcessStatusEnum)
            FProcessStatus = value
        End Set
    End Property

    Public Property ProcessTriggerMethod() As ProcessTriggerMethodEnum
        Get
            Return FProcessTriggerMethod
        End Get
        Set(ByVal value As ProcessTriggerMethodEnum)
            FProcessTriggerMethod = value
        End Set
    End Property

    Public Property ProcessIsRunning() As Boolean
        Get
            Return FProcessIsRunning
        End Get
        Set(ByVal value As Boolean)
            FProcessIsRunning = value
        End Set
    End Property

    Public Property AcClientSocketSyncID() As String
        Get
            Return FAcClientSocketSyncID
        End Get
        Set(ByVal value As String)
            FAcClientSocketSyncID = value
        End Set
    End Property


    ''' <summary>
    ''' InitializeComponent comes from the other part of this partial class. Starting the sync ID at
    ''' String.Empty gives the Equals checks an instance to call on.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        AcClientSocketSyncID = String.Empty
        ProcessNextRunTime = Now
        ProcessAutoRunInMinute = 60
    End Sub

    ''' <summary>
    ''' The base version only raises the instance running flag, and DoProcessFinalized lowers it
    ''' again.
    ''' </summary>
    Protected Overridable Sub DoSyncTask()
        ProcessIsRunning = True
    End Sub

    ''' <summary>
    ''' Application.DoEvents pumps pending window messages before returning, so the form can repaint
    ''' while the task is still on the UI thread.
    ''' </summary>
    Protected Overridable Sub SetProcessStart(Optional ByVal paramSyncProcessBatchID As String = "")
        ProcessStartTime = Now
        If Me.FAcClientSocketSyncID.Equals("CashSales") Then
            IsSyncTask_CashSales_Running = True
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Stamps the end time and pumps messages, just as SetProcessStart does at the start.
    ''' </summary>
    Protected Overridable Sub SetProcessEnd()
        ProcessEndTime = Now
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The base versions of the three process hooks are empty, so a task that overrides none of
    ''' them does no work between start and end.
    ''' </summary>
    Protected Overridable Sub BeforeProcess()
    End Sub

    Protected Overridable Sub StartProcess()
    End Sub

    Protected Overridable Sub AfterProcess()
    End Sub

    ''' <summary>
    ''' Clears only this instance's running flag. The shared CashSales flag is cleared separately by
    ''' AfterProcessFinalized.
    ''' </summary>
    Public Overridable Sub DoProcessFinalized()
        ProcessIsRunning = False
    End Sub

    ''' <summary>
    ''' Pairs with SetProcessStart. For the "CashSales" task the shared flag stays True between
    ''' these two calls.
    ''' </summary>
    Public Overridable Sub AfterProcessFinalized()
        If Me.FAcClientSocketSyncID.Equals("CashSales") Then
            IsSyncTask_CashSales_Running = False
        End If
    End Sub

    ''' <summary>
    ''' DoUploadNow, DoProcessNow and DoUpdateNow set the same three values: no download-all, a next
    ''' run time of now, and the Manual trigger.
    ''' </summary>
    Protected Overridable Sub DoUploadNow()
        ProcessIsDownloadAll = False
        ProcessNextRunTime = Now
        ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
    End Sub

    Protected Overridable Sub DoProcessNow()
        ProcessIsDownloadAll = False
        ProcessNextRunTime = Now
        ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
    End Sub

    Protected Overridable Sub DoUpdateNow()
        ProcessIsDownloadAll = False
        ProcessNextRunTime = Now
        ProcessTriggerMethod = ProcessTriggerMethodEnum.Manual
    End Sub

    ''' <summary>
    ''' The only trigger that sets the download-all flag, and the only one that records the
    ''' ManualDownloadAll trigger method.
    ''' </summary>
    Protected Overridable Sub DoDownloadAllNow()
        ProcessIsDownloadAll = True
        ProcessNextRunTime = Now
        ProcessTriggerMethod = ProcessTriggerMethodEnum.ManualDownloadAll
    End Sub


End Class
