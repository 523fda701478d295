' A user control that schedules one sync task, runs it, and shows the task's state and countdown.
' A one-second timer, the four manual trigger overrides and a file-system watcher for batch
' command files all queue on one shared semaphore and then call DoSyncTask on the thread pool.
' DoSyncTask decides whether the run is due, checks the server login and the SQL connection, runs
' the Before/Start/After steps, shows the outcome and writes a process-log row through a stored
' procedure. ProcessNextRunTime is the shared schedule: every path moves it, and the timer
' compares it with the clock. Settings come from the shared dtSetting table and are written back
' when the user edits the two setting controls.
Imports System.Threading.Tasks

#Disable Warning BC42376 ' Not all code paths return a value in method.
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
Public Class SmartSyncControlBaseUploadPOSTerminalShift
#Disable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Shared, so every instance of this control competes for one slot (initial and maximum count
    ''' 1). Only one DoSyncTask of this class runs at a time. CurrentCount reads 1 when the slot is
    ''' free and 0 when it is held.
    ''' </summary>
    Shared semaphoreSlim As New System.Threading.SemaphoreSlim(1, 1)
#Enable Warning BC42376 ' Not all code paths return a value in method.
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Shared settings table that LoadSetting searches by AcClientSocketSyncID through Rows.Find.
    ''' Rows.Find needs the table to have a primary key on that ID.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True only while LoadSetting runs. The ValueChanged handler checks it so that filling the
    ''' text box during load does not write the setting back to the server.
    ''' </summary>
    Private FLoadingSetting As Boolean = False

    ''' <summary>
    ''' One-second ticker that drives the countdown label and polls DoSyncTask. DoSyncTask turns it
    ''' off for the length of a run and turns it back on afterwards.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer

    Dim FMySmartSyncFileManager As SmartSyncFileManager
    ''' <summary>
    ''' Gate checked at the start of every timer tick. When it is False, ticks do nothing: no
    ''' countdown and no sync attempt.
    ''' </summary>
    Dim FEnabledSyncThreadToken As Boolean = True

    ''' <summary>
    ''' Eight-character run identifier, regenerated each time a run passes the due check. It tags
    ''' the file-log and DB-log entries of that run.
    ''' </summary>
    Dim FSyncProcessBatchID As String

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
    ''' Default setup with auto-run off and a 30-minute interval. LoadSetting later replaces both
    ''' from dtSetting.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = False
        Me.ProcessAutoRunInMinute = 30

        FEnabledSyncThreadToken = True
    End Sub

    Public Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = AutoRunEnabled
        Me.ProcessAutoRunInMinute = AutoRunInMinute

        FEnabledSyncThreadToken = True
    End Sub

    ''' <summary>
    ''' Skipped in the designer so that no watcher or timer starts at design time. A watcher failure
    ''' is only logged: the timer still starts, so scheduled runs go on without batch-command
    ''' triggering.
    ''' </summary>
    Private Sub SmartSyncControlBaseUploadPOSTerminalShift_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            FEnabledSyncThreadToken = True
            Try

                ' The "POSTerminalShift" manager supplies the command directory watched here, and
                ' DoProcessBatchCommand uses the same manager later.
                FMySmartSyncFileManager = New SmartSyncFileManager("POSTerminalShift")
                With fsWatcherBatchCommand
                    .Path = FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With
            Catch ex As Exception
                SmartFileLogger.Instance.WriteToLog($"Failed to start batch command watcher. Task: {Me.AcClientSocketSyncID}{vbCrLf}{ex.Message}", "Load", "", "")
            End Try

            ' The Elapsed handler is attached right after Enabled is set. The first tick only
            ' comes one interval (1000 ms) later, so no tick is lost.
            tmrMaster = New System.Timers.Timer(1000)

            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed

        End If
    End Sub

    Private Sub SetFormAccess(paramForm As cli00000)
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        End If
    End Sub

    Public Event ProcessFinalizedEvent As System.EventHandler
    ''' <summary>
    ''' Runs on a thread-pool thread, so every UI change goes through the InvokeIfRequired helpers.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            ' Exits when auto-run is off and the trigger is Auto. With auto-run off, each tick
            ' resets the next run time to now, so a manual trigger (any non-Auto method) runs at
            ' once.
            If Not (Me.ProcessAutoRunEnabled Or Me.ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto) Then
                Me.ProcessNextRunTime = Now
                Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                Application.DoEvents()
                Exit Sub
            End If

            ' Most timer ticks end here. For example, if ProcessNextRunTime is 120 seconds ahead,
            ' the tick only refreshes the label. Ticks that queued on the semaphore during a run
            ' also stop here, because the run has already pushed the time forward.
            If Not (Now >= Me.ProcessNextRunTime) Then
                Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                Application.DoEvents()
                Exit Sub
            End If
            ' Takes the first 8 characters of a new GUID string, which is its first hex group.
            FSyncProcessBatchID = $"{Guid.NewGuid.ToString.Substring(0, 8)}"
            Dim MySmartConnectionServer As New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL,
                                                                                SmartConnectionLib.Instance.ServiceName,
                                                                                SmartClientEmbeddedDB.Instance.LastUserName,
                                                                                SmartClientEmbeddedDB.Instance.LastPassword,
                                                                                SmartClientEmbeddedDB.Instance.LastDatabaseName)

            SmartFileLogger.Instance.WriteToLog($"Task Init {Me.AcClientSocketSyncID}", $"Task: {Me.AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
            ' Both the server login and the open SQL connection must hold. If either fails, the
            ' run is postponed 3 minutes from now instead of the normal interval, and logged as an
            ' error.
            Dim IsConnected As Boolean = SmartSQLClient.Instance.CheckConnectionIsOpen
            If Not (MySmartConnectionServer.IsLoginSuccess And IsConnected) Then
                Me.ProcessNextRunTime = Now.AddMinutes(3)
                SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {$"Faild to connect to server. Retry again in 3 minutes. Next run: {Me.ProcessNextRunTime.ToString}"}", $"Task: {Me.AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {$"Faild to connect to server. Retry again in 3 minutes. Next run: {Me.ProcessNextRunTime.ToString}"}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                Application.DoEvents()
                Exit Sub
            End If
            ' The DB "Task Init" entry is written only after connectivity is confirmed. The file
            ' log already recorded it above.
            SmartDBLogger.Instance.WriteToLog($"Task Init {Me.AcClientSocketSyncID}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)

            Try
                Me.ProcessIsRunning = True
                ' Setting the next run before the work starts lets the countdown show a future
                ' time during a long run. The time is set again after the run, because the run's
                ' length would otherwise shorten the next interval.
                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                Me.DoEnableButtons(False)
                Try
                    Try
                        ' Image indexes used by this control: 3 when a request is queued, 2 while
                        ' running, 1 on failure, 0 on success.
                        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 2)
                        Me.ProcessLogDetail = String.Empty
                        Me.ProcessLog = New SmartAccErrMsgList()
                        ' Stops the timer so that no new ticks pile up on the semaphore during the
                        ' run. The finally blocks below turn it back on.
                        Me.tmrMaster.Enabled = False
                        ' Fixed order: SetProcessStart, the three process steps, then
                        ' SetProcessEnd. ProcessStartTime and ProcessEndTime feed the elapsed-time
                        ' text and the stored-procedure parameters.
                        Me.SetProcessStart("")
                        Me.BeforeProcess()
                        Me.StartProcess()
                        Me.AfterProcess()
                        Me.SetProcessEnd()
                        Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)

                        ' Success is judged by whether the steps added anything to ProcessLog, not
                        ' by exceptions. Any entry in ProcessLog marks the run Failed.
                        If Me.ProcessLog.Count > 0 Then
                            Me.ProcessStatus = ProcessStatusEnum.Failed
                            Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 1)
                            Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Process failed.")
                            Me.ProcessLogDetail = $"Failed. {vbCrLf}{Me.ProcessLog.Text}"
                            If Me.ProcessLog.Text.Contains("Session could not be found") Or Me.ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or Me.ProcessLog.Text.Contains("The connection's current state is closed") Or Me.ProcessLog.Text.Contains("Connection was closed") Then
                            End If
                        Else
                            Me.ProcessStatus = ProcessStatusEnum.Success
                            Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 0)
                            ' For example, 2.5 seconds between start and end is shown as "Success.
                            ' Time Elapsed : 2.5000 secs".
                            Me.ProcessLogDetail = $"Success. Time Elapsed : {Me.ProcessEndTime.Subtract(Me.ProcessStartTime).TotalSeconds.ToString("0.0000 secs")}"
                        End If

                        SmartFileLogger.Instance.WriteToLog($"Task Completed {Me.AcClientSocketSyncID}", $"Task: {Me.AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                        SmartDBLogger.Instance.WriteToLog($"Task Completed {Me.AcClientSocketSyncID}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                    Catch ex As Exception
                        Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Process failed.")
                        ' Adds the exception to ProcessLog so that the status button's dialog,
                        ' which shows ProcessLog for failed runs, includes the stack trace.
                        Me.ProcessLog.Add(ex.ToString)
                        Me.ProcessLogDetail = $"Failed. {vbCrLf}{ex}"
                        Me.ProcessStatus = ProcessStatusEnum.Failed
                        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 1)

                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID}: {ex.Message}", $"Task: {Me.AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {ex.Message}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                    End Try
                Finally
                    ' Runs whether the run succeeded or threw. It resets the download-all flag and
                    ' re-enables the timer before the process-log row is written.
                    DoProcessFinalized()
                    Me.ProcessIsDownloadAll = False
                    Me.tmrMaster.Enabled = True
                    Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)

                    Dim MyErrMsg As New SmartAccErrMsgList
                    Try
                        ' Stores one row per run: the socket, the task, today's date, the start
                        ' and end times, the status, the trigger method and the joined log text.
                        ' Parameter type markers follow SmartCommand's "#" suffix convention.
                        Dim MyCommand As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                        MyCommand.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                        MyCommand.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                        MyCommand.SetParameter("SyncDate", Today)
                        MyCommand.SetParameter("SyncStartTime", Me.ProcessStartTime)
                        MyCommand.SetParameter("SyncEndTime", Me.ProcessEndTime)
                        MyCommand.SetParameter("SyncStatus", Me.ProcessStatus.ToString)
                        MyCommand.SetParameter("SyncTriggerMethod", Me.ProcessTriggerMethod.ToString)
                        MyCommand.SetParameter("SyncLog", Me.ProcessLog.Text)
                        MyCommand.ExecuteNonQueryCommand(MyErrMsg)
                        If MyErrMsg.Count > 0 Then
                            SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID}: {MyErrMsg.Text}", $"Task: {Me.AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                            SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {MyErrMsg.Text}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                        End If
                    Catch ex As Exception
                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID}: {MyErrMsg.Text}{ex.Message}", $"Task: {Me.AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {ex.Message}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                        MyErrMsg.Add(ex.ToString)
                        ' If writing the row throws, ProcessLog is replaced by the error list, so
                        ' the status dialog then shows the logging error rather than the run's own
                        ' log.
                        Me.ProcessLog = MyErrMsg
                    End Try
                    ' Resetting to Auto means the next scheduled tick obeys the auto-run setting
                    ' again, not the manual trigger.
                    Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                End Try
            Catch ex As Exception
                SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID}: {ex.Message}", $"Task: {Me.AcClientSocketSyncID} ({FSyncProcessBatchID})", "", "")
                SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {ex.Message}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                Application.DoEvents()
            Finally
                ' Runs on every path past the login check, including when the outer catch handled
                ' an error. It always leaves the control idle, Auto-triggered, buttons enabled and
                ' scheduled one interval ahead.
                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                Me.ProcessIsRunning = False
                Me.ProcessIsDownloadAll = False
                Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                Me.tmrMaster.Enabled = True
                Me.DoEnableButtons(True)
                Me.AfterProcessFinalized()
            End Try
        Finally
            ' Last guard, covering every exit including the early Exit Sub paths, so that the
            ' timer is running when DoSyncTask returns.
            If Not Me.tmrMaster.Enabled Then
                Me.tmrMaster.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets defaults first and then overrides them from dtSetting. Any error is kept in ProcessLog
    ''' instead of being thrown.
    ''' </summary>
    Public Sub LoadSetting()
        Dim MyErrMsg As New SmartAccErrMsgList
        Try
            FLoadingSetting = True
            Me.ProcessAutoRunEnabled = False
            ' Default intervals: 5 minutes for "Member" and "Stock", 30 minutes for all other
            ' tasks. Auto-run stays off unless a settings row turns it on.
            If Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                Me.ProcessAutoRunInMinute = 5
            Else
                Me.ProcessAutoRunInMinute = 30
            End If

            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

            If Not dtSetting Is Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    ' When the table has rows but none for this ID, the two controls keep whatever
                    ' values they already had.
                    Dim foundRow As DataRow = dtSetting.Rows.Find(Me.AcClientSocketSyncID)
                    If Not foundRow Is Nothing Then
                        ' Only the exact string "Y" enables auto-run. Any other value, including
                        ' "y" or an empty value, leaves it off.
                        Me.ProcessAutoRunEnabled = (foundRow("SyncAutoRunEnabled").ToString.Equals("Y"))
                        Me.ProcessAutoRunInMinute = Convert.ToInt32(foundRow("SyncAutoRunInMinute"))
                        Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                        Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    End If
                Else
                    Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                    Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {Me.AcClientSocketSyncID}", "LoadSetting", "", "")
                End If
            Else
                Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {Me.AcClientSocketSyncID}", "LoadSetting", "", "")
            End If


        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Error LoadSetting. Task: {Me.AcClientSocketSyncID}", "LoadSetting", "", "")
            MyErrMsg.Add(ex.ToString)
            Me.ProcessLog = MyErrMsg
        Finally
            FLoadingSetting = False
            ' The first run is staggered by task name whether loading succeeded or not:
            ' "CashSales" after 1 minute, "Member" and "Stock" after 3, all others after 5.
            If Me.AcClientSocketSyncID = "CashSales" Then
                Me.ProcessNextRunTime = Now.AddMinutes(1)
            ElseIf Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                Me.ProcessNextRunTime = Now.AddMinutes(3)
            Else
                Me.ProcessNextRunTime = Now.AddMinutes(5)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves the two controls' values to the server, then applies them locally. The local
    ''' assignment comes after the Try, so it happens even if the save failed; the failure is only
    ''' logged and kept in ProcessLog.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim MyErrMsg As New SmartAccErrMsgList
        Try
            Dim MyCommand As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            MyCommand.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            MyCommand.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            ' EditValue is passed as it is. The ValueChanged handler only calls this method when
            ' the value is above 0.
            MyCommand.SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
            If chkSyncAutoRunEnabled.Checked Then
                MyCommand.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                MyCommand.SetParameter("SyncAutoRunEnabled", "N")
            End If

            MyCommand.ExecuteNonQueryCommand(MyErrMsg)
            MyCommand = Nothing
            If MyErrMsg.Count > 0 Then
                Throw New Exception(MyErrMsg.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {Me.AcClientSocketSyncID}{vbCrLf}{ex.Message}", "UpdateSynchronizeSettings", "", "")
            MyErrMsg.Add(ex.ToString)
            Me.ProcessLog = MyErrMsg
        End Try

        Me.ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
        Me.ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
    End Sub

    ''' <summary>
    ''' Stores the opposite of the checkbox's Checked value as read inside the Click handler. When
    ''' Checked is False it saves "Y" and turns auto-run on locally.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim MyErrMsg As New SmartAccErrMsgList
        Try
            Dim MyCommand As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            MyCommand.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            MyCommand.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            ' A zero or negative text-box value falls back to the current interval. For example,
            ' with an entry of 0 and a current interval of 30, 30 is saved.
            MyCommand.SetParameter("SyncAutoRunInMinute", If(Me.txtSyncAutoRunInMinute.EditValue > 0, Me.txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
            If Not chkSyncAutoRunEnabled.Checked Then
                MyCommand.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                MyCommand.SetParameter("SyncAutoRunEnabled", "N")
            End If

            MyCommand.ExecuteNonQueryCommand(MyErrMsg)
            MyCommand = Nothing
            If MyErrMsg.Count > 0 Then
                Throw New Exception(MyErrMsg.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {Me.AcClientSocketSyncID}{vbCrLf}{ex.Message}", "UpdateSynchronizeSettings", "", "")
            MyErrMsg.Add(ex.ToString)
            Me.ProcessLog = MyErrMsg
        End Try

        ' Same inversion as the saved flag. The interval changes only for a positive text-box
        ' value.
        Me.ProcessAutoRunEnabled = Not chkSyncAutoRunEnabled.Checked
        If Me.txtSyncAutoRunInMinute.EditValue > 0 Then Me.ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
    End Sub

    ''' <summary>
    ''' Shows ProcessLog for a Failed status and ProcessLogDetail otherwise, which is the success
    ''' text with elapsed time. The dialog is disposed when it closes.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        Using MyfrmProcessLog As New cli20020ProcessLog
            If Me.ProcessStatus = ProcessStatusEnum.Failed Then
                MyfrmProcessLog.mmLog.Text = Me.ProcessLog.Text
            Else
                MyfrmProcessLog.mmLog.Text = Me.ProcessLogDetail
            End If
            MyfrmProcessLog.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Ignores changes made while LoadSetting fills the box, and ignores non-positive values, so
    ''' neither reaches the server.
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
    ''' Has no effect when this control itself is disabled, so the two setting controls keep their
    ''' current state.
    ''' </summary>
    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
        If Me.Enabled Then
            Me.txtSyncAutoRunInMinute.Enabled = IsEnable
            Me.chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub

    ''' <summary>
    ''' Marshals the text change to the UI thread when called from the timer or a pool thread. A
    ''' disposed label is skipped, and exceptions are swallowed so a UI failure never ends a sync
    ''' run.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(param_Label As DevExpress.XtraEditors.LabelControl, ByVal strText As String)
        Try
            If param_Label.IsDisposed Then
            ElseIf param_Label.InvokeRequired Then
                param_Label.Invoke(Sub() param_Label.Text = strText)
            Else
                param_Label.Text = strText
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the text helper, for visibility.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(param_Label As DevExpress.XtraEditors.LabelControl, ByVal paramVisible As Boolean)
        Try
            If param_Label.IsDisposed Then
            ElseIf param_Label.InvokeRequired Then
                param_Label.Invoke(Sub() param_Label.Visible = paramVisible)
            Else
                param_Label.Visible = paramVisible
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, for the progress bar position. Any range error from the control is swallowed
    ''' too.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramPosition As Integer)
        Try
            If param_pbarMaster.IsDisposed Then
            ElseIf param_pbarMaster.InvokeRequired Then
                param_pbarMaster.Invoke(Sub() param_pbarMaster.Position = paramPosition)
            Else
                param_pbarMaster.Position = paramPosition
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramMaximum As Integer)
        Try
            If param_pbarMaster.IsDisposed Then
            ElseIf param_pbarMaster.InvokeRequired Then
                param_pbarMaster.Invoke(Sub() param_pbarMaster.Properties.Maximum = paramMaximum)
            Else
                param_pbarMaster.Properties.Maximum = paramMaximum
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Checks InvokeRequired on btnProcessState itself. All calls in this control pass that same
    ''' button.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(param_btnProcessState As DevExpress.XtraEditors.SimpleButton, ByVal param_ImageIndex As Integer)
        Try
            If param_btnProcessState.IsDisposed Then
            ElseIf btnProcessState.InvokeRequired Then
                param_btnProcessState.Invoke(Sub() param_btnProcessState.ImageIndex = param_ImageIndex)
            Else
                param_btnProcessState.ImageIndex = param_ImageIndex
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Touches only SimpleButtons sitting directly in gcMain whose names are btnUpdate,
    ''' btnDownloadAll, btnUpload or btnSynchronize. Controls nested deeper are not visited.
    ''' </summary>
    Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
        Try
            For Each ctrl As Control In Me.gcMain.Controls
                If TypeOf (ctrl) Is DevExpress.XtraEditors.SimpleButton AndAlso (ctrl.Name.Equals("btnUpdate") Or ctrl.Name.Equals("btnDownloadAll") Or ctrl.Name.Equals("btnUpload") Or ctrl.Name.Equals("btnSynchronize")) AndAlso Not ctrl.IsDisposed Then
                    If ctrl.InvokeRequired Then
                        ctrl.Invoke(Sub() ctrl.Enabled = paramEnabled)
                    Else
                        ctrl.Enabled = paramEnabled
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only a new ".syn" file starts processing, but the processing then covers every file in the
    ''' folder.
    ''' </summary>
    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As IO.FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        If e.Name.EndsWith(".syn") Then
            DoProcessBatchCommand()
        End If
    End Sub

    ''' <summary>
    ''' Hands each file in the command directory to the manager. A True result makes the task due at
    ''' once, so the next timer tick runs it.
    ''' </summary>
    Private Sub DoProcessBatchCommand()
        Dim BatchFolder As New IO.DirectoryInfo(FMySmartSyncFileManager.TargetSyncCommandDirectory)
        Dim files() As IO.FileInfo = BatchFolder.GetFiles
        For Each File As IO.FileInfo In files
            If FMySmartSyncFileManager.DoProcessBatchFile(File.FullName, File.Name) Then
                Me.ProcessNextRunTime = Now
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each of the four manual triggers calls its base method first, then shows image 3 as queued.
    ''' It waits on the shared semaphore and runs DoSyncTask off the UI thread. The release in
    ''' Finally frees the slot even if DoSyncTask throws.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            ' Shows the slot count and whether this instance is running. For example, "0/Y" means
            ' the slot is taken and this control is mid-run.
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        ' Awaiting the semaphore frees the UI thread while another instance's run holds the slot.
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as DoUploadNow, started from the base class's process trigger.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as DoUploadNow, started from the base class's download-all trigger.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as DoUploadNow, started from the base class's update trigger.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ' second methods for custom timer.
    Private Async Sub timer_Elapsed(sender As Object, e As EventArgs)

        ' Runs about once a second on a thread-pool thread. Each tick refreshes the countdown and
        ' slot labels, then queues a DoSyncTask call, which usually ends at its due check.
        If Me.DesignMode Then Exit Sub

        If Not Me.FEnabledSyncThreadToken Then Exit Sub
        Dim dtmDifference As TimeSpan
        Dim strText As String

        ' Negative once the run time has passed. For example, 90.4 seconds ahead shows "Running
        ' in: 90 sec", and 3 seconds overdue shows "Running in: -3 sec".
        dtmDifference = (Me.ProcessNextRunTime - Now)
        strText = $"Running in: {dtmDifference.TotalSeconds.ToString("n0")} sec"
        Me.InvokeIfRequired_Label(Me.lblCountDownToRun, strText)

        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If

        ' Ticks that start while a run holds the slot wait here. They then find the next run time
        ' pushed forward and exit quickly.
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Delegate type SetFormAccess uses to call itself back on the form's UI thread through Invoke.
    ''' </summary>
    Public Delegate Sub SetFormAccessCallBack(paramForm As cli00000)

End Class
