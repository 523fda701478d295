' Hosts a scheduler screen that dispatches data sync tasks for the client socket identified
' through cli00000. On load it writes SysSetting and reads the AcClientSocketSyncAs rows into
' shared settings. When all four compatibility flags on cli00000 hold, it fills the in-memory
' TaskManager table with one row per sync ID, each with a staggered first run time. A timer polls
' that table and picks the earliest due enabled row that is not running; it then creates the
' matching sync control, hooks its ProcessFinalizedEvent and docks it in gcRunningTask. The timer
' stays off while a task starts; DoProcessFinalized writes the control's results back to the row
' and turns the timer on again, while FMySyncTask holds the state that gates the next dispatch.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid

Public Class cli40070ProcessManagerVisual

#Region "Class Member Declarations"
    ''' <summary>
    ''' Name of the table in dsMaster that backs the grid; every task row read or written here lives
    ''' in it, and lookups pass a TaskID to Rows.Find, so the table's primary key is expected to be
    ''' TaskID.
    ''' </summary>
    Private Const FTableTaskManager As String = "TaskManager"
    ''' <summary>
    ''' Set once in the constructor; each timer tick shows the time passed since then.
    ''' </summary>
    Private ElapsedStartTime As DateTime
    Private FIsFormOpened As Boolean
    ''' <summary>
    ''' Snapshot of the task most recently started or finalized. The timer only dispatches when its
    ''' TaskID is non-empty and TaskIsRunning is False, so this object acts as the gate between
    ''' runs.
    ''' </summary>
    Private FMySyncTask As SmartSyncTask = Nothing

    ''' <summary>
    ''' Public flag set True in the Shown handler and False in FormClosing.
    ''' </summary>
    Public Property IsFormOpened As Boolean
        Get
            Return FIsFormOpened
        End Get
        Set(value As Boolean)
            FIsFormOpened = value
        End Set
    End Property
#End Region

#Region "Form Event"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.IsFormOpened = False
        ' A fresh SmartSyncTask exists before the timer can tick; when DoInitTask runs it gives
        ' this object the TaskID "Ready", which opens the timer's gate.
        FMySyncTask = New SmartSyncTask()
        ElapsedStartTime = Now()
    End Sub

    Private Sub cli40070ProcessManagerVisual_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Runs before the DesignMode check, so the SysSetting update happens on every load.
        UpdateBackEndIntegration()
        If Not Me.DesignMode Then
            ' Only at run time: reading settings and starting the scheduler needs the database and
            ' cli00000.
            InitSynchronize()
            SmartFileLogger.Instance().WriteToLog("Form Load", "Download/Upload Screen (cli40070ProcessManagerVisual)")
        End If

        SetSettingEnable(False)
    End Sub

    Private Sub UpdateBackEndIntegration()
        ' No WHERE clause: every SysSetting row gets the DYNAMOD integration type and the socket
        ' ID currently in cli00000's text box.
        Dim objCommand As New SmartSQLClientCommand("Update SysSetting Set BackEndIntegrationType='DYNAMOD', AcClientSocketID=@AcClientSocketID#s ")
        objCommand.SetParameter("AcClientSocketID", cli00000.txtAcClientSocketID.Text)
        objCommand.ExecuteNonQueryCommand()
    End Sub

    Private Sub InitSynchronize()
        ' Lets pending paint and input messages run before the blocking query below.
        Application.DoEvents()

        Try
            Dim ErrMsg As New SmartAccErrMsgList()
            Dim objCommand As New SmartCommand("SELECT a.SyncAutoRunInMinute,a.SyncAutoRunEnabled,a.AcClientSocketSyncID FROM AcClientSocketSyncAs a WHERE a.AcClientSocketID = @AcClientSocketID#s ")
            objCommand.SetParameter("AcClientSocketID", cli00000.txtAcClientSocketID.Text)
            ' The query reports problems through ErrMsg, which is checked right after and turned
            ' into an exception.
            Dim dtSetting As DataTable = objCommand.ExecuteDataTable(ErrMsg)

            If ErrMsg.Count > 0 Then
                Throw New ApplicationException(String.Format("Exception Occured: {0}", ErrMsg.Text))
            End If

            ' A missing or empty settings result is turned into an exception so the Catch closes
            ' the form instead of leaving it running with no tasks.
            If (dtSetting Is Nothing) Then
                Throw New ApplicationException(String.Format("Failed to initialize AcClientSocketSyncAs in {0}", "InitSynchronize"))
            End If

            If (dtSetting.Rows.Count = 0) Then
                Throw New ApplicationException(String.Format("No records found in AcClientSocketSyncAs in {0}", "InitSynchronize"))
            End If

            ' All four sync control base classes get the same DataTable reference, so the primary
            ' key set just below applies to each of them.
            SmartSyncControlBase.dtSetting = dtSetting
            SmartSyncControlBaseMemberOnly.dtSetting = dtSetting
            SmartSyncControlBaseUploadOnly.dtSetting = dtSetting
            SmartSyncControlBasePOSUpdate.dtSetting = dtSetting
            ' A key on AcClientSocketSyncID lets code holding this shared table look rows up by
            ' sync ID; an existing key is left as it is.
            If (Not SmartSyncControlBase.dtSetting Is Nothing AndAlso SmartSyncControlBase.dtSetting.PrimaryKey.Length = 0) Then
                SmartSyncControlBase.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBase.dtSetting.Columns("AcClientSocketSyncID")}
            End If

            If (ErrMsg.Count > 0) Then
                Throw New ApplicationException(String.Format("Exception Occured: {0}", ErrMsg.Text))
            End If

            ' All four compatibility flags must be True for tasks to be loaded; And evaluates
            ' every flag. Otherwise no rows are added here, though the timer below is still
            ' started.
            If (cli00000.bIsClientSocketCompatibleWithDynaMod And cli00000.bIsClientSocketCompatibleWithPOS And cli00000.bIsDynaModCompatibleWithClientSocket And cli00000.bIsPOSCompatibleWithClientSocket) Then
                Me.DoInitTask()
                Me.DoSyncControlSetEnabled(True)
            Else
                Me.DoSyncControlSetEnabled(False)
            End If

            ' Started in both branches; from here on tmrTaskExecutor_Tick drives task dispatch.
            Me.tmrTaskExecutor.Enabled = True
        Catch ex As Exception
            ' Shows the database-connection label on cli00000 and logs the message before closing.
            cli00000.lblConnectDatabase.Visible = True
            SmartFileLogger.Instance.WriteToLog(String.Format("{0}", ex.Message), "InitSynchronize")
            ' Close is posted through BeginInvoke so it runs after the Load handler has returned
            ' rather than from inside it.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
        End Try
    End Sub

    Private Sub DoSyncControlSetEnabled(paramEnabled As Boolean)
    End Sub

    Private Sub ProcessAllUploadsNow()
    End Sub

    Private Sub ProcessAllUpdatesNow()
    End Sub

    Private Sub btnProcessAllUpdates_Click(sender As Object, e As EventArgs) Handles btnProcessAllUpdates.Click
        ProcessAllUpdatesNow()
        Me.xtabMain.SelectedTabPage = Me.xtpSyncProcess
    End Sub

    Private Sub btnProcessAllUpload_Click(sender As Object, e As EventArgs) Handles btnProcessAllUpload.Click
        ProcessAllUploadsNow()
        Me.xtabMain.SelectedTabPage = Me.xtpSyncProcess
    End Sub

    Private Sub cli40070ProcessManagerVisual_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Marks the screen as open only once it is actually shown, not at construction.
        IsFormOpened = True
        Application.DoEvents()
        SmartFileLogger.Instance().WriteToLog("Form Shown", "Download/Upload Screen (cli40070ProcessManagerVisual)")
    End Sub

    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)

    End Sub

