' Runs one scheduled background job, set up for "POSDataBackup", and shows its countdown, run
' state and last log in a user control. A one-second timer and the manual "Now" overrides each
' wait on a semaphore shared by every instance of this class, then run DoSyncTask on a worker
' thread. DoSyncTask decides whether the job is due, logs in, runs the inherited
' BeforeProcess/StartProcess/AfterProcess steps and writes the outcome to the server.
' ProcessNextRunTime is the shared schedule that all these paths read and move. A file watcher on
' a command directory can pull it forward to run the job sooner, and LoadSetting and the two
' Update methods keep the auto-run checkbox, the minute box and the server-side setting in step.
Imports System.Threading
Imports System.Threading.Tasks
Imports Atp.FileSystem
Imports System.IO
Imports Newtonsoft.Json
Imports UltimateZip

Public Class SmartSyncControlBaseUploadPOSDataBackup
  Inherits SmartSyncControl

  ''' <summary>
  ''' Shared by all instances and filled outside this class. LoadSetting looks rows up with
  ''' Rows.Find on AcClientSocketSyncID, so the table needs a primary key on that column.
  ''' </summary>
  Public Shared dtSetting As DataTable
  ''' <summary>
  ''' True only while LoadSetting pushes values into the editors, so
  ''' txtSyncAutoRunInMinute_ValueChanged does not write them back to the server.
  ''' </summary>
  Private FLoadingSetting As Boolean = False

  Private tmrMaster As System.Timers.Timer
  Private FMySmartSyncFileManager As SmartSyncFileManager
  ''' <summary>
  ''' When False, timer_Elapsed returns before touching the semaphore, so the timer stops starting
  ''' runs without being disposed.
  ''' </summary>
  Private FEnabledSyncThreadToken As Boolean = True
  ''' <summary>
  ''' Regenerated at the start of each due run so that the file and database log lines of one run
  ''' can be matched.
  ''' </summary>
  Private FSyncProcessBatchID As String

  ''' <summary>
  ''' Shared, with a count of 1, so across all instances of this class only one DoSyncTask call runs
  ''' at a time; the others wait asynchronously in WaitAsync.
  ''' </summary>
  Private Shared semaphoreSlim As New SemaphoreSlim(1, 1)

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

  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    ProcessAutoRunEnabled = False
    ' Auto-run is off by default with a 30 minute period; LoadSetting later replaces both from the
    ' settings table.
    ProcessAutoRunInMinute = 30
    Me.FEnabledSyncThreadToken = True
  End Sub

  Public Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    ProcessAutoRunEnabled = AutoRunEnabled
    ProcessAutoRunInMinute = AutoRunInMinute
    Me.FEnabledSyncThreadToken = True
  End Sub

  ''' <summary>
  ''' The watcher and timer are started only at runtime. If the watcher setup fails, the error is
  ''' logged and the timer still starts.
  ''' </summary>
  Private Sub SmartSyncControlBaseUploadPOSDataBackup_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' The watcher and timer are created only at runtime, so the control can load in the designer
    ' without touching the file system.
    If Not Me.DesignMode Then
      Me.FEnabledSyncThreadToken = True

      Try
        ' The command directory comes from the file manager, so a failure here leaves
        ' FMySmartSyncFileManager possibly Nothing and the watcher inactive.
        FMySmartSyncFileManager = New SmartSyncFileManager("POSDataBackup")
        With fsWatcherBatchCommand
          .Path = FMySmartSyncFileManager.TargetSyncCommandDirectory
          .EnableRaisingEvents = True
        End With
      Catch ex As Exception
        SmartFileLogger.Instance.WriteToLog(String.Format("Failed to start batch command watcher. Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbCrLf, ex.Message), "Load", "", "")
      End Try

      ' One-second interval: each tick refreshes the countdown label and calls DoSyncTask, which
      ' itself decides whether the job is due.
      tmrMaster = New System.Timers.Timer(1000)
      tmrMaster.Enabled = True
      AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed
    End If
  End Sub

  Public Delegate Sub SetFormAccessCallBack(ByVal paramForm As cli00000)
  Private Sub SetFormAccess(paramForm As cli00000)
    If paramForm.InvokeRequired Then
      Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
      ' Re-enters this same method on the form's UI thread, where InvokeRequired is False.
      paramForm.Invoke(d, New Object() {paramForm})
    Else
    End If
  End Sub

  Public Event ProcessFinalizedEvent As EventHandler


  ''' <summary>
  ''' Runs the base finalization first, then notifies subscribers, so handlers see the state the
  ''' base class has already updated.
  ''' </summary>
  Public Overrides Sub DoProcessFinalized()

      MyBase.DoProcessFinalized()

      RaiseEvent ProcessFinalizedEvent(Me, EventArgs.Empty)

  End Sub

  Protected Overrides Sub DoSyncTask()
    Try
      ' Runs the job only when auto-run is on or the trigger method is not Auto. Otherwise the
      ' Else at the bottom keeps pulling ProcessNextRunTime to Now.
      If Me.ProcessAutoRunEnabled = True Or Me.ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
        ' The due check: with ProcessNextRunTime 10:30:00, a tick at 10:29:59 only refreshes the
        ' label, and the tick at 10:30:00 or later starts the run.
        If DateTime.Compare(Now, ProcessNextRunTime) >= 0 Then
          ' Takes the first 8 characters of the GUID string, the first hex group, for example
          ' "3f2a9c1d".
          FSyncProcessBatchID = String.Format("{0}", Guid.NewGuid.ToString.Substring(0, 8))
          Dim FConnectionServerLib As SmartConnectionServerLib = New SmartConnectionServerLib(
            SmartConnectionLib.Instance.ServerURL,
            SmartConnectionLib.Instance.ServiceName,
            SmartClientEmbeddedDB.Instance.LastUserName,
            SmartClientEmbeddedDB.Instance.LastPassword,
            SmartClientEmbeddedDB.Instance.LastDatabaseName
          )
          SmartFileLogger.Instance.WriteToLog(String.Format("Task Init {0}", Me.AcClientSocketSyncID),
                  String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, FSyncProcessBatchID), "", "")
          Dim FServerIsOnline As Boolean = SmartSQLClient.Instance.CheckConnectionIsOpen
          ' Both a successful login and an open SQL connection are needed. If either fails, the
          ' job is skipped and rescheduled three minutes out in the Else branch.
          If FConnectionServerLib.IsLoginSuccess And FServerIsOnline = True Then
            SmartDBLogger.Instance.WriteToLog(String.Format("Task Init {0}", Me.AcClientSocketSyncID),
                String.Format("Task: {0}", Me.AcClientSocketSyncID),
                Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
            Try
              Me.ProcessIsRunning = True
              ' The next run is set before the work starts, so ticks that arrive during the run do
              ' not see the job as due.
              Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
              Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
              Me.DoEnableButtons(False)
              Try
                Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 2)
                Me.ProcessLogDetail = String.Empty
                Me.ProcessLog = New SmartAccErrMsgList
                ' Stops further ticks while the job runs. Every exit path below turns the timer
                ' back on, including the outer Finally.
                tmrMaster.Enabled = False
                Me.SetProcessStart("")
                Me.BeforeProcess()
                ' The process steps report problems by adding to ProcessLog rather than only by
                ' throwing, which is why the outcome is judged by ProcessLog.Count just below.
                Me.StartProcess()
                Me.AfterProcess()
                Me.SetProcessEnd()
                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                ' Any entry in ProcessLog marks the run Failed and sets image 1; an empty log
                ' marks it Success and sets image 0.
                If Me.ProcessLog.Count > 0 Then
                  Me.ProcessStatus = ProcessStatusEnum.Failed
                  Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                  Me.InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                  Me.ProcessLogDetail = String.Format("Failed. {0}{1}", vbCrLf, Me.ProcessLog.Text)
                  If Me.ProcessLog.Text.Contains("Session could not be found") Or Me.ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or Me.ProcessLog.Text.Contains("The connection's current state is closed") Or Me.ProcessLog.Text.Contains("Connection was closed") Then
                  End If
                Else
                  Me.ProcessStatus = ProcessStatusEnum.Success
                  Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 0)
                  ' Elapsed time is End minus Start in seconds, for example a 2.5 second run shows
                  ' "2.5000 secs".
                  Me.ProcessLogDetail = String.Format("Success. Time Elapsed : {0}", Me.ProcessEndTime.Subtract(Me.ProcessStartTime).TotalSeconds.ToString("0.0000 secs"))
                End If
                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed {0}", Me.AcClientSocketSyncID),
                  String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed {0}", Me.AcClientSocketSyncID),
                  String.Format("Task: {0}", Me.AcClientSocketSyncID),
                  Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
              Catch ex As Exception
                Me.InvokeIfRequired_Label(lblNextProcessTime, "Process failed.")
                ' A thrown exception is added to ProcessLog, so the server-side log written in the
                ' Finally carries the stack trace.
                Me.ProcessLog.Add(ex.ToString)
                Me.ProcessLogDetail = String.Format("Failed. {0}{1}", vbCrLf, ex)
                Me.ProcessStatus = ProcessStatusEnum.Failed
                Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 1)
                Dim exMessage As String = ex.Message
                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, exMessage),
                  String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, exMessage),
                  String.Format("Task: {0}", Me.AcClientSocketSyncID),
                  Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
              Finally
                ' The Finally runs after both success and exception, so the event fires and the
                ' run is recorded on the server in either case.
                Me.DoProcessFinalized()
                Me.ProcessIsDownloadAll = False
                tmrMaster.Enabled = True
                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)


                ' Errors from writing the run record are kept separate from ProcessLog, so they do
                ' not change the status already decided.
                Dim FSetAcClientSocketSyncLog As New SmartAccErrMsgList
                Try
                  ' Stores this run's start, end, status, trigger method and ProcessLog text for
                  ' this socket and job on the server.
                  Dim FCommand As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                  With FCommand
                    .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                    .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                    .SetParameter("SyncDate", DateAndTime.Today)
                    .SetParameter("SyncStartTime", Me.ProcessStartTime)
                    .SetParameter("SyncEndTime", Me.ProcessEndTime)
                    .SetParameter("SyncStatus", Me.ProcessStatus.ToString)
                    .SetParameter("SyncTriggerMethod", Me.ProcessTriggerMethod.ToString)
                    .SetParameter("SyncLog", Me.ProcessLog.Text)
                    .ExecuteNonQueryCommand(FSetAcClientSocketSyncLog)
                  End With
                  If FSetAcClientSocketSyncLog.Count > 0 Then
                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, FSetAcClientSocketSyncLog.Text),
                      String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                    SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, FSetAcClientSocketSyncLog.Text),
                      String.Format("Task: {0}", Me.AcClientSocketSyncID),
                      Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                  End If
                Catch ex As Exception
                  FSetAcClientSocketSyncLog.Add(ex.ToString)
                  SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, FSetAcClientSocketSyncLog.Text),
                      String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, FSyncProcessBatchID), "", "")
                  SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message),
                    String.Format("Task: {0}", Me.AcClientSocketSyncID),
                    Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                  ' After a failed write, ProcessLog is replaced by this list, so the log button
                  ' then shows the logging error instead of the run's own log.
                  Me.ProcessLog = FSetAcClientSocketSyncLog
                End Try

                ' Resets to Auto after each run, so a later run again needs auto-run enabled
                ' unless a new manual trigger changes the method.
                Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
              End Try
            Catch ex As Exception
              SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message),
                   String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, FSyncProcessBatchID), "", "")
              SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message),
                  String.Format("Task: {0}", Me.AcClientSocketSyncID),
                  Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
              Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
              System.Windows.Forms.Application.DoEvents()
            Finally
              ' Final scheduling after the run, counted from when the run ends: a run ending at
              ' 10:07 with a 30 minute period is next due at 10:37.
              Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
              Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
              Me.ProcessIsRunning = False
              Me.ProcessIsDownloadAll = False
              Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
              tmrMaster.Enabled = True
              Me.DoEnableButtons(True)
              ' Runs last, after the buttons are re-enabled and ProcessIsRunning is False.
              Me.AfterProcessFinalized()
            End Try
          Else
            ' Retry after a failed login or offline server is fixed at 3 minutes: a failure at
            ' 10:00 gives 10:03, whatever ProcessAutoRunInMinute is.
            Me.ProcessNextRunTime = Now.AddMinutes(3)
            SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", Me.ProcessNextRunTime.ToString)),
                   String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, FSyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", Me.ProcessNextRunTime.ToString)),
                  String.Format("Task: {0}", Me.AcClientSocketSyncID),
                  Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
            Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
            System.Windows.Forms.Application.DoEvents()
          End If
        Else
          Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
          System.Windows.Forms.Application.DoEvents()
        End If
      Else
        ' While auto-run is off under the Auto trigger, the next run keeps following the clock, so
        ' turning auto-run on makes the next tick find the job due at once.
        Me.ProcessNextRunTime = Now
        Me.InvokeIfRequired_Label(lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
        System.Windows.Forms.Application.DoEvents()
      End If
    Finally
      ' The timer is on again after every path through DoSyncTask, even if an exception escapes
      ' the code above.
      If tmrMaster.Enabled = False Then
        tmrMaster.Enabled = True
      End If
    End Try
  End Sub

  Public Sub LoadSetting()
    Dim FLog As New SmartAccErrMsgList
    Try
      FLoadingSetting = True
      ProcessAutoRunEnabled = False
      ' Fallback periods used when no setting row is found: 5 minutes for "Member" and "Stock", 30
      ' for any other job.
      If Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
        ProcessAutoRunInMinute = 5
      Else
        ProcessAutoRunInMinute = 30
      End If
      Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
      If dtSetting IsNot Nothing Then
        If dtSetting.Rows.Count > 0 Then
          ' Finds this job's row by its AcClientSocketSyncID. If no row matches, the defaults set
          ' above stay and the editors are not updated.
          Dim FRow As DataRow = dtSetting.Rows.Find(Me.AcClientSocketSyncID)
          If FRow IsNot Nothing Then
            ' Only the exact string "Y" enables auto-run; any other value, including an empty one,
            ' leaves it disabled.
            Me.ProcessAutoRunEnabled = FRow.Item("SyncAutoRunEnabled").ToString.Equals("Y")
            Me.ProcessAutoRunInMinute = Convert.ToInt32(FRow.Item("SyncAutoRunInMinute"))
            Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
            ' Setting EditValue raises ValueChanged, which does not save while the setting is
            ' being loaded.
            Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
          End If
        Else
          ' With an empty table or none at all, the editors show the defaults and the missing
          ' setting is logged.
          Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
          Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
          SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", Me.AcClientSocketSyncID),
                 "LoadSetting", "", "")
        End If
      Else
        Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
        Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
        SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", Me.AcClientSocketSyncID),
                "LoadSetting", "", "")
      End If
    Catch ex As Exception
      SmartFileLogger.Instance.WriteToLog(String.Format("Error LoadSetting. Task: {0}", Me.AcClientSocketSyncID),
             "LoadSetting", "", "")
      FLog.Add(ex.ToString)
      Me.ProcessLog = FLog
      ' Exit Sub still runs the Finally, so the flag is cleared and a first run time is set even
      ' when loading fails.
      Exit Sub
    Finally
      FLoadingSetting = False
      ' The first run after loading is staggered by job: 1 minute for "CashSales", 3 for "Member"
      ' and "Stock", 5 for the rest.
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
  ''' Saves the minute box and checkbox as this job's setting through a stored procedure. A failed
  ''' save or a returned error is logged and put into ProcessLog.
  ''' </summary>
  Public Sub UpdateSynchronizeSettings()
    Dim FLog As New SmartAccErrMsgList
    Try
      Dim FCommand As SmartCommand = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
      With FCommand
        .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
        .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
        .SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
        If chkSyncAutoRunEnabled.Checked = True Then
          .SetParameter("SyncAutoRunEnabled", "Y")
        Else
          .SetParameter("SyncAutoRunEnabled", "N")
        End If
        .ExecuteNonQueryCommand(FLog)
      End With
      If FLog.Count > 0 Then
        ' Errors reported by the command are rethrown so they go through the same logging path as
        ' exceptions.
        Throw New Exception(FLog.Text)
      End If
    Catch ex As Exception
      SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbCrLf, ex.Message),
             "UpdateSynchronizeSettings", "", "")
      FLog.Add(ex.ToString)
      Me.ProcessLog = FLog
    End Try
    ' These run after the Try whether or not the save worked, so the in-memory schedule follows
    ' the editors even when the server copy did not change.
    Me.ProcessAutoRunEnabled = chkSyncAutoRunEnabled.Checked
    Me.ProcessAutoRunInMinute = txtSyncAutoRunInMinute.EditValue
  End Sub

  ''' <summary>
  ''' Called from the checkbox Click handler. Like UpdateSynchronizeSettings it saves the setting,
  ''' but it stores the negation of the Checked value read here.
  ''' </summary>
  Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
    Dim FLog As New SmartAccErrMsgList
    Try
      Dim FCommand As SmartCommand = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
      With FCommand
        .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
        .SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
        ' A minute value of 0 or less is not sent; the current ProcessAutoRunInMinute is sent in
        ' its place.
        .SetParameter("SyncAutoRunInMinute", If(Me.txtSyncAutoRunInMinute.EditValue > 0, Me.txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
        If chkSyncAutoRunEnabled.Checked = False Then
          .SetParameter("SyncAutoRunEnabled", "Y")
        Else
          .SetParameter("SyncAutoRunEnabled", "N")
        End If
        .ExecuteNonQueryCommand(FLog)
      End With
      If FLog.Count > 0 Then
        Throw New Exception(FLog.Text)
      End If
    Catch ex As Exception
      SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbCrLf, ex.Message),
             "UpdateSynchronizeSettings", "", "")
      FLog.Add(ex.ToString)
      Me.ProcessLog = FLog
    End Try
    ' Uses the same negated Checked value that was sent, so memory and server agree. The period
    ' changes only for a positive minute value.
    Me.ProcessAutoRunEnabled = Not chkSyncAutoRunEnabled.Checked
    If txtSyncAutoRunInMinute.EditValue > 0 Then Me.ProcessAutoRunInMinute = txtSyncAutoRunInMinute.EditValue
  End Sub

  Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
    Using FcliProcessLog As New cli20020ProcessLog
      ' A failed run shows the raw ProcessLog entries; any other status shows ProcessLogDetail,
      ' such as the success timing line.
      If Me.ProcessStatus = ProcessStatusEnum.Failed Then
        FcliProcessLog.mmLog.Text = Me.ProcessLog.Text
      Else
        FcliProcessLog.mmLog.Text = Me.ProcessLogDetail
      End If
      FcliProcessLog.ShowDialog()
    End Using
  End Sub

  Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
    ' Ignores changes made by LoadSetting and values of 0 or less, so only real user edits with a
    ' positive period are saved.
    If Not FLoadingSetting AndAlso txtSyncAutoRunInMinute.EditValue > 0 Then
      UpdateSynchronizeSettings()
    End If
  End Sub

  Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
    UpdateSynchronizeSettingsTriggerByCheckBox()
  End Sub

  Public Sub SetSettingEnable(ByVal IsEnable As Boolean)
    ' Has no effect while the control itself is disabled, so the editors keep their state until it
    ' is enabled again.
    If Me.Enabled Then
      txtSyncAutoRunInMinute.Enabled = IsEnable
      chkSyncAutoRunEnabled.Enabled = IsEnable
    End If
  End Sub

  ''' <summary>
  ''' Sets the label text on the UI thread whether called from the timer, the pool or the UI thread.
  ''' Disposed labels are skipped and any exception is swallowed.
  ''' </summary>
  Protected Sub InvokeIfRequired_Label(ByVal param_Label As DevExpress.XtraEditors.LabelControl,
                              ByVal strText As String)
    Try

      If param_Label.IsDisposed = False Then
        If param_Label.InvokeRequired = True Then
          param_Label.Invoke(New MethodInvoker(Sub() param_Label.Text = strText))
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
  Protected Sub InvokeIfRequired_Label_Visible(ByVal param_Label As DevExpress.XtraEditors.LabelControl,
                              ByVal paramVisible As Boolean)
    Try

      If param_Label.IsDisposed = False Then
        If param_Label.InvokeRequired = True Then
          param_Label.Invoke(New MethodInvoker(Sub() param_Label.Visible = paramVisible))
        Else
          param_Label.Visible = paramVisible
        End If
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Same marshalling pattern for the progress bar position.
  ''' </summary>
  Protected Sub InvokeIfRequired_pbarMaster_SetPosition(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                              ByVal paramPosition As Integer)
    Try

      If param_pbarMaster.IsDisposed = False Then
        If param_pbarMaster.InvokeRequired = True Then
          param_pbarMaster.Invoke(New MethodInvoker(Sub() param_pbarMaster.Position = paramPosition))
        Else
          param_pbarMaster.Position = paramPosition
        End If
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Same marshalling pattern for the progress bar maximum.
  ''' </summary>
  Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                              ByVal paramMaximum As Integer)
    Try

      If param_pbarMaster.IsDisposed = False Then
        If param_pbarMaster.InvokeRequired = True Then
          param_pbarMaster.Invoke(New MethodInvoker(Sub() param_pbarMaster.Properties.Maximum = paramMaximum))
        Else
          param_pbarMaster.Properties.Maximum = paramMaximum
        End If
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Image index 2 is set when a run starts, 3 when a manual request is made, 1 on failure and 0 on
  ''' success.
  ''' </summary>
  Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(ByVal param_btnProcessState As DevExpress.XtraEditors.SimpleButton,
                              ByVal param_ImageIndex As Integer)
    Try

      If param_btnProcessState.IsDisposed = False Then
        If btnProcessState.InvokeRequired = True Then
          param_btnProcessState.Invoke(New MethodInvoker(Sub() param_btnProcessState.ImageIndex = param_ImageIndex))
        Else
          param_btnProcessState.ImageIndex = param_ImageIndex
        End If
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Toggles only the four named buttons that are direct children of gcMain. Buttons nested deeper,
  ''' and every other control, are left as they are.
  ''' </summary>
  Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
    Try
      For Each ctrl As Control In Me.gcMain.Controls
        If TypeOf ctrl Is DevExpress.XtraEditors.SimpleButton Then
          If ctrl.Name.Equals("btnUpdate") Or
            ctrl.Name.Equals("btnDownloadAll") Or
            ctrl.Name.Equals("btnUpload") Or
            ctrl.Name.Equals("btnSynchronize") Then
            If ctrl.IsDisposed = False Then
              If ctrl.InvokeRequired = True Then
                ctrl.Invoke(New MethodInvoker(Sub() ctrl.Enabled = paramEnabled))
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
    ' Only a new file ending in ".syn" starts a scan, but the scan then handles every file in the
    ' directory.
    If e.Name.EndsWith(".syn") Then
      DoProcessBatchCommand()
    End If
  End Sub

  Private Sub DoProcessBatchCommand()
    Dim theDir As New IO.DirectoryInfo(FMySmartSyncFileManager.TargetSyncCommandDirectory)
    Dim dirs1() As IO.FileInfo = theDir.GetFiles()
    For Each FInfo As System.IO.FileInfo In dirs1
      ' Each file goes through DoProcessBatchFile. Any True result pulls ProcessNextRunTime to
      ' Now, so the next tick runs the job if auto-run or a manual trigger allows it.
      If FMySmartSyncFileManager.DoProcessBatchFile(FInfo.FullName, FInfo.Name) Then
        ProcessNextRunTime = Now
      End If
    Next
  End Sub

  ''' <summary>
  ''' Async Sub so it can be called like a button handler. The image and semaphore label are updated
  ''' before waiting, so a queued request shows at once.
  ''' </summary>
  Protected Overrides Async Sub DoUploadNow()
    MyBase.DoUploadNow()
    Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
    If Me.ProcessIsRunning = True Then
      ' The label shows the semaphore's free count and whether a run is in progress: "0/Y" means
      ' the slot is held and this control is running, and "1/N" means the slot is free.
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
    Else
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
    End If
    ' Waits here without blocking the UI until no other instance or tick holds the shared slot.
    Await semaphoreSlim.WaitAsync

    Try
      ' DoSyncTask runs on a thread pool thread, which is why all UI updates inside it go through
      ' the InvokeIfRequired helpers.
      Await Task.Run(Sub()
                       Me.DoSyncTask()
                     End Sub).ConfigureAwait(False)
    Finally
      ' Released in Finally so an exception from DoSyncTask cannot keep the shared slot held.
      semaphoreSlim.Release()
    End Try
  End Sub

  ''' <summary>
  ''' Same queue-then-run sequence as DoUploadNow, after the base DoProcessNow.
  ''' </summary>
  Protected Overrides Async Sub DoProcessNow()
    MyBase.DoProcessNow()
    Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
    If Me.ProcessIsRunning = True Then
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
    Else
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
    End If
    Await semaphoreSlim.WaitAsync

    Try
      Await Task.Run(Sub()
                       Me.DoSyncTask()
                     End Sub).ConfigureAwait(False)
    Finally
      semaphoreSlim.Release()
    End Try
  End Sub

  ''' <summary>
  ''' Same queue-then-run sequence, after the base DoDownloadAllNow. DoSyncTask clears
  ''' ProcessIsDownloadAll once the run ends.
  ''' </summary>
  Protected Overrides Async Sub DoDownloadAllNow()
    MyBase.DoDownloadAllNow()
    Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
    If Me.ProcessIsRunning = True Then
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
    Else
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
    End If
    Await semaphoreSlim.WaitAsync
    Try
      Await Task.Run(Sub()
                       Me.DoSyncTask()
                     End Sub).ConfigureAwait(False)
    Finally
      semaphoreSlim.Release()
    End Try
  End Sub

  ''' <summary>
  ''' Same queue-then-run sequence, after the base DoUpdateNow.
  ''' </summary>
  Protected Overrides Async Sub DoUpdateNow()
    MyBase.DoUpdateNow()
    Me.InvokeIfRequired_btnProcessState_SetImageIndex(btnProcessState, 3)
    If Me.ProcessIsRunning = True Then
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
    Else
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
    End If
    Await semaphoreSlim.WaitAsync

    Try
      Await Task.Run(Sub()
                       Me.DoSyncTask()
                     End Sub).ConfigureAwait(False)
    Finally
      semaphoreSlim.Release()
    End Try
  End Sub

  ''' <summary>
  ''' Called once a second by tmrMaster. A tick exits early in design mode or when
  ''' EnabledSyncThreadToken is False, and otherwise queues on the shared semaphore like the manual
  ''' triggers.
  ''' </summary>
  Private Async Sub timer_Elapsed(ByVal sender As Object, ByVal e As EventArgs)
    If Me.DesignMode = True Then
      Exit Sub
    Else
      If Me.FEnabledSyncThreadToken = False Then
        Exit Sub
      End If
    End If
    ' Seconds left until the due time, rounded with no decimals: with the next run at 10:30:10 and
    ' now 10:30:00 the label reads "Running in: 10 sec", and it goes negative while the job waits
    ' for the semaphore.
    Dim FDifference As TimeSpan = Me.ProcessNextRunTime - Now
    Dim strCountDownText As String = String.Format("Running in: {0} sec", FDifference.TotalSeconds.ToString("n0"))
    Me.InvokeIfRequired_Label(lblCountDownToRun, strCountDownText)
    If Me.ProcessIsRunning = True Then
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "Y"))
    Else
      Me.InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", semaphoreSlim.CurrentCount.ToString, "N"))
    End If
    ' Each tick waits for the slot. Ticks raised before DoSyncTask turns the timer off can still
    ' be waiting and run DoSyncTask afterwards, where the due check skips them.
    Await semaphoreSlim.WaitAsync
    Try
      Await Task.Run(Sub()
                       Me.DoSyncTask()
                     End Sub).ConfigureAwait(False)
    Finally
      semaphoreSlim.Release()
    End Try
  End Sub
End Class
