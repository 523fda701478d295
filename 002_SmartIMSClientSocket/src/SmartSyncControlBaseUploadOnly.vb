' Runs one scheduled upload task as a Windows Forms control. A one-second timer, manual triggers
' and dropped command files all lead into DoSyncTask, which checks whether the task is due, checks
' the server login and the SQL connection, and then runs the hook sequence from SetProcessStart to
' SetProcessEnd on a worker thread. A semaphore shared by every instance lets only one task, from
' any instance, run at a time. ProcessNextRunTime is the schedule they share: LoadSetting seeds
' it, each run pushes it ahead by the auto-run interval, and command files or a disabled auto-run
' pull it back to now. Settings come from the shared dtSetting table and are written back through
' stored procedures when the user edits them.
Imports System.Threading

Public Class SmartSyncControlBaseUploadOnly
    Inherits SmartSyncControl

    ''' <summary>
    ''' Shared by every instance and read only by LoadSetting, so it must be filled before
    ''' LoadSetting runs. If it is Nothing or has no rows, the built-in defaults are kept. Rows.Find
    ''' needs a primary key on the sync ID column.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True only while LoadSetting writes into the editors, so the ValueChanged handler does not
    ''' save half-loaded values back to the server.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    ''' <summary>
    ''' Ticks every second on a thread-pool thread. DoSyncTask turns it off while the hooks run, and
    ''' several Finally blocks turn it back on.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer
    Private FMySmartSyncFileManager As SmartSyncFileManager

    'V1.11
    Private FEnabledSyncThreadToken As Boolean = True
    ''' <summary>
    ''' When False, timer ticks return at once, so the countdown stops and no scheduled run starts.
    ''' The manual Do...Now triggers do not check this flag.
    ''' </summary>
    Public Property EnabledSyncThreadToken As Boolean
        Get
            Return FEnabledSyncThreadToken
        End Get
        Set(value As Boolean)
            FEnabledSyncThreadToken = value
        End Set
    End Property

    'v1.1
    Private FSyncProcessBatchID As String
    ''' <summary>
    ''' A fresh eight-character value is made for each due run, so file and database log lines of
    ''' one run can be matched. It keeps the last value between runs.
    ''' </summary>
    Public ReadOnly Property SyncProcessBatchID As String
        Get
            Return FSyncProcessBatchID
        End Get
    End Property


    ''' <summary>
    ''' Auto-run stays off with a 30-minute interval until LoadSetting replaces these values.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = False
        Me.ProcessAutoRunInMinute = 30

        'V1.11
        Me.FEnabledSyncThreadToken = True
    End Sub

    Public Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)

        InitializeComponent()

        Me.ProcessAutoRunEnabled = AutoRunEnabled
        Me.ProcessAutoRunInMinute = AutoRunInMinute

        'V1.11
        Me.FEnabledSyncThreadToken = True
    End Sub


    ''' <summary>
    ''' Nothing starts in the designer. At run time the command-file watcher starts first and the
    ''' timer second, so the first tick comes about a second after Load.
    ''' </summary>
    Private Sub SmartSyncControlBaseUploadOnly_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Me.DesignMode Then

        Else

            'V1.1
            Me.FEnabledSyncThreadToken = True

            Try
                ' The command directory always comes from the "CashSales" file manager, whatever
                ' this tile's AcClientSocketSyncID is. Failure is logged, and the watcher is
                ' then left without that path.
                FMySmartSyncFileManager = New SmartSyncFileManager("CashSales")
                With Me.fsWatcherBatchCommand
                    .Path = FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With
            Catch ex As Exception
                SmartFileLogger.Instance().WriteToLog($"Failed to start batch command watcher. Task: {AcClientSocketSyncID}{vbCrLf}{ex.Message}", "SmartSyncControlBaseUploadOnly_Load")
            End Try

            tmrMaster = New System.Timers.Timer(1000)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf Me.timer_Elapsed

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


    ''' <summary>
    ''' Shared with an initial and maximum count of 1, so it acts as one lock for every instance. A
    ''' tick or button of another task waits until the current DoSyncTask returns. CurrentCount 1
    ''' means free and 0 means held.
    ''' </summary>
    Private Shared syncSemaphore As SemaphoreSlim = New SemaphoreSlim(1, 1)
    Public Event ProcessFinalizedEvent As EventHandler

    ''' <summary>
    ''' Base finalization runs first and then ProcessFinalizedEvent is raised. DoSyncTask calls this
    ''' before the process log is saved and before ProcessIsRunning is cleared, so subscribers still
    ''' see the task as running.
    ''' </summary>
    Public Overrides Sub DoProcessFinalized()
        MyBase.DoProcessFinalized()
        RaiseEvent ProcessFinalizedEvent(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Called on a thread-pool thread while the shared semaphore is held, once per timer tick and
    ''' once per manual trigger. Most calls only refresh the next-run label because the task is not
    ''' due. UI updates therefore go through the InvokeIfRequired helpers.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try


            ' A run may go ahead when auto-run is on, or when the trigger method is anything other
            ' than Auto, even with auto-run off. Otherwise the final Else pins the next run time
            ' to now.
            If ProcessAutoRunEnabled Or Me.ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                ' Example: with the next run set for 10:30:00, a tick at 10:29:59 only updates the
                ' label, and the first tick at or after 10:30:00 goes on.
                If Now >= ProcessNextRunTime Then

                    'V1.1
                    Me.FSyncProcessBatchID = $"{Guid.NewGuid().ToString().Substring(0, 8)}"
                    ' A new server connection is built on each due run from the last stored user
                    ' name, password and database name. Its IsLoginSuccess decides, below, whether
                    ' the hooks run at all.
                    Dim FMySmartConnectionLib As SmartConnectionServerLib = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance().LastUserName, SmartClientEmbeddedDB.Instance().LastPassword, SmartClientEmbeddedDB.Instance().LastDatabaseName)
                    SmartFileLogger.Instance().WriteToLog($"Task Init {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID} ({Me.FSyncProcessBatchID})")
                    Dim FisSQLDBConnected As Boolean = SmartSQLClient.Instance().CheckConnectionIsOpen()

                    ' Both the server login and the SQL connection must hold. If either fails, no
                    ' hook runs and the Else branch below schedules a retry.
                    If FMySmartConnectionLib.IsLoginSuccess And FisSQLDBConnected Then

                        'V1.1
                        SmartDBLogger.Instance().WriteToLog($"Task Init {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)

                        Try

                            Try

                                ' The next run time is set before the work starts, so the label
                                ' shows it during the run. The outer Finally sets it again once
                                ' the run ends.
                                Me.ProcessIsRunning = True
                                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                                InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")
                                Me.DoEnableButtons(False)

                                Try

                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)

                                    ' The log and detail are cleared each run, so the outcome
                                    ' below reflects only this run's entries.
                                    ProcessLogDetail = String.Empty
                                    Me.ProcessLog = New SmartAccErrMsgList

                                    'Running the process
                                    Me.tmrMaster.Enabled = False
                                    ' The hooks run in this fixed order with the timer off. Errors
                                    ' the hooks add to ProcessLog decide failure below. A thrown
                                    ' exception skips the rest of the sequence and goes to the
                                    ' Catch.
                                    SetProcessStart()
                                    BeforeProcess()
                                    StartProcess()
                                    AfterProcess()
                                    SetProcessEnd()
                                    ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)

                                    ' Any entry in ProcessLog marks the run as failed, even when
                                    ' nothing was thrown.
                                    If ProcessLog.Count > 0 Then

                                        ProcessStatus = ProcessStatusEnum.Failed

                                        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                        InvokeIfRequired_Label(lblNextProcessTime, $"Process failed.")
                                        ProcessLogDetail = $"Failed. {vbCrLf}{ProcessLog.Text}"

                                        If ProcessLog.Text.Contains("Session could not be found") = True Or
                                            ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") = True Or
                                            ProcessLog.Text.Contains("The connection's current state is closed") = True Or
                                            ProcessLog.Text.Contains("Connection was closed") = True Then
                                        End If

                                    Else

                                        ProcessStatus = ProcessStatusEnum.Success

                                        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                                        ' Example: start 10:00:00.0 and end 10:00:02.5 give
                                        ' "Success. Time Elapsed : 2.5000 secs".
                                        ProcessLogDetail = $"Success. Time Elapsed : {ProcessEndTime.Subtract(ProcessStartTime).TotalSeconds.ToString("0.0000 secs")}"

                                    End If

                                    'V1.1
                                    SmartFileLogger.Instance().WriteToLog($"Task Completed {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID} ({Me.FSyncProcessBatchID})")
                                    SmartDBLogger.Instance().WriteToLog($"Task Completed {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                                Catch ex As Exception
                                    ' The exception is added to ProcessLog so the state button's
                                    ' dialog shows it, and the run counts as failed.
                                    InvokeIfRequired_Label(lblNextProcessTime, $"Process failed.")
                                    ProcessLog.Add(ex.ToString)
                                    ProcessLogDetail = $"Failed. {vbCrLf}{ex}"

                                    ProcessStatus = ProcessStatusEnum.Failed
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)

                                    'V1.1
                                    SmartFileLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID} ({Me.FSyncProcessBatchID})")
                                    SmartDBLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                                Finally

                                    ' Runs after success or failure: raises the finalized event,
                                    ' clears the download-all flag and re-enables the timer, then
                                    ' saves the run log to the server.
                                    DoProcessFinalized()
                                    ProcessIsDownloadAll = False
                                    Me.tmrMaster.Enabled = True
                                    ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)

                                    Dim ProcessLogSave As SmartAccErrMsgList = New SmartAccErrMsgList

                                    Try

                                        Dim cmd As SmartCommand
                                        ' Stores one log row per run, with date, start and end
                                        ' times, status, trigger method and the full ProcessLog
                                        ' text. Errors reported by ExecuteNonQueryCommand are
                                        ' collected in ProcessLogSave rather than thrown.
                                        cmd = New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                        With cmd
                                            .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance().AcClientSocketID)
                                            .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                                            .SetParameter("SyncDate", Today)
                                            .SetParameter("SyncStartTime", ProcessStartTime)
                                            .SetParameter("SyncEndTime", ProcessEndTime)
                                            .SetParameter("SyncStatus", ProcessStatus.ToString)
                                            .SetParameter("SyncTriggerMethod", ProcessTriggerMethod.ToString())
                                            .SetParameter("SyncLog", ProcessLog.Text)
                                            .ExecuteNonQueryCommand(ProcessLogSave)
                                        End With

                                        ' A save that reports errors is only logged here.
                                        ' ProcessLog keeps the run's own entries.
                                        If ProcessLogSave.Count > 0 Then

                                            'V1.1
                                            SmartFileLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ProcessLogSave.Text}", $"Task: {AcClientSocketSyncID} ({Me.FSyncProcessBatchID})")
                                            SmartDBLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ProcessLogSave.Text}", $"Task: {AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                                        End If

                                    Catch ex As Exception
                                        ProcessLogSave.Add(ex.ToString)

                                        'V1.1
                                        SmartFileLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ProcessLogSave.Text}", $"Task: {AcClientSocketSyncID} ({Me.FSyncProcessBatchID})")
                                        SmartDBLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                                        ' When the save throws, ProcessLog is replaced by the save
                                        ' errors. A failed run's dialog then shows the save
                                        ' failure instead of the run's own errors.
                                        Me.ProcessLog = ProcessLogSave

                                    End Try

                                    ' Resets to Auto so that later ticks need auto-run enabled
                                    ' again before another run starts.
                                    ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

                                End Try

                            Catch ex As Exception
                                'V1.1
                                SmartFileLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID} ({Me.FSyncProcessBatchID})")
                                SmartDBLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                                ' Reached only if the Finally above throws. The label still shows
                                ' the next run time.
                                InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")
                                Application.DoEvents()
                            End Try

                        Finally
                            ' Always runs once the connection checks passed. This last assignment
                            ' wins, so the interval is measured from the end of the run: with 30
                            ' minutes and an end at 10:05:40, the next run is 10:35:40. Buttons
                            ' come back before AfterProcessFinalized.
                            ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            ProcessIsRunning = False
                            ProcessIsDownloadAll = False
                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")
                            Me.tmrMaster.Enabled = True
                            Me.DoEnableButtons(True)
                            AfterProcessFinalized()
                        End Try

                    Else

                        'v1.1
                        ProcessNextRunTime = Now.AddMinutes(3)
                        ' The retry comes in 3 minutes whatever the interval is.
                        ' ProcessTriggerMethod is not reset on this path, so a manual trigger
                        ' stays pending and is retried even with auto-run off.
                        SmartFileLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {$"Faild to connect to server. Retry again in 3 minutes. Next run: {ProcessNextRunTime.ToString()}"}", $"Task: {AcClientSocketSyncID} ({Me.FSyncProcessBatchID})")
                        SmartDBLogger.Instance().WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {$"Faild to connect to server. Retry again in 3 minutes. Next run: {ProcessNextRunTime.ToString()}"}", $"Task: {AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                        InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")
                        Application.DoEvents()
                    End If

                Else
                    ' Not due yet. Only the label is refreshed.
                    InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")
                    Application.DoEvents()
                End If
            Else
                ' With auto-run off and an Auto trigger, the next run is pinned to now. The
                ' countdown reads 0, and a later manual trigger finds the task due at once.
                ProcessNextRunTime = Now

                InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")
                Application.DoEvents()

            End If
        Finally
            ' The timer is always on again after any path, including an exception thrown before
            ' the inner Finally blocks were reached.
            If Me.tmrMaster.Enabled = False Then
                Me.tmrMaster.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Defaults first, then any matching dtSetting row overrides them. The Finally always schedules
    ''' the first run.
    ''' </summary>
    Public Sub LoadSetting()
        Dim ProcessLogSave As SmartAccErrMsgList = New SmartAccErrMsgList

        Try
            FLoadingSetting = True

            Me.ProcessAutoRunEnabled = False
            ' Default interval: 5 minutes for Member and Stock, 30 for the rest. It is used when
            ' no row is found.
            If AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                Me.ProcessAutoRunInMinute = 5
            Else
                ProcessAutoRunInMinute = 30
            End If
            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

            If dtSetting IsNot Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    ' Without a primary key, Find throws and the Catch keeps the defaults. If no
                    ' row matches this ID, the editors are left unchanged and nothing is logged.
                    Dim dr As DataRow = dtSetting.Rows.Find(Me.AcClientSocketSyncID)
                    If dr IsNot Nothing Then
                        ' Only the exact value "Y" turns auto-run on, so "N" or any other value
                        ' leaves it off. A non-numeric or null interval throws into the Catch.
                        Me.ProcessAutoRunEnabled = dr("SyncAutoRunEnabled").ToString.Equals("Y")
                        Me.ProcessAutoRunInMinute = Convert.ToInt32(dr("SyncAutoRunInMinute"))
                        Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                        Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    End If
                Else
                    Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                    Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    SmartFileLogger.Instance().WriteToLog($"No setting record found. Task: {AcClientSocketSyncID}", "LoadSetting")
                End If
            Else
                Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                SmartFileLogger.Instance().WriteToLog($"No setting record found. Task: {AcClientSocketSyncID}", "LoadSetting")
            End If

        Catch ex As Exception
            SmartFileLogger.Instance().WriteToLog($"Error LoadSetting. Task: {AcClientSocketSyncID}", "LoadSetting")
            ProcessLogSave.Add(ex.ToString())
            Me.ProcessLog = ProcessLogSave
        Finally
            ' The first run is staggered no matter what the settings say: CashSales after 1
            ' minute, Member and Stock after 3, the rest after 5. Loading at 09:00 puts CashSales
            ' at 09:01.
            FLoadingSetting = False
            If AcClientSocketSyncID = "CashSales" Then
                'Schedule to run date&time
                Me.ProcessNextRunTime = Now.AddMinutes(1)
            ElseIf AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                Me.ProcessNextRunTime = Now.AddMinutes(3)
            Else
                Me.ProcessNextRunTime = Now.AddMinutes(5)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Saves the editor values through the stored procedure. A reported error is rethrown so that
    ''' one Catch logs it and exposes it through ProcessLog. The local values are applied
    ''' afterwards, whether or not the save succeeded.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()

        Dim ProcessLogSave As SmartAccErrMsgList = New SmartAccErrMsgList

        Try
            Dim cmd As SmartCommand

            cmd = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            With cmd
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance().AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)

                .SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
                If Me.chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If
                .ExecuteNonQueryCommand(ProcessLogSave)
            End With

            If ProcessLogSave.Count > 0 Then Throw New Exception(ProcessLogSave.Text)

        Catch ex As Exception
            SmartFileLogger.Instance().WriteToLog($"Failed to update setting for Task: {AcClientSocketSyncID}{vbCrLf}{ex.Message}", "UpdateSynchronizeSettings")
            ProcessLogSave.Add(ex.ToString())
            Me.ProcessLog = ProcessLogSave
        End Try

        Me.ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
        Me.ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
    End Sub


    ''' <summary>
    ''' Same save as UpdateSynchronizeSettings, but the enabled flag is inverted against Checked.
    ''' The interval falls back to the current ProcessAutoRunInMinute when the editor is not
    ''' positive: an editor value of 0 with 30 current sends 30.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()

        Dim ProcessLogSave As SmartAccErrMsgList = New SmartAccErrMsgList

        Try
            Dim cmd As SmartCommand

            cmd = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            With cmd
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance().AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)

                .SetParameter("SyncAutoRunInMinute", If(Me.txtSyncAutoRunInMinute.EditValue > 0, Me.txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
                ' "Y" is sent when the box reads unchecked at the moment this runs.
                If Not Me.chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If
                .ExecuteNonQueryCommand(ProcessLogSave)
            End With

            If ProcessLogSave.Count > 0 Then Throw New Exception(ProcessLogSave.Text)

        Catch ex As Exception
            SmartFileLogger.Instance().WriteToLog($"Failed to update setting for Task: {AcClientSocketSyncID}{vbCrLf}{ex.Message}", "UpdateSynchronizeSettings")
            ProcessLogSave.Add(ex.ToString())
            Me.ProcessLog = ProcessLogSave
        End Try

        ' The in-memory flag uses the same inversion as the saved one, so the two agree. The
        ' interval changes only for a positive editor value.
        Me.ProcessAutoRunEnabled = Not Me.chkSyncAutoRunEnabled.Checked
        If Me.txtSyncAutoRunInMinute.EditValue > 0 Then Me.ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
    End Sub

    ''' <summary>
    ''' A failed run shows the error list. Otherwise the detail text is shown, which holds the
    ''' elapsed time after a success.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        Using frm As New cli20020ProcessLog

            If Me.ProcessStatus = ProcessStatusEnum.Failed Then
                frm.mmLog.Text = Me.ProcessLog.Text
            Else
                frm.mmLog.Text = Me.ProcessLogDetail
            End If

            frm.ShowDialog()

        End Using
    End Sub


    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        ' Skipped during LoadSetting and for values of zero or below, so such entries are neither
        ' saved nor applied.
        If Not FLoadingSetting AndAlso Me.txtSyncAutoRunInMinute.EditValue > 0 Then
            UpdateSynchronizeSettings()
        End If
    End Sub

    ''' <summary>
    ''' It handles Click rather than a value-change event, so the Checked assignments in LoadSetting
    ''' do not trigger a save.
    ''' </summary>
    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub

    ''' <summary>
    ''' Only applies while the control itself is enabled. On a disabled control the call is ignored.
    ''' </summary>
    Public Sub SetSettingEnable(IsEnable As Boolean)
        If Me.Enabled Then
            Me.txtSyncAutoRunInMinute.Enabled = IsEnable
            Me.chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub

    ''' <summary>
    ''' The helper pattern used by all the UI setters below: a disposed control is skipped, and a
    ''' call from a worker thread is passed through Invoke, which waits for the UI thread. Any
    ''' exception is swallowed, so a UI failure never aborts a sync run.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(param_Label As DevExpress.XtraEditors.LabelControl, strText As String)
        Try
            If param_Label.IsDisposed = False Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(Sub() param_Label.Text = strText)
                Else
                    param_Label.Text = strText
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub InvokeIfRequired_Label_Visible(param_Label As DevExpress.XtraEditors.LabelControl, paramVisible As Boolean)
        Try
            If param_Label.IsDisposed = False Then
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
    ''' Same marshalling pattern, setting the progress position.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, paramPosition As Integer)
        Try
            If param_pbarMaster.IsDisposed = False Then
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
    ''' Same pattern for the progress maximum. Set it before positions that could exceed it.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, paramMaximum As Integer)
        Try
            If param_pbarMaster.IsDisposed = False Then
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
    ''' Image indexes used in this class: 2 at run start, 0 on success, 1 on failure, and 3 when a
    ''' manual trigger is requested.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(param_btnProcessState As DevExpress.XtraEditors.SimpleButton,
                                                                 param_ImageIndex As Integer)
        Try
            If param_btnProcessState.IsDisposed = False Then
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
    ''' Only direct children of gcMain that are SimpleButtons with one of these four names change.
    ''' They are disabled at run start and re-enabled in DoSyncTask's outer Finally.
    ''' </summary>
    Protected Sub DoEnableButtons(paramEnabled As Boolean)
        Try
            For Each ctrl As Control In Me.gcMain.Controls

                If TypeOf ctrl Is DevExpress.XtraEditors.SimpleButton Then
                    If ctrl.Name.Equals("btnUpdate") Or ctrl.Name.Equals("btnDownloadAll") Or
                        ctrl.Name.Equals("btnUpload") Or ctrl.Name.Equals("btnSynchronize") Then

                        If Not ctrl.IsDisposed Then
                            If ctrl.InvokeRequired Then
                                ctrl.Invoke(Sub() ctrl.Enabled = paramEnabled)
                            Else
                                ctrl.Enabled = paramEnabled
                            End If
                        End If

                    End If
                End If

            Next

        Catch ex As Exception

        End Try
    End Sub


    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As IO.FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        ' A created file ending ".syn" starts a scan of the whole command directory. The watcher
        ' raises this on its own thread.
        If e.Name.EndsWith(".syn") Then
            DoProcessBatchCommand()
        End If
    End Sub

    Private Sub DoProcessBatchCommand()
        ' Every file in the directory is passed to DoProcessBatchFile, not only the new one. Any
        ' True result pulls the next run to now, so the next tick starts it, as long as auto-run
        ' or a non-Auto trigger lets DoSyncTask through.
        Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(FMySmartSyncFileManager.TargetSyncCommandDirectory)
        Dim aryFi As IO.FileInfo() = di.GetFiles()
        Dim fi As IO.FileInfo
        For Each fi In aryFi
            If FMySmartSyncFileManager.DoProcessBatchFile(fi.FullName, fi.Name) Then
                ProcessNextRunTime = Now
            End If
        Next
    End Sub

    ''' <summary>
    ''' Manual upload: base handling first, then image 3 and the semaphore state are shown. It then
    ''' queues on the same shared semaphore as timer ticks. As an Async Sub, the caller returns
    ''' without waiting for the run.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        If ProcessIsRunning Then
            ' Shows the count and the running flag: "0/Y" means the lock is held while this task
            ' runs, and "1/N" means the lock is free and the task is idle.
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/N")
        End If

        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               DoSyncTask()
                           End Sub).ConfigureAwait(False)

        Finally
            syncSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same queueing as DoUploadNow, after the base process-now handling.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/N")
        End If

        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               DoSyncTask()
                           End Sub).ConfigureAwait(False)

        Finally
            syncSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same queueing as DoUploadNow, after the base download-all handling.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/N")
        End If

        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               DoSyncTask()
                           End Sub).ConfigureAwait(False)

        Finally
            syncSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same queueing as DoUploadNow, after the base update handling.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/N")
        End If

        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               DoSyncTask()
                           End Sub).ConfigureAwait(False)

        Finally
            syncSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Each tick refreshes the countdown and semaphore labels, then waits for the shared lock and
    ''' runs DoSyncTask on the thread pool. The timer keeps ticking while another instance holds the
    ''' lock, so several ticks can wait. Each of them then only refreshes the label unless the task
    ''' is due.
    ''' </summary>
    Private Async Sub timer_Elapsed(sender As Object, e As EventArgs)
        If Me.DesignMode Then
            Exit Sub
        End If

        'V1.1
        If Not Me.FEnabledSyncThreadToken Then
            Exit Sub
        End If

        Dim DiffCountDownInSec As TimeSpan = ProcessNextRunTime - Now
        ' Example: next run at 10:30:00 and now 10:29:15.4 give 44.6 seconds, shown as "Running
        ' in: 45 sec". Once overdue the value goes negative, such as "-3".
        Dim strCountDownDisplay = $"Running in: {DiffCountDownInSec.TotalSeconds.ToString("n0")} sec"

        InvokeIfRequired_Label(lblCountDownToRun, strCountDownDisplay)

        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/Y")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{syncSemaphore.CurrentCount.ToString()}/N")
        End If

        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               DoSyncTask()
                           End Sub).ConfigureAwait(False)

        Finally
            syncSemaphore.Release()
        End Try
    End Sub


End Class