#End Region

#Region "Class Method Declarations"

#Region "Init/Clear Task"
    ''' <summary>
    ''' Rebuilds the TaskManager table from AcClientSocketSyncAs and resets FMySyncTask so the timer
    ''' can start dispatching; a failed query closes the form.
    ''' </summary>
    Private Sub DoInitTask()
        ' Clear plus AcceptChanges empties the table with no pending row states left behind.
        Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).Clear()
        Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).AcceptChanges()

        Dim objCommand As New SmartCommand("SELECT AcClientSocketSyncID, SyncAutoRunInMinute, SyncAutoRunEnabled FROM AcClientSocketSyncAs WHERE AcClientSocketID = @AcClientSocketID#s ")
        ' This query keys on SmartClientEmbeddedDB.Instance.AcClientSocketID, while
        ' InitSynchronize used the text on cli00000.
        objCommand.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
        Dim ErrMsg As New SmartAccErrMsgList()
        Dim dtSyncDetail As DataTable = objCommand.ExecuteDataTable(ErrMsg)
        If (ErrMsg.Count = 0) Then
            Try
                ' BeginDataUpdate holds off grid refreshes while rows are added; the Finally
                ' always pairs it with EndDataUpdate.
                Me.gvMaster.BeginDataUpdate()
                ' One base instant for all rows keeps the per-ID offsets in DoAddTask spaced
                ' relative to each other, e.g. base 10:00:00 gives POSUpdate 10:00:10 and Stock
                ' 10:00:18.
                Dim TaskNextRunDateTime_BaseTime As DateTime = Now()
                ' An empty filter selects every row; the sort only fixes the order in which rows
                ' are appended.
                Dim dRows() As DataRow = dtSyncDetail.Select("", "SyncAutoRunEnabled, SyncAutoRunInMinute, AcClientSocketSyncID")
                For Each dRow As DataRow In dRows
                    Try
                        ' A bad row, such as a null SyncAutoRunInMinute that Convert.ToInt32
                        ' rejects, is logged and skipped so the remaining tasks still load.
                        DoAddTask(dRow, TaskNextRunDateTime_BaseTime)
                    Catch exRow As Exception
                        SmartFileLogger.Instance.WriteToLog(String.Format("{0}", exRow.Message), "DoInitTask")
                    End Try
                Next
                'Add Fresh Start for FMySyncTask
                FMySyncTask.TaskID = "Ready"
                ' TaskID "Ready" with TaskIsRunning False meets the timer's gate (non-empty ID,
                ' not running), which opens dispatch.
                FMySyncTask.TaskIsRunning = False
            Catch ex As Exception
                'DoNothing
            Finally
                Me.gvMaster.EndDataUpdate()
            End Try
            ' Marks the newly added rows as unchanged.
            Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).AcceptChanges()
        Else
            ' A failed query closes the screen instead of showing an empty schedule.
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Empties the task table the same way DoInitTask begins.
    ''' </summary>
    Private Sub DoClearTask()
        Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).Clear()
        Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).AcceptChanges()
    End Sub

    ''' <summary>
    ''' Appends one TaskManager row built from a settings row; TaskName and TaskDescription both
    ''' repeat the sync ID.
    ''' </summary>
    Private Sub DoAddTask(ByVal paramTaskRow As DataRow, ByVal paramTaskNextRunDateTime_BaseTime As DateTime)
        Dim newRow As DataRow = Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).NewRow()

        Dim paramTaskID As String = paramTaskRow.Item("AcClientSocketSyncID").ToString()
        newRow("TaskID") = paramTaskID
        newRow("TaskName") = paramTaskRow.Item("AcClientSocketSyncID").ToString()
        newRow("TaskDescription") = paramTaskRow.Item("AcClientSocketSyncID").ToString()
        ' Empty when the ID is not in GetTaskClassNameByTaskID's list.
        newRow("TaskClassName") = Me.GetTaskClassNameByTaskID(paramTaskID)
        ' Throws on a value Convert.ToInt32 cannot read; DoInitTask's per-row Catch handles that.
        Dim paramTaskAutoRunInMinute As Integer = Convert.ToInt32(paramTaskRow.Item("SyncAutoRunInMinute"))
        ' Kept as text; the timer's filter only picks rows whose TaskIsEnabled is 'Y'.
        Dim paramTaskIsEnabled As String = paramTaskRow.Item("SyncAutoRunEnabled")
        newRow("TaskAutoRunInMinute") = paramTaskAutoRunInMinute
        newRow("TaskIsEnabled") = paramTaskIsEnabled

        ' First runs are staggered one second apart in a fixed order from 10 s to 30 s after the
        ' base time, while POSLogCreditCard, POSLogRazerRMS and every other ID wait 60 s. For base
        ' 10:00:00, CashSales is due 10:00:13 and AcTax 10:01:00, so the listed IDs come up first.
        Dim paramTaskNextRunDateTime As DateTime = DateTime.MinValue
        If (paramTaskID = "POSUpdate") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(10)
        ElseIf (paramTaskID = "POSReportFormat") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(11)
        ElseIf (paramTaskID = "ClientSocketScript") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(12)
        ElseIf (paramTaskID = "CashSales") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(13)
        ElseIf (paramTaskID = "POSSetting") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(14)
        ElseIf (paramTaskID = "POSPaymentType") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(15)
        ElseIf (paramTaskID = "POSDiscountType") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(16)
        ElseIf (paramTaskID = "POSCashCountType") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(17)
        ElseIf (paramTaskID = "Stock") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(18)
        ElseIf (paramTaskID = "Member") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(19)
        ElseIf (paramTaskID = "Promotion") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(20)
        ElseIf (paramTaskID = "INCardSetting") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(21)
        ElseIf (paramTaskID = "POSUser") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(22)
        ElseIf (paramTaskID = "POSConfiguration") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(23)
        ElseIf (paramTaskID = "Lalamove") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(24)
        ElseIf (paramTaskID = "RazerEWallet") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(25)
        ElseIf (paramTaskID = "RazerInvoice") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(26)
        ElseIf (paramTaskID = "RazerRMS") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(27)
        ElseIf (paramTaskID = "POSReceiptEmail") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(28)
        ElseIf (paramTaskID = "POSCashBankIn") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(29)
        ElseIf (paramTaskID = "INCardCouponBatch") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(30)
        ElseIf (paramTaskID = "POSLogCreditCard") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(60)
        ElseIf (paramTaskID = "POSLogRazerRMS") Then
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(60)
        Else
            paramTaskNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(60)
        End If

        newRow("TaskNextRunDateTime") = paramTaskNextRunDateTime
        ' TaskExecutedCount 0 and TaskIsRunning "N" make the row eligible for the timer's Select;
        ' the count also breaks ties between rows due at the same time.
        newRow("TaskExecutedCount") = 0

        newRow("TaskIsExecuted") = "N"
        newRow("TaskStatus") = String.Empty
        newRow("TaskTriggerMethod") = String.Empty

        ' 1899-01-01 fills the start and end columns until the task first finishes.
        newRow("TaskStartTime") = New DateTime(1899, 1, 1)
        newRow("TaskEndTime") = New DateTime(1899, 1, 1)
        newRow("TaskLog") = String.Empty

        newRow("TaskIsRunning") = "N"

        Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).Rows.Add(newRow)
    End Sub

    ''' <summary>
    ''' Maps a sync ID to the name of its control class using case-sensitive Equals; an unknown ID
    ''' gives an empty string. The result is only stored in the TaskClassName column, and
    ''' DoExecuteTask has its own ID-to-class chain, so a new task ID needs an entry in both.
    ''' </summary>
    Private Function GetTaskClassNameByTaskID(ByVal paramTaskID As String) As String
        Dim _result As String = String.Empty

        If (paramTaskID.Equals("AcTax")) Then
            _result = "cli90410SyncAcTax"
        ElseIf (paramTaskID.Equals("CashCount")) Then
            _result = "cli90150SyncCashCount"
        ElseIf (paramTaskID.Equals("CashInOut")) Then
            _result = "cli90160SyncCashInOut"
        ElseIf (paramTaskID.Equals("CashSales")) Then
            _result = "cli90140SyncCashSales"
        ElseIf (paramTaskID.Equals("ClientSocketScript")) Then
            _result = "cli90210SyncClientSocketScript"
        ElseIf (paramTaskID.Equals("ConfirmSales")) Then
            _result = "cli90190SyncConfirmSales"
        ElseIf (paramTaskID.Equals("INCardCouponBatch")) Then
            _result = "cli90400SyncINCardCouponBatch"
        ElseIf (paramTaskID.Equals("INCardSetting")) Then
            _result = "cli90240SyncINCardSetting"
        ElseIf (paramTaskID.Equals("Lalamove")) Then
            _result = "cli90330SyncLalamove"
        ElseIf (paramTaskID.Equals("Member")) Then
            _result = "cli90110SyncMember"
        ElseIf (paramTaskID.Equals("MIFARESetting")) Then
            _result = "cli90250SyncMIFARESetting"
        ElseIf (paramTaskID.Equals("POSCashBankIn")) Then
            _result = "cli90320SyncPOSCashBankIn"
        ElseIf (paramTaskID.Equals("POSCashCountType")) Then
            _result = "cli90030SyncCashCountType"
        ElseIf (paramTaskID.Equals("POSConfiguration")) Then
            _result = "cli90220SyncPOSConfiguration"
        ElseIf (paramTaskID.Equals("POSDiscountReason")) Then
            _result = "cli90040SyncDiscountReason"
        ElseIf (paramTaskID.Equals("POSDiscountType")) Then
            _result = "cli90010SyncDiscountType"
        ElseIf (paramTaskID.Equals("POSGHLCardType")) Then
            _result = "cli90180SyncGHLCardType"
        ElseIf (paramTaskID.Equals("POSLogCreditCard")) Then
            _result = "cli90380SyncPOSLogCreditCard"
        ElseIf (paramTaskID.Equals("POSLogRazerRMS")) Then
            _result = "cli90390SyncPOSLogRazerRMS"
        ElseIf (paramTaskID.Equals("POSMenu")) Then
            _result = "cli90060SyncPOSMenu"
        ElseIf (paramTaskID.Equals("POSModifier")) Then
            _result = "cli90080SyncPOSModifier"
        ElseIf (paramTaskID.Equals("POSNews")) Then
            _result = "cli90050SyncDRATAZONews"
        ElseIf (paramTaskID.Equals("POSPaymentType")) Then
            _result = "cli90020SyncPaymentType"
        ElseIf (paramTaskID.Equals("POSReceiptEmail")) Then
            _result = "cli90370SyncPOSReceiptEmail"
        ElseIf (paramTaskID.Equals("POSReportFormat")) Then
            _result = "cli90290SyncPOSReportFormat"
        ElseIf (paramTaskID.Equals("POSSetting")) Then
            _result = "cli90280SyncPOSSetting"
        ElseIf (paramTaskID.Equals("POSUpdate")) Then
            _result = "cli90270SyncPOSUpdate"
        ElseIf (paramTaskID.Equals("POSUser")) Then
            _result = "cli90100SyncPOSUser"
        ElseIf (paramTaskID.Equals("Promotion")) Then
            _result = "cli90090SyncPromotion"
        ElseIf (paramTaskID.Equals("RazerEWallet")) Then
            _result = "cli90340SyncRazerEWallet"
        ElseIf (paramTaskID.Equals("RazerInvoice")) Then
            _result = "cli90350SyncRazerInvoice"
        ElseIf (paramTaskID.Equals("RazerRMS")) Then
            _result = "cli90360SyncRazerRMS"
        ElseIf (paramTaskID.Equals("Referral")) Then
            _result = "cli90310SyncReferral"
        ElseIf (paramTaskID.Equals("Salesman")) Then
            _result = "cli90230SyncSalesman"
        ElseIf (paramTaskID.Equals("Shoppe2GoStore")) Then
            _result = "cli90260SyncShoppe2GoStore"
        ElseIf (paramTaskID.Equals("StaffMeal")) Then
            _result = "cli90170SyncStaffMeal"
        ElseIf (paramTaskID.Equals("Stock")) Then
            _result = "cli90070SyncStock"
        ElseIf (paramTaskID.Equals("StockImage")) Then
            _result = "cli90120SyncStockImage"
        ElseIf (paramTaskID.Equals("Survey")) Then
            _result = "cli90300SyncSurvey"
        ElseIf (paramTaskID.Equals("TimeAttendance")) Then
            _result = "cli90130SyncTimeAttendance"
        ElseIf (paramTaskID.Equals("Voucher")) Then
            _result = "cli90200SyncVoucher"
        Else
            _result = String.Empty
        End If

        Return _result
    End Function
