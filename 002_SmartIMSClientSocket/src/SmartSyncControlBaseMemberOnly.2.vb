' Runs one synchronization task on a schedule inside a WinForms user control, with per-task
' settings read from a shared table and written back to the server. A one-second timer and four
' manual-trigger overrides all funnel into DoSyncTask through a semaphore shared by every
' instance, so only one task across these controls runs at a time. DoSyncTask checks the due time
' and both logins, runs BeforeProcess, StartProcess and AfterProcess, derives success or failure
' from the error list, and records the run. LoadSetting sets the interval and the first run time.
' UI updates go through the InvokeIfRequired helpers because the work runs on pool threads.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Public Class SmartSyncControlBaseMemberOnly
    Inherits SmartSyncControl


    ''' <summary>
    ''' Fires every second on a thread-pool thread. It is disabled while a run is in progress, and
    ''' DoSyncTask's Finally blocks switch it back on.
    ''' </summary>
    Private tmrMaster As Timers.Timer
    ''' <summary>
    ''' One table serves all instances. LoadSetting looks up this control's row with Rows.Find on
    ''' AcClientSocketSyncID, which needs a primary key on the table; without one, Find throws
    ''' MissingPrimaryKeyException.
    ''' </summary>
    Public Shared dtSetting As DataTable

    ''' <summary>
    ''' True only while LoadSetting copies values into the editors. This stops
    ''' txtSyncAutoRunInMinute_ValueChanged from writing those values straight back to the server.
    ''' </summary>
    Private FLoadingSetting As Boolean = False

    ''' <summary>
    ''' Auto-run starts disabled with a 30-minute interval. LoadSetting later replaces both values
    ''' from the settings table.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Me.ProcessAutoRunEnabled = False
        Me.ProcessAutoRunInMinute = 30

        FEnabledSyncThreadToken = True
    End Sub

    Public Sub New(ByVal AutoRunEnabled As Boolean, ByVal AutoRunInMinute As Integer)
        InitializeComponent()

        Me.ProcessAutoRunEnabled = AutoRunEnabled
        Me.ProcessAutoRunInMinute = AutoRunInMinute

        FEnabledSyncThreadToken = True
    End Sub

    ''' <summary>
    ''' Gate checked on each timer tick. When False, a tick skips both the countdown display and the
    ''' sync attempt. The constructors and the Load handler set it to True.
    ''' </summary>
    Private FEnabledSyncThreadToken As Boolean = True
    Public Property EnabledSyncThreadToken() As Boolean
        Get
            Return Me.FEnabledSyncThreadToken
        End Get
        Set(ByVal value As Boolean)
            Me.FEnabledSyncThreadToken = value
        End Set
    End Property

    ''' <summary>
    ''' Eight-character ID created at the start of each run that passes the due-time check. It ties
    ''' together the file and database log lines of one run.
    ''' </summary>
    Private FSyncProcessBatchID As String
    Public ReadOnly Property SyncProcessBatchID() As String
        Get
            Return FSyncProcessBatchID
        End Get
    End Property

    ''' <summary>
    ''' Shared across every instance with a single slot, so all controls of this class queue behind
    ''' one another. The status label shows CurrentCount: 1 when the slot is free and 0 while some
    ''' task holds it.
    ''' </summary>
    Private Shared semaphoreSlim As New Threading.SemaphoreSlim(1, 1)
    ''' <summary>
    ''' The timer is created only at run time, so the designer never starts sync work.
    ''' </summary>
    Private Sub SmartSyncControlBaseMemberOnly_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            FEnabledSyncThreadToken = True
            tmrMaster = New Timers.Timer(1 * 1000) '1 sec
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf Me.timer_Elapsed
        End If
    End Sub

    Public Delegate Sub SetFormAccessCallBack(paramForm As cli00000)

    ''' <summary>
    ''' When called from another thread, it re-invokes itself on the form's thread through the
    ''' delegate.
    ''' </summary>
    Private Sub SetFormAccess(paramForm As cli00000)
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        End If

    End Sub

#Region " Event ProcessFinalized "

    Public Event ProcessFinalizedEvent As EventHandler

