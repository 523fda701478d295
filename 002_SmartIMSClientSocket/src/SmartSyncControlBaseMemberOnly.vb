' Runs one named sync task ("Member", "Stock", "CashSales" or another AcClientSocketSyncID) on a
' schedule and on demand, and keeps its on-screen status current. A one-second timer and the four
' manual Do*Now overrides all queue on a single Shared SemaphoreSlim and then run DoSyncTask on a
' pool thread, so only one DoSyncTask runs at a time across every instance of this control.
' DoSyncTask decides from ProcessNextRunTime whether a run is due, logs in, runs the
' Before/Start/After steps and writes the outcome through a stored procedure. LoadSetting reads
' the schedule from the Shared dtSetting table, and the two Update methods write edits back. The
' InvokeIfRequired helpers move every UI update onto the control's thread.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Public Class SmartSyncControlBaseMemberOnly
    Inherits SmartSyncControl

    ''' <summary>
    ''' Shared by every instance. It must be filled, with AcClientSocketSyncID as its primary key,
    ''' before LoadSetting is called, because Rows.Find needs a primary key.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True only while LoadSetting runs, so that filling the editors does not trigger
    ''' txtSyncAutoRunInMinute_ValueChanged and save the values straight back to the server.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    ''' <summary>
    ''' Created in the Load handler. DoSyncTask and its outer Finally switch it on and off, so Load
    ''' has to have run before any sync starts.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer
    ''' <summary>
    ''' When False, timer ticks return at once, which stops both the countdown and timed runs.
    ''' Manual Do*Now calls do not check it.
    ''' </summary>
    Private FEnabledSyncThreadToken As Boolean = True
    ''' <summary>
    ''' Set to a fresh eight-character value on each DoSyncTask pass that gets past the schedule
    ''' check, and written into every log line of that pass so the lines can be matched up.
    ''' </summary>
    Private FSyncProcessBatchID As String
    ''' <summary>
    ''' Holds one slot and is Shared, so timer ticks and manual requests from all instances queue
    ''' one behind another. A waiter that gets through after a run usually skips, because
    ''' ProcessNextRunTime has been pushed forward.
    ''' </summary>
    Private Shared taskSemaphore As SemaphoreSlim = New SemaphoreSlim(1, 1)

    Public Property EnabledSyncThreadToken As Boolean
      Get
        Return FEnabledSyncThreadToken
      End Get
      Set(value As Boolean)
        FEnabledSyncThreadToken = value
      End Set
    End Property
    ''' <summary>
    ''' Exposes the batch value for the DB log calls. It keeps the value of the last pass that got
    ''' past the schedule check.
    ''' </summary>
    Public ReadOnly Property SyncProcessBatchID As String
      Get
        Return FSyncProcessBatchID
      End Get
    End Property
    ''' <summary>
    ''' Defaults are auto-run off with a 30-minute interval. LoadSetting later replaces both.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ProcessAutoRunEnabled = False
        ProcessAutoRunInMinute = 30
        FEnabledSyncThreadToken = True

    End Sub
    Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ProcessAutoRunEnabled = AutoRunEnabled
        ProcessAutoRunInMinute = AutoRunInMinute
        FEnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' Starts the timer only at run time. The designer host never gets ticks.
    ''' </summary>
    Private Sub SmartSyncControlBaseMemberOnly_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            Me.FEnabledSyncThreadToken = True

            ' Timer interval is 1000 ms. System.Timers.Timer raises Elapsed on a pool thread,
            ' which is why the UI helpers below marshal their calls.
            tmrMaster = New System.Timers.Timer(1000.0)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf Me.timer_Elapsed

        End If
    End Sub

    Public Delegate Sub SetFormAccessCallBack(ByVal paramForm As cli00000)
    ''' <summary>
    ''' Moves the call onto the form's thread by calling itself again through the delegate when
    ''' called from another thread.
    ''' </summary>
    Private Sub SetFormAccess(ByVal paramForm As cli00000)
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        Else

        End If
    End Sub

    ''' <summary>
    ''' Raised from DoProcessFinalized after every run that passed the login check, whether it
    ''' succeeded or failed. It is not raised on skipped passes or failed logins.
    ''' </summary>
    Public Event ProcessFinalizedEvent As EventHandler


    Public Overrides Sub DoProcessFinalized()

        MyBase.DoProcessFinalized()

        RaiseEvent ProcessFinalizedEvent(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Runs on a pool thread, entered only while taskSemaphore is held. It returns early through
    ''' SkipProcess when no run is due, retries in three minutes when login fails, and otherwise
    ''' runs the steps and records the result. Manual triggers go through the same
    ''' ProcessNextRunTime check as timed ones.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            ' Manual triggers (any trigger method other than Auto) and enabled auto-runs wait
            ' until ProcessNextRunTime. With auto-run off and an Auto trigger, the next run time
            ' is pinned to Now. The countdown then reads 0, and if auto-run is switched on later,
            ' the next tick runs at once.
            If (ProcessAutoRunEnabled Or ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto) Then
                If Now < ProcessNextRunTime Then GoTo SkipProcess
            Else
                ProcessNextRunTime = Now
                GoTo SkipProcess
            End If
            ' Takes the first eight characters of a new GUID string, which are hex digits before
            ' its first hyphen. It is set before the login check, so the retry log lines also
            ' carry it.
            FSyncProcessBatchID = String.Format("{0}", Guid.NewGuid.ToString.Substring(0, 8))
            Dim c As New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL, SmartConnectionLib.Instance.ServiceName, _
                                             SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
            SmartFileLogger.Instance.WriteToLog(String.Format("Task Init {0}", Me.AcClientSocketSyncID), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID))

            ' Both the server login and the local SQL connection must be up. Otherwise the pass
            ' takes the three-minute retry branch below.
            Dim sqlConnIsOpen As Boolean = SmartSQLClient.Instance.CheckConnectionIsOpen()
            If (c.IsLoginSuccess And sqlConnIsOpen) Then
                SmartDBLogger.Instance.WriteToLog(String.Format("Task Init {0}", Me.AcClientSocketSyncID), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID)
                Try
                    ProcessIsRunning = True
                    ' Set ahead of the run so the label shows a future time while steps execute.
                    ' It is reset again after the run, so the final interval counts from when the
                    ' run ended.
                    ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                    InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                    ' Greys out the four action buttons for the length of the run. The outer
                    ' Finally turns them back on.
                    DoEnableButtons(False)
                    Try
                        ' Image index 3 marks a queued manual request, 2 a running pass, 0 success
                        ' and 1 failure.
                        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                        ' Clears both logs so the result reflects only this pass.
                        ProcessLogDetail = String.Empty
                        ProcessLog = New SmartAccErrMsgList
                        ' Stops new ticks while the steps run. Both Finally blocks switch it back
                        ' on.
                        tmrMaster.Enabled = False
                        ' These five calls must stay in this order. SetProcessStart and
                        ' SetProcessEnd bracket the steps, and ProcessStartTime and ProcessEndTime
                        ' feed the elapsed time and the stored procedure.
                        SetProcessStart()
                        BeforeProcess()
                        StartProcess()
                        AfterProcess()
                        SetProcessEnd()
                        ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                        ' Steps can report errors by adding to ProcessLog without throwing. Any
                        ' entry marks the run Failed even though no exception reached here.
                        If ProcessLog.Count > 0 Then
                            ProcessStatus = ProcessStatusEnum.Failed
                            InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                            InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                            ProcessLogDetail = String.Format("Failed. {0}{1}", vbNewLine, ProcessLog.Text)
                            If ProcessLog.Text.Contains("Session could not be found") Or ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or ProcessLog.Text.Contains("The connection's current state is closed") Or ProcessLog.Text.Contains("Connection was closed") Then
                            End If
                        Else
                            ProcessStatus = ProcessStatusEnum.Success
                            InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                            ' For example, a 2.5 second run is shown as "Success. Time Elapsed :
                            ' 2.5000 secs".
                            ProcessLogDetail = String.Format("Success. Time Elapsed : {0}", ProcessEndTime.Subtract(ProcessStartTime).TotalSeconds.ToString("0.0000 secs"))
                        End If
                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed {0}", Me.AcClientSocketSyncID), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID))
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed {0}", Me.AcClientSocketSyncID), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                    Catch ex As Exception
                        InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                        ProcessLog.Add(ex.ToString)
                        ProcessLogDetail = String.Format("Failed. {0}{1}", vbNewLine, ex)
                        ProcessStatus = ProcessStatusEnum.Failed
                        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID))
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                    Finally
                        ' Runs on success and on failure. It raises ProcessFinalizedEvent, then
                        ' saves the run record.
                        DoProcessFinalized()
                        ' Clears the download-all flag so the next pass is a normal one unless a
                        ' download is requested again.
                        ProcessIsDownloadAll = False
                        tmrMaster.Enabled = True
                        ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                        Dim errMsgs As SmartAccErrMsgList = New SmartAccErrMsgList

                        Try
                            ' Saves this run's socket, task, date, start and end times, status
                            ' name (from the enum, e.g. "Success"), trigger method name and log
                            ' text.
                            Dim cmd As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                            With cmd
                                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                                .SetParameter("SyncDate", Today)
                                .SetParameter("SyncStartTime", ProcessStartTime)
                                .SetParameter("SyncEndTime", ProcessEndTime)
                                .SetParameter("SyncStatus", ProcessStatus.ToString)
                                .SetParameter("SyncTriggerMethod", ProcessTriggerMethod.ToString)
                                .SetParameter("SyncLog", ProcessLog.Text)
                                .ExecuteNonQueryCommand(errMsgs)
                            End With
                            ' A failed save is logged only. It does not change ProcessStatus.
                            If errMsgs.Count > 0 Then
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, errMsgs.Text), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID))
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, errMsgs.Text), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                            End If
                        Catch ex As Exception
                            errMsgs.Add(ex.ToString)
                            SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, errMsgs.Text), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID))
                            SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                            ' When saving throws, ProcessLog is replaced by the save error. A
                            ' failed run's dialog then shows that error instead of the step
                            ' errors.
                            ProcessLog = errMsgs
                        Finally
                        End Try
                        ' Resets the trigger so later timer ticks count as automatic runs.
                        ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                    End Try
                Catch ex As Exception
                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID))
                    SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                    InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                    System.Windows.Forms.Application.DoEvents()
                Finally
                    ' Final schedule: with a 30-minute interval and a run ending at 10:00, the
                    ' next run is due at 10:30.
                    ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                    ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                    ProcessIsRunning = False
                    ProcessIsDownloadAll = False
                    InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                    tmrMaster.Enabled = True
                    DoEnableButtons(True)
                    ' Called last, after the buttons are back on and the timer is running again.
                    AfterProcessFinalized()
                End Try

            Else
                ' A failed login or closed SQL connection waits a fixed three minutes, not the
                ' configured interval.
                ProcessNextRunTime = Now.AddMinutes(3)
                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", ProcessNextRunTime.ToString)), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID))
                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", ProcessNextRunTime.ToString)), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
                System.Windows.Forms.Application.DoEvents()
            End If
            ' Leaves without reaching SkipProcess. The outer Finally still runs.
            Exit Sub
