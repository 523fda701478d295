''' <summary>
''' Runs a one-at-a-time scheduler for this client socket's sync tasks, which are kept as rows of
''' the TaskManager table in dsMaster and shown in the grid. On load it records the backend
''' integration in SysSetting and reads the socket's sync settings, then shares those settings with
''' the sync control base classes. When all four compatibility flags on cli00000 are set, it also
''' builds one task row per setting, each with a staggered first run time. tmrTaskExecutor then
''' starts the earliest due enabled task, or the user starts the focused one; either way the code
''' creates the matching sync control, hosts it in gcRunningTask and marks its row running. The
''' control's ProcessFinalizedEvent leads to DoProcessFinalized, which copies the results into the
''' row and into FMySyncTask and re-enables the timer, whose TaskIsRunning check stops it from
''' starting a new run while one is in progress.
''' </summary>
Public Class cli40060ProcessManager
    ''' <summary>
    ''' Name of the dsMaster table that holds one row per task. DoProcessFinalized and both
    ''' DoSetTask methods look rows up with Rows.Find and a sync ID, so the table needs a
    ''' single-column primary key whose values are those IDs, as TaskID holds them.
    ''' </summary>
    Const FTableTaskManager As String = "TaskManager"
    ''' <summary>
    ''' Start of the elapsed-time clock shown by tmrTaskExecutor_Tick; it is set once in the
    ''' constructor and never reset.
    ''' </summary>
    Dim ElapsedStartTime As DateTime
    ''' <summary>
    ''' False until the Shown event, and set back to False in FormClosing.
    ''' </summary>
    Public Property IsFormOpened As Boolean
    ''' <summary>
    ''' Current-task record shared by DoExecuteTask, DoProcessFinalized, the two DoSetTask methods
    ''' and the timer. The timer starts a new run only when this is Nothing or holds a non-empty
    ''' TaskID with TaskIsRunning False; DoInitTask sets TaskID to "Ready" to meet that condition.
    ''' </summary>
    Dim FMySyncTask As SmartSyncTask = Nothing
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.IsFormOpened = False
        Me.FMySyncTask = New SmartSyncTask
        ' The elapsed clock starts here at construction, so the total shown also counts the time
        ' spent loading the form.
        Me.ElapsedStartTime = Now
    End Sub
    Private Sub cli40060ProcessManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This call comes before the DesignMode check, so that check does not guard it.
        UpdateBackEndIntegration()
        If Me.DesignMode = False Then
            InitSynchronize()
            SmartFileLogger.Instance.WriteToLog("Form Load", "Download/Upload Screen (cli40060ProcessManager)")
        End If
        SetSettingEnable(False)
    End Sub
    Private Sub UpdateBackEndIntegration()
        Dim ExeCmd As SmartSQLClientCommand
        ' The statement has no WHERE clause, so it sets the integration type and socket ID on
        ' every row of SysSetting.
        ExeCmd = New SmartSQLClientCommand("Update SysSetting Set BackEndIntegrationType='DYNAMOD', AcClientSocketID=@AcClientSocketID#s ")
        ' The socket ID comes from the text box on cli00000. InitSynchronize reads the same box,
        ' while DoInitTask uses SmartClientEmbeddedDB.Instance.AcClientSocketID.
        ExeCmd.SetParameter("AcClientSocketID", My.Forms.cli00000.txtAcClientSocketID.Text)
        ExeCmd.ExecuteNonQueryCommand()
    End Sub
    Private Sub InitSynchronize()
        ' Lets pending window messages run before the database calls below.
        Application.DoEvents()
        Try
            Dim oErrMsgLst As New SmartAccErrMsgList

            Dim ExeCmd As SmartCommand
            Dim dtSetting As DataTable

            'Init ClientSocket Synchronization set in Server
            ExeCmd = New SmartCommand("SELECT a.SyncAutoRunInMinute,a.SyncAutoRunEnabled,a.AcClientSocketSyncID FROM AcClientSocketSyncAs a WHERE a.AcClientSocketID = @AcClientSocketID#s ")
            ExeCmd.SetParameter("AcClientSocketID", My.Forms.cli00000.txtAcClientSocketID.Text)
            ' Errors are collected in oErrMsgLst rather than thrown. Each failure case below
            ' (reported errors, a Nothing table, zero rows) becomes an ApplicationException, so
            ' the single Catch logs it and closes the form.
            dtSetting = ExeCmd.ExecuteDataTable(oErrMsgLst)

            If oErrMsgLst.Count > 0 Then
                Throw New ApplicationException(String.Format("Exception Occured: {0}", oErrMsgLst.Text))
            End If

            If (dtSetting Is Nothing) Then
                Throw New ApplicationException(String.Format("Failed to initialize AcClientSocketSyncAs in {0}", "InitSynchronize"))
            End If

            If (dtSetting.Rows.Count = 0) Then
                Throw New ApplicationException(String.Format("No records found in AcClientSocketSyncAs in {0}", "InitSynchronize"))
            End If

            ' All four static fields get the same DataTable instance, not copies. A change made
            ' through one of them, such as the primary key set below, is therefore seen through
            ' all of them.
            SmartSyncControlBase.dtSetting = dtSetting
            SmartSyncControlBaseMemberOnly.dtSetting = dtSetting
            SmartSyncControlBaseUploadOnly.dtSetting = dtSetting
            SmartSyncControlBasePOSUpdate.dtSetting = dtSetting
            If SmartSyncControlBase.dtSetting IsNot Nothing Then
                ' AcClientSocketSyncID becomes the key only when the table has none, so that
                ' Rows.Find can look settings up by sync ID. A repeated call keeps the key that
                ' already exists.
                If SmartSyncControlBase.dtSetting.PrimaryKey.Length = 0 Then
                    SmartSyncControlBase.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBase.dtSetting.Columns("AcClientSocketSyncID")}
                End If
            End If

            If oErrMsgLst.Count > 0 Then
                Throw New ApplicationException(String.Format("Exception Occured: {0}", oErrMsgLst.Text))
            End If

            ' Task rows are built, and the controls enabled, only when all four compatibility
            ' flags on cli00000 are True. Otherwise DoInitTask is not called, so the task table is
            ' not rebuilt, yet the timer is still enabled below.
            If My.Forms.cli00000.bIsClientSocketCompatibleWithDynaMod = True And My.Forms.cli00000.bIsClientSocketCompatibleWithPOS = True And My.Forms.cli00000.bIsDynaModCompatibleWithClientSocket = True And My.Forms.cli00000.bIsPOSCompatibleWithClientSocket = True Then
                Me.DoInitTask()
                Me.DoSyncControlSetEnabled(True)
            Else
                Me.DoSyncControlSetEnabled(False)
            End If

            ' Reached only when nothing above threw; after a failure the timer is left as it was
            ' and the form closes.
            Me.tmrTaskExecutor.Enabled = True
        Catch oExcp As Exception
            My.Forms.cli00000.lblConnectDatabase.Visible = True

            SmartFileLogger.Instance.WriteToLog(String.Format("{0}", oExcp.Message), "InitSynchronize")

            ' Close is posted through BeginInvoke so that it runs from the message queue after
            ' this Load handler has returned, rather than inside it.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
        End Try
    End Sub
    Private Sub DoSyncControlSetEnabled(ByVal paramEnabled As Boolean)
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
    Private Sub cli40060ProcessManager_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.IsFormOpened = True
        Application.DoEvents()
        SmartFileLogger.Instance.WriteToLog("Form Shown", "Download/Upload Screen (cli40060ProcessManager)")
    End Sub
    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
    End Sub
    Private Sub DoInitTask()
        ' The table is emptied and its changes accepted first, so calling this again rebuilds the
        ' task list instead of adding to it.
        dsMaster.Tables(FTableTaskManager).Clear()
        dsMaster.Tables(FTableTaskManager).AcceptChanges()

        ' Reads the settings a second time, now for the socket ID held by
        ' SmartClientEmbeddedDB.Instance. If the query reports any error, the form is closed and
        ' no task rows are built.
        Dim ExeCmd As New SmartCommand("SELECT AcClientSocketSyncID, SyncAutoRunInMinute, SyncAutoRunEnabled FROM AcClientSocketSyncAs WHERE AcClientSocketID = @AcClientSocketID#s ")
        ExeCmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
        Dim oErrMsgLst As New SmartAccErrMsgList
        Dim dtAcClientSocketSyncAs As DataTable = ExeCmd.ExecuteDataTable(oErrMsgLst)
        If oErrMsgLst.Count = 0 Then
            Try
                gvMaster.BeginDataUpdate()

                ' All rows share one base time, so the per-task offsets in DoAddTask are measured
                ' from the same instant.
                Dim dtLocalTime As DateTime = Now

                ' Rows are added in order of SyncAutoRunEnabled, then SyncAutoRunInMinute, then
                ' ID. If DoAddTask throws for a row, for example on a DBNull setting, that row is
                ' logged under its sync ID and skipped, and the remaining rows are still added.
                For Each oTaskRow As DataRow In dtAcClientSocketSyncAs.Select("", "SyncAutoRunEnabled, SyncAutoRunInMinute, AcClientSocketSyncID")
                    Try
                        DoAddTask(oTaskRow, dtLocalTime)
                    Catch oExcpRow As Exception
                        SmartFileLogger.Instance.WriteToLog(String.Format("Error: {0}{1}{1}{2}", oTaskRow.Item("AcClientSocketSyncID").ToString, vbNewLine, oExcpRow.Message), "DoInitTask")
                    End Try
                Next

                ' A non-empty TaskID with TaskIsRunning False lets tmrTaskExecutor_Tick start
                ' tasks. An exception outside the per-row handler goes to the empty Catch and
                ' skips these two lines.
                Me.FMySyncTask.TaskID = "Ready"
                Me.FMySyncTask.TaskIsRunning = False
            Catch oExcp As Exception
            Finally
                ' Calling EndDataUpdate in Finally pairs it with BeginDataUpdate, so the grid
                ' resumes painting even after an exception.
                gvMaster.EndDataUpdate()
            End Try
            dsMaster.Tables(FTableTaskManager).AcceptChanges()
        Else
            Me.Close()
        End If
    End Sub
    Private Sub DoClearTask()
        dsMaster.Tables(FTableTaskManager).Clear()
        dsMaster.Tables(FTableTaskManager).AcceptChanges()
    End Sub
    Private Sub DoAddTask(ByVal paramTaskRow As DataRow, ByVal paramTaskNextRunDateTime_BaseTime As DateTime)
        Dim rowTaskManager As DataRow = dsMaster.Tables(FTableTaskManager).NewRow()

        ' The sync ID is used for TaskID, TaskName and TaskDescription alike; TaskID is the value
        ' the timer and Rows.Find use later.
        Dim sTaskID As String = paramTaskRow("AcClientSocketSyncID").ToString
        rowTaskManager("TaskID") = sTaskID
        rowTaskManager("TaskName") = paramTaskRow("AcClientSocketSyncID").ToString
        rowTaskManager("TaskDescription") = paramTaskRow("AcClientSocketSyncID").ToString
        ' An ID with no mapping gets an empty class name. The row is still added, and running the
        ' task does not use this name.
        rowTaskManager("TaskClassName") = GetTaskClassNameByTaskID(sTaskID)

        ' Convert.ToInt32 and CStr both throw on DBNull, so each settings row needs
        ' SyncAutoRunInMinute and SyncAutoRunEnabled filled. An exception here is logged by
        ' DoInitTask, and this row is not added.
        Dim nTaskAutoRunInMinute As Integer = Convert.ToInt32(paramTaskRow.Item("SyncAutoRunInMinute"))
        Dim sTaskAutoRunEnabled As String = CStr(paramTaskRow.Item("SyncAutoRunEnabled"))

        rowTaskManager("TaskAutoRunInMinute") = nTaskAutoRunInMinute
        ' TaskIsEnabled takes the raw SyncAutoRunEnabled text. The timer's filter picks only rows
        ' where it equals 'Y', but the other rows can still be run with the manual button.
        rowTaskManager("TaskIsEnabled") = sTaskAutoRunEnabled

        ' First runs are staggered from the shared base time by task ID, so tasks fall due one
        ' after another. With base time T, POSUpdate is due at T+10s, CashSales at T+13s and
        ' INCardCouponBatch at T+30s. POSLogCreditCard, POSLogRazerRMS and any ID not listed, such
        ' as AcTax, are due at T+60s, and the timer orders those by TaskExecutedCount and then
        ' TaskID.
        Dim dtNextRunDateTime As DateTime = Nothing
        If sTaskID = "POSUpdate" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(10)
        ElseIf sTaskID = "POSReportFormat" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(11)
        ElseIf sTaskID = "ClientSocketScript" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(12)
        ElseIf sTaskID = "CashSales" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(13)
        ElseIf sTaskID = "POSSetting" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(14)
        ElseIf sTaskID = "POSPaymentType" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(15)
        ElseIf sTaskID = "POSDiscountType" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(16)
        ElseIf sTaskID = "POSCashCountType" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(17)
        ElseIf sTaskID = "Stock" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(18)
        ElseIf sTaskID = "Member" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(19)
        ElseIf sTaskID = "Promotion" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(20)
        ElseIf sTaskID = "INCardSetting" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(21)
        ElseIf sTaskID = "POSUser" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(22)
        ElseIf sTaskID = "POSConfiguration" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(23)
        ElseIf sTaskID = "Lalamove" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(24)
        ElseIf sTaskID = "RazerEWallet" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(25)
        ElseIf sTaskID = "RazerInvoice" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(26)
        ElseIf sTaskID = "RazerRMS" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(27)
        ElseIf sTaskID = "POSReceiptEmail" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(28)
        ElseIf sTaskID = "POSCashBankIn" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(29)
        ElseIf sTaskID = "INCardCouponBatch" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(30)
        ElseIf sTaskID = "POSLogCreditCard" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(60)
        ElseIf sTaskID = "POSLogRazerRMS" Then
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(60)
        Else
            dtNextRunDateTime = paramTaskNextRunDateTime_BaseTime.AddSeconds(60)
        End If
        rowTaskManager("TaskNextRunDateTime") = dtNextRunDateTime
        ' A new row starts with a count of 0, not executed and not running, so it passes the
        ' timer's TaskIsRunning='N' filter. Its start and end times get a fixed DateTime value
        ' rather than DBNull.
        rowTaskManager("TaskExecutedCount") = 0
        rowTaskManager("TaskIsExecuted") = "N"
        rowTaskManager("TaskStatus") = String.Empty
        rowTaskManager("TaskTriggerMethod") = String.Empty
        rowTaskManager("TaskStartTime") = New DateTime(1899, 1, 1)
        rowTaskManager("TaskEndTime") = New DateTime(1899, 1, 1)
        rowTaskManager("TaskLog") = String.Empty
        rowTaskManager("TaskIsRunning") = "N"

        dsMaster.Tables(FTableTaskManager).Rows.Add(rowTaskManager)
    End Sub
    ''' <summary>
    ''' Maps a sync ID to the name of its sync control class by exact, case-sensitive comparison; an
    ''' unknown ID yields an empty string. DoExecuteTask picks the class through its own separate
    ''' chain, so a new task type must be added here and there, and also in DoAddTask if it needs
    ''' its own first-run offset.
    ''' </summary>
    Private Function GetTaskClassNameByTaskID(ByVal paramTaskID As String) As String
        Dim result As String = String.Empty
        If paramTaskID.Equals("AcTax") Then
            result = "cli90410SyncAcTax"
        ElseIf paramTaskID.Equals("CashCount") Then
            result = "cli90150SyncCashCount"
        ElseIf paramTaskID.Equals("CashInOut") Then
            result = "cli90160SyncCashInOut"
        ElseIf paramTaskID.Equals("CashSales") Then
            result = "cli90140SyncCashSales"
        ElseIf paramTaskID.Equals("ClientSocketScript") Then
            result = "cli90210SyncClientSocketScript"
        ElseIf paramTaskID.Equals("ConfirmSales") Then
            result = "cli90190SyncConfirmSales"
        ElseIf paramTaskID.Equals("INCardCouponBatch") Then
            result = "cli90400SyncINCardCouponBatch"
        ElseIf paramTaskID.Equals("INCardSetting") Then
            result = "cli90240SyncINCardSetting"
        ElseIf paramTaskID.Equals("Lalamove") Then
            result = "cli90330SyncLalamove"
        ElseIf paramTaskID.Equals("Member") Then
            result = "cli90110SyncMember"
        ElseIf paramTaskID.Equals("MIFARESetting") Then
            result = "cli90250SyncMIFARESetting"
        ElseIf paramTaskID.Equals("POSCashBankIn") Then
            result = "cli90320SyncPOSCashBankIn"
        ElseIf paramTaskID.Equals("POSCashCountType") Then
            result = "cli90030SyncCashCountType"
        ElseIf paramTaskID.Equals("POSConfiguration") Then
            result = "cli90220SyncPOSConfiguration"
        ElseIf paramTaskID.Equals("POSDiscountReason") Then
            result = "cli90040SyncDiscountReason"
        ElseIf paramTaskID.Equals("POSDiscountType") Then
            result = "cli90010SyncDiscountType"
        ElseIf paramTaskID.Equals("POSGHLCardType") Then
            result = "cli90180SyncGHLCardType"
        ElseIf paramTaskID.Equals("POSLogCreditCard") Then
            result = "cli90380SyncPOSLogCreditCard"
        ElseIf paramTaskID.Equals("POSLogRazerRMS") Then
            result = "cli90390SyncPOSLogRazerRMS"
        ElseIf paramTaskID.Equals("POSMenu") Then
            result = "cli90060SyncPOSMenu"
        ElseIf paramTaskID.Equals("POSModifier") Then
            result = "cli90080SyncPOSModifier"
        ElseIf paramTaskID.Equals("POSNews") Then
            result = "cli90050SyncDRATAZONews"
        ElseIf paramTaskID.Equals("POSPaymentType") Then
            result = "cli90020SyncPaymentType"
        ElseIf paramTaskID.Equals("POSReceiptEmail") Then
            result = "cli90370SyncPOSReceiptEmail"
        ElseIf paramTaskID.Equals("POSReportFormat") Then
            result = "cli90290SyncPOSReportFormat"
        ElseIf paramTaskID.Equals("POSSetting") Then
            result = "cli90280SyncPOSSetting"
        ElseIf paramTaskID.Equals("POSUpdate") Then
            result = "cli90270SyncPOSUpdate"
        ElseIf paramTaskID.Equals("POSUser") Then
            result = "cli90100SyncPOSUser"
        ElseIf paramTaskID.Equals("Promotion") Then
            result = "cli90090SyncPromotion"
        ElseIf paramTaskID.Equals("RazerEWallet") Then
            result = "cli90340SyncRazerEWallet"
        ElseIf paramTaskID.Equals("RazerInvoice") Then
            result = "cli90350SyncRazerInvoice"
        ElseIf paramTaskID.Equals("RazerRMS") Then
            result = "cli90360SyncRazerRMS"
        ElseIf paramTaskID.Equals("Referral") Then
            result = "cli90310SyncReferral"
        ElseIf paramTaskID.Equals("Salesman") Then
            result = "cli90230SyncSalesman"
        ElseIf paramTaskID.Equals("Shoppe2GoStore") Then
            result = "cli90260SyncShoppe2GoStore"
        ElseIf paramTaskID.Equals("StaffMeal") Then
            result = "cli90170SyncStaffMeal"
        ElseIf paramTaskID.Equals("Stock") Then
            result = "cli90070SyncStock"
        ElseIf paramTaskID.Equals("StockImage") Then
            result = "cli90120SyncStockImage"
        ElseIf paramTaskID.Equals("Survey") Then
            result = "cli90300SyncSurvey"
        ElseIf paramTaskID.Equals("TimeAttendance") Then
            result = "cli90130SyncTimeAttendance"
        ElseIf paramTaskID.Equals("Voucher") Then
            result = "cli90200SyncVoucher"
        Else
            result = String.Empty
        End If
        Return result
    End Function
    ''' <summary>
    ''' Starts one task. It disables the timer and detaches or clears the previously hosted control.
    ''' It then creates the sync control for the ID, wires its ProcessFinalizedEvent to
    ''' DoProcessFinalized, records the task in FMySyncTask and the grid row, and hosts the control
    ''' in gcRunningTask. On success the timer stays off until DoProcessFinalized turns it back on;
    ''' on an exception the Catch re-enables it. Nothing happens when bsMaster is empty.
    ''' </summary>
    Private Sub DoExecuteTask(ByVal paramTaskID As String, ByVal paramIsAutoRunTask As Boolean)
        Dim sTaskID As String = paramTaskID
        Try
            If bsMaster.Count > 0 Then
                ' The timer is disabled before any DoEvents below, so a Tick cannot start a second
                ' task while this one is being set up.
                Me.tmrTaskExecutor.Enabled = False

                ' A control whose run has not finalized stays subscribed, so its row is still updated.
                If Me.FMySyncTask.TaskIsRunning Then
                    Me.gcRunningTask.Controls.Clear()
                Else
                    DoCleanUpControlAndHandler()
                End If

                ' newSyncCtrl is typed Object, so the members used on it below are resolved at run
                ' time. An ID that is not in this chain leaves it Nothing, and the first member
                ' access throws; the Catch then records the failure against that task ID.
                Dim newSyncCtrl As Object = Nothing
                If sTaskID = "POSDiscountType" Then
                    newSyncCtrl = New cli90010SyncDiscountType
                ElseIf sTaskID = "POSPaymentType" Then
                    newSyncCtrl = New cli90020SyncPaymentType
                ElseIf sTaskID = "POSCashCountType" Then
                    newSyncCtrl = New cli90030SyncCashCountType
                ElseIf sTaskID = "POSDiscountReason" Then
                    newSyncCtrl = New cli90040SyncDiscountReason
                ElseIf sTaskID = "POSNews" Then
                    newSyncCtrl = New cli90050SyncDRATAZONews
                ElseIf sTaskID = "POSMenu" Then
                    newSyncCtrl = New cli90060SyncPOSMenu
                ElseIf sTaskID = "Stock" Then
                    newSyncCtrl = New cli90070SyncStock
                ElseIf sTaskID = "POSModifier" Then
                    newSyncCtrl = New cli90080SyncPOSModifier
                ElseIf sTaskID = "Promotion" Then
                    newSyncCtrl = New cli90090SyncPromotion
                ElseIf sTaskID = "POSUser" Then
                    newSyncCtrl = New cli90100SyncPOSUser
                ElseIf sTaskID = "Member" Then
                    newSyncCtrl = New cli90110SyncMember
                ElseIf sTaskID = "StockImage" Then
                    newSyncCtrl = New cli90120SyncStockImage
                ElseIf sTaskID = "TimeAttendance" Then
                    newSyncCtrl = New cli90130SyncTimeAttendance
                ElseIf sTaskID = "CashSales" Then
                    newSyncCtrl = New cli90140SyncCashSales
                ElseIf sTaskID = "CashCount" Then
                    newSyncCtrl = New cli90150SyncCashCount
                ElseIf sTaskID = "CashInOut" Then
                    newSyncCtrl = New cli90160SyncCashInOut
                ElseIf sTaskID = "StaffMeal" Then
                    newSyncCtrl = New cli90170SyncStaffMeal
                ElseIf sTaskID = "POSGHLCardType" Then
                    newSyncCtrl = New cli90180SyncGHLCardType
                ElseIf sTaskID = "ConfirmSales" Then
                    newSyncCtrl = New cli90190SyncConfirmSales
                ElseIf sTaskID = "Voucher" Then
                    newSyncCtrl = New cli90200SyncVoucher
                ElseIf sTaskID = "ClientSocketScript" Then
                    newSyncCtrl = New cli90210SyncClientSocketScript
                ElseIf sTaskID = "POSConfiguration" Then
                    newSyncCtrl = New cli90220SyncPOSConfiguration
                ElseIf sTaskID = "Salesman" Then
                    newSyncCtrl = New cli90230SyncSalesman
                ElseIf sTaskID = "INCardSetting" Then
                    newSyncCtrl = New cli90240SyncINCardSetting
                ElseIf sTaskID = "MIFARESetting" Then
                    newSyncCtrl = New cli90250SyncMIFARESetting
                ElseIf sTaskID = "Shoppe2GoStore" Then
                    newSyncCtrl = New cli90260SyncShoppe2GoStore
                ElseIf sTaskID = "POSUpdate" Then
                    newSyncCtrl = New cli90270SyncPOSUpdate
                ElseIf sTaskID = "POSSetting" Then
                    newSyncCtrl = New cli90280SyncPOSSetting
                ElseIf sTaskID = "POSReportFormat" Then
                    newSyncCtrl = New cli90290SyncPOSReportFormat
                ElseIf sTaskID = "Survey" Then
                    newSyncCtrl = New cli90300SyncSurvey
                ElseIf sTaskID = "Referral" Then
                    newSyncCtrl = New cli90310SyncReferral
                ElseIf sTaskID = "POSCashBankIn" Then
                    newSyncCtrl = New cli90320SyncPOSCashBankIn
                ElseIf sTaskID = "Lalamove" Then
                    newSyncCtrl = New cli90330SyncLalamove
                ElseIf sTaskID = "RazerEWallet" Then
                    newSyncCtrl = New cli90340SyncRazerEWallet
                ElseIf sTaskID = "RazerInvoice" Then
                    newSyncCtrl = New cli90350SyncRazerInvoice
                ElseIf sTaskID = "RazerRMS" Then
                    newSyncCtrl = New cli90360SyncRazerRMS
                ElseIf sTaskID = "POSReceiptEmail" Then
                    newSyncCtrl = New cli90370SyncPOSReceiptEmail
                ElseIf sTaskID = "POSLogCreditCard" Then
                    newSyncCtrl = New cli90380SyncPOSLogCreditCard
                ElseIf sTaskID = "POSLogRazerRMS" Then
                    newSyncCtrl = New cli90390SyncPOSLogRazerRMS
                ElseIf sTaskID = "INCardCouponBatch" Then
                    newSyncCtrl = New cli90400SyncINCardCouponBatch
                ElseIf sTaskID = "AcTax" Then
                    newSyncCtrl = New cli90410SyncAcTax
                End If
                ' The handler is attached through reflection because the variable is typed Object.
                ' DoCleanUpControlAndHandler later removes it through the typed event, and the
                ' removal matches because the delegate has the same target and method.
                newSyncCtrl.GetType().GetEvent("ProcessFinalizedEvent").AddEventHandler(newSyncCtrl, New EventHandler(AddressOf DoProcessFinalized))
                With newSyncCtrl
                    .Dock = DockStyle.Left
                    .LoadSetting()

                    .ProcessIsDownloadAll = False
                    ' The control's next run time starts at Now. DoProcessFinalized later copies
                    ' the control's ProcessNextRunTime into the row, so any value the control sets
                    ' before it finalizes becomes the row's next due time.
                    .ProcessNextRunTime = Now
                    .lblNextProcessTime.Text = String.Format("Next run: {0}", .ProcessNextRunTime.ToString)

                    Application.DoEvents()

                    ' Auto for timer runs and Manual for button runs; the value is stored as text
                    ' in FMySyncTask and in the row's TaskTriggerMethod.
                    If paramIsAutoRunTask = True Then
                        .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
                    Else
                        .ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Manual
                    End If
                End With

                ' FMySyncTask takes the new task's ID here. On an exception before this point the
                ' Catch block sets the ID, logs it, and DoSetTask_TaskException records it under
                ' that task's ID.
                With Me.FMySyncTask
                    .TaskID = newSyncCtrl.AcClientSocketSyncID
                    .TaskName = newSyncCtrl.AcClientSocketSyncID
                    .TaskDescription = newSyncCtrl.AcClientSocketSyncID
                    .TaskStartTime = newSyncCtrl.ProcessStartTime
                    .TaskEndTime = newSyncCtrl.ProcessEndTime
                    .TaskNextRunDateTime = newSyncCtrl.ProcessNextRunTime
                    If newSyncCtrl.ProcessAutoRunEnabled = True Then
                        .TaskIsEnabled = "Y"
                    Else
                        .TaskIsEnabled = "N"
                    End If
                    .TaskAutoRunInMinute = newSyncCtrl.ProcessAutoRunInMinute
                    .TaskLog = "Running..."
                    .TaskIsExecuted = "N"

                    ' Setting TaskIsRunning to True keeps the timer from starting another task
                    ' until DoProcessFinalized copies the control's ProcessIsRunning back.
                    .TaskIsRunning = True

                    .TaskTriggerMethod = newSyncCtrl.ProcessTriggerMethod.ToString

                    ' This runs before the control is added, so the grid row already shows
                    ' 'Running...' and TaskIsRunning 'Y' when the control joins gcRunningTask.
                    Me.DoSetTask_TaskIsRunning()
                End With

                Me.gcRunningTask.Controls.Add(newSyncCtrl)
            End If
        Catch ex As Exception
            Me.FMySyncTask.TaskID = sTaskID
            SmartFileLogger.Instance.WriteToLog(String.Format("Error: {0}{1}{1}{2}", Me.FMySyncTask.TaskID, vbNewLine, ex.Message), "DoExecuteTask")

            Me.tmrTaskExecutor.Enabled = True

            ' The error message is written to the task's row, which is then marked executed and
            ' rescheduled.
            Me.DoSetTask_TaskException(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the hosted controls into an array, clears the container, then unsubscribes and
    ''' disposes each one, so the loop never walks a collection it is changing. With no hosted
    ''' controls the array has upper bound -1, so it is empty and the loop does nothing. Controls
    ''' that are not SmartSyncControlBase are disposed without being unsubscribed.
    ''' </summary>
    Private Sub DoCleanUpControlAndHandler()
        Dim oOldCtrls(Me.gcRunningTask.Controls.Count - 1) As Control
        Me.gcRunningTask.Controls.CopyTo(oOldCtrls, 0)
        Me.gcRunningTask.Controls.Clear()
        For Each oOldCtrl As Control In oOldCtrls
            Dim oOldSyncCtrl As SmartSyncControlBase = TryCast(oOldCtrl, SmartSyncControlBase)
            If oOldSyncCtrl IsNot Nothing Then
                RemoveHandler oOldSyncCtrl.ProcessFinalizedEvent, AddressOf DoProcessFinalized
            End If
            oOldCtrl.Dispose()
        Next
    End Sub
    Private Sub btnExecuteTaskManual_Click(sender As Object, e As EventArgs) Handles btnExecuteTaskManual.Click
        ' Needs at least one row and a focused data row; a negative FocusedRowHandle means no data
        ' row is focused.
        If (bsMaster.Count > 0) AndAlso (Me.gvMaster.FocusedRowHandle >= 0) Then
            Dim sCurrentTaskID As String = Me.gvMaster.GetFocusedRowCellValue("TaskID").ToString
            Me.tmrTaskExecutor.Enabled = False
            ' Unlike the timer, this path does not check FMySyncTask.TaskIsRunning, so a manual
            ' run can start while another task is in progress. In that case DoExecuteTask clears
            ' the old control from gcRunningTask without detaching it.
            DoExecuteTask(sCurrentTaskID, False)
        End If
    End Sub
    Private Sub tmrTaskExecutor_Tick(sender As Object, e As EventArgs) Handles tmrTaskExecutor.Tick
        ' TimeSpan.Hours is only the hours part (0 to 23), so after 25 hours have elapsed the
        ' label reads 1 hr.
        Dim tsElapsed As TimeSpan = DateTime.Now.Subtract(Me.ElapsedStartTime)
        Me.lblElapsedTime.Text = String.Format("Total Elapsed: {0} hr : {1} min : {2} sec", tsElapsed.Hours, tsElapsed.Minutes, tsElapsed.Seconds)
        Application.DoEvents()

        ' A new task starts only when FMySyncTask is Nothing, or holds a non-empty TaskID and is
        ' not running; an empty TaskID keeps the timer idle.
        If (Me.FMySyncTask Is Nothing) OrElse ((Me.FMySyncTask.TaskID <> String.Empty) AndAlso (Me.FMySyncTask.TaskIsRunning = False)) Then
            If bsMaster.Count > 0 Then
                ' Candidates are enabled rows that are not already running, earliest
                ' TaskNextRunDateTime first, then fewest executions, then ID. For example, with
                ' rows due at T+10s and T+13s checked at T+12s, the first row runs and the loop
                ' exits. The second row waits for a later tick, after the first has finalized.
                For Each oTaskRow As DataRow In dsMaster.Tables(FTableTaskManager).Select("TaskIsEnabled='Y' AND TaskIsRunning='N'", "TaskNextRunDateTime, TaskExecutedCount, TaskID")
                    Dim dtTaskNextRunDateTime As DateTime = Convert.ToDateTime(oTaskRow.Item("TaskNextRunDateTime"))
                    Dim sTaskID As String = oTaskRow.Item("TaskID").ToString

                    If Now >= dtTaskNextRunDateTime Then
                        ' The timer is stopped before DoEvents and DoExecuteTask so that no
                        ' further Tick fires while the task starts. DoProcessFinalized, or the
                        ' Catch in DoExecuteTask, turns it back on.
                        Me.tmrTaskExecutor.Enabled = False

                        Me.lblCurrentTask.Text = String.Format("Current Task: {0}", sTaskID)
                        Application.DoEvents()

                        DoExecuteTask(sTaskID, True)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles a hosted control's ProcessFinalizedEvent, where the sender is the finished control.
    ''' Its results go into the row with the same sync ID and into FMySyncTask, and
    ''' TaskExecutedCount rises by one. The timer is re-enabled in Finally whatever happens.
    ''' </summary>
    Private Sub DoProcessFinalized(sender As Object, e As EventArgs)
        Try
            ' At this point FMySyncTask still holds the task that was started last; it is
            ' overwritten from the sender below.
            SmartFileLogger.Instance.WriteToLog(String.Format("Process finalizing: {0} ({1})", Me.FMySyncTask.TaskID, Me.FMySyncTask.TaskTriggerMethod), "DoProcessFinalized")

            Me.lblPreviousTask.Text = String.Format("Previous Task: {0}", Me.FMySyncTask.TaskID)
            Application.DoEvents()

            Me.tmrTaskExecutor.Enabled = False

            gvMaster.BeginDataUpdate()

            Dim sSyncCtrl As Object = sender
            ' Rows.Find relies on the table's primary key. If no row matches, the row updates are
            ' skipped and FMySyncTask gets an executed count of 0.
            Dim sRowTaskManager As DataRow = dsMaster.Tables(FTableTaskManager).Rows.Find(sSyncCtrl.AcClientSocketSyncID)
            Dim nTaskExecutedCount As Integer = 0
            If Not (sRowTaskManager Is Nothing) Then
                nTaskExecutedCount = Convert.ToInt32(sRowTaskManager.Item("TaskExecutedCount")) + 1

                sRowTaskManager.Item("TaskStatus") = sSyncCtrl.ProcessStatus.ToString
                sRowTaskManager.Item("TaskIsExecuted") = "Y"
                sRowTaskManager.Item("TaskLog") = sSyncCtrl.ProcessLog.Text
                sRowTaskManager.Item("TaskStartTime") = sSyncCtrl.ProcessStartTime
                sRowTaskManager.Item("TaskEndTime") = sSyncCtrl.ProcessEndTime
                ' The control's ProcessNextRunTime becomes the row's next due time, which the
                ' timer compares with Now.
                sRowTaskManager.Item("TaskNextRunDateTime") = sSyncCtrl.ProcessNextRunTime
                sRowTaskManager.Item("TaskExecutedCount") = nTaskExecutedCount
                sRowTaskManager.Item("TaskIsRunning") = "N"
            End If

            dsMaster.Tables(FTableTaskManager).AcceptChanges()

            With Me.FMySyncTask
                .TaskID = sSyncCtrl.AcClientSocketSyncID
                .TaskName = sSyncCtrl.AcClientSocketSyncID
                .TaskDescription = sSyncCtrl.AcClientSocketSyncID
                .TaskStartTime = sSyncCtrl.ProcessStartTime
                .TaskEndTime = sSyncCtrl.ProcessEndTime
                .TaskNextRunDateTime = sSyncCtrl.ProcessNextRunTime
                If sSyncCtrl.ProcessAutoRunEnabled = True Then
                    .TaskIsEnabled = "Y"
                Else
                    .TaskIsEnabled = "N"
                End If
                .TaskAutoRunInMinute = sSyncCtrl.ProcessAutoRunInMinute
                .TaskLog = sSyncCtrl.ProcessLog.Text
                .TaskIsExecuted = "Y"
                .TaskExecutedCount = nTaskExecutedCount

                ' If the control still reports that it is running, TaskIsRunning stays True and
                ' the timer will not start another task, even though the row was set to 'N' above.
                If sSyncCtrl.ProcessIsRunning = True Then
                    .TaskIsRunning = True
                Else
                    .TaskIsRunning = False
                End If
            End With

            SmartFileLogger.Instance.WriteToLog(String.Format("Process finalized: {0} ({1})", Me.FMySyncTask.TaskID, Me.FMySyncTask.TaskTriggerMethod), "DoProcessFinalized")

            Me.tmrTaskExecutor.Enabled = False
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Error: {0} ({1}) {2}{2}{3}", Me.FMySyncTask.TaskID, Me.FMySyncTask.TaskTriggerMethod, vbNewLine, ex.Message), "DoProcessFinalized")
        Finally
            ' This overrides the disable at the end of the Try, so the timer is re-enabled after
            ' every finalization, whether it succeeded or failed.
            Me.tmrTaskExecutor.Enabled = True

            gvMaster.EndDataUpdate()

            Application.DoEvents()
        End Try
    End Sub
    ''' <summary>
    ''' Marks FMySyncTask's row as running: it sets the log to 'Running...', the start time, the
    ''' trigger method, not executed, and TaskIsRunning 'Y' or 'N' from FMySyncTask. Errors are only
    ''' logged. grdMaster.Update repaints the grid at once, and DoEvents lets the change show before
    ''' the task control is hosted.
    ''' </summary>
    Private Sub DoSetTask_TaskIsRunning()
        Try
            SmartFileLogger.Instance.WriteToLog(String.Format("DoSetTask_TaskIsRunning: {0} ({1})", Me.FMySyncTask.TaskID, Me.FMySyncTask.TaskTriggerMethod), "DoSetTask_TaskIsRunning")

            gvMaster.BeginDataUpdate()

            Dim sRowTaskManager As DataRow = dsMaster.Tables(FTableTaskManager).Rows.Find(Me.FMySyncTask.TaskID)
            Dim nTaskExecutedCount As Integer = 0
            If Not (sRowTaskManager Is Nothing) Then
                nTaskExecutedCount = Convert.ToInt32(sRowTaskManager.Item("TaskExecutedCount")) + 1

                sRowTaskManager.Item("TaskLog") = "Running..."
                sRowTaskManager.Item("TaskStartTime") = Me.FMySyncTask.TaskStartTime
                sRowTaskManager.Item("TaskTriggerMethod") = Me.FMySyncTask.TaskTriggerMethod
                sRowTaskManager.Item("TaskIsExecuted") = "N"

                If Me.FMySyncTask.TaskIsRunning = True Then
                    sRowTaskManager.Item("TaskIsRunning") = "Y"
                Else
                    sRowTaskManager.Item("TaskIsRunning") = "N"
                End If
            End If

            dsMaster.Tables(FTableTaskManager).AcceptChanges()
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("{0} ({1}) {2}{2}{3}", Me.FMySyncTask.TaskID, Me.FMySyncTask.TaskTriggerMethod, vbNewLine, ex.Message), "DoSetTask_TaskIsRunning")
        Finally
            gvMaster.EndDataUpdate()
            grdMaster.Update()

            Application.DoEvents()
        End Try
    End Sub
    ''' <summary>
    ''' Records a failed task start on FMySyncTask's row, with the error text as its log; errors
    ''' inside this method are only logged.
    ''' </summary>
    Private Sub DoSetTask_TaskException(ByVal paramErrorLog As String)
        Try
            SmartFileLogger.Instance.WriteToLog(String.Format("DoSetTask_TaskException: {0} ({1})", Me.FMySyncTask.TaskID, Me.FMySyncTask.TaskTriggerMethod), "DoSetTask_TaskException")

            gvMaster.BeginDataUpdate()

            Dim sRowTaskManager As DataRow = dsMaster.Tables(FTableTaskManager).Rows.Find(Me.FMySyncTask.TaskID)
            Dim nTaskExecutedCount As Integer = 0
            If Not (sRowTaskManager Is Nothing) Then
                nTaskExecutedCount = Convert.ToInt32(sRowTaskManager.Item("TaskExecutedCount")) + 1

                sRowTaskManager.Item("TaskLog") = paramErrorLog
                sRowTaskManager.Item("TaskStartTime") = Me.FMySyncTask.TaskStartTime
                ' A failed start gets Now as its end time and is marked executed and not running.
                ' TaskNextRunDateTime moves on by the row's TaskAutoRunInMinute.
                sRowTaskManager.Item("TaskEndTime") = Now
                ' For example, with TaskAutoRunInMinute 15 the row is due again 15 minutes from
                ' now; with 0 it is already due when the timer next checks.
                sRowTaskManager.Item("TaskNextRunDateTime") = Now.AddMinutes(Convert.ToInt32(sRowTaskManager.Item("TaskAutoRunInMinute")))
                sRowTaskManager.Item("TaskTriggerMethod") = Me.FMySyncTask.TaskTriggerMethod
                sRowTaskManager.Item("TaskIsExecuted") = "Y"
                sRowTaskManager.Item("TaskIsRunning") = "N"
            End If

            dsMaster.Tables(FTableTaskManager).AcceptChanges()
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("{0} ({1}) {2}{2}{3}", Me.FMySyncTask.TaskID, Me.FMySyncTask.TaskTriggerMethod, vbNewLine, ex.Message), "DoSetTask_TaskException")
        Finally
            gvMaster.EndDataUpdate()
            grdMaster.Update()

            Application.DoEvents()
        End Try
    End Sub
    ''' <summary>
    ''' Clears IsFormOpened, then detaches and disposes any hosted sync control, so a detached
    ''' control's ProcessFinalizedEvent no longer reaches this form.
    ''' </summary>
    Private Sub cli40060ProcessManager_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Me.IsFormOpened = False

        DoCleanUpControlAndHandler()

        SmartFileLogger.Instance.WriteToLog("Form Closing", "Download/Upload Screen (cli40060ProcessManager)")
    End Sub

    Private Sub cli40060ProcessManager_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub
End Class
