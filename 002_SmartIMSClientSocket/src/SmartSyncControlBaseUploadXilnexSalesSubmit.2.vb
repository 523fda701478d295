' Runs one background sync job from a one-second timer and from manual upload, process,
' download-all and update requests. Each of these waits on a semaphore shared by every instance,
' then runs DoSyncTask on a thread-pool thread. DoSyncTask goes ahead only when scheduling allows,
' the next run time has passed and both server checks succeed. It then runs the before, main and
' after steps, judges the result from ProcessLog and records the run through a stored procedure.
' Settings load from the shared dtSetting table and are saved back when the interval box or check
' box changes. A file watcher pulls the next run forward when batch command files arrive.
Imports DevExpress.XtraEditors

Imports System.Threading
Imports System.Threading.Tasks
Imports System.IO

Public Class SmartSyncControlBaseUploadXilnexSalesSubmit
    Inherits SmartSyncControl

    ''' <summary>
    ''' Signature used by SetFormAccess to re-enter itself through Control.Invoke.
    ''' </summary>
    Public Delegate Sub SetFormAccessCallBack(ByVal paramForm As cli00000)
    ''' <summary>
    ''' Fires every second once Load starts it; DoSyncTask turns it off while the steps run and
    ''' turns it back on in several finally blocks.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer
    ''' <summary>
    ''' Set only in Load; stays Nothing if its construction fails, and the watcher is then never
    ''' enabled.
    ''' </summary>
    Private FMySmartSyncFileManager As SmartSyncFileManager

    ''' <summary>
    ''' Gate checked on every timer tick; when False, ticks neither update the countdown nor try to
    ''' run.
    ''' </summary>
    Private FEnabledSyncThreadToken As Boolean = True
    Public Property EnabledSyncThreadToken() As Boolean
        Get
            Return FEnabledSyncThreadToken
        End Get
        Set(value As Boolean)
            FEnabledSyncThreadToken = value
        End Set
    End Property
    ''' <summary>
    ''' Eight characters taken from a new GUID at the start of each run, passed to every log call so
    ''' the entries of one run can be grouped.
    ''' </summary>
    Public ReadOnly Property SyncProcessBatchID() As String
        Get
            Return FSyncProcessBatchID
        End Get
    End Property


    ''' <summary>
    ''' Shared, so only one DoSyncTask runs at a time across all instances of this control,
    ''' whichever path requested it; queued callers run in turn.
    ''' </summary>
    Private Shared semaphoreSlim As SemaphoreSlim = New SemaphoreSlim(1, 1)
    Private FSyncProcessBatchID As String

    ''' <summary>
    ''' The default schedule is off, with a 30-minute interval; LoadSetting later replaces both with
    ''' stored values.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ProcessAutoRunEnabled = False
        ProcessAutoRunInMinute = 30

        'force enable thread during developement time
        FEnabledSyncThreadToken = True

    End Sub

    ''' <summary>
    ''' Same as the parameterless constructor but takes the starting auto-run flag and interval from
    ''' the caller.
    ''' </summary>
    Public Sub New(ByVal AutoRunEnabled As Boolean, ByVal AutoRunInMinute As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ProcessAutoRunEnabled = AutoRunEnabled
        ProcessAutoRunInMinute = AutoRunInMinute 'you can change this by changing the property (in minute)

        'force enable thread during developement time
        FEnabledSyncThreadToken = True

    End Sub

    ''' <summary>
    ''' Skipped in the designer so no timer, watcher or file manager is created while the form is
    ''' being edited.
    ''' </summary>
    Private Sub SmartSyncControlBaseUploadXilnexSalesSubmit_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            FEnabledSyncThreadToken = True

            Try
                ' If this fails, the error is logged. The timer still starts, but
                ' FMySmartSyncFileManager stays Nothing.
                FMySmartSyncFileManager = New SmartSyncFileManager("XilnexSalesSubmit")

                ' EnableRaisingEvents is reached only after the manager and its command directory
                ' were obtained, so DoProcessBatchCommand can rely on the manager being set.
                With fsWatcherBatchCommand
                    .Path = FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With
            Catch ex As Exception
                SmartFileLogger.Instance.WriteToLog($"Failed to watch command directory for Task: {AcClientSocketSyncID}{vbCrLf}{ex.Message}", "Load", "", "")
            End Try

            ' The timer starts even when the watcher setup failed, so scheduled runs continue
            ' without batch-file triggering.
            tmrMaster = New System.Timers.Timer(1000)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed

        End If
    End Sub

    ''' <summary>
    ''' When called off the UI thread, this re-calls itself on the form's thread through a blocking
    ''' Invoke; there InvokeRequired is False, so the call just returns.
    ''' </summary>
    Private Sub SetFormAccess(ByVal paramForm As cli00000)
        '---
        '--- Cross thread calling to get a control property value located on Main UI Thread.
        '--- Need to add : Control.CheckForIllegalCrossThreadCalls = False  after this UI thread
        '--- created
        '---
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        End If
    End Sub

#Region "SmartSyncProcessBase"

    ''' <summary>
    ''' Event for notifying other object that the process is finally completed and all cleaning up is done
    ''' Suitable for trigger next process if nessasary
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ProcessFinalizedEvent As EventHandler

    ''' <summary>
    ''' Put any implementation of SmartSyncCommand here
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub DoSyncTask()

        ' The outer Finally turns the timer back on whichever branch exits, including the early
        ' Exit Sub after a completed run.
        Try

            ' A run is allowed when auto-run is on, or when the trigger is anything other than
            ' Auto, so a manual trigger works even with auto-run switched off.
            If ProcessAutoRunEnabled Or Not ProcessTriggerMethodEnum.Auto = ProcessTriggerMethod Then
                ' Before the due time, the method only refreshes the next-run label; the timer
                ' calls again a second later.
                If Now >= ProcessNextRunTime Then

                    FSyncProcessBatchID = String.Format("{0}", Guid.NewGuid.ToString.Substring(0, 8))

                    ' A fresh server connection built from the last stored login is used only as a
                    ' liveness probe; both it and the SQL check must pass before any step runs.
                    Dim DummySmartConnection As SmartConnectionServerLib = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName,
                                                                                               SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword,
                                                                                               SmartClientEmbeddedDB.Instance.LastDatabaseName)


                    SmartFileLogger.Instance.WriteToLog($"Task Init {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                    Dim IsSQLServerLive As Boolean = SmartSQLClient.Instance.CheckConnectionIsOpen()

                    If DummySmartConnection.IsLoginSuccess And IsSQLServerLive Then
                        SmartDBLogger.Instance.WriteToLog($"Task Init {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, False)

                        Try
                            ' The schedule is pushed forward before the steps start so that ticks
                            ' during a long run count down from a future time instead of firing
                            ' again.
                            ProcessIsRunning = True
                            ProcessNextRunTime = Now().AddMinutes(ProcessAutoRunInMinute)
                            InvokeIfRequired_Label(lblNextProcessTime, "Next run: " & ProcessNextRunTime.ToString)

                            ' Disables the four action buttons while the steps run; the outer
                            ' Finally turns them back on.
                            DoEnableButtons(False)

                            Try

                                ' Image index 2 is set while running; the result branches below
                                ' switch it to 1 on failure or 0 on success.
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                                ProcessLogDetail = String.Empty
                                ' A new error list per run means the Count check below only sees
                                ' errors from this run's steps.
                                ProcessLog = New SmartAccErrMsgList

                                ' Stops new ticks for the length of the run; several finally
                                ' blocks below turn it back on.
                                tmrMaster.Enabled = False

                                Me.SetProcessStart("")

                                ' The three steps run in this order and report problems by adding
                                ' to ProcessLog; an exception instead goes to the Catch below.
                                Me.BeforeProcess()
                                Me.StartProcess()
                                Me.AfterProcess()

                                Me.SetProcessEnd()

                                ' The due time is reset from the finish time, so the interval
                                ' counts from the end of the run, not its start.
                                ProcessNextRunTime = Now().AddMinutes(ProcessAutoRunInMinute)

                                ' A run counts as failed when any step added an error, even if
                                ' nothing was thrown.
                                If ProcessLog.Count > 0 Then
                                    ProcessStatus = ProcessStatusEnum.Failed
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                    InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                    ProcessLogDetail = $"Failed. {vbCrLf}{ProcessLog.Text}"

                                    ' Known connection-loss texts are matched here, but the branch
                                    ' takes no action.
                                    If ProcessLog.Text.Contains("Session could not be found") Or
                                       ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or
                                       ProcessLog.Text.Contains("The connection's current state is closed") Or
                                       ProcessLog.Text.Contains("Connection was closed") Then
                                        '... no need to Restart application
                                    End If
                                Else
                                    ProcessStatus = ProcessStatusEnum.Success
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                                    ' Elapsed time is shown in seconds to four decimals; for
                                    ' example, a start at 10:00:00.0 and an end at 10:00:02.5 give
                                    ' "2.5000 secs".
                                    ProcessLogDetail = $"Success. Time Elapsed : {ProcessEndTime.Subtract(ProcessStartTime).TotalSeconds.ToString("0.0000 secs")}"
                                End If

                                SmartFileLogger.Instance.WriteToLog($"Task Completed {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                                SmartDBLogger.Instance.WriteToLog($"Task Completed {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)

                            Catch ex As Exception

                                InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                ' The exception text joins ProcessLog so that the run record and
                                ' the log viewer both show it.
                                ProcessLog.Add(ex.ToString)
                                ProcessLogDetail = $"Failed. {vbCrLf}{ex}"
                                ProcessStatus = ProcessStatusEnum.Failed
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)

                                SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID}, {ex.Message}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                                SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)

                            Finally
                                ' Runs whether the steps succeeded or threw; it comes before the
                                ' record is written.
                                DoProcessFinalized()

                                ProcessIsDownloadAll = False

                                ' Re-enabled here as well as in the outer Finally, so the timer
                                ' restarts even if writing the record fails.
                                tmrMaster.Enabled = True
                                ProcessNextRunTime = Now().AddMinutes(ProcessAutoRunInMinute)

                                ' Insert records into log
                                Dim FErrorMessage As New SmartAccErrMsgList
                                Try

                                    ' Saves one history row per run with the socket, task, start
                                    ' and end times, status, trigger method and the collected
                                    ' error text.
                                    Dim cmd As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    cmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                    cmd.SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                                    cmd.SetParameter("SyncDate", Today)
                                    cmd.SetParameter("SyncStartTime", ProcessStartTime)
                                    cmd.SetParameter("SyncEndTime", ProcessEndTime)
                                    cmd.SetParameter("SyncStatus", ProcessStatus.ToString)
                                    cmd.SetParameter("SyncTriggerMethod", ProcessTriggerMethod.ToString)
                                    cmd.SetParameter("SyncLog", ProcessLog.Text)
                                    ' Failures are returned in FErrorMessage rather than thrown,
                                    ' so they are checked and logged separately below.
                                    cmd.ExecuteNonQueryCommand(FErrorMessage)

                                    If FErrorMessage.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID}, {FErrorMessage.Text}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {FErrorMessage.Text}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)
                                    End If

                                Catch ex As Exception
                                    FErrorMessage.Add(ex.ToString)
                                    SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID}, {FErrorMessage.Text}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                                    SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)

                                    ' When writing the record throws, ProcessLog is replaced by
                                    ' that error list, so the viewer shows the record failure
                                    ' instead of the run's own errors.
                                    ProcessLog = FErrorMessage
                                End Try

                                ' Resets the trigger so that the next cycle runs only when
                                ' auto-run is enabled.
                                ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

                            End Try

                        Catch ex As Exception
                            ' Reached only if something outside the inner Try throws, such as
                            ' updating the label or the buttons before the steps begin.
                            SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID}, {ex.Message}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                            SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)

                            InvokeIfRequired_Label(lblNextProcessTime, "Next run: " & ProcessNextRunTime.ToString)

                            Application.DoEvents()

                        Finally

                            ' Whatever happened, the schedule, trigger, running flag, buttons and
                            ' timer all return to their idle state here before
                            ' AfterProcessFinalized is called.
                            ProcessNextRunTime = Now().AddMinutes(ProcessAutoRunInMinute)

                            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

                            ProcessIsRunning = False
                            ProcessIsDownloadAll = False

                            InvokeIfRequired_Label(lblNextProcessTime, "Next run: " & ProcessNextRunTime.ToString)
                            tmrMaster.Enabled = True
                            DoEnableButtons(True)

                            AfterProcessFinalized()
                        End Try
                        ' Leaves after a full run; the outer Finally still runs.
                        Exit Sub
                    Else
                        '... wait for another x minutes down as server is down for hardware checkup, pls try again later..

                        ProcessNextRunTime = Now().AddMinutes(3)

                        ' When the login or the SQL check fails, the next attempt is set three
                        ' minutes ahead instead of the full interval, and the failure goes to both
                        ' logs.
                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", ProcessNextRunTime.ToString)}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", ProcessNextRunTime.ToString)}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)
                        InvokeIfRequired_Label(lblNextProcessTime, "Next run: " & ProcessNextRunTime.ToString)
                        Application.DoEvents()
                    End If

                Else
                    ' Not yet due; only the label is refreshed.
                    InvokeIfRequired_Label(lblNextProcessTime, "Next run: " & ProcessNextRunTime.ToString)
                    Application.DoEvents()
                End If
            Else
                ' With auto-run off and an Auto trigger, the due time keeps following the clock,
                ' so enabling auto-run or a manual trigger makes the next tick run at once.
                ProcessNextRunTime = Now()

                InvokeIfRequired_Label(lblNextProcessTime, "Next run: " & ProcessNextRunTime.ToString)
                Application.DoEvents()
            End If
        Finally
            ' Makes sure no exit path leaves the timer stopped.
            If tmrMaster.Enabled = False Then
                tmrMaster.Enabled = True
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Shared across instances; LoadSetting looks up rows in it by task ID, which needs a primary
    ''' key on that ID.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True while LoadSetting fills the editors, so the ValueChanged handler does not save the
    ''' values back during loading.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    ''' <summary>
    ''' Applies the defaults first, then overrides them from the matching dtSetting row if there is
    ''' one, and mirrors the result into the check box and interval box.
    ''' </summary>
    Sub LoadSetting()
        Dim FErrorMessage As New SmartAccErrMsgList

        Try
            FLoadingSetting = True

            ProcessAutoRunEnabled = False

            ' Default intervals when no stored row exists: 5 minutes for Member and Stock, 30 for
            ' every other task.
            If AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                ProcessAutoRunInMinute = 5 'auto refresh, by default 5 minutes
            Else
                ProcessAutoRunInMinute = 30 ' run every half hour
            End If

            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

            If Not dtSetting Is Nothing Then

                If dtSetting.Rows.Count > 0 Then
                    ' A task with no matching row keeps the defaults and leaves the editors
                    ' unchanged.
                    Dim drSetting As DataRow = dtSetting.Rows.Find(AcClientSocketSyncID)
                    If Not drSetting Is Nothing Then
                        ' Only the exact text "Y" enables auto-run; any other value disables it.
                        ProcessAutoRunEnabled = drSetting.Item("SyncAutoRunEnabled").ToString.Equals("Y")
                        ' A value that cannot be converted throws; the Catch then records the
                        ' error in ProcessLog and the earlier defaults stay.
                        ProcessAutoRunInMinute = Convert.ToInt32(drSetting.Item("SyncAutoRunInMinute"))
                        chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                        txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    End If
                Else
                    chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                    txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {AcClientSocketSyncID}", "LoadSetting", "", "")
                End If
            Else
                chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {AcClientSocketSyncID}", "LoadSetting", "", "")
            End If

        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Error LoadSetting. Task: {AcClientSocketSyncID}", "LoadSetting", "", "")
            FErrorMessage.Add(ex.ToString)
            ProcessLog = FErrorMessage

        Finally
            ' Staggers the first run after loading: 1 minute for CashSales, 3 for Member and
            ' Stock, 5 for others, so tasks do not all start together.
            FLoadingSetting = False
            If AcClientSocketSyncID = "CashSales" Then
                ProcessNextRunTime = Now().AddMinutes(1)

            ElseIf AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                ProcessNextRunTime = Now().AddMinutes(3)

            Else
                ProcessNextRunTime = Now().AddMinutes(5)

            End If
        End Try

    End Sub

    ''' <summary>
    ''' Saves the current interval box value and check box state through a stored procedure, then
    ''' applies both to the in-memory schedule.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()

        Dim FErrorMessage As New SmartAccErrMsgList

        Try
            Dim cmd As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            cmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            cmd.SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
            cmd.SetParameter("SyncAutoRunInMinute", txtSyncAutoRunInMinute.EditValue)

            If chkSyncAutoRunEnabled.Checked Then
                cmd.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                cmd.SetParameter("SyncAutoRunEnabled", "N")
            End If

            cmd.ExecuteNonQueryCommand(FErrorMessage)
            cmd = Nothing

            If FErrorMessage.Count > 0 Then
                ' Turns a returned error into an exception so both failure kinds reach the same
                ' logging path.
                Throw New Exception(FErrorMessage.Text)
            End If

        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {AcClientSocketSyncID}{vbCrLf}{ex.Message}", "UpdateSynchronizeSettings", "", "")
            FErrorMessage.Add(ex.ToString)
            ProcessLog = FErrorMessage
        End Try

        ' The in-memory schedule is updated even when the save failed, so the running schedule can
        ' differ from the stored one.
        ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
        ProcessAutoRunInMinute = txtSyncAutoRunInMinute.EditValue

    End Sub

    ''' <summary>
    ''' Called from the check box Click handler; it saves and applies the opposite of the box's
    ''' current Checked value.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()

        Dim FErrorMessage As New SmartAccErrMsgList

        Try
            Dim cmd As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            cmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            cmd.SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
            ' An interval of zero or less in the box is replaced by the current in-memory
            ' interval, so a non-positive value is never saved.
            cmd.SetParameter("SyncAutoRunInMinute", If(txtSyncAutoRunInMinute.EditValue > 0, txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))

            ' Unchecked maps to "Y" and checked to "N", the reverse of UpdateSynchronizeSettings.
            If chkSyncAutoRunEnabled.Checked = False Then
                cmd.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                cmd.SetParameter("SyncAutoRunEnabled", "N")
            End If

            cmd.ExecuteNonQueryCommand(FErrorMessage)
            cmd = Nothing

            If FErrorMessage.Count > 0 Then
                Throw New Exception(FErrorMessage.Text)
            End If

        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {AcClientSocketSyncID}{vbCrLf}{ex.Message}", "UpdateSynchronizeSettings", "", "")
            FErrorMessage.Add(ex.ToString)
            ProcessLog = FErrorMessage
        End Try

        ' Auto-run is set to the opposite of Checked, matching the value just saved; the interval
        ' changes only when the box holds a positive value.
        ProcessAutoRunEnabled = Not chkSyncAutoRunEnabled.Checked
        If txtSyncAutoRunInMinute.EditValue > 0 Then ProcessAutoRunInMinute = txtSyncAutoRunInMinute.EditValue

    End Sub
    ''' <summary>
    ''' For a failed run, the dialog shows the raw error list; otherwise it shows the success
    ''' summary with the elapsed time.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        Using fm As New cli20020ProcessLog
            If Me.ProcessStatus = ProcessStatusEnum.Failed Then
                fm.mmLog.Text = ProcessLog.Text
            Else
                fm.mmLog.Text = ProcessLogDetail
            End If
            fm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Saves on every change except during LoadSetting, and ignores values of zero or less.
    ''' </summary>
    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        'trigger ony if value is more than Zero
        '----------------------------------------
        If Not FLoadingSetting AndAlso txtSyncAutoRunInMinute.EditValue > 0 Then

            UpdateSynchronizeSettings()

        End If
    End Sub

    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub

    ''' <summary>
    ''' Has an effect only while the panel itself is enabled; otherwise the two editors keep their
    ''' state.
    ''' </summary>
    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
        '----------------------------------------
        If Me.Enabled Then
            txtSyncAutoRunInMinute.Enabled = IsEnable
            chkSyncAutoRunEnabled.Enabled = IsEnable
        End If

    End Sub