' Reached from either early GoTo. It only refreshes the next-run label.
SkipProcess:
            InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", ProcessNextRunTime.ToString))
            System.Windows.Forms.Application.DoEvents()
        Finally
            ' Makes sure every path, including skips and exceptions, leaves the timer running.
            If tmrMaster.Enabled = False Then tmrMaster.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Resets the schedule to defaults (auto-run off; 5 minutes for "Member" and "Stock", 30 for
    ''' others), then takes the values from this task's row in dtSetting if one exists. The first
    ''' run is staggered by task in the Finally.
    ''' </summary>
    Public Sub LoadSetting()
        Dim errMsgs As SmartAccErrMsgList = New SmartAccErrMsgList
        Try
            FLoadingSetting = True
            ProcessAutoRunEnabled = False
            ' The Or compares both sides. The ID must match exactly, case included.
            If Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                ProcessAutoRunInMinute = 5
            Else
                ProcessAutoRunInMinute = 30
            End If
            ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
            If dtSetting IsNot Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    Dim dr As DataRow
                    ' Rows.Find throws when dtSetting has no primary key, and Convert.ToInt32
                    ' throws on a DBNull interval. Both are caught below, leaving the defaults in
                    ' memory.
                    dr = dtSetting.Rows.Find(Me.AcClientSocketSyncID)
                    If dr IsNot Nothing Then
                        ' Only an exact "Y" turns auto-run on. Any other value, including "y" or
                        ' an empty cell, leaves it off.
                        ProcessAutoRunEnabled = (dr.Item("SyncAutoRunEnabled").ToString.Equals("Y"))
                        ProcessAutoRunInMinute = Convert.ToInt32(dr.Item("SyncAutoRunInMinute"))
                        Me.chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                        Me.txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    End If
                Else
                    Me.chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                    Me.txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting")
                End If
            Else
                Me.chkSyncAutoRunEnabled.Checked = ProcessAutoRunEnabled
                Me.txtSyncAutoRunInMinute.EditValue = ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting")
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Error LoadSetting. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting")
            errMsgs.Add(ex.ToString)
            ' Puts the load error into ProcessLog so it shows in the status dialog.
            ProcessLog = errMsgs
        Finally
            FLoadingSetting = False
            ' First-run delay after loading: "CashSales" 1 minute, "Member" and "Stock" 3 minutes,
            ' all others 5 minutes. The delay applies even when loading failed.
            If Me.AcClientSocketSyncID = "CashSales" Then
                ProcessNextRunTime = Now.AddMinutes(1)
            ElseIf Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                ProcessNextRunTime = Now.AddMinutes(3)
            Else
                ProcessNextRunTime = Now.AddMinutes(5)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves the editors' current values for this task through the stored procedure. The in-memory
    ''' schedule is updated from the editors even when the save fails.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim errMsgs As SmartAccErrMsgList = New SmartAccErrMsgList
        Try
            Dim CMD As SmartCommand = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            With CMD
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                .SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
                If Me.chkSyncAutoRunEnabled.Checked Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If
                .ExecuteNonQueryCommand(errMsgs)
            End With
            If errMsgs.Count > 0 Then
                ' Turns reported command errors into an exception so one Catch handles both error
                ' sources.
                Throw New Exception(errMsgs.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbNewLine, ex.Message), "UpdateSynchronizeSettings")
            errMsgs.Add(ex.ToString)
            ProcessLog = errMsgs
        End Try
        ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
        ' CType converts EditValue to an Integer. A non-numeric value would throw here, outside
        ' the Try.
        ProcessAutoRunInMinute = CType(Me.txtSyncAutoRunInMinute.EditValue, Integer)
    End Sub

    ''' <summary>
    ''' Called from the checkbox Click handler. It saves and applies the opposite of the box's
    ''' current Checked value: unchecked sends "Y" and sets ProcessAutoRunEnabled to True.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim errMsgs As SmartAccErrMsgList = New SmartAccErrMsgList
        Try
            Dim CMD As SmartCommand = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            With CMD
                .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                ' A non-positive editor value is not sent. For example, 0 in the editor sends the
                ' current ProcessAutoRunInMinute, such as 30.
                .SetParameter("SyncAutoRunInMinute", If(Me.txtSyncAutoRunInMinute.EditValue > 0, Me.txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
                If Me.chkSyncAutoRunEnabled.Checked = False Then
                    .SetParameter("SyncAutoRunEnabled", "Y")
                Else
                    .SetParameter("SyncAutoRunEnabled", "N")
                End If
                .ExecuteNonQueryCommand(errMsgs)
            End With
            If errMsgs.Count > 0 Then
                Throw New Exception(errMsgs.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbNewLine, ex.Message), "UpdateSynchronizeSettings")
            errMsgs.Add(ex.ToString)
            ProcessLog = errMsgs
        End Try
        ProcessAutoRunEnabled = Not Me.chkSyncAutoRunEnabled.Checked
        ' Keeps the current interval unless the editor holds a positive value.
        If Me.txtSyncAutoRunInMinute.EditValue > 0 Then ProcessAutoRunInMinute = CType(Me.txtSyncAutoRunInMinute.EditValue, Integer)
    End Sub

    ''' <summary>
    ''' A failed run shows the raw ProcessLog text. Any other status shows ProcessLogDetail, such as
    ''' the elapsed-time line.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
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
    ''' Saves only user edits with a positive value. LoadSetting's own writes are skipped through
    ''' FLoadingSetting.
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
    ''' Ignored when the whole control is disabled, so the editors keep their state until it is
    ''' enabled again.
    ''' </summary>
    Public Sub SetSettingEnable(IsEnable As Boolean)

        If Me.Enabled Then
            Me.txtSyncAutoRunInMinute.Enabled = IsEnable
            Me.chkSyncAutoRunEnabled.Enabled = IsEnable
        End If

    End Sub

    ''' <summary>
    ''' Sets the label text on the label's own thread. Disposed labels are skipped, and exceptions
    ''' are swallowed so a closing form cannot break a sync. Invoke waits until the UI thread has
    ''' applied the text.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(param_Label As LabelControl, strText As String)
        Try
            If Not param_Label.IsDisposed Then

                If param_Label.InvokeRequired Then
                    param_Label.Invoke(New Action(Sub() param_Label.Text = strText))
                Else
                    param_Label.Text = strText
                End If

            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as InvokeIfRequired_Label, but for Visible.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(param_Label As LabelControl, paramVisible As Boolean)
        Try
            If Not param_Label.IsDisposed Then

                If param_Label.InvokeRequired Then
                    param_Label.Invoke(New Action(Sub() param_Label.Visible = paramVisible))
                Else
                    param_Label.Visible = paramVisible
                End If

            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern for the progress bar position. Nothing in this class calls it or the Maximum
    ''' setter, so derived controls can use them.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As ProgressBarControl, paramPosition As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(New Action(Sub() param_pbarMaster.Position = paramPosition))
                Else
                    param_pbarMaster.Position = paramPosition
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As ProgressBarControl, paramMaximum As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(New Action(Sub() param_pbarMaster.Properties.Maximum = paramMaximum))
                Else
                    param_pbarMaster.Properties.Maximum = paramMaximum
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Updates the status button image across threads. The meaning of each index is set by
    ''' DoSyncTask and the Do*Now overrides.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(param_btnProcessState As SimpleButton, param_ImageIndex As Integer)
        Try
            If Not param_btnProcessState.IsDisposed Then
                If btnProcessState.InvokeRequired Then
                    param_btnProcessState.Invoke(New Action(Sub() param_btnProcessState.ImageIndex = param_ImageIndex))
                Else
                    param_btnProcessState.ImageIndex = param_ImageIndex
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks only at direct children of gcMain. Buttons nested inside other containers, or with
    ''' names other than these four, are left alone.
    ''' </summary>
    Protected Sub DoEnableButtons(paramEnabled As Boolean)
        Try
            For Each ctrl As Control In gcMain.Controls
                If TypeOf ctrl Is SimpleButton Then
                    If ctrl.Name.Equals("btnUpdate") Or ctrl.Name.Equals("btnDownloadAll") Or ctrl.Name.Equals("btnUpload") Or ctrl.Name.Equals("btnSynchronize") Then
                        If Not ctrl.IsDisposed Then
                            If ctrl.InvokeRequired Then
                                ctrl.Invoke(New Action(Sub() ctrl.Enabled = paramEnabled))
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

    ''' <summary>
    ''' Marks the request as queued, then shows the semaphore count and whether a run is in
    ''' progress: "1/N" means free and idle, "0/Y" means a run holds the slot. It then waits for the
    ''' slot and runs DoSyncTask off the UI thread.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)

        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "N"))
        End If
        Await taskSemaphore.WaitAsync()

        Try
            ' Because of ConfigureAwait(False), the release in Finally may run on a pool thread,
            ' which SemaphoreSlim allows.
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            ' Release the lock so that another thread can be executed
            taskSemaphore.Release()
        End Try

    End Sub

    ''' <summary>
    ''' Same queue-and-run sequence as DoUploadNow, after the base class handles the request.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "N"))
        End If
        Await taskSemaphore.WaitAsync()

        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            taskSemaphore.Release()
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence. DoSyncTask clears ProcessIsDownloadAll after the run.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()


        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "N"))
        End If
        Await taskSemaphore.WaitAsync()

        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            taskSemaphore.Release()
        End Try
    End Sub


    ''' <summary>
    ''' Same sequence as the other manual overrides.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "N"))
        End If

        Await taskSemaphore.WaitAsync()

        Try
            Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
        Finally
            taskSemaphore.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Fires every second on a pool thread. It refreshes the countdown and semaphore labels, then
    ''' queues a DoSyncTask pass, which usually returns at SkipProcess until ProcessNextRunTime
    ''' arrives.
    ''' </summary>
    Private Async Sub timer_Elapsed(sender As Object, e As EventArgs)
        Try
            If Me.DesignMode Then Exit Sub
            If Not Me.FEnabledSyncThreadToken Then Exit Sub

            ' Goes negative once the run time has passed. For example, 90.4 seconds ahead shows
            ' "Running in: 90 sec", and "n0" adds culture group separators to larger numbers.
            Dim ts As TimeSpan = Me.ProcessNextRunTime - Now
            Dim TextInfo As String = String.Format("Running in: {0} sec", ts.TotalSeconds.ToString("n0"))

            InvokeIfRequired_Label(lblCountDownToRun, TextInfo)
            If Me.ProcessIsRunning Then
                InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "Y"))
            Else
                InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", taskSemaphore.CurrentCount.ToString, "N"))
            End If
            ' A pass that is already running holds the slot, so ticks wait here. While a run is
            ' active the timer is off, which limits how many ticks pile up.
            Await taskSemaphore.WaitAsync()
            Try
                Await Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)
            Finally
                ' Release the lock so that another thread can be executed
                taskSemaphore.Release()
            End Try
        Finally
        End Try
    End Sub

End Class
