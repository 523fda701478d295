''' <summary>
''' Runs a sync job (BeforeProcess, StartProcess, AfterProcess) on a schedule or on request, and
''' shows its state on DevExpress controls. A one-second System.Timers.Timer started on Load and the
''' four Do*Now overrides each wait on one Shared SemaphoreSlim(1,1) and then run DoSyncTask on a
''' thread-pool thread, so the calls made from this class run DoSyncTask one at a time across all
''' instances. DoSyncTask decides whether the job is due from ProcessAutoRunEnabled,
''' ProcessTriggerMethod and ProcessNextRunTime, and checks the server login and the SQL connection.
''' It then runs the job, sets ProcessStatus from ProcessLog, writes a log row through a stored
''' procedure and schedules the next run. LoadSetting reads the interval and auto-run flag from the
''' Shared dtSetting table, and the settings controls write changes back through
''' pfSetAcClientSocketSyncAsSetting. Because the work runs off the UI thread, control updates go
''' through the InvokeIfRequired helpers.
''' </summary>
Public Class SmartSyncControlBasePOSUpdate
    Inherits SmartSyncControl
    ''' <summary>
    ''' Shared by every instance and looked up with Rows.Find by AcClientSocketSyncID, so it must be
    ''' filled, with that column as its primary key, before LoadSetting runs. Otherwise Find throws,
    ''' and LoadSetting's Catch logs the error and keeps the default settings.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True only while LoadSetting fills the controls, so txtSyncAutoRunInMinute_ValueChanged does
    ''' not write the values it is loading straight back to the database.
    ''' </summary>
    Private FLoadingSetting As Boolean = False

    ''' <summary>
    ''' Created on Load with a 1000 ms interval. DoSyncTask turns it off during a run and turns it
    ''' back on in its Finally blocks.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer

    ''' <summary>
    ''' Shared with one slot, so the timer ticks and the manual requests of all instances queue here
    ''' and enter DoSyncTask one by one. CurrentCount is 1 when free and 0 while held.
    ''' </summary>
    Private Shared semaphoreSlim As Threading.SemaphoreSlim =
        New Threading.SemaphoreSlim(1, 1)

    ''' <summary>
    ''' When False, timer ticks neither update the countdown nor call DoSyncTask. The Do*Now
    ''' requests do not check it.
    ''' </summary>
    Private FEnabledSyncThreadToken As Boolean = True
    Public Property EnabledSyncThreadToken As Boolean
        Get
            Return FEnabledSyncThreadToken
        End Get
        Set(value As Boolean)
            FEnabledSyncThreadToken = value
        End Set
    End Property
    ''' <summary>
    ''' An 8-character tag made at the start of each due run and written to both loggers, so the
    ''' file and database entries of one run can be matched.
    ''' </summary>
    Private FSyncProcessBatchID As String
    Public ReadOnly Property SyncProcessBatchID As String
        Get
            Return FSyncProcessBatchID
        End Get
    End Property

    ''' <summary>
    ''' Default schedule: auto-run off, 30-minute interval. LoadSetting later replaces both.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ProcessAutoRunEnabled = False
        ProcessAutoRunInMinute = 30
        FEnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' Lets the caller set the auto-run flag and interval, for use until LoadSetting is called.
    ''' </summary>
    Public Sub New(AutoRunEnabled As Boolean,
                   AutoRunInMinute As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ProcessAutoRunEnabled = AutoRunEnabled
        ProcessAutoRunInMinute = AutoRunInMinute
        FEnabledSyncThreadToken = True
    End Sub

    ''' <summary>
    ''' Skipped in the designer so no timer runs there. System.Timers.Timer raises Elapsed on
    ''' thread-pool threads, which is why timer_Elapsed and DoSyncTask update controls through the
    ''' invoke helpers.
    ''' </summary>
    Private Sub SmartSyncControlBasePOSUpdate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not DesignMode Then
            FEnabledSyncThreadToken = True
            tmrMaster = New System.Timers.Timer(1000)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If
    End Sub


    Public Delegate Sub SetFormAccessCallBack(ByVal paramForm As cli00000)

    Private Sub SetFormAccess(ByVal paramForm As cli00000)
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        Else

        End If
    End Sub

    Public Event ProcessFinalizedEvent As EventHandler


    ''' <summary>
    ''' Called from DoSyncTask's inner Finally on the worker thread, so ProcessFinalizedEvent
    ''' handlers run off the UI thread and must marshal any control access themselves.
    ''' </summary>
    Public Overrides Sub DoProcessFinalized()

        MyBase.DoProcessFinalized()

        RaiseEvent ProcessFinalizedEvent(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread while holding the shared semaphore. The job runs only when
    ''' auto-run is on or the trigger is not Auto (a manual request), and the current time has
    ''' reached ProcessNextRunTime. Every other tick only refreshes the next-run label.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            If ProcessAutoRunEnabled Or
                            ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                If Now >= ProcessNextRunTime Then
                    ' A GUID's default string starts with 8 hex digits before the first hyphen, so
                    ' the batch ID is those 8 digits.
                    FSyncProcessBatchID = $"{Guid.NewGuid.ToString.Substring(0, 8)}"
                    Dim SvrLib As New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL,
                                                           SmartConnectionLib.Instance.ServiceName,
                                                           SmartClientEmbeddedDB.Instance.LastUserName,
                                                           SmartClientEmbeddedDB.Instance.LastPassword,
                                                           SmartClientEmbeddedDB.Instance.LastDatabaseName)
                    SmartFileLogger.Instance.WriteToLog($"Task Init {AcClientSocketSyncID}",
                                                        $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})",
                                                        "",
                                                        "")
                    Dim SqlConnIsOpen = SmartSQLClient.Instance.CheckConnectionIsOpen()
                    ' And evaluates both checks. A failed login or a closed SQL connection goes to
                    ' the 3-minute retry branch without running the job.
                    If SvrLib.IsLoginSuccess And SqlConnIsOpen Then
                        SmartDBLogger.Instance.WriteToLog($"Task Init {AcClientSocketSyncID}",
                                                          $"Task: {AcClientSocketSyncID}",
                                                          AcClientSocketSyncID,
                                                          SyncProcessBatchID,
                                                          False)
                        Try
                            ProcessIsRunning = True
                            ' Set before the work starts so the label shows a future time during
                            ' the run. The outer Finally sets it again from the end time.
                            ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                            DoEnableButtons(False)
                            Try
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                                ' Clears the previous run's log so that only entries from this run
                                ' decide success or failure below.
                                ProcessLogDetail = String.Empty
                                ProcessLog = New SmartAccErrMsgList
                                ' Stops new Elapsed events for the length of the run. Ticks
                                ' already waiting on the semaphore still run DoSyncTask
                                ' afterwards, but they find ProcessNextRunTime in the future and
                                ' only refresh the label.
                                tmrMaster.Enabled = False

                                SetProcessStart("")
                                BeforeProcess()
                                StartProcess()
                                AfterProcess()
                                SetProcessEnd()
                                ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                                ' Failure is decided by entries left in ProcessLog by the process
                                ' steps, not only by exceptions. A run that throws nothing but
                                ' logs one error still ends as Failed with image index 1.
                                If ProcessLog.Count > 0 Then
                                    ProcessStatus = ProcessStatusEnum.Failed
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                    InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                    ProcessLogDetail = $"Failed. {vbCrLf}{ProcessLog.Text}"

                                    If (ProcessLog.Text.Contains("Session could not be found") Or
                                        ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or
                                        ProcessLog.Text.Contains("The connection's current state is closed") Or
                                        ProcessLog.Text.Contains("Connection was closed")) Then
                                    End If
                                Else
                                    ProcessStatus = ProcessStatusEnum.Success
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                                    ' The elapsed seconds use the "0.0000 secs" format. For
                                    ' example, a run of 12.34567 s shows "Success. Time Elapsed :
                                    ' 12.3457 secs".
                                    ProcessLogDetail = $"Success. Time Elapsed : {ProcessEndTime.Subtract(ProcessStartTime).TotalSeconds.ToString("0.0000 secs")}"
                                End If
                                SmartFileLogger.Instance.WriteToLog($"Task Completed {AcClientSocketSyncID}",
                                                                    $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})",
                                                                    "",
                                                                    "")
                                SmartDBLogger.Instance.WriteToLog($"Task Completed {AcClientSocketSyncID}",
                                                                  $"Task: {AcClientSocketSyncID}",
                                                                  AcClientSocketSyncID,
                                                                  SyncProcessBatchID,
                                                                  True)
                            Catch ex As Exception
                                ' An exception from any process step lands here. It is added to
                                ' ProcessLog so the status button's log dialog shows the full
                                ' exception text.
                                InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                ProcessLog.Add(ex.ToString)
                                ProcessLogDetail = $"Failed. {vbCrLf}{ex}"

                                ProcessStatus = ProcessStatusEnum.Failed
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}",
                                                                    $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})",
                                                                    "",
                                                                    "")
                                SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}",
                                                                  $"Task: {AcClientSocketSyncID}",
                                                                  AcClientSocketSyncID,
                                                                  SyncProcessBatchID,
                                                                  True)
                            Finally
                                ' Runs whether the job succeeded or threw. It raises
                                ' ProcessFinalizedEvent, turns the timer back on and records the
                                ' run in the database before the trigger method is reset.
                                DoProcessFinalized()
                                ProcessIsDownloadAll = False

                                tmrMaster.Enabled = True
                                ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)

                                Dim pErrMsg = New SmartAccErrMsgList
                                Try
                                    ' Stores one row per run with the start and end times, status,
                                    ' trigger method and log text. Its own errors are collected in
                                    ' pErrMsg and do not change ProcessStatus.
                                    Dim ls_ProcessLogCommand = New SmartCommand($"exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    With ls_ProcessLogCommand
                                        .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                        .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                                        .SetParameter("SyncDate", Today)
                                        .SetParameter("SyncStartTime", ProcessStartTime)
                                        .SetParameter("SyncEndTime", ProcessEndTime)
                                        .SetParameter("SyncStatus", ProcessStatus.ToString)
                                        .SetParameter("SyncTriggerMethod", ProcessTriggerMethod.ToString)
                                        .SetParameter("SyncLog", ProcessLog.Text)
                                        .ExecuteNonQueryCommand(pErrMsg)
                                    End With

                                    If pErrMsg.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {pErrMsg.Text}",
                                                                            $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})",
                                                                            "",
                                                                            "")
                                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {pErrMsg.Text}",
                                                                          $"Task: {AcClientSocketSyncID}",
                                                                          AcClientSocketSyncID,
                                                                          SyncProcessBatchID,
                                                                          True)
                                    End If
                                Catch ex As Exception
                                    pErrMsg.Add(ex.ToString)
                                    SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {pErrMsg.Text}",
                                                                        $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})",
                                                                        "",
                                                                        "")
                                    SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}",
                                                                      $"Task: {AcClientSocketSyncID}",
                                                                      AcClientSocketSyncID,
                                                                      SyncProcessBatchID,
                                                                      True)
                                    ' ProcessLog is replaced by the write error here, so a Failed
                                    ' run's log dialog then shows this error in place of the run's
                                    ' own log.
                                    ProcessLog = pErrMsg
                                End Try
                                ' Puts the trigger back to Auto so a manual request does not keep
                                ' bypassing the auto-run check on later ticks.
                                ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try
                        Catch ex As Exception
                            SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}",
                                                                $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})",
                                                                "",
                                                                "")
                            SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}",
                                                              $"Task: {AcClientSocketSyncID}",
                                                              AcClientSocketSyncID,
                                                              SyncProcessBatchID,
                                                              True)
                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                            Application.DoEvents()
                        Finally
                            ' The next run counts from the end of the run. For example, with a
                            ' 30-minute interval and a run ending at 10:12, the next run is at
                            ' 10:42.
                            ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            ' Cleared here, on every exit from the run, so the "/Y" or "/N" label
                            ' and callers see that the run has ended even after an exception.
                            ProcessIsRunning = False
                            ProcessIsDownloadAll = False

                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")

                            tmrMaster.Enabled = True

                            DoEnableButtons(True)

                            AfterProcessFinalized()
                        End Try
                    Else
                        ' A failed login or closed connection retries after 3 minutes whatever the
                        ' interval is. ProcessTriggerMethod is left as it was, so a manual request
                        ' is retried when it comes due.
                        ProcessNextRunTime = Now.AddMinutes(3)
                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - Faild to connect to server. Retry again in 3 minutes. Next run: {ProcessNextRunTime.ToString}",
                                                            $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})",
                                                            "",
                                                            "")
                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - Faild to connect to server. Retry again in 3 minutes. Next run: {ProcessNextRunTime.ToString}",
                                                          $"Task: {AcClientSocketSyncID}",
                                                          AcClientSocketSyncID,
                                                          SyncProcessBatchID,
                                                          True)
                        InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                        Application.DoEvents()
                    End If
                Else
                    InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                    Application.DoEvents()
                End If
            Else
                ' With auto-run off and an Auto trigger, the due time is held at the present.
                ' Switching auto-run on, or making a manual request, then passes the due check on
                ' the next call without waiting a full interval.
                ProcessNextRunTime = Now
                InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                Application.DoEvents()
            End If
        Finally
            ' Turns the timer back on for the early branches too. Turning it off is done only
            ' inside the run.
            If Not tmrMaster.Enabled Then
                tmrMaster.Enabled = True
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets the defaults first and then overrides them from dtSetting. It ends by staggering the
    ''' first run time by sync ID. FLoadingSetting guards the control writes so they are not saved
    ''' back.
    ''' </summary>
    Sub LoadSetting()
        Dim ErrMsg As New SmartAccErrMsgList
        Try
            FLoadingSetting = True
            ProcessAutoRunEnabled = False

            ' Default interval before the table is read: 5 minutes for Member and Stock, 30 for
            ' the rest.
            If AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                ProcessAutoRunInMinute = 5
            Else
                ProcessAutoRunInMinute = 30
            End If

            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

            If dtSetting IsNot Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    Dim DR As DataRow = dtSetting.Rows.Find(AcClientSocketSyncID)

                    If DR IsNot Nothing Then
                        ' Only the exact text "Y" turns auto-run on. A DBNull value turns into an
                        ' empty string and leaves it off.
                        ProcessAutoRunEnabled = DR("SyncAutoRunEnabled").ToString.Equals("Y")
                        ' A DBNull interval makes Convert.ToInt32 throw. The Catch then logs the
                        ' error, and any values already assigned stay.
                        ProcessAutoRunInMinute = Convert.ToInt32(DR("SyncAutoRunInMinute"))

                        ' The controls are set only when a row is found. If the table has rows but
                        ' none for this ID, the controls keep their earlier values.
                        chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                        txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    End If
                Else
                    chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                    txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {AcClientSocketSyncID}",
                                                    "LoadSetting",
                                                    "",
                                                    "")
                End If
            Else
                chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute

                SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {AcClientSocketSyncID}",
                                                    "LoadSetting",
                                                    "",
                                                    "")
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Error LoadSetting. Task: {AcClientSocketSyncID}",
                                                "LoadSetting",
                                                "",
                                                "")
            ErrMsg.Add(ex.ToString)
            ProcessLog = ErrMsg
        Finally
            FLoadingSetting = False
            ' The first run is staggered by sync ID: CashSales after 1 minute, Member and Stock
            ' after 3, others after 5. This applies even when loading failed.
            If AcClientSocketSyncID = "CashSales" Then
                ProcessNextRunTime = Now.AddMinutes(1)
            ElseIf AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                ProcessNextRunTime = Now.AddMinutes(3)
            Else
                ProcessNextRunTime = Now.AddMinutes(5)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Saves the textbox interval and the checkbox state for this sync ID. The in-memory settings
    ''' are then taken from the controls even when the save failed, and the failure is left in
    ''' ProcessLog.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim ErrMsg As New SmartAccErrMsgList
        Try
            Dim lsUpdateSetting As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")

            With lsUpdateSetting
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                .SetParameter("SyncAutoRunInMinute", txtSyncAutoRunInMinute.EditValue)
                If chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If

                .ExecuteNonQueryCommand(ErrMsg)
            End With

            If ErrMsg.Count > 0 Then
                ' Turns a reported command error into the Catch path so it is logged the same way
                ' as an exception.
                Throw New Exception(ErrMsg.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {AcClientSocketSyncID}{vbCrLf}{ex.Message}",
                                                "UpdateSynchronizeSettings",
                                                "",
                                                "")
            ErrMsg.Add(ex.ToString)
            ProcessLog = ErrMsg
        End Try

        ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
        ' CInt converts the textbox value, so a value that cannot be converted throws to the
        ' caller here, outside the Try.
        ProcessAutoRunInMinute = CInt(txtSyncAutoRunInMinute.EditValue)
    End Sub
    ''' <summary>
    ''' Same save as UpdateSynchronizeSettings, but both the stored flag and ProcessAutoRunEnabled
    ''' take the negation of Checked. This gives the state the box is about to take if Click is
    ''' raised before the toggle. For example, Checked = False at the click stores "Y".
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim ErrMsg As New SmartAccErrMsgList
        Try
            Dim lsUpdateSetting As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")

            With lsUpdateSetting
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                ' An interval of zero or less in the textbox is not saved. The current
                ' ProcessAutoRunInMinute is sent in its place.
                .SetParameter("SyncAutoRunInMinute", If(txtSyncAutoRunInMinute.EditValue > 0, txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
                If Not chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If

                .ExecuteNonQueryCommand(ErrMsg)
            End With

            If ErrMsg.Count > 0 Then
                Throw New Exception(ErrMsg.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {AcClientSocketSyncID}{vbCrLf}{ex.Message}",
                                                "UpdateSynchronizeSettings",
                                                "",
                                                "")
            ErrMsg.Add(ex.ToString)
            ProcessLog = ErrMsg
        End Try

        ProcessAutoRunEnabled = Not chkSyncAutoRunEnabled.Checked
        If txtSyncAutoRunInMinute.EditValue > 0 Then ProcessAutoRunInMinute = CInt(txtSyncAutoRunInMinute.EditValue)
    End Sub


    ''' <summary>
    ''' For a Failed run the dialog shows the raw ProcessLog entries. Otherwise it shows the success
    ''' or failure summary in ProcessLogDetail.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        Using frmLog As New cli20020ProcessLog
            If ProcessStatus = ProcessStatusEnum.Failed Then
                frmLog.mmLog.Text = ProcessLog.Text
            Else
                frmLog.mmLog.Text = ProcessLogDetail
            End If
            frmLog.ShowDialog()
        End Using
    End Sub
    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        ' Saves only changes made by the user (not during LoadSetting) and only positive
        ' intervals. Zero or empty values are ignored.
        If Not FLoadingSetting AndAlso txtSyncAutoRunInMinute.EditValue > 0 Then
            UpdateSynchronizeSettings()
        End If
    End Sub
    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub
    ''' <summary>
    ''' Has no effect while the whole control is disabled, so settings cannot be turned on under a
    ''' disabled parent.
    ''' </summary>
    Sub SetSettingEnable(IsEnable As Boolean)
        If Me.Enabled Then
            txtSyncAutoRunInMinute.Enabled = IsEnable
            chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub

    ''' <summary>
    ''' Sets a label's text from any thread by marshalling to the label's UI thread when needed.
    ''' Disposed labels are skipped and exceptions are swallowed, so a control torn down mid-run
    ''' does not abort the sync.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(param_Label As DevExpress.XtraEditors.LabelControl, strText As String)
        Try
            If param_Label.IsDisposed Then
                Exit Sub
            End If
            If param_Label.InvokeRequired Then
                param_Label.Invoke(Sub()
                                       param_Label.Text = strText
                                   End Sub)
            Else
                param_Label.Text = strText
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Like InvokeIfRequired_Label, but sets Visible in place of Text.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(param_Label As DevExpress.XtraEditors.LabelControl, paramVisible As Boolean)
        Try
            If param_Label.IsDisposed Then
                Exit Sub
            End If
            If param_Label.InvokeRequired Then
                param_Label.Invoke(Sub()
                                       param_Label.Visible = paramVisible
                                   End Sub)
            Else
                param_Label.Visible = paramVisible
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Thread-safe setter for a progress bar's Position, with the same dispose check and swallowed
    ''' exceptions as the label helpers.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, paramPosition As Integer)
        Try
            If param_pbarMaster.IsDisposed Then
                Exit Sub
            End If
            If param_pbarMaster.InvokeRequired Then
                param_pbarMaster.Invoke(Sub()
                                            param_pbarMaster.Position = paramPosition
                                        End Sub)
            Else
                param_pbarMaster.Position = paramPosition
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Thread-safe setter for the progress bar's Properties.Maximum. Set it before Position when
    ''' both change, so the position falls within range.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, paramMaximum As Integer)
        Try
            If param_pbarMaster.IsDisposed Then
                Exit Sub
            End If
            If param_pbarMaster.InvokeRequired Then
                param_pbarMaster.Invoke(Sub()
                                            param_pbarMaster.Properties.Maximum = paramMaximum
                                        End Sub)
            Else
                param_pbarMaster.Properties.Maximum = paramMaximum
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sets the status button's image index. In this class, 3 is set when a request starts waiting,
    ''' 2 when a run starts, 1 on failure and 0 on success.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(param_btnProcessState As DevExpress.XtraEditors.SimpleButton, param_ImageIndex As Integer)
        Try
            If param_btnProcessState.IsDisposed Then
                Exit Sub
            End If
            If btnProcessState.InvokeRequired Then
                param_btnProcessState.Invoke(Sub()
                                                 param_btnProcessState.ImageIndex = param_ImageIndex
                                             End Sub)
            Else
                param_btnProcessState.ImageIndex = param_ImageIndex
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns on or off only the direct children of gcMain that are SimpleButtons named btnUpdate,
    ''' btnDownloadAll, btnUpload or btnSynchronize. Buttons nested deeper are not reached.
    ''' </summary>
    Protected Sub DoEnableButtons(paramEnabled As Boolean)
        Try
            For Each ls_Control As Control In gcMain.Controls
                If TypeOf ls_Control Is DevExpress.XtraEditors.SimpleButton Then
                    If ls_Control.Name.Equals("btnUpdate") Or
                        ls_Control.Name.Equals("btnDownloadAll") Or
                        ls_Control.Name.Equals("btnUpload") Or
                        ls_Control.Name.Equals("btnSynchronize") Then
                        If Not ls_Control.IsDisposed Then
                            If ls_Control.InvokeRequired Then
                                ls_Control.Invoke(Sub()
                                                      ls_Control.Enabled = paramEnabled
                                                  End Sub)
                            Else
                                ls_Control.Enabled = paramEnabled
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Manual upload request. It shows the queued image and "count/Y|N" (free semaphore slots and
    ''' whether a run is in progress, e.g. "0/Y"), then waits its turn. DoSyncTask still runs the
    ''' job only if ProcessNextRunTime has been reached.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            ' ConfigureAwait(False) lets the Finally run on a pool thread. SemaphoreSlim.Release
            ' may be called from any thread, and the Finally frees the slot even if DoSyncTask
            ' throws.
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Manual process request. It follows the same queue-then-run path as DoUploadNow.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Manual download-all request with the same path. DoSyncTask clears ProcessIsDownloadAll when
    ''' the run ends.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Manual update request with the same queue-then-run path.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Called every second on a pool thread. It shows the seconds left until ProcessNextRunTime,
    ''' which go negative when overdue (e.g. 90.4 s shows "Running in: 90 sec"), then queues on the
    ''' shared semaphore and calls DoSyncTask, which decides whether anything is due.
    ''' </summary>
    Private Async Sub timer_Elapsed(sender As Object, e As EventArgs)
        If Me.DesignMode Then
            Exit Sub
        Else
            If FEnabledSyncThreadToken Then

                Dim tsProcessNextRunTime = ProcessNextRunTime.Subtract(Now)
                Dim strCountDownToRun = $"Running in: {tsProcessNextRunTime.TotalSeconds.ToString("n0")} sec"

                'Show timer count down
                InvokeIfRequired_Label(lblCountDownToRun, strCountDownToRun)


                If ProcessIsRunning Then
                    InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
                Else
                    InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
                End If
                Await semaphoreSlim.WaitAsync()
                Try
                    Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
                Finally
                    semaphoreSlim.Release()
                End Try
            End If
        End If
    End Sub
End Class