#End Region

    '=========================================================
    Protected Sub InvokeIfRequired_Label(param_Label As LabelControl, strText As String)
        ' Called from worker threads; Invoke runs the change on the UI thread and waits for it,
        ' and any exception, such as one during shutdown, is ignored so a label update never stops
        ' a run.
        Try
            If Not param_Label.IsDisposed Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(New MethodInvoker(Sub() param_Label.Text = strText))
                Else
                    param_Label.Text = strText
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as InvokeIfRequired_Label, setting visibility instead of text.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(param_Label As LabelControl, paramVisible As Boolean)
        Try
            If Not param_Label.IsDisposed Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(New MethodInvoker(Sub() param_Label.Visible = paramVisible))
                Else
                    param_Label.Visible = paramVisible
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for a progress bar position; exceptions are ignored.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As ProgressBarControl, paramPosition As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(New MethodInvoker(Sub() param_pbarMaster.Position = paramPosition))
                Else
                    param_pbarMaster.Position = paramPosition
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for a progress bar's maximum.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As ProgressBarControl, paramMaximum As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(New MethodInvoker(Sub() param_pbarMaster.Properties.Maximum = paramMaximum))
                Else
                    param_pbarMaster.Properties.Maximum = paramMaximum
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Sets the status button image on the UI thread; the indexes used in this class are 0, 1, 2
    ''' and 3.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(param_btnProcessState As SimpleButton, param_ImageIndex As Integer)
        Try
            If Not param_btnProcessState.IsDisposed Then
                If btnProcessState.InvokeRequired Then
                    param_btnProcessState.Invoke(New MethodInvoker(Sub() param_btnProcessState.ImageIndex = param_ImageIndex))
                Else
                    param_btnProcessState.ImageIndex = param_ImageIndex
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only direct children of gcMain that are SimpleButtons with one of these four names are
    ''' changed; other controls are left alone.
    ''' </summary>
    Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
        Try
            For Each c As Control In gcMain.Controls
                If TypeOf c Is SimpleButton AndAlso (c.Name.Equals("btnUpdate") Or c.Name.Equals("btnDownloadAll") Or c.Name.Equals("btnUpload") Or c.Name.Equals("btnSynchronize")) Then
                    If Not c.IsDisposed Then
                        If c.InvokeRequired Then
                            c.Invoke(New MethodInvoker(Sub() c.Enabled = paramEnabled))
                        Else
                            c.Enabled = paramEnabled
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only names ending in ".syn" trigger a scan; the check is case-sensitive.
    ''' </summary>
    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As System.IO.FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        '---
        '--- only process file with extension of .syn
        '---
        If (e.Name.EndsWith(".syn")) Then
            DoProcessBatchCommand()
        End If
    End Sub

    ''' <summary>
    ''' Scans every file in the command directory, not just the new one, and passes each to the file
    ''' manager.
    ''' </summary>
    Private Sub DoProcessBatchCommand()
        Dim strDir As String

        '---
        '--- Batch process files
        '---
        strDir = FMySmartSyncFileManager.TargetSyncCommandDirectory

        Dim di As New DirectoryInfo(strDir)
        For Each fBatchProcess As FileInfo In di.GetFiles()
            ' One successful file is enough to make the next timer tick start a run.
            If FMySmartSyncFileManager.DoProcessBatchFile(fBatchProcess.FullName, fBatchProcess.Name) Then
                '---
                '--- any process successful, ask to run immediately for more stuff
                '---
                ProcessNextRunTime = Now()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each manual trigger calls the base method first, sets image 3, shows the gate state, then
    ''' waits its turn on the shared semaphore before running DoSyncTask.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()

        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        ' The label shows free semaphore slots and whether a run is active; for example, "0/Y"
        ' means the gate is taken by a running task, and "1/N" means idle.
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If

        Await semaphoreSlim.WaitAsync()
        Try
            ' DoSyncTask runs on a thread-pool thread so the UI stays responsive; its control
            ' updates go through the Invoke helpers.
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            ' Released in Finally so a thrown DoSyncTask does not leave the gate closed for every
            ' instance.
            semaphoreSlim.Release()
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as DoUploadNow, started by the process request.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()

        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If

        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as DoUploadNow, started by the download-all request.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()

        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If

        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as DoUploadNow, started by the update request.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()

        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If

        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try

    End Sub

    ''' <summary>
    ''' Fires every second; it shows the countdown and then tries a run, which DoSyncTask skips
    ''' unless the schedule allows and the time is due.
    ''' </summary>
    Private Async Sub timer_Elapsed(ByVal sender As Object, ByVal e As EventArgs)
        If Not DesignMode AndAlso FEnabledSyncThreadToken Then
            ' Goes negative once the due time has passed while a run is blocked or waiting; for
            ' example, five seconds overdue shows "Running in: -5 sec".
            Dim tsCountDown As TimeSpan = ProcessNextRunTime - Now

            Dim strCountDownString As String = String.Format("Running in: {0} sec", tsCountDown.TotalSeconds.ToString("n0"))

            InvokeIfRequired_Label(lblCountDownToRun, strCountDownString)

            If ProcessIsRunning Then
                InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
            Else
                InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
            End If

            ' A tick that arrives while another run holds the gate waits here and then runs
            ' DoSyncTask, which returns quickly because the due time was moved forward.
            Await semaphoreSlim.WaitAsync()
            Try
                Await Task.Run(Sub()
                                   Me.DoSyncTask()
                               End Sub).ConfigureAwait(False)
            Finally
                semaphoreSlim.Release()
            End Try

        End If
    End Sub

End Class
