' Runs one scheduled sync task inside a WinForms control. A one-second timer counts down to
' ProcessNextRunTime, and once that time is due, DoSyncTask logs in, runs the base class's start,
' before, process, after and end steps, sets the outcome status and writes a log row through a
' stored procedure. Timer ticks and the four manual trigger overrides each wait on a SemaphoreSlim
' shared by all instances of this class before calling DoSyncTask, so those calls run one at a
' time. Dropping .syn files into a watched command folder pulls the next run forward to now.
' LoadSetting reads the schedule from the shared dtSetting table, edits to the minute box or the
' check box write it back, and UI updates from worker threads go through the InvokeIfRequired
' helpers.
Imports DevExpress.XtraEditors
Imports System.IO
Imports System.Threading

Public Class SmartSyncControlBaseUploadXilnexSalesSubmit
    Inherits SmartSyncControl

    ''' <summary>
    ''' Settings table shared by every instance of this class. LoadSetting looks up one row per
    ''' AcClientSocketSyncID through Rows.Find, so the table needs a primary key on that column.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True only while LoadSetting is filling the editors, so txtSyncAutoRunInMinute_ValueChanged
    ''' does not write the loaded values straight back to the database.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    ''' <summary>
    ''' One-second heartbeat created in Load. DoSyncTask switches it off during a run and back on in
    ''' its Finally blocks.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer
    ''' <summary>
    ''' Built in Load for the "XilnexSalesSubmit" task. It supplies the command folder that the
    ''' watcher and DoProcessBatchCommand scan.
    ''' </summary>
    Private FMySmartSyncFileManager As SmartSyncFileManager
    Private FEnabledSyncThreadToken As Boolean = True
    ''' <summary>
    ''' Eight-character prefix of a fresh GUID, set once per due run attempt and written into the
    ''' file and database log entries so they can be matched to each other.
    ''' </summary>
    Private FSyncProcessBatchID As String
    ''' <summary>
    ''' When False, timer ticks neither update the countdown nor attempt a sync. The manual trigger
    ''' overrides do not read this flag.
    ''' </summary>
    Public Property EnabledSyncThreadToken As Boolean
        Get
            Return FEnabledSyncThreadToken
        End Get
        Set(value As Boolean)
            FEnabledSyncThreadToken = value
        End Set
    End Property
    Public ReadOnly Property SyncProcessBatchID As String
        Get
            Return FSyncProcessBatchID
        End Get
    End Property
    ''' <summary>
    ''' Designer constructor: auto-run starts off with a 30-minute interval until LoadSetting
    ''' replaces these values.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = False
        Me.ProcessAutoRunInMinute = 30
        FEnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' Lets the caller set the auto-run flag and interval up front. LoadSetting still overwrites
    ''' both if it is called later.
    ''' </summary>
    Public Sub New(ByVal AutoRunEnabled As Boolean, ByVal AutoRunInMinute As Integer)
        InitializeComponent()
        Me.ProcessAutoRunEnabled = AutoRunEnabled
        Me.ProcessAutoRunInMinute = AutoRunInMinute
        FEnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' At runtime, points the file watcher at the command folder and starts the one-second timer.
    ''' If the watcher setup throws, the error is logged and the timer still starts, so scheduled
    ''' runs keep working without batch commands.
    ''' </summary>
    Private Sub SmartSyncControlBaseUploadXilnexSalesSubmit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            FEnabledSyncThreadToken = True

            Try
                FMySmartSyncFileManager = New SmartSyncFileManager("XilnexSalesSubmit")

                With fsWatcherBatchCommand
                    .Path = FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With
            Catch ex As Exception
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed to initialise batch command watcher for Task: {0}{1}{2}", AcClientSocketSyncID, vbCrLf, ex.ToString), "Load", "", "")
            End Try

            tmrMaster = New System.Timers.Timer(1000)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If
    End Sub
    ''' <summary>
    ''' Delegate that SetFormAccess uses to call itself again on the form's own thread when it is
    ''' reached from another thread.
    ''' </summary>
    Public Delegate Sub SetFormAccessCallBack(ByVal paramForm As cli00000)

    Private Sub SetFormAccess(ByVal paramForm As cli00000)
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        Else

        End If
    End Sub
    ''' <summary>
    ''' Raised from DoProcessFinalized after the base handling. By then ProcessStatus and the log
    ''' for the run are set, but the process-log row has not been written yet.
    ''' </summary>
    Public Event ProcessFinalizedEvent As EventHandler

    Public Overrides Sub DoProcessFinalized()
        MyBase.DoProcessFinalized()
        RaiseEvent ProcessFinalizedEvent(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Runs at most one sync attempt. It is called about once a second by the timer and immediately
    ''' by the manual triggers, and it does real work only when the run is allowed and Now has
    ''' reached ProcessNextRunTime. Every other call just refreshes the next-run label. For example,
    ''' with a 30-minute interval, a run that finishes at 10:00 sets the next run to 10:30. Ticks
    ''' before then take the early branch.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            ' Auto-run being off blocks only timer-driven runs. Any other trigger method still
            ' runs, and the Finally blocks reset the method to Auto afterwards.
            If (ProcessAutoRunEnabled Or ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto) Then 'LTE 1.4.3 Previously if auto run enabled is N then there is no process previously
                ' A manual trigger must also pass this time check, so code that wants an immediate
                ' run has to move ProcessNextRunTime to now or earlier, as DoProcessBatchCommand
                ' does.
                If Now >= ProcessNextRunTime Then 'LTE 1.4.3
                    ' Takes the first 8 characters of the GUID's string form, which are
                    ' hexadecimal digits.
                    FSyncProcessBatchID = String.Format("{0}", Guid.NewGuid.ToString.Substring(0, 8))
                    Dim SR As New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName,
                                                       SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword,
                                                       SmartClientEmbeddedDB.Instance.LastDatabaseName)
                    ' This file log line is written on every attempt. The database log below is
                    ' written only after login and the SQL connection both succeed.
                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Init {0}", AcClientSocketSyncID), String.Format("Task: {0} ({1})", AcClientSocketSyncID, SyncProcessBatchID), "", "")
                    ' Both the server login and the local SQL connection must be good. If either
                    ' fails, the run is skipped and retried after three minutes in the Else
                    ' branch.
                    Dim IsSQLClientConnectionValid As Boolean = SmartSQLClient.Instance.CheckConnectionIsOpen()
                    If SR.IsLoginSuccess And IsSQLClientConnectionValid Then
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Init {0}", AcClientSocketSyncID), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, False)
                        Try
                            ProcessIsRunning = True
                            ' Sets the next-run time before the work starts, so the countdown
                            ' label shows a future time while the run is in progress. It is
                            ' recalculated again once the run ends.
                            ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute) 'LTE Move here
                            InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))

                            DoEnableButtons(False)
                            Try

                                ' Image index 2 marks a run in progress. The outcome sets 0 for
                                ' success or 1 for failure, and the trigger wrappers set 3 when a
                                ' run is requested.
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                                ProcessLogDetail = String.Empty
                                ProcessLog = New SmartAccErrMsgList
                                ' The timer is stopped for the length of the run so no more ticks
                                ' queue on the semaphore meanwhile. It is switched back on in the
                                ' Finally blocks below, so every exit path restarts it.
                                tmrMaster.Enabled = False

                                ' These calls run in this fixed order, and SetProcessEnd must come
                                ' last because the success message below reads ProcessEndTime
                                ' minus ProcessStartTime.
                                SetProcessStart("")
                                BeforeProcess()
                                StartProcess()
                                AfterProcess()
                                SetProcessEnd()

                                ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute) 'LTE
                                ' The outcome depends only on whether any message was added to
                                ' ProcessLog during the run, not on what the messages say.
                                If ProcessLog.Count > 0 Then
                                    ProcessStatus = SmartSyncControl.ProcessStatusEnum.Failed
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                    InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                    ProcessLogDetail = String.Format("Failed. {0}{1}", vbCrLf, ProcessLog.Text)
                                    If ProcessLog.Text.Contains("Session could not be found") Or ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or ProcessLog.Text.Contains("The connection's current state is closed") Or ProcessLog.Text.Contains("Connection was closed") Then

                                    End If
                                Else
                                    ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                                    ' For example, a run lasting two and a half seconds produces
                                    ' "Success. Time Elapsed : 2.5000 secs".
                                    ProcessLogDetail = String.Format("Success. Time Elapsed : {0}", ProcessEndTime.Subtract(ProcessStartTime).TotalSeconds.ToString("0.0000 secs"))
                                End If
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed {0}", AcClientSocketSyncID), String.Format("Task: {0} ({1})", AcClientSocketSyncID, SyncProcessBatchID), "", "")
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed {0}", AcClientSocketSyncID), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                            Catch ex As Exception
                                ' An exception from the process steps counts as a failure. The
                                ' exception text is added to ProcessLog so the status button's log
                                ' dialog can show it.
                                InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                ProcessLog.Add(ex.ToString)
                                ProcessLogDetail = String.Format("Failed. {0}{1}", vbCrLf, ex)
                                ProcessStatus = SmartSyncControl.ProcessStatusEnum.Failed
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", AcClientSocketSyncID, SyncProcessBatchID), "", "")
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                            Finally
                                ' Runs whether the process succeeded, failed or threw, and always
                                ' before the log row is written.
                                DoProcessFinalized()
                                ProcessIsDownloadAll = False
                                tmrMaster.Enabled = True

                                ' The final next-run time is measured from the end of
                                ' finalization, so a long run pushes the next one back by its own
                                ' duration.
                                ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                                Dim ErrMsg As New SmartAccErrMsgList
                                Try

                                    ' Stores one history row for this run: the start and end
                                    ' times, the status name, the trigger method name and the full
                                    ' log text.
                                    With New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                        .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                        .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                                        .SetParameter("SyncDate", Today)
                                        .SetParameter("SyncStartTime", ProcessStartTime)
                                        .SetParameter("SyncEndTime", ProcessEndTime)
                                        .SetParameter("SyncStatus", ProcessStatus.ToString)
                                        .SetParameter("SyncTriggerMethod", ProcessTriggerMethod.ToString)
                                        .SetParameter("SyncLog", ProcessLog.Text)
                                        .ExecuteNonQueryCommand(ErrMsg)
                                    End With

                                    If ErrMsg.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ErrMsg.Text), String.Format("Task: {0} ({1})", AcClientSocketSyncID, SyncProcessBatchID), "", "")
                                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ErrMsg.Text), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                                    End If
                                Catch ex As Exception
                                    ' If writing the history row throws, ProcessLog is replaced by
                                    ' this write error, so the status button then shows the write
                                    ' error instead of the run's own messages.
                                    ErrMsg.Add(ex.ToString)
                                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ErrMsg.Text), String.Format("Task: {0} ({1})", AcClientSocketSyncID, SyncProcessBatchID), "", "")
                                    SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                                    ProcessLog = ErrMsg
                                End Try
                                ' Resets the trigger to Auto so the next attempt is treated as
                                ' timer-driven unless another manual trigger sets it again.
                                ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try


                        Catch ex As Exception
                            'Since process finalize will not run, need to log here.
                            SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", AcClientSocketSyncID, SyncProcessBatchID), "", "")
                            ' Reached when code outside the inner Try throws, such as the label
                            ' and button updates before it or the inner Finally block itself.
                            SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                            InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                            Application.DoEvents()
                        Finally
                            ' Repeats the clean-up of the inner Finally because that block may not
                            ' have run or may not have finished. It leaves the task not running,
                            ' back on the Auto trigger and with the timer and buttons enabled.
                            ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute) 'LTE
                            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            ProcessIsRunning = False
                            ProcessIsDownloadAll = False
                            InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                            tmrMaster.Enabled = True

                            DoEnableButtons(True)
                            ' Called last, after the buttons are enabled again and
                            ' ProcessIsRunning is False.
                            AfterProcessFinalized()
                        End Try
                    Else
                        ' A failed connection uses a fixed three-minute retry instead of
                        ' ProcessAutoRunInMinute. This branch does not reset ProcessTriggerMethod,
                        ' so a pending manual trigger stays in place for the retry.
                        ProcessNextRunTime = Now.AddMinutes(3)
                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", ProcessNextRunTime.ToString)), String.Format("Task: {0} ({1})", AcClientSocketSyncID, SyncProcessBatchID), "", "")
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", ProcessNextRunTime.ToString)), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)

                        InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                        Application.DoEvents()
                    End If
                Else
                    ' Not due yet: only refreshes the label. Application.DoEvents lets queued
                    ' window messages run on whichever thread reaches this line.
                    InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                    Application.DoEvents()
                End If
            Else
                ' Auto-run is off and nothing was triggered by hand. Holding the next-run time at
                ' Now means a manual trigger, or turning auto-run on, passes the time check on the
                ' next call without waiting out an interval.
                ProcessNextRunTime = Now
                InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                Application.DoEvents()
            End If
        Finally
            ' Covers every exit path, including the branches that never switched the timer off, so
            ' the heartbeat cannot stay stopped after a call.
            If Not tmrMaster.Enabled Then
                tmrMaster.Enabled = True
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Resets the schedule to defaults, then applies the row for this task from dtSetting if one
    ''' exists. The defaults are auto-run off, 5 minutes for "Member" or "Stock" and 30 minutes for
    ''' any other task. The first run is then set 1, 3 or 5 minutes ahead depending on the task ID,
    ''' whether or not loading succeeded.
    ''' </summary>
    Public Sub LoadSetting()
        Dim ErrMsg As New SmartAccErrMsgList
        Try
            FLoadingSetting = True
            ProcessAutoRunEnabled = False

            If AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                ProcessAutoRunInMinute = 5
            Else
                ProcessAutoRunInMinute = 30
            End If

            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
            If Not dtSetting Is Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    ' Rows.Find matches on the table's primary key, so a missing key makes this
                    ' throw, and the Catch records that error in ProcessLog.
                    Dim drSetting As DataRow = dtSetting.Rows.Find(AcClientSocketSyncID)
                    If Not drSetting Is Nothing Then
                        ' Only the exact string "Y" enables auto-run. Any other value, including
                        ' an empty one, leaves it off.
                        ProcessAutoRunEnabled = (drSetting("SyncAutoRunEnabled").ToString.Equals("Y"))
                        ' Convert.ToInt32 throws on a DBNull or non-numeric value. That throw
                        ' lands in the Catch, and the defaults set above stay in effect.
                        ProcessAutoRunInMinute = Convert.ToInt32(drSetting("SyncAutoRunInMinute"))
                        chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                        txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    End If
                Else
                    chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                    txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", AcClientSocketSyncID), "LoadSetting", "", "")
                End If
            Else
                chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", AcClientSocketSyncID), "LoadSetting", "", "")
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Error LoadSetting. Task: {0}", AcClientSocketSyncID), "LoadSetting", "", "")
            ErrMsg.Add(ex.ToString)
            Me.ProcessLog = ErrMsg
        Finally
            FLoadingSetting = False
            If AcClientSocketSyncID = "CashSales" Then
                Me.ProcessNextRunTime = Now.AddMinutes(1)
            ElseIf AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                Me.ProcessNextRunTime = Now.AddMinutes(3)
            Else
                Me.ProcessNextRunTime = Now.AddMinutes(5)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Saves the editor values through the stored procedure, then applies them in memory. The
    ''' in-memory update happens even if the save failed, so the running schedule and the stored
    ''' setting can differ until the next successful save.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim ErrMsg As New SmartAccErrMsgList
        Try
            With New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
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
                ' Turns an error list returned by the command into an exception so it takes the
                ' same logging path as an exception thrown by the call itself.
                Throw New Exception(ErrMsg.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", AcClientSocketSyncID, vbCrLf, ex.Message), "UpdateSynchronizeSettings", "", "")
            ErrMsg.Add(ex.ToString)
            Me.ProcessLog = ErrMsg
        End Try
        ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
        ' CInt of the editor value throws if the box is empty or holds text that cannot be
        ' converted. Nothing in this method catches that throw.
        ProcessAutoRunInMinute = CInt(txtSyncAutoRunInMinute.EditValue)
    End Sub
    ''' <summary>
    ''' Click handler version of the save. It stores and applies the opposite of the check box's
    ''' current Checked value, "Y" when the box reads unchecked and "N" when it reads checked.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim ErrMsg As New SmartAccErrMsgList
        Try
            With New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                ' Falls back to the current interval when the box holds zero or less, so a blank
                ' or zero entry is not saved as the interval.
                .SetParameter("SyncAutoRunInMinute", If(txtSyncAutoRunInMinute.EditValue > 0, txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
                If Not Me.chkSyncAutoRunEnabled.Checked Then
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
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", AcClientSocketSyncID, vbCrLf, ex.Message), "UpdateSynchronizeSettings", "", "")
            ErrMsg.Add(ex.ToString)
            Me.ProcessLog = ErrMsg
        End Try
        ProcessAutoRunEnabled = Not chkSyncAutoRunEnabled.Checked
        ' A value of zero or less leaves the in-memory interval unchanged.
        If txtSyncAutoRunInMinute.EditValue > 0 Then ProcessAutoRunInMinute = CInt(txtSyncAutoRunInMinute.EditValue)
    End Sub
    ''' <summary>
    ''' Shows the error list after a failed run, and otherwise the summary line from the last run,
    ''' such as the elapsed time after a success.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        Using frmLog As New cli20020ProcessLog
            If ProcessStatus = SmartSyncControl.ProcessStatusEnum.Failed Then
                frmLog.mmLog.Text = ProcessLog.Text
            Else
                frmLog.mmLog.Text = ProcessLogDetail
            End If
            frmLog.ShowDialog()
        End Using
    End Sub

    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        ' Saves only user edits with a positive value. Changes made by LoadSetting, and zero or
        ' negative entries, are ignored.
        If Not FLoadingSetting AndAlso txtSyncAutoRunInMinute.EditValue > 0 Then
            UpdateSynchronizeSettings()
        End If
    End Sub

    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub
    ''' <summary>
    ''' Does nothing while the control itself is disabled, so the editors keep whatever enabled
    ''' state they already had.
    ''' </summary>
    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
        If Me.Enabled Then
            txtSyncAutoRunInMinute.Enabled = IsEnable
            chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub


    ''' <summary>
    ''' Sets the label text on the label's own thread, because DoSyncTask runs on a thread-pool
    ''' thread. The empty Catch discards any exception, such as disposal racing with the Invoke, so
    ''' a label update can never abort a sync run.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(ByVal param_Label As LabelControl, ByVal strText As String)
        Try
            If Not param_Label.IsDisposed Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(Sub() param_Label.Text = strText)
                Else
                    param_Label.Text = strText
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same marshalling pattern as InvokeIfRequired_Label, applied to the label's Visible property.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(ByVal param_Label As LabelControl, ByVal paramVisible As Boolean)
        Try
            If Not param_Label.IsDisposed Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(Sub() param_Label.Visible = paramVisible)
                Else
                    param_Label.Visible = paramVisible
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sets the progress bar position on the control's thread. Any exception is discarded, as in
    ''' the label helpers.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(ByVal param_pbarMaster As ProgressBarControl, ByVal paramPosition As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(Sub() param_pbarMaster.Position = paramPosition)
                Else
                    param_pbarMaster.Position = paramPosition
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the progress bar's maximum through Properties.Maximum, with the same thread handling
    ''' and discarded exceptions as the position helper.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(ByVal param_pbarMaster As ProgressBarControl, ByVal paramMaximum As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(Sub() param_pbarMaster.Properties.Maximum = paramMaximum)
                Else
                    param_pbarMaster.Properties.Maximum = paramMaximum
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Changes the status button image from any thread. The indexes used in this class are 0 for
    ''' success, 1 for failure, 2 while running and 3 when a run is requested.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(ByVal param_btnProcessState As SimpleButton, ByVal param_ImageIndex As Integer)
        Try
            If Not param_btnProcessState.IsDisposed Then
                If btnProcessState.InvokeRequired Then
                    param_btnProcessState.Invoke(Sub() param_btnProcessState.ImageIndex = param_ImageIndex)
                Else
                    param_btnProcessState.ImageIndex = param_ImageIndex
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the four action buttons by name. Only direct children of gcMain are
    ''' checked, so a button nested deeper is not affected.
    ''' </summary>
    Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
        Try
            For Each MyControl As Control In gcMain.Controls
                If TypeOf (MyControl) Is SimpleButton Then
                    If MyControl.Name.Equals("btnUpdate") Or MyControl.Name.Equals("btnDownloadAll") Or MyControl.Name.Equals("btnUpload") Or MyControl.Name.Equals("btnSynchronize") Then
                        If Not MyControl.IsDisposed Then
                            If MyControl.InvokeRequired Then
                                MyControl.Invoke(Sub() MyControl.Enabled = paramEnabled)
                            Else
                                MyControl.Enabled = paramEnabled
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        ' Reacts only to names ending in ".syn", compared case-sensitively. Any other file created
        ' in the folder is ignored.
        If e.Name.EndsWith(".syn") Then
            DoProcessBatchCommand()
        End If
    End Sub

    ''' <summary>
    ''' Scans every file in the command folder, not just the newly created one. Any file for which
    ''' the file manager's DoProcessBatchFile returns True sets the next run to now, so the next
    ''' timer tick starts a sync.
    ''' </summary>
    Private Sub DoProcessBatchCommand()
        Dim di As New IO.DirectoryInfo(FMySmartSyncFileManager.TargetSyncCommandDirectory)
        Dim diar1 As IO.FileInfo() = di.GetFiles()
        Dim dra As IO.FileInfo
        For Each dra In diar1
            If FMySmartSyncFileManager.DoProcessBatchFile(dra.FullName, dra.Name) Then
                Me.ProcessNextRunTime = Now
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shared across all instances with a limit of one, so DoSyncTask calls made through these
    ''' wrappers never overlap, even between different task controls. The label shows its
    ''' CurrentCount, where 1 means free and 0 means taken.
    ''' </summary>
    Private Shared semaphoreSlim As New SemaphoreSlim(1, 1)
    ''' <summary>
    ''' Marks the task as requested with image 3 and shows the semaphore count with Y or N for
    ''' whether a run is already in progress. It then waits its turn and runs DoSyncTask on the
    ''' thread pool. The Finally releases the semaphore even if DoSyncTask throws.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()

        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await System.Threading.Tasks.Task.Run(
                Sub()
                    DoSyncTask()
                End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same request, wait and run sequence as DoUploadNow, following the base DoProcessNow call.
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
            Await System.Threading.Tasks.Task.Run(
                Sub()
                    DoSyncTask()
                End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as DoUploadNow. DoSyncTask clears ProcessIsDownloadAll in its Finally blocks
    ''' once the run ends.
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
            Await System.Threading.Tasks.Task.Run(
                Sub()
                    DoSyncTask()
                End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence as DoUploadNow, following the base DoUpdateNow call.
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
            Await System.Threading.Tasks.Task.Run(
                Sub()
                    DoSyncTask()
                End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Fires about once a second on a thread-pool thread. Each tick that gets through waits on the
    ''' shared semaphore, and DoSyncTask returns quickly unless the task is due.
    ''' </summary>
    Private Async Sub timer_Elapsed(sender As Object, e As EventArgs)
        If Not Me.DesignMode Then
            If FEnabledSyncThreadToken Then
                Dim ts As TimeSpan = ProcessNextRunTime - Now
                ' For example, a next run 30 minutes away shows "Running in: 1,800 sec" under a
                ' culture that uses commas for grouping. The value goes negative while an overdue
                ' run is waiting for the semaphore.
                Dim strCountDownText As String = String.Format("Running in: {0} sec", ts.TotalSeconds.ToString("n0"))
                InvokeIfRequired_Label(lblCountDownToRun, strCountDownText)
                If ProcessIsRunning Then
                    InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
                Else
                    InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
                End If
                ' The timer can deliver more ticks while an earlier one is still waiting here, so
                ' ticks can queue on the semaphore. Each queued tick then calls DoSyncTask in
                ' turn, which does nothing if no run is due.
                Await semaphoreSlim.WaitAsync()
                Try
                    Await System.Threading.Tasks.Task.Run(
                    Sub()
                        DoSyncTask()
                    End Sub).ConfigureAwait(False)
                Finally
                    semaphoreSlim.Release()
                End Try

            End If
        End If
    End Sub
End Class