#End Region

    ''' <summary>
    ''' Called on a thread-pool thread while the shared semaphore is held. It runs only when
    ''' auto-run is on or the current trigger is a manual one, and only once ProcessNextRunTime has
    ''' passed. Otherwise it only refreshes the label.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            ' With auto-run off and the trigger set to Auto, the Else branch pins the next run
            ' time to Now. Once auto-run is switched on, the next tick finds the run due and
            ' starts it at once.
            If Me.ProcessAutoRunEnabled Or Me.ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                ' Once the run is due, a new batch ID is taken from the first eight hex digits of
                ' a fresh GUID before anything is logged.
                If Now >= Me.ProcessNextRunTime Then
                    'Generate ProcessID
                    FSyncProcessBatchID = String.Format("{0}", Guid.NewGuid().ToString().Substring(0, 8))
                    ' Login is tested through both the server library and the local SQL
                    ' connection. Both must succeed, or the run is deferred by three minutes
                    ' instead of the full interval.
                    Dim sclSocket As New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Init {0}", AcClientSocketSyncID), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                    Dim DBLogin As Boolean = SmartSQLClient.Instance.CheckConnectionIsOpen()

                    If sclSocket.IsLoginSuccess And DBLogin Then
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Init {0}", AcClientSocketSyncID), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, SyncProcessBatchID, False)
                        Try
                            ' ProcessNextRunTime is pushed ahead before the work starts and again
                            ' after it, so the last assignment, in the outer Finally, decides the
                            ' schedule. Example: with a 30-minute interval and a run ending at
                            ' 10:02, the next run is 10:32.
                            Me.ProcessIsRunning = True
                            Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            ' Disables the four action buttons for the duration of the run. The
                            ' outer Finally turns them back on.
                            Me.DoEnableButtons(False)

                            Try
                                ' Image index 2 marks a running task. Index 0 (success) and 1
                                ' (failure) are set below, and index 3 is set when a manual
                                ' request is queued.
                                Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                                Me.ProcessLogDetail = String.Empty
                                ' A fresh error list is created for each run, so the status
                                ' decided below reflects only this run.
                                Me.ProcessLog = New SmartAccErrMsgList

                                ' Stops the timer while the process steps run. Both Finally blocks
                                ' of this method switch it back on.
                                tmrMaster.Enabled = False
                                Me.SetProcessStart("")

                                ' The three steps run in this order. SetProcessStart and
                                ' SetProcessEnd bracket them and supply the start and end times
                                ' used for the elapsed time and the log record.
                                Me.BeforeProcess()
                                Me.StartProcess()
                                Me.AfterProcess()

                                Me.SetProcessEnd()

                                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)

                                ' Any message in ProcessLog marks the run failed, even when no
                                ' exception escaped the steps.
                                If Me.ProcessLog.Count > 0 Then
                                    Me.ProcessStatus = ProcessStatusEnum.Failed
                                    Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                    Me.InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                    Me.ProcessLogDetail = String.Format("Failed. {0}{1}", vbNewLine, Me.ProcessLog.Text)

                                    'Session could not be found - Not Login Yet. Skip for now
                                    'No connection could be made because the target machine actively refused it. -Failed to connect. Skip for now
                                    'The connection's current state is closed. - Sql Server Timeout
                                    If (Me.ProcessLog.Text.Contains("Session could not be found") = True) Or
                                       (Me.ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") = True) Or
                                       (Me.ProcessLog.Text.Contains("The connection's current state is closed") = True) Or
                                       (Me.ProcessLog.Text.Contains("Connection was closed") = True) Then
                                    End If
                                Else
                                    Me.ProcessStatus = ProcessStatusEnum.Success
                                    Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                                    ' Elapsed seconds are ProcessEndTime minus ProcessStartTime.
                                    ' For example, a start at 10:00:00 and an end at 10:00:02.5
                                    ' give 2.5 seconds, shown with four decimals.
                                    Me.ProcessLogDetail = String.Format("Success. Time Elapsed : {0}", _
                                        Me.ProcessEndTime.Subtract(Me.ProcessStartTime).TotalSeconds.ToString("0.0000 secs"))
                                End If
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed {0}", AcClientSocketSyncID), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed {0}", AcClientSocketSyncID), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, FSyncProcessBatchID, True)

                            Catch ex As Exception
                                ' An exception from any step is added to ProcessLog as its full
                                ' ToString text, so the status button's dialog shows the stack
                                ' trace.
                                Me.InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                Me.ProcessLog.Add(ex.ToString)
                                Me.ProcessLogDetail = String.Format("Failed. {0}{1}", vbNewLine, ex)
                                Me.ProcessStatus = ProcessStatusEnum.Failed
                                Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, FSyncProcessBatchID, True)
                            Finally
                                ' Runs whether the steps succeeded or threw. The finalized hook
                                ' fires first, then the timer and schedule are reset, and finally
                                ' the run is recorded on the server.
                                Me.DoProcessFinalized()

                                'Reset
                                Me.ProcessIsDownloadAll = False
                                tmrMaster.Enabled = True
                                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)

                                Dim AccErrMsgList As New SmartAccErrMsgList
                                Try
                                    ' Records the socket, task, date, start and end times, status,
                                    ' trigger method and log text through the stored procedure. A
                                    ' failure of this write is logged but does not change
                                    ' ProcessStatus.
                                    Dim acComm As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    acComm.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                    acComm.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                                    acComm.SetParameter("SyncDate", Today)
                                    acComm.SetParameter("SyncStartTime", Me.ProcessStartTime)
                                    acComm.SetParameter("SyncEndTime", Me.ProcessEndTime)
                                    acComm.SetParameter("SyncStatus", Me.ProcessStatus.ToString)
                                    acComm.SetParameter("SyncTriggerMethod", Me.ProcessTriggerMethod.ToString)
                                    acComm.SetParameter("SyncLog", Me.ProcessLog.Text)
                                    acComm.ExecuteNonQueryCommand(AccErrMsgList)
                                    If AccErrMsgList.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, AccErrMsgList.Text), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, AccErrMsgList.Text), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, FSyncProcessBatchID, True)
                                    End If
                                Catch ex As Exception
                                    AccErrMsgList.Add(ex.ToString)
                                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, AccErrMsgList.Text), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                                    SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, FSyncProcessBatchID, True)
                                    ' If recording the run throws, ProcessLog is replaced by that
                                    ' error, so the status dialog shows it instead of the run's
                                    ' own messages.
                                    Me.ProcessLog = AccErrMsgList
                                End Try

                                ' The trigger goes back to Auto, so a manual request runs only
                                ' once and later ticks follow the automatic schedule.
                                Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try

                        Catch ex As Exception
                            ' Catches errors from the setup lines before the inner Try and from
                            ' the inner Finally. They are logged to file and database but are not
                            ' added to ProcessLog.
                            SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                            SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, FSyncProcessBatchID, True)

                            Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            Application.DoEvents()
                        Finally
                            ' Unconditional reset that leaves the control idle: the schedule is
                            ' advanced, the trigger set back to Auto, the running flag cleared,
                            ' the buttons enabled and the timer switched on, then
                            ' AfterProcessFinalized is called.
                            Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            Me.ProcessIsRunning = False
                            Me.ProcessIsDownloadAll = False
                            Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            tmrMaster.Enabled = True
                            Me.DoEnableButtons(True)
                            Me.AfterProcessFinalized()

                        End Try
                    Else
                        ' On a login or connection failure, the retry comes three minutes later
                        ' whatever the configured interval is. ProcessIsRunning and the buttons
                        ' are left as they were, and the log lines still carry the new batch ID.
                        Me.ProcessNextRunTime = Now.AddMinutes(3)
                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", Me.ProcessNextRunTime.ToString)), String.Format("Task: {0} ({1})", AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", Me.ProcessNextRunTime.ToString)), String.Format("Task: {0}", AcClientSocketSyncID), AcClientSocketSyncID, FSyncProcessBatchID, True)
                        Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                        Application.DoEvents()
                    End If
                Else
                    ' Not yet due, so only the label is refreshed.
                    Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                    Application.DoEvents()
                End If
            Else
                Me.ProcessNextRunTime = Now()
                Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                Application.DoEvents()
            End If
        Finally
            ' Ensures the timer is on again even if an exception escapes before the inner Finally
            ' runs, for example while building the server connection object.
            If tmrMaster.Enabled = False Then
                tmrMaster.Enabled = True
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets interval defaults per task, then overrides them and the editor values from this task's
    ''' row in dtSetting, and finally offsets the first run. FLoadingSetting stays True throughout,
    ''' so editor changes are not written back.
    ''' </summary>
    Public Sub LoadSetting()
        Dim acErrMsgList As New SmartAccErrMsgList
        Try
            FLoadingSetting = True
            Me.ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
            ' Default interval is 5 minutes for Member and Stock and 30 for every other task.
            ' These defaults apply when no matching row is found.
            If Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                Me.ProcessAutoRunInMinute = 5
            Else
                Me.ProcessAutoRunInMinute = 30
            End If
            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto

            If SmartSyncControlBaseMemberOnly.dtSetting IsNot Nothing Then
                If SmartSyncControlBaseMemberOnly.dtSetting.Rows.Count > 0 Then
                    Dim dr As DataRow = SmartSyncControlBaseMemberOnly.dtSetting.Rows.Find(Me.AcClientSocketSyncID)
                    ' When dtSetting has rows but none for this task, the editors are left
                    ' unchanged and the defaults above stay in force.
                    If dr IsNot Nothing Then
                        ' Only the exact string Y enables auto-run; any other stored value
                        ' disables it.
                        Me.ProcessAutoRunEnabled = dr.Item("SyncAutoRunEnabled").ToString().Equals("Y")
                        ' Convert.ToInt32 throws on DBNull or on a non-numeric value, and the
                        ' Catch below turns that into a ProcessLog entry.
                        Me.ProcessAutoRunInMinute = Convert.ToInt32(dr.Item("SyncAutoRunInMinute"))
                        Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                        Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    End If
                Else
                    Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                    Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", AcClientSocketSyncID), "LoadSetting", "", "")
                End If
            Else
                Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", AcClientSocketSyncID), "LoadSetting", "", "")
            End If
        Catch ex As Exception
            ' A load error replaces whatever ProcessLog held, so it shows in the status dialog.
            SmartFileLogger.Instance.WriteToLog(String.Format("Error LoadSetting. Task: {0}", AcClientSocketSyncID), "LoadSetting", "", "")
            acErrMsgList.Add(ex.ToString)
            Me.ProcessLog = acErrMsgList
        Finally
            FLoadingSetting = False
            ' Sets the first run after loading: CashSales after 1 minute, Member and Stock after
            ' 3, all others after 5. This spreads out the first runs of tasks loaded together.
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
    ''' Writes the current editor values to the server, then copies them into ProcessAutoRunEnabled
    ''' and ProcessAutoRunInMinute whether or not the write succeeded. A failed write is logged and
    ''' placed in ProcessLog.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim acErrMsgList As New SmartAccErrMsgList
        Try
            Dim acComm As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            acComm.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            acComm.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            acComm.SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
            If Me.chkSyncAutoRunEnabled.Checked = True Then
                acComm.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                acComm.SetParameter("SyncAutoRunEnabled", "N")
            End If
            acComm.ExecuteNonQueryCommand(acErrMsgList)
            acComm = Nothing
            ' Errors returned in the list are rethrown, so one Catch handles both returned errors
            ' and thrown exceptions.
            If acErrMsgList.Count > 0 Then
                Throw New Exception(acErrMsgList.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", AcClientSocketSyncID, vbNewLine, ex.Message), "UpdateSynchronizeSettings", "", "")
            acErrMsgList.Add(ex.ToString)
            Me.ProcessLog = acErrMsgList
        End Try

        Me.ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
        ' CInt converts the editor value; for example, 15 gives a 15-minute interval. It takes
        ' effect the next time ProcessNextRunTime is assigned.
        Me.ProcessAutoRunInMinute = CInt(Me.txtSyncAutoRunInMinute.EditValue)

    End Sub
    ''' <summary>
    ''' Same write as UpdateSynchronizeSettings, but for the checkbox Click. It treats the current
    ''' Checked value as the state before the click: it stores Y when the box reads unchecked and
    ''' sets ProcessAutoRunEnabled to the negation of Checked.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()

        Dim acErrMsgList As New SmartAccErrMsgList

        Try
            Dim acComm As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            acComm.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            acComm.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            ' A non-positive editor value is replaced by the current ProcessAutoRunInMinute. For
            ' example, 0 in the editor with a 30-minute interval stores 30.
            acComm.SetParameter("SyncAutoRunInMinute", If(Me.txtSyncAutoRunInMinute.EditValue > 0, Me.txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
            If Me.chkSyncAutoRunEnabled.Checked = False Then
                acComm.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                acComm.SetParameter("SyncAutoRunEnabled", "N")
            End If
            acComm.ExecuteNonQueryCommand(acErrMsgList)
            acComm = Nothing
            If acErrMsgList.Count > 0 Then
                Throw New Exception(acErrMsgList.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", AcClientSocketSyncID, vbNewLine, ex.Message), "UpdateSynchronizeSettings", "", "")
            acErrMsgList.Add(ex.ToString)
            Me.ProcessLog = acErrMsgList
        End Try
        Me.ProcessAutoRunEnabled = Not chkSyncAutoRunEnabled.Checked
        ' The interval changes only for a positive editor value; otherwise the previous interval
        ' stays.
        If Me.txtSyncAutoRunInMinute.EditValue > 0 Then Me.ProcessAutoRunInMinute = CInt(Me.txtSyncAutoRunInMinute.EditValue)
    End Sub

    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        ' Shows the error list after a failed run. Otherwise it shows the detail text: the success
        ' message with elapsed time, or empty while a run is in progress.
        Using f As New cli20020ProcessLog()
            If Me.ProcessStatus = ProcessStatusEnum.Failed Then
                f.mmLog.Text = Me.ProcessLog.Text
            Else
                f.mmLog.Text = Me.ProcessLogDetail
            End If
            f.ShowDialog()
        End Using
    End Sub

    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        ' Ignored while LoadSetting fills the editors. Zero or negative values are not persisted.
        If Not FLoadingSetting Then
            If Me.txtSyncAutoRunInMinute.EditValue > 0 Then
                UpdateSynchronizeSettings()
            End If
        End If
    End Sub

    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub

    Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
        ' Has no effect while the control itself is disabled.
        If Me.Enabled Then
            Me.txtSyncAutoRunInMinute.Enabled = IsEnable
            Me.chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub

    Private Sub chkSyncAutoRunEnabled_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles chkSyncAutoRunEnabled.KeyDown
        ' Space is swallowed so the keyboard cannot toggle the box. The mouse click, which
        ' persists the change, is left as the way to change it.
        If e.KeyCode = Keys.Space Then
            e.Handled = True
        End If
    End Sub

#Region "Different Thread Access"

    ''' <summary>
    ''' Each helper in this region skips disposed controls, marshals to the UI thread with a
    ''' synchronous Invoke when needed, and swallows any exception, so calls from the timer thread
    ''' do not propagate errors.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(ByVal param_Label As LabelControl, ByVal strText As String)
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

    Protected Sub InvokeIfRequired_Label_Visible(ByVal param_Label As LabelControl, paramVisible As Boolean)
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

    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(ByVal param_pbarMaster As ProgressBarControl, ByVal paramPosition As Integer)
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

    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(ByVal param_pbarMaster As ProgressBarControl, ByVal paramMaximum As Integer)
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

    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(ByVal param_btnProcessState As SimpleButton, ByVal param_ImageIndex As Integer)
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
    ''' Touches only direct children of gcMain that are SimpleButtons named btnUpdate,
    ''' btnDownloadAll, btnUpload or btnSynchronize. Other controls keep their state.
    ''' </summary>
    Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
        Try
            For Each c1 As Control In gcMain.Controls
                If TypeOf c1 Is SimpleButton Then
                    If (c1.Name.Equals("btnUpdate") Or c1.Name.Equals("btnDownloadAll") Or c1.Name.Equals("btnUpload") Or c1.Name.Equals("btnSynchronize")) AndAlso Not c1.IsDisposed Then
                        If c1.InvokeRequired Then
                            c1.Invoke(New MethodInvoker(Sub() c1.Enabled =
                                paramEnabled))
                        Else
                            c1.Enabled =
                                paramEnabled
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' permit error pass here
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Each manual trigger calls the base method first and sets image index 3. It then shows the
    ''' semaphore count with Y or N for whether this control is running, waits its turn on the
    ''' shared semaphore, and runs DoSyncTask on the thread pool.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            ' ConfigureAwait(False) lets Release run on a pool thread, which SemaphoreSlim allows
            ' because it has no thread affinity.
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            ' Releasing in Finally frees the slot even when DoSyncTask throws, so other controls
            ' are not left waiting.
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as DoUploadNow: base call, image index 3, semaphore label, then DoSyncTask
    ''' under the shared semaphore.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as DoUploadNow. ProcessIsDownloadAll is reset to False when the run finishes.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as DoUploadNow, started from the update action.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "Y"))
        Else
            Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "N"))
        End If
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Runs every second. It updates the countdown, then competes for the semaphore and calls
    ''' DoSyncTask, which returns quickly when the run is not due. Ticks that arrive while another
    ''' task holds the semaphore wait in line.
    ''' </summary>
    Private Async Sub timer_Elapsed(sender As Object, e As EventArgs)
        If Not Me.DesignMode Then
            If Me.FEnabledSyncThreadToken Then
                ' Countdown example: a next run at 10:05:00 seen at 10:04:30 gives "Running in: 30
                ' sec". Once the run is overdue, the value goes negative, and the n0 format adds
                ' group separators to large values, such as 1,800 for a 30-minute wait.
                Dim struRunningTime As TimeSpan = Me.ProcessNextRunTime - Now
                Dim strText As String = String.Format("Running in: {0} sec", struRunningTime.TotalSeconds.ToString("n0"))

                Me.InvokeIfRequired_Label(lblCountDownToRun, strText)
                If Me.ProcessIsRunning Then
                    Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "Y"))
                Else
                    Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseMemberOnly.semaphoreSlim.CurrentCount.ToString, "N"))
                End If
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