#End Region

#Region "Execute/RunTimeError/Finish Task"
    ''' <summary>
    ''' Starts one sync task: replaces the control in gcRunningTask with a new instance for
    ''' paramTaskID, subscribes DoProcessFinalized to it, records the run in FMySyncTask and marks
    ''' the grid row as running. The timer is turned off here and stays off after success;
    ''' DoProcessFinalized turns it back on when the control reports it has finished.
    ''' </summary>
    Private Sub DoExecuteTask(ByVal paramTaskID As String, ByVal paramIsAutoRunTask As Boolean)
        Dim _pTaskID As String = paramTaskID
        Try
            ' With no rows bound to the grid, nothing is started.
            If (Me.bsMaster.Count > 0) Then
                Me.tmrTaskExecutor.Enabled = False
                ' A control whose run has not finalized stays subscribed, so its row is still updated.
                If FMySyncTask.TaskIsRunning Then
                    Me.gcRunningTask.Controls.Clear()
                Else
                    ' Otherwise the old control is unsubscribed and disposed by
                    ' DoCleanUpControlAndHandler.
                    Me.DoCleanUpControlAndHandler()
                End If

                ' Held as Object, so the members used below are resolved at run time. An ID that
                ' matches no branch leaves it Nothing; the event lookup then throws and the Catch
                ' marks the row as failed.
                Dim mySyncControl As Object = Nothing
                If (_pTaskID = "POSDiscountType") Then
                    mySyncControl = New cli90010SyncDiscountType()
                ElseIf (_pTaskID = "POSPaymentType") Then
                    mySyncControl = New cli90020SyncPaymentType()
                ElseIf (_pTaskID = "POSCashCountType") Then
                    mySyncControl = New cli90030SyncCashCountType()
                ElseIf (_pTaskID = "POSDiscountReason") Then
                    mySyncControl = New cli90040SyncDiscountReason()
                ElseIf (_pTaskID = "POSNews") Then
                    mySyncControl = New cli90050SyncDRATAZONews()
                ElseIf (_pTaskID = "POSMenu") Then
                    mySyncControl = New cli90060SyncPOSMenu()
                ElseIf (_pTaskID = "Stock") Then
                    mySyncControl = New cli90070SyncStock()
                ElseIf (_pTaskID = "POSModifier") Then
                    mySyncControl = New cli90080SyncPOSModifier()
                ElseIf (_pTaskID = "Promotion") Then
                    mySyncControl = New cli90090SyncPromotion()
                ElseIf (_pTaskID = "POSUser") Then
                    mySyncControl = New cli90100SyncPOSUser()
                ElseIf (_pTaskID = "Member") Then
                    mySyncControl = New cli90110SyncMember()
                ElseIf (_pTaskID = "StockImage") Then
                    mySyncControl = New cli90120SyncStockImage()
                ElseIf (_pTaskID = "TimeAttendance") Then
                    mySyncControl = New cli90130SyncTimeAttendance()
                ElseIf (_pTaskID = "CashSales") Then
                    mySyncControl = New cli90140SyncCashSales()
                ElseIf (_pTaskID = "CashCount") Then
                    mySyncControl = New cli90150SyncCashCount()
                ElseIf (_pTaskID = "CashInOut") Then
                    mySyncControl = New cli90160SyncCashInOut()
                ElseIf (_pTaskID = "StaffMeal") Then
                    mySyncControl = New cli90170SyncStaffMeal()
                ElseIf (_pTaskID = "POSGHLCardType") Then
                    mySyncControl = New cli90180SyncGHLCardType()
                ElseIf (_pTaskID = "ConfirmSales") Then
                    mySyncControl = New cli90190SyncConfirmSales()
                ElseIf (_pTaskID = "Voucher") Then
                    mySyncControl = New cli90200SyncVoucher()
                ElseIf (_pTaskID = "ClientSocketScript") Then
                    mySyncControl = New cli90210SyncClientSocketScript()
                ElseIf (_pTaskID = "POSConfiguration") Then
                    mySyncControl = New cli90220SyncPOSConfiguration()
                ElseIf (_pTaskID = "Salesman") Then
                    mySyncControl = New cli90230SyncSalesman()
                ElseIf (_pTaskID = "INCardSetting") Then
                    mySyncControl = New cli90240SyncINCardSetting()
                ElseIf (_pTaskID = "MIFARESetting") Then
                    mySyncControl = New cli90250SyncMIFARESetting()
                ElseIf (_pTaskID = "Shoppe2GoStore") Then
                    mySyncControl = New cli90260SyncShoppe2GoStore()
                ElseIf (_pTaskID = "POSUpdate") Then
                    mySyncControl = New cli90270SyncPOSUpdate()
                ElseIf (_pTaskID = "POSSetting") Then
                    mySyncControl = New cli90280SyncPOSSetting()
                ElseIf (_pTaskID = "POSReportFormat") Then
                    mySyncControl = New cli90290SyncPOSReportFormat()
                ElseIf (_pTaskID = "Survey") Then
                    mySyncControl = New cli90300SyncSurvey()
                ElseIf (_pTaskID = "Referral") Then
                    mySyncControl = New cli90310SyncReferral()
                ElseIf (_pTaskID = "POSCashBankIn") Then
                    mySyncControl = New cli90320SyncPOSCashBankIn()
                ElseIf (_pTaskID = "Lalamove") Then
                    mySyncControl = New cli90330SyncLalamove()
                ElseIf (_pTaskID = "RazerEWallet") Then
                    mySyncControl = New cli90340SyncRazerEWallet()
                ElseIf (_pTaskID = "RazerInvoice") Then
                    mySyncControl = New cli90350SyncRazerInvoice()
                ElseIf (_pTaskID = "RazerRMS") Then
                    mySyncControl = New cli90360SyncRazerRMS()
                ElseIf (_pTaskID = "POSReceiptEmail") Then
                    mySyncControl = New cli90370SyncPOSReceiptEmail()
                ElseIf (_pTaskID = "POSLogCreditCard") Then
                    mySyncControl = New cli90380SyncPOSLogCreditCard()
                ElseIf (_pTaskID = "POSLogRazerRMS") Then
                    mySyncControl = New cli90390SyncPOSLogRazerRMS()
                ElseIf (_pTaskID = "INCardCouponBatch") Then
                    mySyncControl = New cli90400SyncINCardCouponBatch()
                ElseIf (_pTaskID = "AcTax") Then
                    mySyncControl = New cli90410SyncAcTax()
                End If

                ' Object exposes no events at compile time, so ProcessFinalizedEvent is found by
                ' reflection and DoProcessFinalized is attached as an EventHandler.
                mySyncControl.GetType().GetEvent("ProcessFinalizedEvent").AddEventHandler(mySyncControl, New EventHandler(AddressOf DoProcessFinalized))

                With mySyncControl

                    .Dock = DockStyle.Left

                    .LoadSetting()
                    .ProcessIsDownloadAll = False

                    ' The next run time starts at now; DoProcessFinalized later copies whatever
                    ' value the control then holds into the row.
                    .ProcessNextRunTime = Now()
                    .lblNextProcessTime.Text = String.Format("Next run: {0}", .ProcessNextRunTime.ToString())
                    Application.DoEvents()

                    ' Auto for timer dispatches, Manual for the grid button; the value is logged
                    ' and stored in TaskTriggerMethod.
                    If (paramIsAutoRunTask) Then
                        .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
                    Else
                        .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
                    End If
                End With

                ' FMySyncTask takes the control's view of the task, and TaskIsRunning True closes
                ' the timer's gate until finalization updates it.
                With FMySyncTask
                    .TaskID = mySyncControl.AcClientSocketSyncID
                    .TaskName = mySyncControl.AcClientSocketSyncID
                    .TaskDescription = mySyncControl.AcClientSocketSyncID
                    .TaskStartTime = mySyncControl.ProcessStartTime
                    .TaskEndTime = mySyncControl.ProcessEndTime
                    .TaskNextRunDateTime = mySyncControl.ProcessNextRunTime
                    If (mySyncControl.ProcessAutoRunEnabled) Then
                        .TaskIsEnabled = "Y"
                    Else
                        .TaskIsEnabled = "N"
                    End If
                    .TaskAutoRunInMinute = mySyncControl.ProcessAutoRunInMinute
                    .TaskLog = "Running..."
                    .TaskIsExecuted = "N"
                    .TaskIsRunning = True
                    .TaskTriggerMethod = mySyncControl.ProcessTriggerMethod.ToString()

                    ' Uses FMySyncTask.TaskID, just set, to find and mark the grid row.
                    Me.DoSetTask_TaskIsRunning()
                End With

                ' Docked in gcRunningTask only after the row is marked running.
                Me.gcRunningTask.Controls.Add(mySyncControl)
            End If
        Catch ex As Exception
            ' TaskID is reset to the requested ID so the failure is logged against that task and
            ' written to its row.
            FMySyncTask.TaskID = _pTaskID
            SmartFileLogger.Instance.WriteToLog(String.Format("Error: {0}{1}{1}{2}", FMySyncTask.TaskID, vbCrLf, ex.Message), "DoExecuteTask")
            ' The timer restarts so other tasks keep being dispatched; DoSetTask_TaskException
            ' pushes this task's next run out by its interval.
            Me.tmrTaskExecutor.Enabled = True
            Me.DoSetTask_TaskException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the controls from last to first so that disposing one, which removes it from its
    ''' parent, does not shift the indexes still to be visited. It detaches DoProcessFinalized from
    ''' each SmartSyncControlBase, disposes every control and then clears the collection.
    ''' </summary>
    Private Sub DoCleanUpControlAndHandler()
        For i As Integer = Me.gcRunningTask.Controls.Count - 1 To 0 Step -1
            Dim oCtrl As Control = Me.gcRunningTask.Controls(i)
            If (TypeOf oCtrl Is SmartSyncControlBase) Then
                RemoveHandler CType(oCtrl, SmartSyncControlBase).ProcessFinalizedEvent, AddressOf DoProcessFinalized
            End If
            oCtrl.Dispose()
        Next
        Me.gcRunningTask.Controls.Clear()
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Runs the focused row's task immediately as Manual, whether or not its TaskIsEnabled is 'Y'
    ''' or its due time has come.
    ''' </summary>
    Private Sub btnExecuteTaskManual_Click(sender As Object, e As EventArgs) Handles btnExecuteTaskManual.Click
        If (Me.bsMaster.Count > 0) Then
            ' A negative handle is not a data row, so nothing runs.
            If (Me.gvMaster.FocusedRowHandle >= 0) Then
                Dim _taskID As String = Me.gvMaster.GetFocusedRowCellValue("TaskID").ToString()
                ' The timer is stopped before dispatch so a tick cannot start another task while
                ' this one is being set up.
                Me.tmrTaskExecutor.Enabled = False
                Me.DoExecuteTask(_taskID, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the elapsed-time label and, when the gate in FMySyncTask is open, starts at most one
    ''' due task.
    ''' </summary>
    Private Sub tmrTaskExecutor_Tick(sender As Object, e As EventArgs) Handles tmrTaskExecutor.Tick
        Dim timeSpan As TimeSpan = DateTime.Now.Subtract(ElapsedStartTime)
        ' TimeSpan.Hours drops whole days, so after 25 h 3 min the label reads 1 hr : 3 min.
        lblElapsedTime.Text = String.Format("Total Elapsed: {0} hr : {1} min : {2} sec", timeSpan.Hours, timeSpan.Minutes, timeSpan.Seconds)
        Application.DoEvents()

        ' Dispatch happens when there is no task object, or when its TaskID is non-empty and it is
        ' not running.
        If (FMySyncTask Is Nothing OrElse (FMySyncTask.TaskID <> String.Empty AndAlso Not FMySyncTask.TaskIsRunning)) Then
            If (Me.bsMaster.Count > 0) Then
                ' Candidates are enabled rows not marked running, earliest due first; equal due
                ' times go to the row run fewer times, then by TaskID.
                Dim dRows() As DataRow = Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).Select("TaskIsEnabled='Y' AND TaskIsRunning='N'", "TaskNextRunDateTime, TaskExecutedCount, TaskID")
                For Each dRow As DataRow In dRows
                    Dim _taskNextRunDateTime As DateTime = Convert.ToDateTime(dRow.Item("TaskNextRunDateTime"))
                    Dim _taskID As String = dRow.Item("TaskID").ToString()

                    ' Only the first row already due starts. For example, at 10:00:20 with Stock
                    ' due 10:00:18 and Member due 10:00:19, Stock runs now and Member waits for a
                    ' later tick after Stock finalizes.
                    If (Now() >= _taskNextRunDateTime) Then
                        ' Stopped before the dispatch; DoExecuteTask leaves it stopped on success.
                        Me.tmrTaskExecutor.Enabled = False
                        Me.lblCurrentTask.Text = String.Format("Current Task: {0}", _taskID)
                        Application.DoEvents()
                        Me.DoExecuteTask(_taskID, True)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for a sync control's ProcessFinalizedEvent: copies the control's status, log, times
    ''' and next run time into its grid row, raises the run count, and refreshes FMySyncTask from
    ''' the same control. The Finally always re-enables the timer, so scheduling resumes even if
    ''' this update fails.
    ''' </summary>
    Private Sub DoProcessFinalized(ByVal sender As Object, ByVal e As EventArgs)
        Try
            SmartFileLogger.Instance.WriteToLog(String.Format("Process finalizing: {0} ({1})", FMySyncTask.TaskID, FMySyncTask.TaskTriggerMethod), "DoProcessFinalized")
            Me.lblPreviousTask.Text = String.Format("Previous Task: {0}", FMySyncTask.TaskID)
            Application.DoEvents()
            ' Kept off while the row and FMySyncTask are updated so a tick cannot read them
            ' half-written.
            Me.tmrTaskExecutor.Enabled = False

            Me.gvMaster.BeginDataUpdate()

            Dim oSyncControl As Object = sender
            ' sender is the control that raised the event, and Rows.Find looks its sync ID up
            ' through the table's primary key; a missing row leaves the count at 0 and changes no
            ' row.
            Dim drCurrent As DataRow = Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).Rows.Find(oSyncControl.AcClientSocketSyncID)
            Dim paramTaskExecutedCount As Integer = 0
            If (Not drCurrent Is Nothing) Then
                ' The run count comes from the row: a row at 2 becomes 3.
                paramTaskExecutedCount = Convert.ToInt32(drCurrent.Item("TaskExecutedCount")) + 1
                drCurrent.Item("TaskStatus") = oSyncControl.ProcessStatus.ToString()
                drCurrent.Item("TaskIsExecuted") = "Y"
                drCurrent.Item("TaskLog") = oSyncControl.ProcessLog.Text
                drCurrent.Item("TaskStartTime") = oSyncControl.ProcessStartTime
                drCurrent.Item("TaskEndTime") = oSyncControl.ProcessEndTime
                ' The next run time is whatever the control set, so the control decides when this
                ' task is due again.
                drCurrent.Item("TaskNextRunDateTime") = oSyncControl.ProcessNextRunTime
                drCurrent.Item("TaskExecutedCount") = paramTaskExecutedCount
                ' Back to 'N' so the timer's filter can pick the row again.
                drCurrent.Item("TaskIsRunning") = "N"
            End If

            ' AcceptChanges leaves the edited row in the unchanged state.
            Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).AcceptChanges()

            With FMySyncTask
                .TaskID = oSyncControl.AcClientSocketSyncID
                .TaskName = oSyncControl.AcClientSocketSyncID
                .TaskDescription = oSyncControl.AcClientSocketSyncID
                .TaskStartTime = oSyncControl.ProcessStartTime
                .TaskEndTime = oSyncControl.ProcessEndTime
                .TaskNextRunDateTime = oSyncControl.ProcessNextRunTime
                If (oSyncControl.ProcessAutoRunEnabled) Then
                    .TaskIsEnabled = "Y"
                Else
                    .TaskIsEnabled = "N"
                End If
                .TaskAutoRunInMinute = oSyncControl.ProcessAutoRunInMinute
                .TaskLog = oSyncControl.ProcessLog.Text
                .TaskIsExecuted = "Y"
                .TaskExecutedCount = paramTaskExecutedCount
                ' Copies the control's running flag; while it is True the timer's gate stays
                ' closed and no new automatic task is dispatched.
                If (oSyncControl.ProcessIsRunning) Then
                    .TaskIsRunning = True
                Else
                    .TaskIsRunning = False
                End If
            End With

            SmartFileLogger.Instance.WriteToLog(String.Format("Process finalized: {0} ({1})", FMySyncTask.TaskID, FMySyncTask.TaskTriggerMethod), "DoProcessFinalized")
            Me.tmrTaskExecutor.Enabled = False
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Error: {0} ({1}) {2}{2}{3}", FMySyncTask.TaskID, FMySyncTask.TaskTriggerMethod, vbCrLf, ex.Message), "DoProcessFinalized")
        Finally
            ' Runs on success and on failure, reopening the timer that DoExecuteTask left stopped.
            Me.tmrTaskExecutor.Enabled = True
            Me.gvMaster.EndDataUpdate()
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Marks the row for FMySyncTask.TaskID as running, with log "Running...", the start time, the
    ''' trigger method and TaskIsExecuted 'N'. TaskIsRunning 'Y' removes the row from the timer's
    ''' candidates. Errors are logged, and the grid update is always closed and repainted.
    ''' </summary>
    Private Sub DoSetTask_TaskIsRunning()
        Try
            SmartFileLogger.Instance.WriteToLog(String.Format("DoSetTask_TaskIsRunning: {0} ({1})", FMySyncTask.TaskID, FMySyncTask.TaskTriggerMethod), "DoSetTask_TaskIsRunning")
            Me.gvMaster.BeginDataUpdate()
            Dim drCurrent As DataRow = Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).Rows.Find(FMySyncTask.TaskID)
            Dim paramTaskExecutedCount As Integer = 0
            If (Not drCurrent Is Nothing) Then
                paramTaskExecutedCount = Convert.ToInt32(drCurrent.Item("TaskExecutedCount")) + 1
                drCurrent.Item("TaskLog") = "Running..."
                drCurrent.Item("TaskStartTime") = FMySyncTask.TaskStartTime
                drCurrent.Item("TaskTriggerMethod") = FMySyncTask.TaskTriggerMethod
                drCurrent.Item("TaskIsExecuted") = "N"
                If (FMySyncTask.TaskIsRunning = True) Then
                    drCurrent.Item("TaskIsRunning") = "Y"
                Else
                    drCurrent.Item("TaskIsRunning") = "N"
                End If
            End If
            Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).AcceptChanges()
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("{0} ({1}) {2}{2}{3}", FMySyncTask.TaskID, FMySyncTask.TaskTriggerMethod, vbCrLf, ex.Message), "DoSetTask_TaskIsRunning")
        Finally
            Me.gvMaster.EndDataUpdate()
            ' Update repaints the grid right away, and DoEvents lets the UI handle pending
            ' messages before the control is docked.
            Me.grdMaster.Update()
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Records a failed start on the task's row: the message goes to TaskLog, the end time is now,
    ''' and the next run is now plus TaskAutoRunInMinute. For example, 15 gives a time 15 minutes
    ''' ahead, while 0 makes the task due again at once. TaskIsRunning goes back to 'N' so the row
    ''' can be chosen again.
    ''' </summary>
    Private Sub DoSetTask_TaskException(ByVal paramErrorLog As String)
        Try
            SmartFileLogger.Instance.WriteToLog(String.Format("DoSetTask_TaskException: {0} ({1})", FMySyncTask.TaskID, FMySyncTask.TaskTriggerMethod), "DoSetTask_TaskException")
            Me.gvMaster.BeginDataUpdate()
            Dim drCurrent As DataRow = Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).Rows.Find(FMySyncTask.TaskID)
            If (Not drCurrent Is Nothing) Then
                Dim paramTaskExecutedCount As Integer = Convert.ToInt32(drCurrent.Item("TaskExecutedCount")) + 1
                drCurrent.Item("TaskLog") = paramErrorLog
                drCurrent.Item("TaskStartTime") = FMySyncTask.TaskStartTime
                drCurrent.Item("TaskEndTime") = Now()
                drCurrent.Item("TaskNextRunDateTime") = Now().AddMinutes(Convert.ToInt32(drCurrent.Item("TaskAutoRunInMinute")))
                drCurrent.Item("TaskTriggerMethod") = FMySyncTask.TaskTriggerMethod
                drCurrent.Item("TaskIsExecuted") = "Y"
                drCurrent.Item("TaskIsRunning") = "N"
            End If
            Me.dsMaster.Tables(cli40070ProcessManagerVisual.FTableTaskManager).AcceptChanges()
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("{0} ({1}) {2}{2}{3}", FMySyncTask.TaskID, FMySyncTask.TaskTriggerMethod, vbCrLf, ex.Message), "DoSetTask_TaskException")
        Finally
            Me.gvMaster.EndDataUpdate()
            Me.grdMaster.Update()
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Unsubscribes and disposes the docked sync control before the form goes away, so its
    ''' ProcessFinalizedEvent no longer reaches DoProcessFinalized on a closing form.
    ''' </summary>
    Private Sub cli40070ProcessManagerVisual_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.IsFormOpened = False
        DoCleanUpControlAndHandler()
        SmartFileLogger.Instance().WriteToLog("Form Closing", "Download/Upload Screen (cli40070ProcessManagerVisual)")
    End Sub

    Private Sub cli40070ProcessManagerVisual_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub
End Class
