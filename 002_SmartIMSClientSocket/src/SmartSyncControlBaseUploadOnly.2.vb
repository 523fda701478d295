' Runs one sync task inside a WinForms user control, on a schedule, on demand, or when a batch
' command file appears. A one-second System.Timers timer and the four DoXxxNow overrides each wait
' on a semaphore shared by every instance of this class, then run DoSyncTask on a thread-pool
' thread. DoSyncTask does real work only once Now reaches ProcessNextRunTime, so the timer, the
' file watcher and the settings code steer runs by moving that time. A run checks server login and
' the SQL connection, calls BeforeProcess, StartProcess and AfterProcess in that order, stores the
' outcome through a stored procedure and updates labels and buttons through the InvokeIfRequired
' helpers. LoadSetting and the two Update methods read and save the task's auto-run flag and
' interval.
Imports System.Threading
Imports System.Timers
Imports RemObjects.DataAbstract
Imports SmartAccLibrary
Imports UltimateZip
Imports System.IO
Imports System.Data.SqlClient
Imports DevExpress.XtraBars.Helpers

Public Class SmartSyncControlBaseUploadOnly : Inherits SmartSyncControl
    ''' <summary>
    ''' Ticks every second once the control loads; DoSyncTask disables it for the body of a run and
    ''' re-enables it afterwards.
    ''' </summary>
    Private tmrMaster As system.timers.Timer
    ''' <summary>
    ''' Supplies the command directory the watcher observes and processes each batch file found
    ''' there.
    ''' </summary>
    Private FMySmartSyncFileManager As SmartSyncFileManager
    ''' <summary>
    ''' Gate checked on every timer tick: while False, ticks neither refresh the countdown nor start
    ''' DoSyncTask.
    ''' </summary>
    Private FEnabledSyncThreadToken As Boolean = True
    Public Property EnabledSyncThreadToken As Boolean
        Get
            Return Me.FEnabledSyncThreadToken
        End Get
        Set(value As Boolean)
            Me.FEnabledSyncThreadToken = value
        End Set
    End Property
    ''' <summary>
    ''' Shared, so one slot serves all instances of this class in the process: at most one
    ''' DoSyncTask runs at a time across every task control, and other callers queue in WaitAsync.
    ''' </summary>
    Private Shared semaphoreSlim As New System.Threading.SemaphoreSlim(1, 1)
    ''' <summary>
    ''' Short run ID written with every log line of one DoSyncTask pass, so the file and database
    ''' log entries of a run can be matched.
    ''' </summary>
    Private FSyncProcessBatchID As String
    Public ReadOnly Property SyncProcessBatchID As String
        Get
            Return Me.FSyncProcessBatchID
        End Get
    End Property
    ''' <summary>
    ''' Shared settings table; LoadSetting looks up each instance's row by AcClientSocketSyncID with
    ''' Rows.Find, so the table needs that column as its primary key.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True while LoadSetting writes the settings controls, so txtSyncAutoRunInMinute_ValueChanged
    ''' does not save the values being loaded back to the server.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    Public Delegate Sub SetFormAccessCallBack(ByVal paramForm As cli00000)
    ''' <summary>
    ''' Designer constructor: auto-run starts off with a 30-minute interval until LoadSetting
    ''' replaces both.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = False
        Me.ProcessAutoRunInMinute = 30
        Me.EnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' Lets the caller fix the auto-run flag and interval up front; LoadSetting can still overwrite
    ''' them.
    ''' </summary>
    Public Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = AutoRunEnabled
        Me.ProcessAutoRunInMinute = AutoRunInMinute
        Me.EnabledSyncThreadToken = True
    End Sub

    ''' <summary>
    ''' Runtime-only setup, skipped in the designer so no watcher or timer starts while the form is
    ''' being edited.
    ''' </summary>
    Private Sub SmartSyncControlBaseUploadOnly_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Me.DesignMode = False Then
            Me.EnabledSyncThreadToken = True
            Try
                ' Built with "CashSales" for every instance, whatever this instance's
                ' AcClientSocketSyncID is. If it throws, the watcher keeps no path and the failure
                ' is logged.
                Me.FMySmartSyncFileManager = New SmartSyncFileManager("CashSales")
                With Me.fsWatcherBatchCommand
                    .Path = Me.FMySmartSyncFileManager.TargetSyncCommandDirectory
                    .EnableRaisingEvents = True
                End With
            Catch ex As Exception
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed to start batch command watcher. Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbNewLine, ex.Message), "SmartSyncControlBaseUploadOnly_Load", "", "")
            End Try
            ' The Elapsed handler is attached after the timer is enabled, so a first tick is
            ' possible only after this line, and each tick runs on a thread-pool thread.
            Me.tmrMaster = New system.timers.Timer(1 * 1000) 'To be fired every second
            Me.tmrMaster.Enabled = True 'Enables System.Timers.Timer
            AddHandler Me.tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If
    End Sub

    ''' <summary>
    ''' When called off the form's UI thread, re-invokes itself on that thread through the delegate;
    ''' on the UI thread it returns with no further work.
    ''' </summary>
    Private Sub SetFormAccess(ByVal paramForm As cli00000)

        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {paramForm})

        End If
    End Sub
    Public Event ProcessFinalizedEvent As EventHandler
    ''' <summary>
    ''' One scheduled pass, called on a thread-pool thread while the shared semaphore is held. Any
    ''' trigger other than Auto runs even with auto-run off; otherwise nothing happens until Now
    ''' passes ProcessNextRunTime. The outer Finally re-enables tmrMaster on every path, including
    ''' exceptions thrown before the inner handlers.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            ' Both sides are always evaluated because Or does not short-circuit; neither has side
            ' effects here.
            If Me.ProcessAutoRunEnabled = True Or Me.ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                '--- Check if the time passes the next run time
                If Now >= Me.ProcessNextRunTime Then
                    ' Takes the first 8 characters of the GUID string, which are the hex digits
                    ' before its first hyphen.
                    Me.FSyncProcessBatchID = String.Format("{0}", Guid.NewGuid.ToString().Substring(0, 8))
                    Dim aSmartConnectionServerLib As New SmartConnectionServerLib(SmartConnectionLib.Instance().ServerURL, SmartConnectionLib.Instance().ServiceName, SmartClientEmbeddedDB.Instance().LastUserName, SmartClientEmbeddedDB.Instance().LastPassword, SmartClientEmbeddedDB.Instance().LastDatabaseName)
                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Init {0}", Me.AcClientSocketSyncID), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")

                    Dim isSqlConOpen As Boolean = SmartSQLClient.Instance().CheckConnectionIsOpen()
                    ' A failed login or closed SQL connection skips the run and reschedules it 3
                    ' minutes ahead in the Else branch below, not after the full interval.
                    If aSmartConnectionServerLib.IsLoginSuccess = True And isSqlConOpen = True Then
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Init {0}", Me.AcClientSocketSyncID), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
                        Try
                            Me.ProcessIsRunning = True
                            ' Moved forward before the work starts, so ticks that arrive while
                            ' this run holds the semaphore find the time not yet due and only
                            ' refresh the label.
                            Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            InvokeIfRequired_Label(Me.lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            DoEnableButtons(False)
                            Try
                                ' Image index 2 is shown during a run, 0 after success, 1 after
                                ' failure, and 3 while a manual trigger waits for the semaphore.
                                InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 2)
                                Me.ProcessLogDetail = String.Empty
                                ' A fresh error list per run; its count after AfterProcess decides
                                ' success or failure, so errors from earlier runs cannot mark this
                                ' one failed.
                                Me.ProcessLog = New SmartAccErrMsgList
                                ' Paused for the body of the run; the Finally blocks and the outer
                                ' Finally turn it back on.
                                Me.tmrMaster.Enabled = False
                                ' The three process hooks run in a fixed order between
                                ' SetProcessStart and SetProcessEnd; an exception from any of them
                                ' skips the rest and goes to the Catch below.
                                SetProcessStart("")
                                BeforeProcess()

                                StartProcess()

                                AfterProcess()

                                SetProcessEnd()
                                ' Recomputed from the end time, so the interval counts from when a
                                ' run finishes: with a 30-minute interval, a run ending at 10:05
                                ' is next due at 10:35.
                                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                                ' Errors the hooks added to ProcessLog without throwing still mark
                                ' the run Failed, and the error text is kept for the status
                                ' dialog.
                                If Me.ProcessLog.Count > 0 Then
                                    Me.ProcessStatus = ProcessStatusEnum.Failed
                                    InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 1)
                                    InvokeIfRequired_Label(Me.lblNextProcessTime, "Process failed.")
                                    Me.ProcessLogDetail = String.Format("Failed. {0}{1}", vbNewLine, Me.ProcessLog.Text)
                                    If Me.ProcessLog.Text.Contains("Session could not be found") _
                                        Or Me.ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") _
                                        Or Me.ProcessLog.Text.Contains("The connection's current state is closed") _
                                        Or Me.ProcessLog.Text.Contains("Connection was closed") Then


                                    End If
                                Else
                                    Me.ProcessStatus = ProcessStatusEnum.Success
                                    InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 0)
                                    ' Elapsed time printed with four decimals, e.g. a start and
                                    ' end 12.5 seconds apart gives "Success. Time Elapsed :
                                    ' 12.5000 secs".
                                    Me.ProcessLogDetail = String.Format("Success. Time Elapsed : {0}", Me.ProcessEndTime.Subtract(Me.ProcessStartTime).TotalSeconds.ToString("0.0000 secs"))
                                End If
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed {0}", Me.AcClientSocketSyncID), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")

                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed {0}", Me.AcClientSocketSyncID), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                            Catch ex As Exception
                                InvokeIfRequired_Label(Me.lblNextProcessTime, "Process failed.")
                                ' The exception goes into ProcessLog as well, so
                                ' btnProcessState_Click shows it and the process-log procedure
                                ' below stores it.
                                Me.ProcessLog.Add(ex.ToString)
                                Me.ProcessLogDetail = String.Format("Failed. {0}{1}", vbNewLine, ex.ToString())
                                Me.ProcessStatus = ProcessStatusEnum.Failed
                                InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 1)
                                SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")

                                SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                            Finally
                                ' Runs after both success and failure, before the result is
                                ' written to the server.
                                Me.DoProcessFinalized()
                                Me.ProcessIsDownloadAll = False
                                Me.tmrMaster.Enabled = True
                                Me.ProcessNextRunTime = Now.AddMinutes(ProcessAutoRunInMinute)
                                Dim aSmartAccErrMsgList As New SmartAccErrMsgList
                                Try
                                    ' Stores the run's date, start and end times, status, trigger
                                    ' method and log text for this socket and task.
                                    Dim aSmartCommand As New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    aSmartCommand.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                    aSmartCommand.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                                    aSmartCommand.SetParameter("SyncDate", Today)
                                    aSmartCommand.SetParameter("SyncStartTime", Me.ProcessStartTime)
                                    aSmartCommand.SetParameter("SyncEndTime", Me.ProcessEndTime)
                                    aSmartCommand.SetParameter("SyncStatus", Me.ProcessStatus.ToString())
                                    aSmartCommand.SetParameter("SyncTriggerMethod", Me.ProcessTriggerMethod.ToString())
                                    aSmartCommand.SetParameter("SyncLog", Me.ProcessLog.Text)
                                    aSmartCommand.ExecuteNonQueryCommand(aSmartAccErrMsgList)
                                    ' Errors from the logging call itself are only written to the
                                    ' file and database logs; they do not change ProcessStatus.
                                    If aSmartAccErrMsgList.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, aSmartAccErrMsgList.Text), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, aSmartAccErrMsgList.Text), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                                    End If
                                Catch ex As Exception
                                    aSmartAccErrMsgList.Add(ex.ToString())
                                    SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, aSmartAccErrMsgList.Text), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                                    SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                                    ' If the logging call throws, ProcessLog is replaced by that
                                    ' error, so the status dialog then shows the logging failure
                                    ' instead of the run's own errors.
                                    Me.ProcessLog = aSmartAccErrMsgList
                                End Try


                                ' Resets a manual trigger so it counts for one run only; later
                                ' ticks again obey ProcessAutoRunEnabled.
                                Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try
                        Catch ex As Exception
                            ' Catches only what escapes the inner Try, including its Finally; the
                            ' run's own errors were already handled there.
                            SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                            SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, ex.Message), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                            InvokeIfRequired_Label(Me.lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            Application.DoEvents()
                        Finally
                            ' Sets the final next-run time and state on every path that reached
                            ' the login check, then re-enables the timer and buttons before
                            ' AfterProcessFinalized.
                            Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            Me.ProcessIsRunning = False
                            Me.ProcessIsDownloadAll = False
                            '--- Set Label to show next processing time.
                            InvokeIfRequired_Label(Me.lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                            Me.tmrMaster.Enabled = True
                            '--- Enable all form button.
                            DoEnableButtons(True)
                            '--- Call procedure to handle the current and next processing actions
                            Me.AfterProcessFinalized()
                        End Try
                    Else
                        ' Short retry when the server or SQL connection is unavailable,
                        ' independent of ProcessAutoRunInMinute.
                        Me.ProcessNextRunTime = Now.AddMinutes(3)
                        SmartFileLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", Me.ProcessNextRunTime.ToString)), String.Format("Task: {0} ({1})", Me.AcClientSocketSyncID, Me.FSyncProcessBatchID), "", "")
                        SmartDBLogger.Instance.WriteToLog(String.Format("Task Completed with Error {0} - {1}", Me.AcClientSocketSyncID, String.Format("Faild to connect to server. Retry again in 3 minutes. Next run: {0}", Me.ProcessNextRunTime.ToString)), String.Format("Task: {0}", Me.AcClientSocketSyncID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                        InvokeIfRequired_Label(Me.lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                        Application.DoEvents()
                    End If
                Else
                    ' Not yet due: only the label is refreshed.
                    InvokeIfRequired_Label(Me.lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                    Application.DoEvents()
                End If
            Else
                ' With auto-run off and no manual trigger, the next run time tracks Now, so a run
                ' starts on the first tick after auto-run is turned back on.
                Me.ProcessNextRunTime = Now
                InvokeIfRequired_Label(Me.lblNextProcessTime, String.Format("Next run: {0}", Me.ProcessNextRunTime.ToString))
                Application.DoEvents()
            End If
        Finally
            ' Restores the timer if an exception left the Try with the timer still disabled.
            If Me.tmrMaster.Enabled = False Then
                Me.tmrMaster.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the task's auto-run flag and interval from defaults, then from its dtSetting row if one
    ''' exists, and fills the two settings controls to match. Member and Stock default to 5 minutes
    ''' and other tasks to 30. Whatever happens, the Finally staggers the first run by task:
    ''' CashSales after 1 minute, Member and Stock after 3, others after 5.
    ''' </summary>
    Public Sub LoadSetting()
        Dim aSmartAccErrMsgList As New SmartAccErrMsgList
        Try
            ' Set before the controls are written so their change handlers do not save the values
            ' back.
            FLoadingSetting = True

            Me.ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
            If Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                Me.ProcessAutoRunInMinute = 5
            Else
                Me.ProcessAutoRunInMinute = 30
            End If
            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
            If SmartSyncControlBaseUploadOnly.dtSetting IsNot Nothing Then
                If SmartSyncControlBaseUploadOnly.dtSetting.Rows.Count > 0 Then
                    ' When rows exist but none matches this task, the defaults stay in the
                    ' properties and the controls are left unchanged without a log entry.
                    Dim aRow As DataRow = SmartSyncControlBaseUploadOnly.dtSetting.Rows.Find(Me.AcClientSocketSyncID)
                    If aRow IsNot Nothing Then
                        ' Only the exact text "Y" enables auto-run; any other value, including a
                        ' null field, disables it.
                        Me.ProcessAutoRunEnabled = aRow("SyncAutoRunEnabled").ToString().Equals("Y")
                        Me.ProcessAutoRunInMinute = Convert.ToInt32(aRow("SyncAutoRunInMinute"))
                        Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                        Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    End If
                Else
                    Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                    Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting", "", "")
                End If
            Else
                Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog(String.Format("No setting record found. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting", "", "")
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Error LoadSetting. Task: {0}", Me.AcClientSocketSyncID), "LoadSetting", "", "")
            aSmartAccErrMsgList.Add(ex.ToString)
            Me.ProcessLog = aSmartAccErrMsgList
        Finally
            FLoadingSetting = False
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
    ''' Saves the interval and checkbox state to the server through
    ''' pfSetAcClientSocketSyncAsSetting, then copies both into the running properties. The copy
    ''' happens even when the save failed, so the in-memory schedule can differ from the stored one.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim aSmartAccErrMsgList As New SmartAccErrMsgList
        Try
            Dim aSmartCommand As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            aSmartCommand.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            aSmartCommand.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            aSmartCommand.SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
            If Me.chkSyncAutoRunEnabled.Checked Then
                aSmartCommand.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                aSmartCommand.SetParameter("SyncAutoRunEnabled", "N")
            End If
            aSmartCommand.ExecuteNonQueryCommand(aSmartAccErrMsgList)
            aSmartCommand = Nothing

            ' Turns error-list failures into an exception so one Catch handles both kinds of
            ' failure.
            If aSmartAccErrMsgList.Count > 0 Then
                Throw New Exception(aSmartAccErrMsgList.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbNewLine, ex.Message), "UpdateSynchronizeSettings", "", "")
            aSmartAccErrMsgList.Add(ex.ToString)
            Me.ProcessLog = aSmartAccErrMsgList
        End Try
        Me.ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
        ' The new interval takes effect from the next computed run time; the current
        ' ProcessNextRunTime is not moved.
        Me.ProcessAutoRunInMinute = CInt(Me.txtSyncAutoRunInMinute.EditValue)

    End Sub
    ''' <summary>
    ''' Variant used by the checkbox Click handler: it stores and applies the opposite of the
    ''' current Checked value, e.g. Checked = True saves "N" and turns auto-run off.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim aSmartAccErrMsgList As New SmartAccErrMsgList
        Try
            Dim aSmartCommand As New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            aSmartCommand.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            aSmartCommand.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            ' A non-positive interval in the editor falls back to the current property, e.g.
            ' EditValue 0 with ProcessAutoRunInMinute 30 sends 30.
            aSmartCommand.SetParameter("SyncAutoRunInMinute", If(Me.txtSyncAutoRunInMinute.EditValue > 0, Me.txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
            If Me.chkSyncAutoRunEnabled.Checked = False Then
                aSmartCommand.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                aSmartCommand.SetParameter("SyncAutoRunEnabled", "N")
            End If
            aSmartCommand.ExecuteNonQueryCommand(aSmartAccErrMsgList)
            aSmartCommand = Nothing

            If aSmartAccErrMsgList.Count > 0 Then
                Throw New Exception(aSmartAccErrMsgList.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Failed to update setting for Task: {0}{1}{2}", Me.AcClientSocketSyncID, vbNewLine, ex.Message), "UpdateSynchronizeSettings", "", "")
            aSmartAccErrMsgList.Add(ex.ToString)
            Me.ProcessLog = aSmartAccErrMsgList
        End Try
        Me.ProcessAutoRunEnabled = Not (Me.chkSyncAutoRunEnabled.Checked)
        ' The interval property changes only for a positive editor value, matching what was sent
        ' above.
        If Me.txtSyncAutoRunInMinute.EditValue > 0 Then Me.ProcessAutoRunInMinute = CInt(Me.txtSyncAutoRunInMinute.EditValue)
    End Sub

    ''' <summary>
    ''' Shows the error list after a failed run, otherwise the detail text, which holds the elapsed
    ''' time after a success.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        Using c As New cli20020ProcessLog
            If Me.ProcessStatus = ProcessStatusEnum.Failed Then
                c.mmLog.Text = Me.ProcessLog.Text
            Else
                c.mmLog.Text = Me.ProcessLogDetail
            End If
            c.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Saves only changes made outside LoadSetting and only for intervals above zero.
    ''' </summary>
    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        If Not FLoadingSetting AndAlso Me.txtSyncAutoRunInMinute.EditValue > 0 Then
            Me.UpdateSynchronizeSettings()
        End If
    End Sub

    ''' <summary>
    ''' Click, not a Checked-changed event, drives the save, and the KeyDown handler below blocks
    ''' the space key.
    ''' </summary>
    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        Me.UpdateSynchronizeSettingsTriggerByCheckBox()

    End Sub

    ''' <summary>
    ''' Has no effect while the whole control is disabled.
    ''' </summary>
    Public Sub SetSettingEnable(IsEnable As Boolean)
        If Me.Enabled = True Then
            Me.txtSyncAutoRunInMinute.Enabled = IsEnable
            Me.chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub

    Private Sub chkSyncAutoRunEnabled_KeyDown(sender As Object, e As KeyEventArgs) Handles chkSyncAutoRunEnabled.KeyDown
        '--- Always prevent space to check / uncheck
        If e.KeyCode = Keys.Space Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Sets a label's text from any thread by marshalling through Invoke, which blocks the caller
    ''' until the UI thread has applied it. Disposed labels are skipped and exceptions are
    ''' swallowed, so a failed label update does not propagate into DoSyncTask.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(ByVal param_Label As DevExpress.XtraEditors.LabelControl, ByVal strText As String)
        'Ref: https://www.myvbtutor.com/threading-in-vb-net.html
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
    ''' Same marshalling pattern as InvokeIfRequired_Label, applied to Visible.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label_Visible(ByVal param_Label As DevExpress.XtraEditors.LabelControl, ByVal paramVisible As Boolean)
        'Ref: https://www.myvbtutor.com/threading-in-vb-net.html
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
    ''' Same marshalling pattern for a progress bar position, available to derived classes.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramPosition As Integer)
        'Ref: https://www.myvbtutor.com/threading-in-vb-net.html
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
    ''' Same marshalling pattern for a progress bar's maximum, available to derived classes.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramMaximum As Integer)
        'Ref: https://www.myvbtutor.com/threading-in-vb-net.html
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
    ''' Same marshalling pattern for the status button's image; the index values used by this class
    ''' are set in DoSyncTask and the DoXxxNow overrides.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(ByVal param_btnProcessState As DevExpress.XtraEditors.SimpleButton, ByVal param_ImageIndex As Integer)
        'Ref: https://www.myvbtutor.com/threading-in-vb-net.html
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
    ''' Enables or disables only SimpleButtons named btnUpdate, btnDownloadAll, btnUpload or
    ''' btnSynchronize that sit directly in gcMain.Controls; buttons nested deeper are not reached.
    ''' </summary>
    Protected Sub DoEnableButtons(ByVal paramEnabled As Boolean)
        Try

            For Each c As Control In Me.gcMain.Controls
                If TypeOf c Is DevExpress.XtraEditors.SimpleButton AndAlso (c.Name.Equals("btnUpdate") Or c.Name.Equals("btnDownloadAll") Or c.Name.Equals("btnUpload") Or c.Name.Equals("btnSynchronize")) Then
                    If c.IsDisposed = False Then
                        If c.InvokeRequired Then
                            c.Invoke(Sub() c.Enabled = paramEnabled)
                        Else
                            c.Enabled = paramEnabled
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as DoEnableButtons, limited to the CheckEdit named chkSyncAutoRunEnabled
    ''' directly inside gcMain.
    ''' </summary>
    Protected Sub DoEnableCheckEdits(ByVal paramEnabled As Boolean)
        Try
            For Each c As Control In Me.gcMain.Controls
                If TypeOf c Is DevExpress.XtraEditors.CheckEdit AndAlso (c.Name.Equals("chkSyncAutoRunEnabled")) Then
                    If c.IsDisposed = False Then
                        If c.InvokeRequired Then
                            c.Invoke(Sub() c.Enabled = paramEnabled)
                        Else
                            c.Enabled = paramEnabled
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only files ending in ".syn" trigger processing; other files created in the command directory
    ''' are ignored here.
    ''' </summary>
    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        If e.Name.EndsWith(".syn") Then
            Me.DoProcessBatchCommand()
        End If

    End Sub
    ''' <summary>
    ''' Scans every file in the command directory, not only the one that raised the event. Each file
    ''' for which DoProcessBatchFile returns True makes the task due now, so the next timer tick
    ''' starts DoSyncTask.
    ''' </summary>
    Private Sub DoProcessBatchCommand()
        Dim di As New IO.DirectoryInfo(Me.FMySmartSyncFileManager.TargetSyncCommandDirectory)
        Dim aryFi As IO.FileInfo() = di.GetFiles()
        Dim fi As IO.FileInfo
        '--- Process every batch command file in the command directory
        For Each fi In aryFi
            If Me.FMySmartSyncFileManager.DoProcessBatchFile(fi.FullName, fi.Name) Then
                Me.ProcessNextRunTime = Now
            End If
        Next

    End Sub
    ''' <summary>
    ''' Manual trigger: runs the base handler, marks the button with image 3 while waiting, then
    ''' runs DoSyncTask under the shared semaphore. The label shows the semaphore's free count and
    ''' whether this task is running, e.g. "0/N" while another instance holds the slot.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()

        MyBase.DoUploadNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)

        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "N"))
        End If

        ' Waits without blocking the UI thread while another instance or tick holds the slot.
        Await SmartSyncControlBaseUploadOnly.semaphoreSlim.WaitAsync()
        Try
            '--- https://stackoverflow.com/questions/69200329/string-textstatus-appward-e-progressstring-triggers-a-refresh-of-ui-but-le

            Await System.Threading.Tasks.Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)

        Finally
            ' Released in Finally so queued callers continue even when DoSyncTask throws.
            SmartSyncControlBaseUploadOnly.semaphoreSlim.Release()

        End Try


    End Sub
    ''' <summary>
    ''' Same flow as DoUploadNow after its own base handler.
    ''' </summary>
    Protected Overrides Async Sub DoProcessNow()
        MyBase.DoProcessNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "N"))
        End If

        Await SmartSyncControlBaseUploadOnly.semaphoreSlim.WaitAsync()
        Try
            '--- https://stackoverflow.com/questions/69200329/string-textstatus-appward-e-progressstring-triggers-a-refresh-of-ui-but-le

            Await System.Threading.Tasks.Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)

        Finally
            SmartSyncControlBaseUploadOnly.semaphoreSlim.Release()

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as DoUploadNow after its own base handler; DoSyncTask clears ProcessIsDownloadAll
    ''' when the run ends.
    ''' </summary>
    Protected Overrides Async Sub DoDownloadAllNow()
        MyBase.DoDownloadAllNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "N"))
        End If

        Await SmartSyncControlBaseUploadOnly.semaphoreSlim.WaitAsync()
        Try
            '--- https://stackoverflow.com/questions/69200329/string-textstatus-appward-e-progressstring-triggers-a-refresh-of-ui-but-le

            Await System.Threading.Tasks.Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)

        Finally
            SmartSyncControlBaseUploadOnly.semaphoreSlim.Release()

        End Try
    End Sub


    ''' <summary>
    ''' Same flow as DoUploadNow after its own base handler.
    ''' </summary>
    Protected Overrides Async Sub DoUpdateNow()
        MyBase.DoUpdateNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "Y"))
        Else
            InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "N"))
        End If

        Await SmartSyncControlBaseUploadOnly.semaphoreSlim.WaitAsync()
        Try
            '--- https://stackoverflow.com/questions/69200329/string-textstatus-appward-e-progressstring-triggers-a-refresh-of-ui-but-le

            Await System.Threading.Tasks.Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)

        Finally
            SmartSyncControlBaseUploadOnly.semaphoreSlim.Release()

        End Try


    End Sub
    ''' <summary>
    ''' Each second, updates the countdown and the semaphore label, then runs DoSyncTask under the
    ''' shared semaphore; DoSyncTask itself returns quickly when the run is not yet due. Ticks that
    ''' arrive while the slot is held queue up in WaitAsync and each runs DoSyncTask in turn.
    ''' </summary>
    Private Async Sub timer_Elapsed(sender As Object, e As EventArgs)
        'Ref: https://www.codeproject.com/Questions/5282544/Unable-to-Stop-Thread-running-a-newly-Created-Use
        '--- https://stackoverflow.com/questions/69200329/string-textstatus-appward-e-progressstring-triggers-a-refresh-of-ui-but-le
        If Me.DesignMode = False Then
            If Me.FEnabledSyncThreadToken Then
                ' Negative once the run is overdue, e.g. a next-run time 4 seconds in the past
                ' shows "Running in: -4 sec".
                Dim aTS As TimeSpan = Me.ProcessNextRunTime - Now()
                Dim strText As String = String.Format("Running in: {0} sec", aTS.TotalSeconds.ToString("n0"))
                InvokeIfRequired_Label(Me.lblCountDownToRun, strText)

                If Me.ProcessIsRunning Then
                    InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "Y"))
                Else
                    InvokeIfRequired_Label(lblSemaphoreSlimCurrentCount, String.Format("{0}/{1}", SmartSyncControlBaseUploadOnly.semaphoreSlim.CurrentCount.ToString(), "N"))
                End If

                Await SmartSyncControlBaseUploadOnly.semaphoreSlim.WaitAsync()
                Try
                    Await System.Threading.Tasks.Task.Run(Sub() Me.DoSyncTask()).ConfigureAwait(False)

                Finally
                    SmartSyncControlBaseUploadOnly.semaphoreSlim.Release()
                End Try


            End If
        End If

    End Sub

End Class
