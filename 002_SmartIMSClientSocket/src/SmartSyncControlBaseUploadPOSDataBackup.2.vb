' Runs one scheduled sync task inside a DevExpress user control. A one-second timer counts down to
' ProcessNextRunTime and calls DoSyncTask, which checks the server login, runs BeforeProcess,
' StartProcess and AfterProcess in that order, and records the outcome on screen, in the file and
' DB logs, and through a stored procedure. The timer, the four DoXxxNow overrides and the handling
' of new .syn command files all lead to a run: the first two pass through one shared
' SemaphoreSlim, so the runs they start never overlap across instances, and the third sets
' ProcessNextRunTime so the next tick runs. LoadSetting reads the schedule from the shared
' dtSetting table, and edits to the interval or the check box write it back. Worker threads reach
' controls only through the InvokeIfRequired helpers.
Imports DevExpress.XtraEditors
Imports RemObjects.DataAbstract

Public Class SmartSyncControlBaseUploadPOSDataBackup

    ''' <summary>
    ''' One table shared by every instance. LoadSetting finds this instance's row with Rows.Find on
    ''' AcClientSocketSyncID, so the table needs a primary key on that column.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True only while LoadSetting runs. The interval editor's ValueChanged handler checks it, so
    ''' loading a value into the editor does not write it back to the database.
    ''' </summary>
    Private FLoadingSetting As Boolean = False

    ''' <summary>
    ''' Ticks every second on a thread-pool thread. DoSyncTask turns it off for the length of a run
    ''' and turns it back on in its Finally blocks.
    ''' </summary>
    Dim tmrMaster As Timers.Timer
    ''' <summary>
    ''' Supplies the directory that the command-file watcher observes and processes each command
    ''' file. It stays Nothing if creating it fails in Load.
    ''' </summary>
    Dim FMySmartSyncFileManager As SmartSyncFileManager

    ''' <summary>
    ''' The timer handler starts nothing while this is False, though the timer keeps ticking. Load
    ''' resets it to True.
    ''' </summary>
    Private FEnabledSyncThreadToken As Boolean = True
    Property EnabledSyncThreadToken As Boolean
        Get
            Return FEnabledSyncThreadToken
        End Get
        Set(value As Boolean)
            FEnabledSyncThreadToken = value
        End Set
    End Property

    ''' <summary>
    ''' Set at the start of each run that reaches the login check. It tags every log line of that
    ''' run so one run's entries can be grouped.
    ''' </summary>
    Private FSyncProcessBatchID As String
    ReadOnly Property SyncProcessBatchID As String
        Get
            Return FSyncProcessBatchID
        End Get
    End Property

    ''' <summary>
    ''' Lets SetFormAccess call itself again on the form's own thread.
    ''' </summary>
    Public Delegate Sub SetFormAccessCallBack(paramForm As cli00000)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Defaults: auto-run is off and the interval is 30 minutes until LoadSetting or the other
        ' constructor says otherwise.
        ProcessAutoRunEnabled = False
        ProcessAutoRunInMinute = 30
        FEnabledSyncThreadToken = True
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        ProcessAutoRunEnabled = AutoRunEnabled
        ProcessAutoRunInMinute = AutoRunInMinute
        FEnabledSyncThreadToken = True
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub SmartSyncControlBaseUploadPOSDataBackup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' In the designer no watcher or timer is started, so an open designer never runs a sync.
        If Not Me.DesignMode Then
            FEnabledSyncThreadToken = True
            Try
                ' If creating the file manager or setting the watcher path fails, the error is
                ' logged and the timer still starts.
                FMySmartSyncFileManager = New SmartSyncFileManager("POSDataBackup")
                ' The watcher is enabled only after its path is set. If the file manager cannot be
                ' created, it is never enabled and command files are ignored.
                With fsWatcherBatchCommand
                    .Path = FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With
            Catch oErr As Exception
                SmartFileLogger.Instance.WriteToLog($"Failed to start batch command watcher. Task: {AcClientSocketSyncID}{vbNewLine}{oErr.ToString}",
                                                    "Load")
            End Try
            ' The handler is attached after Enabled is set, which is harmless because the first
            ' Elapsed comes one second later.
            tmrMaster = New Timers.Timer(1000.0)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If
    End Sub

    Private Sub SetFormAccess(ByVal paramForm As cli00000)
        ' When called from a worker thread, it re-runs itself on the form's thread and does
        ' nothing there. When called on the UI thread, it does nothing at all.
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        End If
    End Sub

    Public Event ProcessFinalizedEvent As EventHandler

    ''' <summary>
    ''' Called about once a second by the timer and on demand by the DoXxxNow overrides. Most calls
    ''' only refresh the next-run label, because a run starts only once Now has reached
    ''' ProcessNextRunTime.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            ' A run may start when auto-run is on, or when ProcessTriggerMethod holds anything
            ' other than Auto. With auto-run off and an Auto trigger, the Else branch holds the
            ' next-run time at Now, so a later non-Auto trigger runs at once.
            If ProcessAutoRunEnabled Or ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                If Now >= Me.ProcessNextRunTime Then
                    ' Takes the first 8 characters of a new GUID's string form, which is its first
                    ' group of hex digits.
                    FSyncProcessBatchID = String.Format("{0}", Guid.NewGuid.ToString.Substring(0, 8))

                    Dim mySmartConnectionServerLib As New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL,
                                                                                   SmartConnectionLib.Instance.ServiceName,
                                                                                   SmartClientEmbeddedDB.Instance.LastUserName,
                                                                                   SmartClientEmbeddedDB.Instance.LastPassword,
                                                                                   SmartClientEmbeddedDB.Instance.LastDatabaseName)

                    SmartFileLogger.Instance.WriteToLog($"Task Init {AcClientSocketSyncID}", $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")

                    Dim lCheckConnectionIsOpen = SmartSQLClient.Instance.CheckConnectionIsOpen()

                    ' Both checks are already evaluated above. If either the server login or the
                    ' local SQL connection fails, the run is skipped and retried in 3 minutes.
                    If (mySmartConnectionServerLib.IsLoginSuccess And lCheckConnectionIsOpen) Then
                        SmartDBLogger.Instance.WriteToLog($"Task Init {AcClientSocketSyncID}",
                                                          $"Task: {AcClientSocketSyncID}",
                                                          AcClientSocketSyncID,
                                                          SyncProcessBatchID, False)

                        Try
                            ' ProcessNextRunTime is set here so the label shows a sensible time
                            ' during the run. It is recomputed after the run, and the Finally
                            ' block sets the final value. For example, with a 30-minute interval,
                            ' a run ending at 10:05 is next due at 10:35.
                            Me.ProcessIsRunning = True
                            ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                            ' Disables the action buttons so the user cannot start another run
                            ' while this one is in progress. The outer Finally re-enables them.
                            DoEnableButtons(False)
                            Try
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                                ' The log is reset before the steps run, so errors from a previous
                                ' run do not mark this run failed.
                                ProcessLogDetail = String.Empty
                                ProcessLog = New SmartAccErrMsgList
                                ' Stops timer ticks during the run. Ticks that already arrived
                                ' wait on the semaphore and, once this run is done, find the
                                ' next-run time in the future.
                                tmrMaster.Enabled = False
                                SetProcessStart("")

                                ' The three steps run in this order. Any entry they leave in
                                ' ProcessLog marks the run Failed below, even if none of them
                                ' threw.
                                Me.BeforeProcess()
                                Me.StartProcess()
                                Me.AfterProcess()

                                SetProcessEnd()
                                ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                                ' Image index 1 marks a failed run and 0 a successful one. Index 2
                                ' is set while the run is in progress, and index 3 is set by the
                                ' DoXxxNow overrides before they wait on the semaphore.
                                If ProcessLog.Count > 0 Then
                                    ProcessStatus = ProcessStatusEnum.Failed
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                    InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                    ProcessLogDetail = $"Failed. {vbNewLine}{ProcessLog.Text}"

                                    If ProcessLog.Text.Contains("Session could not be found") Or
                                        ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or
                                        ProcessLog.Text.Contains("The connection's current state is closed") Or
                                        ProcessLog.Text.Contains("Connection was closed") Then
                                    End If
                                Else
                                    ProcessStatus = ProcessStatusEnum.Success
                                    InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                                    ' Formats seconds with four decimals. For example, 2.5 seconds
                                    ' becomes "2.5000 secs".
                                    ProcessLogDetail = $"Success. Time Elapsed : {ProcessEndTime.Subtract(ProcessStartTime).TotalSeconds.ToString("0.0000 secs")}"
                                End If
                                SmartFileLogger.Instance.WriteToLog($"Task Completed {AcClientSocketSyncID}",
                                                                    $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")

                                SmartDBLogger.Instance.WriteToLog($"Task Completed {AcClientSocketSyncID}",
                                                                  $"Task: {AcClientSocketSyncID}",
                                                                  AcClientSocketSyncID,
                                                                  SyncProcessBatchID, True)

                            Catch oErr As Exception
                                InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                ProcessLog.Add(oErr.ToString)
                                ProcessLogDetail = $"Failed. {vbNewLine}{oErr.ToString}"
                                ProcessStatus = ProcessStatusEnum.Failed
                                InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID}, {oErr.Message}",
                                                                    $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")

                                SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {oErr.Message}",
                                                                  $"Task: {AcClientSocketSyncID}",
                                                                  AcClientSocketSyncID,
                                                                  SyncProcessBatchID, True)


                            Finally
                                ' Runs on success and on failure. After DoProcessFinalized, it
                                ' re-enables the timer, restarts the interval, and records the run
                                ' in the database.
                                DoProcessFinalized()
                                ProcessIsDownloadAll = False
                                tmrMaster.Enabled = True
                                ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                                Dim lErr As New SmartAccErrMsgList
                                Try
                                    ' Each placeholder carries a suffix after #, and SetParameter
                                    ' is called with the bare name. The command records the date,
                                    ' start and end times, status, trigger method and ProcessLog
                                    ' text of this run.
                                    Dim objcmd As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, " &
                                                               "@SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    objcmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                    objcmd.SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
                                    objcmd.SetParameter("SyncDate", Today)
                                    objcmd.SetParameter("SyncStartTime", ProcessStartTime)
                                    objcmd.SetParameter("SyncEndTime", ProcessEndTime)
                                    objcmd.SetParameter("SyncStatus", ProcessStatus.ToString)
                                    objcmd.SetParameter("SyncTriggerMethod", ProcessTriggerMethod.ToString)
                                    objcmd.SetParameter("SyncLog", ProcessLog.Text)
                                    ' Errors are collected into lErr rather than thrown. They are
                                    ' written to both logs, but the run's own status stays as it
                                    ' was.
                                    objcmd.ExecuteNonQueryCommand(lErr)
                                    If lErr.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID}, {lErr.Text}",
                                                                            $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {lErr.Text}",
                                                                          $"Task: {AcClientSocketSyncID}",
                                                                          AcClientSocketSyncID,
                                                                          SyncProcessBatchID, True)
                                    End If
                                Catch Ex As Exception
                                    lErr.Add(Ex.ToString)
                                    If lErr.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID}, {lErr.Text}",
                                                                            $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")
                                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {Ex.Message}",
                                                                          $"Task: {AcClientSocketSyncID}",
                                                                          AcClientSocketSyncID,
                                                                          SyncProcessBatchID, True)
                                    End If
                                    ' If recording the run throws, ProcessLog is replaced by the
                                    ' recording error. The log dialog then shows that error
                                    ' instead of the run's own messages.
                                    ProcessLog = lErr
                                End Try
                                ' Resets the trigger so the next timer-driven call again obeys
                                ' ProcessAutoRunEnabled.
                                ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try
                        Catch oErr As Exception

                            SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID}, {oErr.Message}",
                                                                $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")

                            SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - {oErr.Message}",
                                                              $"Task: {AcClientSocketSyncID}",
                                                              AcClientSocketSyncID,
                                                              SyncProcessBatchID, True)

                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                            Application.DoEvents()

                        Finally
                            ' Runs on every path once the login check passed. It clears the
                            ' running flags, re-enables the timer and buttons, and restarts the
                            ' interval from this moment.
                            ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            ProcessIsRunning = False
                            ProcessIsDownloadAll = False
                            InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                            tmrMaster.Enabled = True
                            DoEnableButtons(True)
                            AfterProcessFinalized()
                        End Try
                    Else
                        ' A failed login or connection is retried after 3 minutes, whatever the
                        ' configured interval is.
                        ProcessNextRunTime = Now.AddMinutes(3)

                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - Faild to connect to server. Retry again in 3 minutes. Next run: {ProcessNextRunTime.ToString}",
                                                            $"Task: {AcClientSocketSyncID} ({FSyncProcessBatchID})")

                        SmartDBLogger.Instance.WriteToLog($"Task Completed with Error {AcClientSocketSyncID} - Faild to connect to server. Retry again in 3 minutes. Next run: {ProcessNextRunTime.ToString}",
                                                          $"Task: {AcClientSocketSyncID}",
                                                          AcClientSocketSyncID,
                                                          SyncProcessBatchID, True)

                        InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                        Application.DoEvents()
                    End If
                Else
                    InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                    Application.DoEvents()
                End If
            Else
                ' Keeps the countdown at zero while auto-run is off, so the run starts as soon as
                ' a non-Auto trigger arrives.
                ProcessNextRunTime = Now
                InvokeIfRequired_Label(lblNextProcessTime, $"Next run: {ProcessNextRunTime.ToString}")
                Application.DoEvents()
            End If
        Finally
            ' Whatever path was taken, the timer ends up enabled, because the run turns it off
            ' for the length of a run.
            If Not tmrMaster.Enabled Then
                tmrMaster.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets this task's schedule from dtSetting and shows it in the two editors. If there is no
    ''' table, no rows or no matching row, the defaults below stay in force.
    ''' </summary>
    Sub LoadSetting()
        Dim lErr As New SmartAccErrMsgList
        Try
            FLoadingSetting = True
            ProcessAutoRunEnabled = False
            ' Default interval: 5 minutes for the Member and Stock tasks and 30 minutes for every
            ' other task. It applies only when no setting row overrides it.
            If AcClientSocketSyncID = "Member" Or AcClientSocketSyncID = "Stock" Then
                ProcessAutoRunInMinute = 5
            Else
                ProcessAutoRunInMinute = 30
            End If

            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

            If dtSetting IsNot Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    ' Rows.Find needs a primary key on dtSetting. Without one it throws, and the
                    ' Catch records the error in ProcessLog.
                    Dim oDRSetting As DataRow = dtSetting.Rows.Find(AcClientSocketSyncID)

                    If oDRSetting IsNot Nothing Then
                        ' Only the exact string "Y" turns auto-run on. Any other value, including
                        ' an empty value, leaves it off.
                        ProcessAutoRunEnabled = (oDRSetting("SyncAutoRunEnabled").ToString.Equals("Y"))
                        ' A null or non-numeric interval makes Convert.ToInt32 throw. The Catch
                        ' then logs the error, and the defaults stay.
                        ProcessAutoRunInMinute = Convert.ToInt32(oDRSetting("SyncAutoRunInMinute"))
                        chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                        txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    End If
                Else
                    chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                    txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {AcClientSocketSyncID}",
                                                        "LoadSetting")
                End If
            Else
                chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {AcClientSocketSyncID}",
                                                    "LoadSetting")

            End If
        Catch oErr As Exception
            SmartFileLogger.Instance.WriteToLog($"Error LoadSetting. Task: {AcClientSocketSyncID}",
                                                "LoadSetting")

            lErr.Add(oErr.ToString)
            ProcessLog = lErr
        Finally
            ' The first run time does not depend on the interval: 1 minute for CashSales, 3
            ' minutes for Member and Stock, and 5 minutes otherwise. So the tasks do not all start
            ' together after loading.
            FLoadingSetting = False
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
    ''' Saves the interval editor's value and the check box state for this task. The in-memory
    ''' schedule then takes the editor values even if the save failed, so the running schedule
    ''' always follows the screen.
    ''' </summary>
    Sub UpdateSynchronizeSettings()
        'Parse into ProcessAutoRunInMinute and ProcessAutoRunEnabled
        Dim lErr As New SmartAccErrMsgList
        Try
            Dim oCmd As SmartCommand
            oCmd = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            oCmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            oCmd.SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
            ' EditValue is passed as is. The ValueChanged handler calls this method only when the
            ' value is above zero.
            oCmd.SetParameter("SyncAutoRunInMinute", txtSyncAutoRunInMinute.EditValue)
            If chkSyncAutoRunEnabled.Checked Then
                oCmd.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                oCmd.SetParameter("SyncAutoRunEnabled", "N")
            End If
            oCmd.ExecuteNonQueryCommand(lErr)
            oCmd = Nothing
            If lErr.Count > 0 Then
                ' Turns the collected command errors into an exception, so they take the same
                ' logging path as any other failure.
                Throw New Exception(lErr.Text)
            End If
        Catch oErr As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {AcClientSocketSyncID}{vbNewLine}{oErr.Message}",
                                                "UpdateSynchronizeSettings")

            lErr.Add(oErr.ToString)
            ProcessLog = lErr
        End Try
        ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
        ' CInt converts the editor's value. Callers have already checked that it is above zero.
        ProcessAutoRunInMinute = CInt(txtSyncAutoRunInMinute.EditValue)
    End Sub

    ''' <summary>
    ''' Runs from the check box's Click handler and saves the inverse of Checked as read at that
    ''' moment. ProcessAutoRunEnabled gets that same inverse.
    ''' </summary>
    Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        'Parse into ProcessAutoRunInMinute and ProcessAutoRunEnabled
        Dim lErr As New SmartAccErrMsgList
        Try
            Dim oCmd As SmartCommand
            oCmd = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            oCmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            oCmd.SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
            ' Falls back to the current in-memory interval when the editor holds zero or less, so
            ' a non-positive interval is never saved.
            oCmd.SetParameter("SyncAutoRunInMinute", If(txtSyncAutoRunInMinute.EditValue > 0, txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
            If chkSyncAutoRunEnabled.Checked = False Then
                oCmd.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                oCmd.SetParameter("SyncAutoRunEnabled", "N")
            End If
            oCmd.ExecuteNonQueryCommand(lErr)
            oCmd = Nothing
            If lErr.Count > 0 Then
                Throw New Exception(lErr.Text)
            End If
        Catch oErr As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {AcClientSocketSyncID}{vbNewLine}{oErr.Message}",
                                                "UpdateSynchronizeSettings")
            lErr.Add(oErr.ToString)
            ProcessLog = lErr
        End Try
        ProcessAutoRunEnabled = Not chkSyncAutoRunEnabled.Checked
        ' A non-positive editor value leaves the interval unchanged.
        If txtSyncAutoRunInMinute.EditValue > 0 Then ProcessAutoRunInMinute = CInt(txtSyncAutoRunInMinute.EditValue)
    End Sub

    Private Sub btnProcessState_Click(ByVal sender As System.Object, e As EventArgs) Handles btnProcessState.Click
        Using LogForm As New cli20020ProcessLog
            ' A failed run shows the raw error list. Any other status shows the summary text, such
            ' as the elapsed time.
            If ProcessStatus = ProcessStatusEnum.Failed Then
                LogForm.mmLog.Text = ProcessLog.Text
            Else
                LogForm.mmLog.Text = ProcessLogDetail
            End If
            LogForm.ShowDialog()
        End Using
    End Sub

    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        ' Skipped while LoadSetting fills the editor, and for zero or negative values, so only
        ' user edits above zero are saved.
        If Not FLoadingSetting AndAlso txtSyncAutoRunInMinute.EditValue > 0 Then
            UpdateSynchronizeSettings()
        End If

    End Sub

    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub
    Sub SetSettingEnable(IsEnable As Boolean)
        ' When the whole control is disabled, the editors keep their current state.
        If Me.Enabled Then
            txtSyncAutoRunInMinute.Enabled = IsEnable
            chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub

    ''' <summary>
    ''' DoSyncTask runs on pool threads, so label updates are marshalled to the control's thread.
    ''' Disposed labels are skipped, and any exception is swallowed so a UI update cannot abort a
    ''' run.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(param_Label As LabelControl, strText As String)
        Try
            If Not param_Label.IsDisposed Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(Sub() param_Label.Text = strText)
                Else
                    param_Label.Text = strText
                End If
            End If
        Catch oErr As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Works like the text helper, but sets visibility, with the same disposal check and the same
    ''' swallowed exceptions.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(param_Label As LabelControl, paramVisible As Boolean)
        Try
            If Not param_Label.IsDisposed Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(Sub() param_Label.Visible = paramVisible)
                Else
                    param_Label.Visible = paramVisible
                End If
            End If
        Catch oErr As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets the progress bar's position on its own thread. Disposed bars are skipped.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As ProgressBarControl, paramPosition As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(Sub() param_pbarMaster.Position = paramPosition)
                Else
                    param_pbarMaster.Position = paramPosition
                End If
            End If
        Catch oErr As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets the progress bar's maximum on its own thread, with the same guards as the position
    ''' helper.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As ProgressBarControl, paramMaximum As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(Sub() param_pbarMaster.Properties.Maximum = paramMaximum)
                Else
                    param_pbarMaster.Properties.Maximum = paramMaximum
                End If
            End If
        Catch oErr As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets the state button's image index. The index values are listed in DoSyncTask.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(param_btnProcessState As SimpleButton, param_ImageIndex As Integer)
        Try
            If Not param_btnProcessState.IsDisposed Then
                If btnProcessState.InvokeRequired Then
                    param_btnProcessState.Invoke(Sub() param_btnProcessState.ImageIndex = param_ImageIndex)
                Else
                    param_btnProcessState.ImageIndex = param_ImageIndex
                End If
            End If
        Catch oErr As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Only SimpleButtons that are direct children of gcMain and carry one of these four names are
    ''' switched. Buttons nested deeper, or with other names, are not visited.
    ''' </summary>
    Protected Sub DoEnableButtons(paramEnabled As Boolean)
        Try
            For Each oControl As Control In gcMain.Controls
                If TypeOf oControl Is SimpleButton Then
                    If oControl.Name.Equals("btnUpdate") Or
                    oControl.Name.Equals("btnDownloadAll") Or
                    oControl.Name.Equals("btnUpload") Or
                    oControl.Name.Equals("btnSynchronize") Then
                        If Not oControl.IsDisposed Then
                            If oControl.InvokeRequired Then
                                oControl.Invoke(Sub() oControl.Enabled = paramEnabled)
                            Else
                                oControl.Enabled = paramEnabled
                            End If
                        End If
                    End If
                End If
            Next
        Catch oErr As Exception

        End Try
    End Sub
    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As IO.FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        ' Only a new .syn file starts processing, but it then processes every file in the
        ' directory, not just the new one.
        If e.Name.EndsWith(".syn") Then
            DoProcessBatchCommand()
        End If
    End Sub
    Private Sub DoProcessBatchCommand()
        Dim theDir As New IO.DirectoryInfo(FMySmartSyncFileManager.TargetSyncCommandDirectory)
        For Each fileInDir As IO.FileInfo In theDir.GetFiles
            ' When any command file reports success, ProcessNextRunTime becomes Now, so the next
            ' timer tick starts a run.
            If FMySmartSyncFileManager.DoProcessBatchFile(fileInDir.FullName, fileInDir.Name) Then
                ProcessNextRunTime = Now
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shared across all instances with a count of one. Every call to DoSyncTask shown here first
    ''' waits on it, so at most one run of any task of this class is in progress at a time.
    ''' </summary>
    Private Shared semaphoreSlim As Threading.SemaphoreSlim = New Threading.SemaphoreSlim(1, 1)

    ''' <summary>
    ''' Shows image 3 and the semaphore's free count with Y or N for ProcessIsRunning, then waits
    ''' its turn. For example, "0/Y" means another call holds the semaphore while a run is in
    ''' progress.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"Y"}")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"N"}")
        End If
        Await semaphoreSlim.WaitAsync
        Try
            ' DoSyncTask runs on a pool thread. ConfigureAwait(False) lets the Release in Finally
            ' run on any thread, which SemaphoreSlim allows.
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same queue-then-run path as DoUploadNow, after the base method runs.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"Y"}")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"N"}")
        End If
        Await semaphoreSlim.WaitAsync
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same queue-then-run path as DoUploadNow, after the base method runs.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"Y"}")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"N"}")
        End If
        Await semaphoreSlim.WaitAsync
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Same queue-then-run path as DoUploadNow, after the base method runs.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"Y"}")
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"N"}")
        End If
        Await semaphoreSlim.WaitAsync
        Try
            Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Each tick refreshes the countdown, then queues a DoSyncTask call behind the semaphore. That
    ''' call usually only refreshes labels, because the next run time has not yet been reached.
    ''' </summary>
    Private Async Sub timer_Elapsed(ByVal sender As Object, ByVal e As EventArgs)
        If Not Me.DesignMode AndAlso Me.FEnabledSyncThreadToken Then
            ' A negative span means the run is due or overdue. For example, with a next run at
            ' 10:35:00 and the time now 10:34:30, this is 30 seconds.
            Dim WaitTime As TimeSpan = ProcessNextRunTime - Now
            ' "n0" rounds to whole seconds with group separators. For example, 1234.6 becomes
            ' "1,235" under an English culture.
            Dim strText As String = String.Format("Running in: {0} sec", WaitTime.TotalSeconds.ToString("n0"))
            InvokeIfRequired_Label(lblCountDownToRun, strText)
            If ProcessIsRunning Then
                InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"Y"}")
            Else
                InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/{"N"}")
            End If
            ' While another call holds the semaphore, ticks queue here one behind another rather
            ' than being dropped.
            Await semaphoreSlim.WaitAsync
            Try
                Await Task.Run(Sub() DoSyncTask()).ConfigureAwait(False)
            Finally
                semaphoreSlim.Release()
            End Try
        End If
    End Sub

End Class
