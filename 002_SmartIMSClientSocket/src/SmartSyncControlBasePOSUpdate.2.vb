''' <summary>
''' Hosts one scheduled sync task as a Windows Forms control: a one-second timer and the manual
''' Update, Upload, Download All and Process overrides all funnel into DoSyncTask, each first
''' acquiring a semaphore shared by every instance, so at most one DoSyncTask runs at a time across
''' all these controls in the process. DoSyncTask runs only when auto-run is on or the trigger is
''' not Auto, and only once ProcessNextRunTime has passed. It checks the server login and the local
''' SQL connection, then runs BeforeProcess, StartProcess and AfterProcess in order, sets the status
''' icon and log text, writes a process-log row to the server and schedules the next run.
''' LoadSetting reads the interval and enable flag from the shared settings table into the UI.
''' UpdateSynchronizeSettings and UpdateSynchronizeSettingsTriggerByCheckBox write UI edits back
''' through a stored procedure and then copy them into the in-memory schedule.
''' </summary>
Public Class SmartSyncControlBasePOSUpdate
    Inherits SmartSyncControl

    ''' <summary>
    ''' Shared by all instances; LoadSetting looks up this control's row by AcClientSocketSyncID
    ''' with Rows.Find, which needs the table to have a primary key.
    ''' </summary>
    Public Shared dtSetting As System.Data.DataTable
    ''' <summary>
    ''' True only while LoadSetting runs, so txtSyncAutoRunInMinute_ValueChanged does not save
    ''' values that are merely being loaded from dtSetting.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    ''' <summary>
    ''' Ticks every second once the control loads at run time; DoSyncTask turns it off for the
    ''' length of a run and back on afterwards.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer
    ''' <summary>
    ''' When False, timer ticks neither update the countdown label nor attempt a run; manual
    ''' triggers are not gated by it.
    ''' </summary>
    Private FEnabledSyncThreadToken As Boolean = True
    ''' <summary>
    ''' Set at the start of each due run to the first 8 characters of a new GUID string (the first
    ''' hex group, e.g. "3f2a9c1b"), tying together the file and database log lines of one run.
    ''' </summary>
    Private FSyncProcessBatchID As String
    ''' <summary>
    ''' Shared with an initial and maximum count of 1: its CurrentCount is 1 when free and 0 while a
    ''' run holds it, and that number is what lblSemaphoreSlimCurrentCount shows.
    ''' </summary>
    Private Shared syncSemaphore As New System.Threading.SemaphoreSlim(1, 1)

    Public Property EnabledSyncThreadToken() As Boolean
        Get
            Return FEnabledSyncThreadToken
        End Get
        Set(value As Boolean)
            FEnabledSyncThreadToken = value
        End Set
    End Property

    Public ReadOnly Property SyncProcessBatchID() As String
        Get
            Return FSyncProcessBatchID
        End Get
    End Property

    ''' <summary>
    ''' Defaults for a control created without arguments: auto-run off and a 30-minute interval,
    ''' until LoadSetting replaces them.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        MyBase.ProcessAutoRunEnabled = False
        MyBase.ProcessAutoRunInMinute = 30
        Me.FEnabledSyncThreadToken = True
    End Sub

    ''' <summary>
    ''' Lets the host choose the initial auto-run flag and interval in minutes; LoadSetting can
    ''' later overwrite both.
    ''' </summary>
    Public Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        MyBase.ProcessAutoRunEnabled = AutoRunEnabled
        MyBase.ProcessAutoRunInMinute = AutoRunInMinute
        Me.FEnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' The timer is created only outside the designer, so no sync work starts while the control is
    ''' being edited at design time.
    ''' </summary>
    Private Sub SmartSyncControlBasePOSUpdate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Me.DesignMode = False Then
            Me.FEnabledSyncThreadToken = True
            ' A 1000 ms interval makes the countdown label update once a second;
            ' System.Timers.Timer raises Elapsed on a thread-pool thread, which is why every UI
            ' update goes through the InvokeIfRequired helpers.
            tmrMaster = New System.Timers.Timer(1000)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf Me.timer_Elapsed
        End If
    End Sub

    Private Sub SetFormAccess(ByVal paramForm As cli00000)
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})
        End If
    End Sub

    Public Event ProcessFinalizedEvent As EventHandler

    ''' <summary>
    ''' Called on a thread-pool thread while the caller holds syncSemaphore, so a second run of any
    ''' instance waits until this one returns.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            ' Gate: a run is considered when auto-run is enabled or when the trigger is not Auto;
            ' Or evaluates both sides, which is harmless here as both are plain property reads.
            If Me.ProcessAutoRunEnabled = True Or Me.ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                ' Runs only once the scheduled time has passed, e.g. a run finishing at 10:07 with
                ' a 30-minute interval sets the next time to 10:37, and ticks before then only
                ' refresh the label.
                If Now >= Me.ProcessNextRunTime Then
                    Me.FSyncProcessBatchID = String.Format("{0}", Guid.NewGuid.ToString.Substring(0, 8))
                    Dim SmartCon = New SmartIMSClientSocket.SmartConnectionServerLib(SmartIMSClientSocket.SmartConnectionLib.Instance.ServerURL, SmartIMSClientSocket.SmartConnectionLib.Instance.ServiceName, SmartIMSClientSocket.SmartClientEmbeddedDB.Instance.LastUserName, SmartIMSClientSocket.SmartClientEmbeddedDB.Instance.LastPassword, SmartIMSClientSocket.SmartClientEmbeddedDB.Instance.LastDatabaseName)
                    SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Task Init {0}", Me.AcClientSocketSyncID), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                    ' Both the server login and the local SQL connection must be open; if either
                    ' fails the run is skipped and retried three minutes later.
                    Dim blnLiteDBCheckConnection As Boolean = SmartIMSClientSocket.SmartSQLClient.Instance.CheckConnectionIsOpen

                    If SmartCon.IsLoginSuccess = True And blnLiteDBCheckConnection = True Then
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Init {0}", Me.AcClientSocketSyncID), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)

                        Try
                            Me.ProcessIsRunning = True
                            ' Moving the next run time forward before the work starts makes the
                            ' countdown show a future time during a long run.
                            Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            ' Disables the manual buttons so they cannot queue another run while
                            ' this one is in progress; the outer Finally re-enables them.
                            Me.DoEnableButtons(False)
                            Try
                                ' Image index 2 marks the run as in progress; 1 marks failure, 0
                                ' success and 3 a manually triggered run waiting for the
                                ' semaphore.
                                Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                                Me.ProcessLogDetail = String.Empty
                                ' A fresh error list per run: anything the steps below add to it
                                ' decides between Failed and Success afterwards.
                                Me.ProcessLog = New SmartAccErrMsgList
                                ' Stops ticks of this control while the steps run; the Finally
                                ' blocks and the outer Finally turn the timer back on.
                                Me.tmrMaster.Enabled = False
                                ' The order matters: SetProcessStart and SetProcessEnd stamp
                                ' ProcessStartTime and ProcessEndTime around the three work steps,
                                ' and those stamps feed the elapsed-time message and the
                                ' process-log row.
                                Me.SetProcessStart()
                                Me.BeforeProcess()
                                Me.StartProcess()
                                Me.AfterProcess()
                                Me.SetProcessEnd()
                                ' Recomputed from the end of the run, so the interval is measured
                                ' between the end of one run and the start of the next.
                                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                                ' A non-empty ProcessLog, even with no exception thrown, marks the
                                ' run as Failed and puts the error text into ProcessLogDetail.
                                If Me.ProcessLog.Count > 0 Then
                                    Me.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Failed
                                    Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                    Me.InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                    Me.ProcessLogDetail = String.Format("Failed. {0}{1}", vbCrLf, Me.ProcessLog.Text)
                                    If Me.ProcessLog.Text.Contains("Session could not be found") Or Me.ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or Me.ProcessLog.Text.Contains("The connection's current state is closed") Or Me.ProcessLog.Text.Contains("Connection was closed") Then
                                    End If
                                Else
                                    Me.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
                                    Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                                    ' Elapsed time in seconds with four decimals, e.g. a
                                    ' 2.5-second run gives "Success. Time Elapsed : 2.5000 secs".
                                    Me.ProcessLogDetail = String.Format("Success. Time Elapsed : {0}", Me.ProcessEndTime.Subtract(Me.ProcessStartTime).TotalSeconds.ToString("0.0000 secs"))
                                End If

                                SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed {0}", Me.AcClientSocketSyncID), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed {0}", Me.AcClientSocketSyncID), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                            Catch ex As Exception
                                Me.InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                                Me.ProcessLog.Add(ex.ToString)
                                Me.ProcessLogDetail = String.Format("Failed. {0}{1}", vbCrLf, ex)
                                Me.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Failed
                                Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                                SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                            Finally
                                ' Runs after success or failure, before the process-log row is
                                ' written.
                                Me.DoProcessFinalized()
                                Me.ProcessIsDownloadAll = False
                                Me.tmrMaster.Enabled = True
                                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                                ' Collects errors from writing the process-log row, kept apart
                                ' from ProcessLog so a failed write does not change the run's
                                ' status.
                                Dim errlist As SmartAccErrMsgList = New SmartAccErrMsgList()
                                '' Insert Last Run Time into Db
                                Try
                                    Dim cmdDB As SmartCommand
                                    ' Records this run's date, start and end times, status,
                                    ' trigger method and error text on the server for this client
                                    ' socket and task.
                                    cmdDB = New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    cmdDB.SetParameter("AcClientSocketID", SmartIMSClientSocket.SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                    cmdDB.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                                    cmdDB.SetParameter("SyncDate", Today)
                                    cmdDB.SetParameter("SyncStartTime", Me.ProcessStartTime)
                                    cmdDB.SetParameter("SyncEndTime", Me.ProcessEndTime)
                                    cmdDB.SetParameter("SyncStatus", Me.ProcessStatus.ToString)
                                    cmdDB.SetParameter("SyncTriggerMethod", Me.ProcessTriggerMethod.ToString)
                                    cmdDB.SetParameter("SyncLog", Me.ProcessLog.Text)
                                    ' Errors here are reported through errlist and only logged;
                                    ' ProcessLog is replaced only when the call throws.
                                    cmdDB.ExecuteNonQueryCommand(errlist)
                                    If errlist.Count > 0 Then
                                        SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, errlist.Text), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, errlist.Text), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                                    End If
                                Catch ex As Exception
                                    SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                                    SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                                    errlist.Add(ex.ToString)
                                    ' After a thrown exception ProcessLog holds only the write
                                    ' error, so the status dialog shows that error instead of the
                                    ' run's own log.
                                    Me.ProcessLog = errlist
                                End Try
                                ' Resets the trigger so later timer ticks are gated by the
                                ' auto-run flag again rather than by the manual trigger.
                                Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try
                            Exit Try
                        Catch ex As Exception
                            ' Reached when an exception escapes the inner block, for example from
                            ' the status UI calls or the logging in its Finally.
                            SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                            SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                            Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            Application.DoEvents()
                        Finally
                            ' Runs on every path after a successful connection check, leaving the
                            ' control idle, buttons enabled, timer on and the next run one
                            ' interval away.
                            Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            Me.ProcessIsRunning = False
                            Me.ProcessIsDownloadAll = False
                            Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            Me.tmrMaster.Enabled = True
                            Me.DoEnableButtons(True)
                            Me.AfterProcessFinalized()
                        End Try
                    Else
                        ' A fixed 3-minute retry instead of the configured interval, e.g. a failed
                        ' login at 10:00 sets the next attempt to 10:03 even with a 30-minute
                        ' interval.
                        Me.ProcessNextRunTime = Now.AddMinutes(3)
                        SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", Me.ProcessNextRunTime.ToString)), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", Me.ProcessNextRunTime.ToString)), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                        Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                        Application.DoEvents()
                    End If
                Else
                    Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                    Application.DoEvents()
                End If
            Else
                ' With auto-run off and an Auto trigger the next run time follows the clock, so
                ' the countdown stays near zero and the task is due as soon as auto-run is enabled
                ' or a non-Auto trigger arrives.
                Me.ProcessNextRunTime = Now
                Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                Application.DoEvents()
            End If
        Finally
            ' Turns the timer back on on every path, including exceptions raised before the inner
            ' Finally blocks are reached.
            If Me.tmrMaster.Enabled = False Then Me.tmrMaster.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Loads the schedule for this task from dtSetting into both the in-memory properties and the
    ''' editors, falling back to built-in defaults when the table or row is absent.
    ''' </summary>
    Public Sub LoadSetting()
        Dim lErrList As SmartAccErrMsgList = New SmartAccErrMsgList
        Try
            ' Set first so the editor assignments below do not call UpdateSynchronizeSettings and
            ' write the loaded values straight back.
            FLoadingSetting = True
            Me.ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
            ' Default interval before the table is consulted: 5 minutes for Member and Stock, 30
            ' for every other task.
            If Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                Me.ProcessAutoRunInMinute = 5
            Else
                Me.ProcessAutoRunInMinute = 30
            End If
            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
            If dtSetting IsNot Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    Dim drAc As System.Data.DataRow = dtSetting.Rows.Find(Me.AcClientSocketSyncID)
                    If drAc IsNot Nothing Then
                        ' The flag is stored as text: only "Y" enables auto-run, any other value
                        ' including an empty one disables it.
                        Me.ProcessAutoRunEnabled = drAc.Item("SyncAutoRunEnabled").ToString.Equals("Y")
                        ' A DBNull or non-numeric value throws here and is caught below, leaving
                        ' the defaults already set.
                        Me.ProcessAutoRunInMinute = Convert.ToInt32(drAc.Item("SyncAutoRunInMinute"))
                        Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                        ' Assigning EditValue can raise ValueChanged, which does not save while
                        ' the setting is being loaded.
                        Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    End If
                Else
                    ' Pushes the defaults into the editors so the UI matches the in-memory
                    ' schedule when there are no setting rows.
                    Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                    Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting", "", "")
                End If
            Else
                Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting", "", "")
            End If
        Catch ex As Exception
            ' Failures are logged and stored in ProcessLog, so they appear in the status dialog
            ' when the status is Failed.
            SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Error LoadSetting. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting", "", "")
            lErrList.Add(ex.ToString)
            Me.ProcessLog = lErrList
        Finally
            ' Cleared in Finally so later editor changes are saved even when loading failed.
            FLoadingSetting = False
            ' Staggers the first run after loading: CashSales after 1 minute, Member and Stock
            ' after 3, every other task after 5.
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
    ''' Saves the editor values for this task on the server and then applies them to the in-memory
    ''' schedule.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim lErrList As SmartAccErrMsgList = New SmartAccErrMsgList()
        Try
            Dim cmdUpdateSetting As SmartIMSClientSocket.SmartCommand = New SmartIMSClientSocket.SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            cmdUpdateSetting.SetParameter("AcClientSocketID", SmartIMSClientSocket.SmartClientEmbeddedDB.Instance.AcClientSocketID)
            cmdUpdateSetting.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            ' The interval is sent as the editor's value; the ValueChanged handler calls this
            ' method only when that value is above zero.
            cmdUpdateSetting.SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
            ' The server stores the flag as "Y" or "N", matching what LoadSetting reads back.
            If Me.chkSyncAutoRunEnabled.Checked Then
                cmdUpdateSetting.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                cmdUpdateSetting.SetParameter("SyncAutoRunEnabled", "N")
            End If
            cmdUpdateSetting.ExecuteNonQueryCommand(lErrList)
            cmdUpdateSetting = Nothing

            ' Errors reported through the list are raised as an exception so both kinds of failure
            ' share the logging path below.
            If lErrList.Count > 0 Then
                Throw New System.Exception(lErrList.Text)
            End If
        Catch ex As Exception
            SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbCrLf, ex.Message), "UpdateSynchronizeSettings", "", "")
            lErrList.Add(ex.ToString)
            Me.ProcessLog = lErrList
        End Try
        ' Applied whether or not the save succeeded, so the running schedule follows the editors
        ' even when the server was not updated.
        Me.ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
        Me.ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
    End Sub

    ''' <summary>
    ''' Saves the settings when the check box is clicked, sending the opposite of its current
    ''' Checked state as the enable flag.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim lErrList As SmartAccErrMsgList = New SmartAccErrMsgList()
        Try
            Dim cmdUpdateSetting As SmartIMSClientSocket.SmartCommand = New SmartIMSClientSocket.SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            cmdUpdateSetting.SetParameter("AcClientSocketID", SmartIMSClientSocket.SmartClientEmbeddedDB.Instance.AcClientSocketID)
            cmdUpdateSetting.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            ' Falls back to the current interval when the editor holds zero or less, e.g. editor 0
            ' with a 30-minute interval sends 30.
            cmdUpdateSetting.SetParameter("SyncAutoRunInMinute", If(Me.txtSyncAutoRunInMinute.EditValue > 0, Me.txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
            ' Unchecked sends "Y" and checked sends "N", the reverse of UpdateSynchronizeSettings.
            If Me.chkSyncAutoRunEnabled.Checked = False Then
                cmdUpdateSetting.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                cmdUpdateSetting.SetParameter("SyncAutoRunEnabled", "N")
            End If
            cmdUpdateSetting.ExecuteNonQueryCommand(lErrList)
            cmdUpdateSetting = Nothing


            If lErrList.Count > 0 Then
                Throw New System.Exception(lErrList.Text)
            End If
        Catch ex As Exception
            SmartIMSClientSocket.SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbCrLf, ex.Message), "UpdateSynchronizeSettings", "", "")
            lErrList.Add(ex.ToString)
            Me.ProcessLog = lErrList
        End Try
        ' Matches the inverted flag sent to the server, so the in-memory state and the stored
        ' value agree.
        Me.ProcessAutoRunEnabled = Not Me.chkSyncAutoRunEnabled.Checked
        ' A zero or negative editor value leaves the current interval unchanged.
        If Me.txtSyncAutoRunInMinute.EditValue > 0 Then Me.ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
    End Sub

    ''' <summary>
    ''' Opens the log dialog: a failed run shows the error list, any other status shows
    ''' ProcessLogDetail, such as the success message with elapsed time.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        Using frm As cli20020ProcessLog = New cli20020ProcessLog
            If Me.ProcessStatus = ProcessStatusEnum.Failed Then
                frm.mmLog.Text = Me.ProcessLog.Text
            Else
                frm.mmLog.Text = Me.ProcessLogDetail
            End If
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Saves only user edits: changes made by LoadSetting and values of zero or less are ignored.
    ''' </summary>
    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        If Not FLoadingSetting AndAlso Me.txtSyncAutoRunInMinute.EditValue > 0 Then
            Me.UpdateSynchronizeSettings()
        End If
    End Sub

    ''' <summary>
    ''' Each click saves immediately through the inverted-flag path.
    ''' </summary>
    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        Me.UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub

    ''' <summary>
    ''' Has effect only while the control itself is enabled; calls made while it is disabled leave
    ''' the editors as they are.
    ''' </summary>
    Public Sub SetSettingEnable(IsEnable As Boolean)
        If Me.Enabled = True Then
            Me.txtSyncAutoRunInMinute.Enabled = IsEnable
            Me.chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub

    ''' <summary>
    ''' Space key presses are marked handled on key down, so they are not passed on for default
    ''' processing by the check box.
    ''' </summary>
    Private Sub chkSyncAutoRunEnabled_KeyDown(sender As Object, e As KeyEventArgs) Handles chkSyncAutoRunEnabled.KeyDown
        If e.KeyCode = Keys.Space Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Sets label text from any thread; Invoke runs the assignment on the UI thread and waits for
    ''' it to finish.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(ByVal param_Label As DevExpress.XtraEditors.LabelControl, ByVal strText As String)
        Try
            ' Exceptions are swallowed, so a label disposed between this check and the Invoke does
            ' not break the sync run.
            If Not param_Label.IsDisposed Then 'No need process if already disposed
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(Sub()
                                           param_Label.Text = strText
                                       End Sub)
                Else
                    param_Label.Text = strText
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same marshalling pattern as InvokeIfRequired_Label, applied to the label's visibility.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(ByVal param_Label As DevExpress.XtraEditors.LabelControl, ByVal paramVisible As Boolean)
        Try
            If Not param_Label.IsDisposed Then 'No need process if already disposed
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(Sub()
                                           param_Label.Visible = paramVisible
                                       End Sub)
                Else
                    param_Label.Visible = paramVisible
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets the progress bar position on the UI thread; errors, such as a disposed bar, are
    ''' ignored.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramPosition As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then 'No need process if already disposed
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(Sub()
                                                param_pbarMaster.Position = paramPosition
                                            End Sub)
                Else
                    param_pbarMaster.Position = paramPosition
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the progress bar maximum through its Properties on the UI thread; errors are ignored.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramMaximum As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then 'No need process if already disposed
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(Sub()
                                                param_pbarMaster.Properties.Maximum = paramMaximum
                                            End Sub)
                Else
                    param_pbarMaster.Properties.Maximum = paramMaximum
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches the status icon; DoSyncTask and the manual triggers use 0 success, 1 failure, 2
    ''' running and 3 waiting.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(ByVal param_btnProcessState As DevExpress.XtraEditors.SimpleButton, ByVal param_ImageIndex As Integer)
        Try
            If Not param_btnProcessState.IsDisposed Then 'No need process if already disposed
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
    ''' Enables or disables the four named action buttons among the direct children of gcMain; other
    ''' controls and nested controls are untouched.
    ''' </summary>
    Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
        Try
            For Each ctrl As Windows.Forms.Control In Me.gcMain.Controls
                ' Matches by exact control name as well as type, so renaming a button takes it out
                ' of this toggle.
                If TypeOf ctrl Is DevExpress.XtraEditors.SimpleButton AndAlso (ctrl.Name.Equals("btnUpdate") Or ctrl.Name.Equals("btnDownloadAll") Or ctrl.Name.Equals("btnUpload") Or ctrl.Name.Equals("btnSynchronize")) AndAlso ctrl.IsDisposed = False Then
                    If ctrl.InvokeRequired Then
                        ctrl.Invoke(Sub()
                                        ctrl.Enabled = paramEnabled
                                    End Sub)
                    Else
                        ctrl.Enabled = paramEnabled
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Every manual trigger follows the same order: base call, waiting icon, semaphore count label,
    ''' then the run on a thread pool thread under the shared semaphore.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            ' Shows the semaphore count and whether this control is running, e.g. "0/N" when
            ' another control holds the semaphore and this one is idle.
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "Y"))
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "N"))
        End If
        ' Waits asynchronously, so the UI thread stays free while another control's run finishes.
        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            ' Released in Finally so a failed run cannot leave every instance blocked.
            syncSemaphore.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Manual process trigger; same order and semaphore handling as DoUploadNow.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "Y"))
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "N"))
        End If
        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            syncSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Manual download-all trigger; same order and semaphore handling as DoUploadNow.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "Y"))
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "N"))
        End If
        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            syncSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Manual update trigger; same order and semaphore handling as DoUploadNow.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "Y"))
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "N"))
        End If
        Await syncSemaphore.WaitAsync()
        Try
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            syncSemaphore.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Runs on each one-second tick: updates the countdown, then queues on the shared semaphore and
    ''' calls DoSyncTask, which returns at once unless the task is due.
    ''' </summary>
    Private Async Sub timer_Elapsed(ByVal sender As Object, ByVal e As EventArgs)
        If Not Me.DesignMode Then
            If Me.FEnabledSyncThreadToken Then
                ' Whole seconds until the next run; the value goes negative while a due run waits
                ' for the semaphore, e.g. "Running in: -3 sec".
                Me.InvokeIfRequired_Label(Me.lblCountDownToRun, String.Format("Running in: {0} sec", (Me.ProcessNextRunTime - Now).TotalSeconds.ToString("n0")))
                If Me.ProcessIsRunning Then
                    Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "Y"))
                Else
                    Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", syncSemaphore.CurrentCount.ToString, "N"))
                End If
                ' Ticks from every instance queue here while one run holds the semaphore; each
                ' resolves quickly once released because DoSyncTask returns when the task is not
                ' due.
                Await syncSemaphore.WaitAsync()
                Try
                    Await Task.Run(Sub()
                                       Me.DoSyncTask()
                                   End Sub).ConfigureAwait(False)
                Finally
                    syncSemaphore.Release()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Signature used by SetFormAccess to re-call itself through Invoke on the form's UI thread.
    ''' </summary>
    Public Delegate Sub SetFormAccessCallBack(ByVal paramForm As cli00000)
End Class
