' Runs one named synchronization task on a one-second timer and shows its countdown, status and
' settings in a DevExpress user control. Each timer tick, and each manual Upload, Process,
' Download All or Update request, waits on a semaphore shared by every instance and then runs
' DoSyncTask on a pool thread, so only one task in the process syncs at a time. DoSyncTask checks
' ProcessNextRunTime and the server login, runs BeforeProcess, StartProcess and AfterProcess in
' order, records the outcome to the server, and schedules the next run. LoadSetting fills the
' auto-run settings from the shared dtSetting table, and the two update methods write editor
' changes back through a stored procedure.
Imports System.IO.Directory
Imports System.IO.File
Imports Newtonsoft.Json
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract
Imports System.Threading

''' <summary>
''' Every UI change goes through the InvokeIfRequired helpers because DoSyncTask and the timer
''' handler run off the UI thread.
''' </summary>
Public Class SmartSyncControlBase
    Inherits SmartSyncControl
    ''' <summary>
    ''' Settings rows for all sync tasks, shared by every instance; LoadSetting looks up this task's
    ''' row by primary key.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True while LoadSetting fills the editors, so their ValueChanged handler does not write the
    ''' values straight back to the server.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    ''' <summary>
    ''' Fires every second; DoSyncTask turns it off for the length of a run, and both of its Finally
    ''' blocks turn it back on.
    ''' </summary>
    Dim tmrMaster As System.Timers.Timer
    ''' <summary>
    ''' When False, timer ticks neither refresh the countdown nor start a sync.
    ''' </summary>
    Dim FEnabledSyncThreadToken As Boolean = True
    ''' <summary>
    ''' Short ID, made fresh for each run, that links the file-log and database-log entries of one
    ''' run.
    ''' </summary>
    Private FSyncProcessBatchID As String
    Public Property EnabledSyncThreadToken() As Boolean
        Get
            Return FEnabledSyncThreadToken
        End Get
        Set(ByVal value As Boolean)
            FEnabledSyncThreadToken = value
        End Set
    End Property
    Public ReadOnly Property SyncProcessBatchID() As String
        Get
            Return FSyncProcessBatchID
        End Get
    End Property
    ''' <summary>
    ''' Shared, one slot: across all instances only one DoSyncTask call runs at a time, and the
    ''' other callers wait their turn asynchronously. CurrentCount is 1 when free and 0 when held.
    ''' </summary>
    Private Shared semaphoreSlim As New SemaphoreSlim(1, 1)
    ''' <summary>
    ''' Auto-run starts off with a 30-minute interval until LoadSetting or the user sets other
    ''' values.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ProcessAutoRunEnabled = False
        ProcessAutoRunInMinute = 30
        FEnabledSyncThreadToken = True
    End Sub

    Public Sub New(ByVal AutoRunEnabled As Boolean, ByVal AutoRunInMinute As Integer)
        InitializeComponent()
        ProcessAutoRunEnabled = AutoRunEnabled
        ProcessAutoRunInMinute = AutoRunInMinute
        FEnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' The timer is made only at run time, so the designer never runs sync code.
    ''' </summary>
    Private Sub SmartSyncControlBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            FEnabledSyncThreadToken = True
            tmrMaster = New System.Timers.Timer(1000)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If
    End Sub
    Delegate Sub SetFormAccessCallBack([paramForm] As cli00000)
    ''' <summary>
    ''' When called from another thread it re-invokes itself on the form's own thread.
    ''' </summary>
    Private Sub SetFormAccess(ByVal [paramForm] As cli00000)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If [paramForm].InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            [paramForm].Invoke(d, New Object() {[paramForm]})
        Else
        End If
    End Sub
    Public Event ProcessFinalizedEvent As EventHandler

    ''' <summary>
    ''' After the base handling, raises ProcessFinalizedEvent so listeners learn that a run has
    ''' ended, whether it succeeded or failed.
    ''' </summary>
    Public Overrides Sub DoProcessFinalized()
        MyBase.DoProcessFinalized()
        RaiseEvent ProcessFinalizedEvent(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Callers reach this under the shared semaphore. On every path the outer Finally turns the
    ''' timer back on, including the paths where no run starts.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try


            ' A trigger method other than Auto lets the run proceed even when auto-run is off.
            If ProcessAutoRunEnabled Or ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                ' Ticks before the scheduled time only refresh the label. A run due at minute 10
                ' of the hour starts on the first tick at or after minute 10.
                If Now() >= ProcessNextRunTime Then
                    ' Takes the first eight characters of a new GUID string, the hex digits before
                    ' its first hyphen.
                    FSyncProcessBatchID = String.Format("{0}", System.Guid.NewGuid.ToString.Substring(0, 8))
                    Dim smconnserverlib As New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)

                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Init {0}", AcClientSocketSyncID), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                    Dim blConnOK As Boolean = SmartSQLClient.Instance.CheckConnectionIsOpen()
                    ' Needs both a successful server login and an open SQL connection; otherwise
                    ' the run is skipped and retried three minutes later.
                    If (smconnserverlib.IsLoginSuccess And blConnOK) Then
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Init {0}", AcClientSocketSyncID), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, False)
                        Try

                            ProcessIsRunning = True
                            ' Moving the next run time forward before the work starts keeps ticks
                            ' that queue up behind the semaphore from starting the task again.
                            ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                            InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                            DoEnableButtons(False)
                            Try
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)

                                ProcessLogDetail = String.Empty
                                ProcessLog = New SmartAccErrMsgList
                                ' Stops ticks during the run; the Finally blocks below restore the
                                ' timer.
                                tmrMaster.Enabled = False
                                ' The three process steps run in this order between
                                ' SetProcessStart and SetProcessEnd, which give the start and end
                                ' times used for the elapsed time and the server log.
                                SetProcessStart("")
                                BeforeProcess()
                                StartProcess()
                                AfterProcess()
                                SetProcessEnd()
                                ' The schedule is counted from when the run ends. With a 30-minute
                                ' interval, a run that ends at minute 7 of the hour is next due at
                                ' minute 37.
                                ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)

                                ' Any message in ProcessLog marks the run as failed even when no
                                ' exception was thrown; image index 1 shows failure and 0 shows
                                ' success.
                                If ProcessLog.Count > 0 Then
                                    ProcessStatus = ProcessStatusEnum.Failed
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                    InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                    ProcessLogDetail = String.Format("Failed. {0}{1}", vbCrLf, ProcessLog.Text)
                                    If ProcessLog.Text.Contains("Session could not be found") Or
                                        ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or
                                        ProcessLog.Text.Contains("The connection's current state is closed") Or
                                        ProcessLog.Text.Contains("Connection was closed") Then
                                    End If
                                Else
                                    ProcessStatus = ProcessStatusEnum.Success
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                                    ' Elapsed seconds are shown with four decimals, e.g. "Success.
                                    ' Time Elapsed : 2.5000 secs".
                                    ProcessLogDetail = String.Format("Success. Time Elapsed : {0}", ProcessEndTime.Subtract(ProcessStartTime).TotalSeconds.ToString("0.0000 secs"))
                                End If
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed {0}", AcClientSocketSyncID), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed {0}", AcClientSocketSyncID), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)

                            Catch ex As Exception
                                InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                ' An exception from the process steps is added to ProcessLog, so
                                ' the state button's log view and the server record both show it.
                                ProcessLog.Add(ex.ToString)
                                ProcessLogDetail = String.Format("Failed. {0}{1}", vbCrLf, ex)
                                ProcessStatus = ProcessStatusEnum.Failed
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                            Finally
                                ' Runs after success or failure: listeners are told the run ended,
                                ' the download-all flag is cleared and the timer restarts before
                                ' the result is recorded.
                                DoProcessFinalized()
                                ProcessIsDownloadAll = False
                                tmrMaster.Enabled = True
                                ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                                Dim ErrorLog As New SmartAccErrMsgList
                                Try
                                    ' Records this run on the server with its date, start and end
                                    ' times, status, trigger method and log text.
                                    Dim smcm As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    With smcm
                                        .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                        .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                                        .SetParameter("SyncDate", Today)
                                        .SetParameter("SyncStartTime", ProcessStartTime)
                                        .SetParameter("SyncEndTime", ProcessEndTime)
                                        .SetParameter("SyncStatus", ProcessStatus.ToString)
                                        .SetParameter("SyncTriggerMethod", ProcessTriggerMethod.ToString)
                                        .SetParameter("SyncLog", ProcessLog.Text)
                                        .ExecuteNonQueryCommand(ErrorLog)
                                    End With
                                    ' Errors from the command come back in ErrorLog rather than as
                                    ' an exception, so they are checked and logged here.
                                    If ErrorLog.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ErrorLog.Text), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ErrorLog.Text), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                                    End If
                                Catch ex As Exception
                                    ErrorLog.Add(ex.ToString)
                                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1} - {2}", AcClientSocketSyncID, ErrorLog.Text, ex.Message), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                                    SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1} - {2}", AcClientSocketSyncID, ErrorLog.Text, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                                    ' If recording the run fails, ProcessLog is replaced by that
                                    ' error, so the log view shows the recording error rather than
                                    ' the run's own messages.
                                    ProcessLog = ErrorLog
                                End Try
                                ' Clears a manual trigger, so the next run counts as automatic
                                ' unless it is triggered again.
                                ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try
                        Catch ex As Exception
                            SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                            SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                            InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                            Application.DoEvents()
                        Finally
                            ' Applied on every path, so the state after a run is the same whether
                            ' or not it threw: not running, Auto trigger, buttons enabled, timer
                            ' on and the next time shown.
                            ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            ProcessIsRunning = False
                            ProcessIsDownloadAll = False
                            InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                            tmrMaster.Enabled = True
                            DoEnableButtons(True)
                            AfterProcessFinalized()
                        End Try
                    Else
                        ' A failed login or connection check waits a fixed three minutes instead
                        ' of the normal interval.
                        ProcessNextRunTime = Now.AddMinutes(3)
                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", ProcessNextRunTime.ToString)), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", ProcessNextRunTime.ToString)), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, True)
                        InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                        Application.DoEvents()
                    End If
                Else
                    InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                    Application.DoEvents()
                End If
            Else
                ' With auto-run off and no manual trigger, the next run time is held at the
                ' current time, so the first time check passes as soon as auto-run is turned on or
                ' a manual trigger arrives.
                ProcessNextRunTime = Now
                InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                Application.DoEvents()
            End If
        Finally
            ' Restores the timer on every path, including ones that never turned it off.
            If Not tmrMaster.Enabled Then
                tmrMaster.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads this task's auto-run settings: built-in defaults first, then the matching dtSetting
    ''' row if there is one, and finally a staggered first run time.
    ''' </summary>
    Public Sub LoadSetting()
        Dim ErrorLog As New SmartAccErrMsgList
        Try
            FLoadingSetting = True
            ' Defaults before the table is read: auto-run off, a 5-minute interval for Member and
            ' Stock, 30 minutes for all others.
            ProcessAutoRunEnabled = False
            If AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                ProcessAutoRunInMinute = 5
            Else
                ProcessAutoRunInMinute = 30
            End If
            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
            If dtSetting IsNot Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    ' Rows.Find searches by the table's primary key, so dtSetting must have one
                    ' set on the sync ID column. If no row matches, the defaults stay in the
                    ' properties and the editors are not changed.
                    Dim drv As DataRow = dtSetting.Rows.Find(AcClientSocketSyncID)
                    If drv IsNot Nothing Then
                        ' Only the exact value "Y" enables auto-run; any other value, DBNull
                        ' included, disables it.
                        ProcessAutoRunEnabled = drv("SyncAutoRunEnabled").ToString.Equals("Y")
                        ProcessAutoRunInMinute = Convert.ToInt32(drv("SyncAutoRunInMinute"))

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
            ErrorLog.Add(ex.ToString)
            ' A load error is kept in ProcessLog, where the state button's log view can show it.
            ProcessLog = ErrorLog
        Finally
            FLoadingSetting = False
            ' Staggers the first run by task: CashSales after 1 minute, Member and Stock after 3,
            ' all others after 5. This applies even when loading fails.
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
    ''' Writes the editor values to the server, then copies them into the local properties whether
    ''' or not the write succeeded.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim ErrorLog As New SmartAccErrMsgList
        Try
            Dim smcm As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            With smcm
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                .SetParameter("SyncAutoRunInMinute", txtSyncAutoRunInMinute.EditValue)
                If chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If
                .ExecuteNonQueryCommand(ErrorLog)
            End With
            ' Command errors are raised as an exception so they share the logging path below.
            If ErrorLog.Count > 0 Then
                Throw New Exception(ErrorLog.Text)
            End If

        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", AcClientSocketSyncID, vbCrLf, ex.Message), "UpdateSynchronizeSettings", "", "")
            ErrorLog.Add(ex.ToString)
            ProcessLog = ErrorLog
        End Try

        ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
        ' CType converts the editor value to Integer; an empty or non-numeric value would throw
        ' here, outside the Try.
        ProcessAutoRunInMinute = CType(txtSyncAutoRunInMinute.EditValue, Integer)
    End Sub
    ''' <summary>
    ''' Click-handler version of the settings update: it saves the opposite of the Checked value the
    ''' box reports when this handler runs, both on the server and in ProcessAutoRunEnabled.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim ErrorLog As New SmartAccErrMsgList
        Try
            Dim smcm As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            With smcm
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                ' A zero or negative interval in the editor is replaced by the current
                ' ProcessAutoRunInMinute, so the server never receives an interval below 1 from
                ' this path.
                .SetParameter("SyncAutoRunInMinute", If(txtSyncAutoRunInMinute.EditValue > 0, txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
                If Not chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If
                .ExecuteNonQueryCommand(ErrorLog)
            End With
            If ErrorLog.Count > 0 Then
                Throw New Exception(ErrorLog.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", AcClientSocketSyncID, vbCrLf, ex.Message), "UpdateSynchronizeSettings", "", "")
            ErrorLog.Add(ex.ToString)
            ProcessLog = ErrorLog
        End Try

        ProcessAutoRunEnabled = Not chkSyncAutoRunEnabled.Checked
        ' A zero or negative editor value leaves the local interval as it is.
        If txtSyncAutoRunInMinute.EditValue > 0 Then ProcessAutoRunInMinute = CType(txtSyncAutoRunInMinute.EditValue, Integer)
    End Sub

    Private Sub btnProcessState_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProcessState.Click
        ' A failed run shows the collected error messages; any other status shows the summary
        ' text, such as the elapsed time.
        Using frmLog As New cli20020ProcessLog
            If ProcessStatus = ProcessStatusEnum.Failed Then
                frmLog.mmLog.Text = ProcessLog.Text
            Else
                frmLog.mmLog.Text = ProcessLogDetail
            End If
            frmLog.ShowDialog()
        End Using
    End Sub

    Private Sub txtSyncAutoRunInMinute_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        ' Skipped while LoadSetting is filling the editor, and for values of zero or less.
        If Not FLoadingSetting AndAlso txtSyncAutoRunInMinute.EditValue > 0 Then
            UpdateSynchronizeSettings()
        End If
    End Sub

    Private Sub chkSyncAutoRunEnabled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSyncAutoRunEnabled.Click
        UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub

    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
        ' Has no effect while the control itself is disabled.
        If Me.Enabled Then
            txtSyncAutoRunInMinute.Enabled = IsEnable
            chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub


    ''' <summary>
    ''' The label helpers and the other InvokeIfRequired helpers marshal the change to the control's
    ''' UI thread when called from the timer or a pool thread. They skip disposed controls and catch
    ''' any exception, so a UI update can never abort a sync run.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(ByVal param_Label As DevExpress.XtraEditors.LabelControl, ByVal strText As String)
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
    Protected Sub InvokeIfRequired_Label_Visible(ByVal param_Label As DevExpress.XtraEditors.LabelControl, ByVal paramVisible As Boolean)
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
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramPosition As Integer)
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
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramMaximum As Integer)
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
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(ByVal param_btnProcessState As DevExpress.XtraEditors.SimpleButton, ByVal param_ImageIndex As Integer)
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
    ''' Changes only the Update, Download All, Upload and Synchronize buttons that sit directly
    ''' inside gcMain, so a run cannot be started again from the UI while one is active.
    ''' </summary>
    Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
        Try
            For Each c As Control In gcMain.Controls
                If TypeOf (c) Is DevExpress.XtraEditors.SimpleButton Then
                    If c.Name.Equals("btnUpdate") Or c.Name.Equals("btnDownloadAll") Or c.Name.Equals("btnUpload") Or c.Name.Equals("btnSynchronize") Then
                        If Not c.IsDisposed Then
                            If c.InvokeRequired Then
                                c.Invoke(Sub() c.Enabled = paramEnabled)
                            Else
                                c.Enabled = paramEnabled
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The four manual entry points all work the same way: call the base method, show image index 3
    ''' for waiting, show the free semaphore slots with Y or N for whether a run is active, then
    ''' queue DoSyncTask behind the shared semaphore.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            ' Shows "1/N" when no task holds the semaphore and none is running, or "0/Y" while a
            ' run is in progress.
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync
        Try
            ' The sync runs on the thread pool, so the awaiting caller stays free while the work
            ' proceeds. Release in Finally frees the slot even if DoSyncTask throws.
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Raised on a pool thread every second. It updates the countdown, then queues a DoSyncTask
    ''' call, which does nothing if the run is not yet due.
    ''' </summary>
    Private Async Sub timer_Elapsed(ByVal sender As Object, ByVal e As EventArgs)
        If Me.DesignMode Then Return
        If FEnabledSyncThreadToken Then
            Dim ts As TimeSpan = ProcessNextRunTime - Now()
            ' The countdown goes negative once the run is overdue, e.g. when the task is still
            ' waiting for another task to release the semaphore.
            Dim txt As String = String.Format("Running in: {0} sec", ts.TotalSeconds.ToString("n0"))
            InvokeIfRequired_Label(lblCountDownToRun, txt)
            If ProcessIsRunning Then
                InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
            Else
                InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
            End If
            ' While a run holds the semaphore, later ticks from this and other instances wait
            ' here, and each one checks ProcessNextRunTime again when it gets its turn.
            Await semaphoreSlim.WaitAsync
            Try
                Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
            Finally
                semaphoreSlim.Release()
            End Try


        End If
    End Sub
End Class
