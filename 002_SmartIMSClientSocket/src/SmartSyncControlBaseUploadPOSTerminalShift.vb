' Runs one scheduled synchronisation task, the "POSTerminalShift" upload, inside a DevExpress user
' control. A one-second System.Timers.Timer, a file watcher on a command folder, and the manual
' Upload/Process/DownloadAll/Update overrides all end up in DoSyncTask. DoSyncTask decides whether
' a run is due, checks the server login and the SQL connection, and then calls the inherited
' BeforeProcess, StartProcess and AfterProcess steps in that order. It records the outcome on the
' server and in the file and database logs, then schedules the next run. A semaphore shared by
' every instance of the class lets only one DoSyncTask run at a time. The auto-run settings are
' read from the shared dtSetting table and written back through a stored procedure when the user
' edits them.
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.Threading
Imports System.Timers

Public Class SmartSyncControlBaseUploadPOSTerminalShift
    Inherits SmartSyncControl


    ''' <summary>
    ''' Designer constructor: auto-run starts off with a 30-minute interval. LoadSetting later
    ''' replaces both values with the stored settings or its per-task defaults.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = False
        Me.ProcessAutoRunInMinute = 30
        ' Turns on timer-driven syncing. While this is False, timer_Elapsed neither updates the
        ' countdown nor starts a run.
        FEnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' Lets the host set the auto-run flag and interval directly. LoadSetting can still overwrite
    ''' them afterwards.
    ''' </summary>
    Public Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = AutoRunEnabled
        Me.ProcessAutoRunInMinute = AutoRunInMinute
        FEnabledSyncThreadToken = True
    End Sub

    ''' <summary>
    ''' Settings rows for every sync task, shared across all instances. LoadSetting looks a row up
    ''' with Rows.Find on AcClientSocketSyncID, so the table needs a primary key on that column.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True only while LoadSetting runs, so txtSyncAutoRunInMinute_ValueChanged does not write the
    ''' values being loaded back to the server.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    Private tmrMaster As Timers.Timer
    Private FMySmartSyncFileManager As SmartSyncFileManager
    Private FEnabledSyncThreadToken As Boolean = True
    ''' <summary>
    ''' A new eight-character value is made at the start of each run that passes the schedule check.
    ''' It tags that run's file and database log entries so they can be matched up.
    ''' </summary>
    Private FSyncProcessBatchID As String

    Public Property EnabledSyncThreadToken As Boolean
        Get
            Return FEnabledSyncThreadToken
        End Get
        Set(value As Boolean)
            Me.FEnabledSyncThreadToken = value
        End Set
    End Property

    Public ReadOnly Property SyncProcessBatchID As String
        Get
            Return Me.FSyncProcessBatchID
        End Get
    End Property

    ''' <summary>
    ''' Shared by all instances with a single slot, so timer ticks, watcher triggers and manual
    ''' actions from every instance of this control run DoSyncTask one at a time.
    ''' </summary>
    Private Shared semaphoreSlim As New SemaphoreSlim(1, 1)

    ''' <summary>
    ''' Skipped in the designer. If the watcher fails to start, the timer is still created, so
    ''' scheduled runs continue without batch-command triggers.
    ''' </summary>
    Private Sub SmartSyncControlBaseUploadPOSTerminalShift_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            FEnabledSyncThreadToken = True
            ' Errors setting up the file manager or watcher are logged so the timer below still
            ' starts.
            Try
                FMySmartSyncFileManager = New SmartSyncFileManager("POSTerminalShift")
                With Me.fsWatcherBatchCommand
                    .Path = FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With

            Catch ex As Exception
                SmartFileLogger.Instance.WriteToLog($"Failed to start batch command watcher. Task: {AcClientSocketSyncID}{ControlChars.NewLine}{ex.Message}", "Load")
            End Try

            ' Elapsed fires on a thread-pool thread because no synchronising object is set. That
            ' is why every UI update in this class goes through the InvokeIfRequired helpers.
            tmrMaster = New System.Timers.Timer(1000) ' Set up the timer for 1 second
            tmrMaster.Enabled = True ' Enable it
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If
    End Sub

    Delegate Sub SetFormAccessCallBack(ByVal paramForm As cli00000)
    Private Sub SetFormAccess(ByVal paramForm As cli00000)
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        Else
        End If
    End Sub

    Public Event ProcessFinalizedEvent As EventHandler


    ''' <summary>
    ''' Runs the base finalisation first and then notifies subscribers, so listeners see the state
    ''' the base class leaves behind.
    ''' </summary>
    Public Overrides Sub DoProcessFinalized()

        MyBase.DoProcessFinalized()

        RaiseEvent ProcessFinalizedEvent(Me, EventArgs.Empty)

    End Sub
    ''' <summary>
    ''' Called about once a second from the timer and on demand from the manual actions, always
    ''' under the shared semaphore. Most calls only refresh the next-run label. A real run happens
    ''' only when auto-run is on, or the trigger is not Auto, and the current time has reached
    ''' ProcessNextRunTime.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            ' When auto-run is off and the trigger is Auto, control jumps to the last Else. That
            ' branch pins the next-run time to now, so a run starts on the first tick after
            ' auto-run is switched on.
            If ProcessAutoRunEnabled Or ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                If Now >= ProcessNextRunTime Then
                    ' Takes the first eight hex characters of a new GUID as the batch ID.
                    FSyncProcessBatchID = $"{Guid.NewGuid().ToString().Substring(0, 8)}"
                    Dim tmpSmartConnectionServerLib As New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
                    SmartFileLogger.Instance.WriteToLog($"Task Init {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                    Dim IsOpenConnection = SmartSQLClient.Instance.CheckConnectionIsOpen()
                    ' Both the server login and the open local SQL connection must succeed.
                    ' Otherwise the run is skipped and retried in three minutes instead of the
                    ' normal interval.
                    If tmpSmartConnectionServerLib.IsLoginSuccess And IsOpenConnection Then
                        SmartDBLogger.Instance.WriteToLog($"Task Init {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, False)
                        Try
                            Me.ProcessIsRunning = True
                            ' The next-run time is set before the work starts so the label shows a
                            ' sensible value during the run. It is recomputed after the run so the
                            ' interval counts from the end, not the start.
                            Me.ProcessNextRunTime = DateAndTime.Now.AddMinutes(ProcessAutoRunInMinute)
                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")
                            Me.DoEnableButtons(False)
                            Try
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                                Me.ProcessLogDetail = String.Empty
                                Me.ProcessLog = New SmartAccErrMsgList

                                ' Stops timer ticks for the duration of the run. The Finally
                                ' blocks below turn the timer back on.
                                tmrMaster.Enabled = False
                                ' The order matters: SetProcessStart and SetProcessEnd bracket the
                                ' three process steps. The elapsed time reported below is
                                ' ProcessEndTime minus ProcessStartTime.
                                Me.SetProcessStart("")
                                Me.BeforeProcess()
                                Me.StartProcess()
                                Me.AfterProcess()
                                Me.SetProcessEnd()
                                ProcessNextRunTime = DateAndTime.Now.AddMinutes(ProcessAutoRunInMinute)
                                ' The process steps report problems by adding entries to
                                ' ProcessLog rather than throwing. Any entry at all marks the run
                                ' Failed, and image index 1 is shown instead of 0.
                                If ProcessLog.Count > 0 Then
                                    Me.ProcessStatus = ProcessStatusEnum.Failed
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                    InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")

                                    Me.ProcessLogDetail = $"Failed. {ControlChars.NewLine}{ProcessLog.Text}"
                                    If ProcessLog.Text.Contains("Session could not be found") Or
                                        ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or
                                        ProcessLog.Text.Contains("The connection's current state is closed") Or
                                        ProcessLog.Text.Contains("Connection was closed") Then
                                    End If
                                Else
                                    Me.ProcessStatus = ProcessStatusEnum.Success
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)

                                    ' For example, a run lasting 2.5 seconds is reported as
                                    ' "Success. Time Elapsed : 2.5000 secs".
                                    Me.ProcessLogDetail = $"Success. Time Elapsed : {ProcessEndTime.Subtract(ProcessStartTime).TotalSeconds.ToString("0.0000 secs")}"
                                End If
                                SmartFileLogger.Instance.WriteToLog($"Task Completed {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                                SmartDBLogger.Instance.WriteToLog($"Task Completed {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)

                            Catch ex As Exception
                                InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                Me.ProcessLog.Add(ex.ToString)
                                ProcessLogDetail = $"Failed. {ControlChars.NewLine}{ex.ToString()}"
                                Me.ProcessStatus = ProcessStatusEnum.Failed
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)

                                SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                                SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)

                            Finally
                                Me.DoProcessFinalized()
                                Me.ProcessIsDownloadAll = False
                                tmrMaster.Enabled = True
                                Me.ProcessNextRunTime = DateAndTime.Now.AddMinutes(ProcessAutoRunInMinute)
                                Dim xLogMain As SmartAccErrMsgList = New SmartAccErrMsgList
                                Try
                                    Dim tmpCommand As SmartCommand
                                    tmpCommand = New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    With tmpCommand
                                        .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                        .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                                        .SetParameter("SyncDate", DateAndTime.Today)
                                        .SetParameter("SyncStartTime", ProcessStartTime)
                                        .SetParameter("SyncEndTime", ProcessEndTime)
                                        .SetParameter("SyncStatus", Me.ProcessStatus.ToString())
                                        .SetParameter("SyncTriggerMethod", ProcessTriggerMethod.ToString())
                                        .SetParameter("SyncLog", Me.ProcessLog.Text)
                                        ' Errors from the stored procedure are collected in
                                        ' xLogMain instead of being thrown. They are only written
                                        ' to the file and database logs.
                                        .ExecuteNonQueryCommand(xLogMain)
                                    End With
                                    If xLogMain.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {xLogMain.Text}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {xLogMain.Text}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)
                                    End If
                                Catch ex As Exception
                                    xLogMain.Add(ex.ToString())
                                    SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {xLogMain.Text}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                                    SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)
                                    ' If recording the run throws, ProcessLog is replaced by the
                                    ' recording error, so the log dialog shows that error in place
                                    ' of the run's own log.
                                    ProcessLog = xLogMain
                                End Try
                                ' Reset to Auto so the next tick is again governed by the auto-run
                                ' setting, not by the manual trigger that started this run.
                                ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try

                        Catch ex As Exception
                            SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                            SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {ex.Message}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)
                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")

                            Application.DoEvents()

                        Finally
                            ' Repeats the schedule, trigger and timer resets. This way the control
                            ' returns to an idle state with its buttons enabled even if something
                            ' in the blocks above throws.
                            ProcessNextRunTime = DateAndTime.Now.AddMinutes(ProcessAutoRunInMinute)
                            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            Me.ProcessIsRunning = False
                            Me.ProcessIsDownloadAll = False
                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")
                            tmrMaster.Enabled = True
                            Me.DoEnableButtons(True)
                            Me.AfterProcessFinalized()
                        End Try
                    Else
                        ' On a failed login or a closed connection, the next run is set three
                        ' minutes out. For example, a failure at 10:00:00 gives 10:03:00, and the
                        ' countdown label starts near 180 sec.
                        Me.ProcessNextRunTime = DateAndTime.Now.AddMinutes(3)
                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {$"Faild to connect to server. Retry again in 3 minutes. Next run: {ProcessNextRunTime.ToString()}"}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {$"Faild to connect to server. Retry again in 3 minutes. Next run: {ProcessNextRunTime.ToString()}"}", $"Task: {AcClientSocketSyncID}", AcClientSocketSyncID, SyncProcessBatchID, True)
                        InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")

                        Application.DoEvents()


                    End If
                Else
                    InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")

                    Application.DoEvents()

                End If
            Else
                Me.ProcessNextRunTime = DateAndTime.Now
                InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString()}")

                Application.DoEvents()

            End If

        Finally
            ' Whichever branch was taken, the timer is left running when DoSyncTask returns.
            If tmrMaster.Enabled = False Then
                tmrMaster.Enabled = True
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Sets per-task defaults, then overrides them from this task's row in dtSetting if there is
    ''' one. Member and Stock default to a 5-minute interval and all other tasks to 30, with
    ''' auto-run off.
    ''' </summary>
    Sub LoadSetting()
        Dim xLog As SmartAccErrMsgList = New SmartAccErrMsgList

        Try
            ' Set before the edit controls change so that their ValueChanged handler does not save
            ' these values back to the server.
            FLoadingSetting = True
            ProcessAutoRunEnabled = False
            If Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                ProcessAutoRunInMinute = 5
            Else
                ProcessAutoRunInMinute = 30
            End If
            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

            If dtSetting IsNot Nothing Then
                If dtSetting.Rows.Count > 0 Then

                    Dim tmpRow As DataRow
                    ' If no row matches this task, the defaults stay in effect but the check box
                    ' and the minute editor keep their current values.
                    tmpRow = dtSetting.Rows.Find(Me.AcClientSocketSyncID)
                    If tmpRow IsNot Nothing Then
                        ' Only the exact value "Y" turns auto-run on. Anything else, including
                        ' DBNull converted to text, leaves it off.
                        ProcessAutoRunEnabled = tmpRow("SyncAutoRunEnabled").ToString.Equals("Y")
                        ProcessAutoRunInMinute = Convert.ToInt32(tmpRow("SyncAutoRunInMinute"))
                        Me.chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                        Me.txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    End If
                Else
                    Me.chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                    Me.txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {Me.AcClientSocketSyncID}", "LoadSetting")
                End If
            Else
                Me.chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                Me.txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {Me.AcClientSocketSyncID}", "LoadSetting")
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Error LoadSetting. Task: {Me.AcClientSocketSyncID}", "LoadSetting")
            xLog.Add(ex.ToString())
            ProcessLog = xLog
        Finally
            FLoadingSetting = False
            ' Sets the first-run delay after loading, no matter what interval was loaded: 1 minute
            ' for CashSales, 3 for Member and Stock, and 5 for every other task.
            If Me.AcClientSocketSyncID = "CashSales" Then
                ProcessNextRunTime = DateAndTime.Now.AddMinutes(1)
            ElseIf Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                ProcessNextRunTime = DateAndTime.Now.AddMinutes(3)
            Else
                ProcessNextRunTime = DateAndTime.Now.AddMinutes(5)
            End If


        End Try

    End Sub

    ''' <summary>
    ''' Saves the minute editor's value and the check box state through
    ''' pfSetAcClientSocketSyncAsSetting. Errors returned by the command are raised as an exception,
    ''' so they go through the same logging path.
    ''' </summary>
    Sub UpdateSynchronizeSettings()
        Dim xLog As SmartAccErrMsgList = New SmartAccErrMsgList
        Try
            Dim tmpCommand As SmartCommand
            tmpCommand = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            With tmpCommand
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                .SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
                If Me.chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If
                .ExecuteNonQueryCommand(xLog)
            End With
            ' ExecuteNonQueryCommand reports failures by filling xLog rather than throwing, so a
            ' non-empty list is turned into an exception here.
            If xLog.Count > 0 Then
                Throw New Exception(xLog.Text)
            End If

        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {Me.AcClientSocketSyncID}{ControlChars.NewLine}{ex.Message}", "UpdateSynchronizeSettings")
            xLog.Add(ex.ToString())
            ProcessLog = xLog
        End Try
        ' The in-memory settings are updated even if the server write failed, so the local
        ' schedule can differ from the stored one until the next successful save.
        ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
        ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue

    End Sub

    ''' <summary>
    ''' Check-box variant of the save. If the minute editor holds zero or less, the current
    ''' ProcessAutoRunInMinute is sent instead. The enabled flag it stores, both on the server and
    ''' locally, is the opposite of the box's Checked value at the moment this runs.
    ''' </summary>
    Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim xLog As SmartAccErrMsgList = New SmartAccErrMsgList
        Try
            Dim tmpCommand As SmartCommand
            tmpCommand = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            With tmpCommand
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                If Me.txtSyncAutoRunInMinute.EditValue > 0 Then
                    .SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
                Else
                    .SetParameter("SyncAutoRunInMinute", ProcessAutoRunInMinute)
                End If
                ' For example, if Checked reads False here, "Y" is sent and ProcessAutoRunEnabled
                ' becomes True.
                If Not Me.chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If
                .ExecuteNonQueryCommand(xLog)
            End With
            If xLog.Count > 0 Then
                Throw New Exception(xLog.Text)
            End If

        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {Me.AcClientSocketSyncID}{ControlChars.NewLine}{ex.Message}", "UpdateSynchronizeSettings")
            xLog.Add(ex.ToString())
            ProcessLog = xLog
        End Try
        ProcessAutoRunEnabled = Not Me.chkSyncAutoRunEnabled.Checked
        ' A non-positive minute value is not applied, so the previous interval stays.
        If Me.txtSyncAutoRunInMinute.EditValue > 0 Then
            ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
        End If

    End Sub


    ''' <summary>
    ''' On failure the dialog shows the raw error list. Otherwise it shows the summary text that
    ''' DoSyncTask built, such as the elapsed time.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As System.Object, e As System.EventArgs) Handles btnProcessState.Click
        Using frm As New cli20020ProcessLog
            If ProcessStatus = ProcessStatusEnum.Failed Then
                frm.mmLog.Text = ProcessLog.Text
            Else
                frm.mmLog.Text = ProcessLogDetail
            End If
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Ignores changes made by LoadSetting and values of zero or less, so only positive edits made
    ''' by the user are saved.
    ''' </summary>
    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        If Not FLoadingSetting AndAlso Me.txtSyncAutoRunInMinute.EditValue > 0 Then
            UpdateSynchronizeSettings()
        End If
    End Sub

    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub
    ''' <summary>
    ''' Has effect only while the whole control is enabled. When it is disabled, the call leaves the
    ''' two setting editors as they are.
    ''' </summary>
    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
        If Me.Enabled Then
            Me.txtSyncAutoRunInMinute.Enabled = IsEnable
            Me.chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub

    ''' <summary>
    ''' Sets the label text on the UI thread. Invoke blocks the calling worker thread until the UI
    ''' thread has applied the text. Labels that are already disposed are skipped, and any exception
    ''' is discarded so a UI update cannot interrupt a sync run.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(param_Label As LabelControl, ByVal strText As String)

        'https://stackoverflow.com/questions/32031749/invoke-and-invokerequired-threading-control

        Try
            If param_Label.IsDisposed = False Then
                If param_Label.InvokeRequired Then

                    param_Label.Invoke(Sub()
                                           param_Label.Text = strText
                                       End Sub)
                Else
                    'You're on the UI thread;

                    param_Label.Text = strText
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as InvokeIfRequired_Label, but it sets Visible instead of Text.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(param_Label As LabelControl, paramVisible As Boolean)

        'https://stackoverflow.com/questions/32031749/invoke-and-invokerequired-threading-control

        Try
            If param_Label.IsDisposed = False Then
                If param_Label.InvokeRequired Then

                    param_Label.Invoke(Sub()
                                           param_Label.Visible = paramVisible

                                       End Sub)
                Else
                    'You're on the UI thread;

                    param_Label.Visible = paramVisible

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets the progress bar position on the UI thread. It skips a disposed bar and discards any
    ''' exception.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As ProgressBarControl, paramPosition As Integer)

        'https://stackoverflow.com/questions/32031749/invoke-and-invokerequired-threading-control

        Try
            If param_pbarMaster.IsDisposed = False Then
                If param_pbarMaster.InvokeRequired Then

                    param_pbarMaster.Invoke(Sub()
                                                param_pbarMaster.Position = paramPosition

                                            End Sub)
                Else
                    'You're on the UI thread;

                    param_pbarMaster.Position = paramPosition

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets the progress bar maximum, which is held on Properties for the DevExpress control, using
    ''' the same marshal-or-set-directly pattern.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As ProgressBarControl, paramMaximum As Integer)

        'https://stackoverflow.com/questions/32031749/invoke-and-invokerequired-threading-control

        Try
            If param_pbarMaster.IsDisposed = False Then
                If param_pbarMaster.InvokeRequired Then

                    param_pbarMaster.Invoke(Sub()
                                                param_pbarMaster.Properties.Maximum = paramMaximum

                                            End Sub)
                Else
                    'You're on the UI thread;

                    param_pbarMaster.Properties.Maximum = paramMaximum

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets the status button's image index. DoSyncTask uses 0 for success, 1 for failure and 2
    ''' while running, and the manual actions use 3 when they are queued.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(param_btnProcessState As SimpleButton, param_ImageIndex As Integer)

        Try
            If param_btnProcessState.IsDisposed = False Then
                If btnProcessState.InvokeRequired Then
                    param_btnProcessState.Invoke(Sub()
                                                     param_btnProcessState.ImageIndex = param_ImageIndex
                                                 End Sub)
                Else
                    param_btnProcessState.ImageIndex = param_ImageIndex
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Enables or disables only the four action buttons with these names, and only when they sit
    ''' directly in gcMain's Controls collection. Buttons nested deeper are not visited. Each change
    ''' is marshalled to the UI thread when needed.
    ''' </summary>
    Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
        Try

            For Each ctl As Control In Me.gcMain.Controls
                If TypeOf ctl Is SimpleButton Then
                    If ctl.Name.Equals("btnUpdate") Or ctl.Name.Equals("btnDownloadAll") Or ctl.Name.Equals("btnUpload") Or ctl.Name.Equals("btnSynchronize") Then
                        If ctl.IsDisposed = False Then
                            If ctl.InvokeRequired Then
                                ctl.Invoke(Sub() ctl.Enabled = paramEnabled)
                            Else
                                ctl.Enabled = paramEnabled
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only a created file whose name ends in ".syn" (case-sensitive) triggers batch processing.
    ''' Other files in the folder are ignored until such a file arrives.
    ''' </summary>
    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        If e.Name.EndsWith(".syn") Then
            Me.DoProcessBatchCommand()

        End If
    End Sub

    ''' <summary>
    ''' Passes every file in the command folder to the file manager, not just the file that
    ''' triggered the event. Any file it accepts moves the next run to now, so the next timer tick
    ''' starts a run.
    ''' </summary>
    Private Sub DoProcessBatchCommand()
        Dim tmpDirectoryInfo As DirectoryInfo = New DirectoryInfo(Me.FMySmartSyncFileManager.TargetSyncCommandDirectory)
        Dim tmpFileInfoArr As FileInfo() = tmpDirectoryInfo.GetFiles()

        Dim tmpFileInfo As FileInfo
        For Each tmpFileInfo In tmpFileInfoArr
            If Me.FMySmartSyncFileManager.DoProcessBatchFile(tmpFileInfo.FullName, tmpFileInfo.Name) Then
                Me.ProcessNextRunTime = DateAndTime.Now
            End If
        Next
    End Sub

    ''' <summary>
    ''' Async Sub, so the caller does not wait for the sync. The label shows the semaphore's free
    ''' count and whether a run is in progress. For example, "0/Y" means the slot is taken and this
    ''' request will wait.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()


        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)

        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"Y"}")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"N"}")
        End If

        'https://docs.microsoft.com/en-us/dotnet/csharp/asynchronous-programming/using-semaphoreslim

        Await semaphoreSlim.WaitAsync()
        Try
            ' DoSyncTask runs on the thread pool so the UI thread stays responsive while the
            ' request waits for or holds the shared slot. Release sits in Finally so a throwing
            ' run cannot block the slot.
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)

        Finally
            semaphoreSlim.Release()
        End Try

    End Sub

    ''' <summary>
    ''' Same queue-and-run pattern as DoUploadNow, applied after the base class's process-now
    ''' handling.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()

        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)

        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"Y"}")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"N"}")
        End If

        'https://docs.microsoft.com/en-us/dotnet/csharp/asynchronous-programming/using-semaphoreslim

        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)

        Finally
            semaphoreSlim.Release()
        End Try

    End Sub

    ''' <summary>
    ''' Same queue-and-run pattern, applied after the base class's download-all handling. DoSyncTask
    ''' clears ProcessIsDownloadAll when the run finishes.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()

        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)

        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"Y"}")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"N"}")
        End If

        'https://docs.microsoft.com/en-us/dotnet/csharp/asynchronous-programming/using-semaphoreslim

        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try

    End Sub
    ''' <summary>
    ''' Same queue-and-run pattern, applied after the base class's update handling.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()

        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)

        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"Y"}")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"N"}")
        End If

        'https://docs.microsoft.com/en-us/dotnet/csharp/asynchronous-programming/using-semaphoreslim

        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try

    End Sub


    ''' <summary>
    ''' Runs every second on a timer thread. The countdown is the next-run time minus now, rounded
    ''' to whole seconds. For example, a next run at 10:05:00 seen at 10:04:30 shows "Running in: 30
    ''' sec", and the value goes negative while a run is overdue or waiting.
    ''' </summary>
    Private Async Sub timer_Elapsed(sender As Object, e As EventArgs)
        If Me.DesignMode = False Then
            If Me.FEnabledSyncThreadToken Then
                Dim tmpCountDown = Me.ProcessNextRunTime - Now
                Dim strCountDown = $"Running in: {tmpCountDown.TotalSeconds.ToString("n0")} sec"
                InvokeIfRequired_Label(lblCountDownToRun, strCountDown)
                If Me.ProcessIsRunning Then
                    InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"Y"}")
                Else
                    InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString()}/{"N"}")
                End If


                'https://docs.microsoft.com/en-us/dotnet/csharp/asynchronous-programming/using-semaphoreslim
                Await semaphoreSlim.WaitAsync()
                Try
                    Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)

                Finally
                    semaphoreSlim.Release()
                End Try

            End If
        End If
    End Sub


End Class
