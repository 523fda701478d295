' Hosts one scheduled synchronisation task in a user control and runs it on a timer, on manual
' request, or when a batch command file asks for an early run. A one-second timer and four manual
' entry points (upload, process, download-all, update) each wait on a semaphore shared by every
' instance, then run DoSyncTask on a thread-pool thread, so only one task runs at a time across
' all such controls. DoSyncTask checks the due time and server login, runs the hook sequence from
' SetProcessStart through SetProcessEnd, records the outcome in the database and the loggers, and
' sets the next due time. LoadSetting reads the interval and auto-run flag from the shared
' dtSetting table, and the two Update methods write control edits back through a stored procedure.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports System.Threading
Imports DevExpress.XtraBars.Docking2010.Customization
Imports DevExpress.XtraGrid.Views.Base
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Remoting

Public Class SmartSyncControlBase
    Inherits SmartSyncControl
    ''' <summary>
    ''' Settings table shared by every instance; LoadSetting looks rows up by AcClientSocketSyncID
    ''' with Rows.Find, so the table needs a primary key on that column.
    ''' </summary>
    Public Shared dtSetting As DataTable
    ''' <summary>
    ''' True only while LoadSetting runs, so that filling the minute editor does not fire a database
    ''' write through txtSyncAutoRunInMinute_ValueChanged.
    ''' </summary>
    Private FLoadingSetting As Boolean = False
    ''' <summary>
    ''' Shared with an initial and maximum count of 1, so DoSyncTask runs for at most one instance
    ''' at a time across the whole process; every other tick or button press waits its turn.
    ''' </summary>
    Protected Shared semaphoreSlim As SemaphoreSlim = New SemaphoreSlim(1, 1)

    ''' <summary>
    ''' One-second heartbeat created in the Load handler; DoSyncTask turns it off during a run and
    ''' turns it back on in its Finally blocks.
    ''' </summary>
    Protected tmrMaster As System.Timers.Timer
    ''' <summary>
    ''' When False, timer ticks neither update the countdown nor start a sync; manual entry points
    ''' ignore it.
    ''' </summary>
    Protected FEnabledSyncThreadToken As Boolean = True
    Protected FMySmartSyncFileManager As SmartSyncFileManager
    ''' <summary>
    ''' Eight characters taken from a fresh GUID for each run, so file and database log lines from
    ''' the same run can be matched.
    ''' </summary>
    Private FSyncProcessBatchID As String

    Public Delegate Sub SetFormAccessCallBack(paramForm As cli00000)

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
    ''' Designer default: auto-run off with a 30-minute interval; LoadSetting later replaces both.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = False
        Me.ProcessAutoRunInMinute = 30
        Me.FEnabledSyncThreadToken = True
    End Sub
    Sub New(AutoRunEnabled As Boolean, AutoRunInMinute As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ProcessAutoRunEnabled = AutoRunEnabled
        Me.ProcessAutoRunInMinute = AutoRunInMinute
        Me.FEnabledSyncThreadToken = True
    End Sub
    ''' <summary>
    ''' The timer is only built outside the designer, so a control placed on a form at design time
    ''' never syncs.
    ''' </summary>
    Private Sub SmartSyncControlBase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            Me.FEnabledSyncThreadToken = True
            Me.tmrMaster = New System.Timers.Timer(1000)
            Me.tmrMaster.Enabled = True
            AddHandler Me.tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If
    End Sub

    Private Sub SetFormAccess(ByVal paramForm As cli00000)
        If paramForm.InvokeRequired Then
            Dim d As New SetFormAccessCallBack(AddressOf SetFormAccess)
            paramForm.Invoke(d, New Object() {(paramForm)})
        End If
    End Sub
    Public Event ProcessFinalizedEvent As EventHandler

    ''' <summary>
    ''' Runs one sync cycle when due, on a thread-pool thread, while the caller holds semaphoreSlim.
    ''' A run happens if auto-run is on or the trigger is not Auto, and Now has reached
    ''' ProcessNextRunTime. For example, with a 30-minute interval and a tick at 10:00 that finds
    ''' the task due, the next run is set to 10:30 before the work starts and is set again from the
    ''' finish time afterwards. The outer Finally keeps the timer running on every path.
    ''' </summary>
    Protected Overrides Sub DoSyncTask()
        Try
            If Me.ProcessAutoRunEnabled Or Me.ProcessTriggerMethod <> ProcessTriggerMethodEnum.Auto Then
                If Now >= Me.ProcessNextRunTime Then
                    ' The GUID's string form starts with eight hex digits, so every batch ID is
                    ' eight characters long.
                    Me.FSyncProcessBatchID = $"{Guid.NewGuid.ToString.Substring(0, 8)}"
                    Dim ConnectionServer As SmartConnectionServerLib = New SmartConnectionServerLib(SmartConnectionLib.Instance.ServerURL,
                                           SmartConnectionLib.Instance.ServiceName, SmartClientEmbeddedDB.Instance.LastUserName, SmartClientEmbeddedDB.Instance.LastPassword, SmartClientEmbeddedDB.Instance.LastDatabaseName)
                    SmartFileLogger.Instance.WriteToLog($"Task Init {Me.AcClientSocketSyncID}", $"Task: {Me.AcClientSocketSyncID} ({Me.FSyncProcessBatchID})", "", "")

                    ' Both the remote login and the local SQL connection must be up; if either is
                    ' down, the Else branch reschedules instead of running.
                    Dim blnIsSQLClientAvailable As Boolean = SmartSQLClient.Instance.CheckConnectionIsOpen
                    If ConnectionServer.IsLoginSuccess And blnIsSQLClientAvailable Then
                        SmartDBLogger.Instance.WriteToLog("Syncing.....", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
                        Try
                            Me.ProcessIsRunning = True
                            ' Moved forward before the work starts, so ticks that arrive during a
                            ' long run do not see the task as due again.
                            Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                            Me.DoEnableButtons(False)
                            Try
                                InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 2)

                                ' Reset so that anything added to ProcessLog by the hooks below
                                ' comes from this run only; a non-empty log after SetProcessEnd
                                ' marks the run as failed.
                                Me.ProcessLogDetail = String.Empty
                                Me.ProcessLog = New SmartAccErrMsgList
                                ' The timer is stopped so that it raises no further ticks while
                                ' the run is in progress; both Finally blocks restart it.
                                Me.tmrMaster.Enabled = False
                                ' The hooks run in a fixed order: start time, before, main work,
                                ' after, end time. ProcessStartTime and ProcessEndTime then give
                                ' the elapsed time reported below.
                                Me.SetProcessStart()
                                Me.BeforeProcess()
                                Me.StartProcess()
                                Me.AfterProcess()
                                Me.SetProcessEnd()
                                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                                ' A hook can report failure without throwing, by adding entries to
                                ' ProcessLog.
                                If Me.ProcessLog.Count > 0 Then
                                    Me.ProcessStatus = ProcessStatusEnum.Failed
                                    Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 1)
                                    Me.InvokeIfRequired_Label(Me.lblNextProcessTime, $"Process failed.")
                                    Me.ProcessLogDetail = $"Failed. {vbCrLf}{Me.ProcessLog.Text}"
                                    If Me.ProcessLog.Text.Contains("Session could not be found") Or Me.ProcessLog.Text.Contains("No connection could be made because the target machine actively refused it") Or
                                                            Me.ProcessLog.Text.Contains("The connection's current state is closed") Or Me.ProcessLog.Text.Contains("Connection was closed") Then
                                    End If
                                Else
                                    Me.ProcessStatus = ProcessStatusEnum.Success
                                    Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 0)
                                    ' For example, a run from 10:00:00.0 to 10:00:02.5 is reported
                                    ' as "2.5000 secs".
                                    Me.ProcessLogDetail = $"Success. Time Elapsed : {Me.ProcessEndTime.Subtract(Me.ProcessStartTime).TotalSeconds.ToString("0.0000 secs")}"
                                End If
                                SmartFileLogger.Instance.WriteToLog($"Task Completed {Me.AcClientSocketSyncID}", $"Task: {Me.AcClientSocketSyncID} ({Me.FSyncProcessBatchID})", "", "")
                                SmartDBLogger.Instance.WriteToLog($"Completed", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                            Catch ex As Exception
                                ' An exception thrown by any hook ends the run here; the exception
                                ' text is added to ProcessLog so the status button shows it.
                                InvokeIfRequired_Label(Me.lblNextProcessTime, $"Process failed.")

                                Me.ProcessLog.Add(ex.ToString)
                                Me.ProcessLogDetail = $"Failed. {vbCrLf}{ex}"
                                Me.ProcessStatus = ProcessStatusEnum.Failed
                                InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 1)

                                SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {ex.Message}", $"Task: {Me.AcClientSocketSyncID} ({Me.FSyncProcessBatchID})", "", "")
                                SmartDBLogger.Instance.WriteToLog($"Error Found {Me.AcClientSocketSyncID} - {ex.Message}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                            Finally
                                ' Runs whether the hooks succeeded or failed, so the state reset
                                ' and the database record below happen for every attempted run.
                                Me.DoProcessFinalized()
                                Me.ProcessIsDownloadAll = False
                                Me.tmrMaster.Enabled = True
                                Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                                ' Kept apart from ProcessLog so that a failure to record the run
                                ' does not change the run's own status; it only replaces
                                ' ProcessLog when the recording call itself throws.
                                Dim ErrLog As SmartAccErrMsgList = New SmartAccErrMsgList
                                Try
                                    ' Stores the run's date, start and end times, status, trigger
                                    ' method and log text for this socket and task in the
                                    ' database.
                                    Dim cmdAcClientSocket As SmartCommand = New SmartCommand("exec pfSetAcClientSocketSyncAsProcessLog @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncDate#d, @SyncStartTime#t, @SyncEndTime#t, @SyncStatus#s, @SyncTriggerMethod#s, @SyncLog#s ")
                                    cmdAcClientSocket.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                                    cmdAcClientSocket.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
                                    cmdAcClientSocket.SetParameter("SyncDate", Today)
                                    cmdAcClientSocket.SetParameter("SyncStartTime", Me.ProcessStartTime)
                                    cmdAcClientSocket.SetParameter("SyncEndTime", Me.ProcessEndTime)
                                    cmdAcClientSocket.SetParameter("SyncStatus", Me.ProcessStatus.ToString)
                                    cmdAcClientSocket.SetParameter("SyncTriggerMethod", Me.ProcessTriggerMethod.ToString)
                                    cmdAcClientSocket.SetParameter("SyncLog", Me.ProcessLog.Text)
                                    cmdAcClientSocket.ExecuteNonQueryCommand(ErrLog)
                                    If ErrLog.Count > 0 Then
                                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {ErrLog.Text}", $"Task: {Me.AcClientSocketSyncID} ({Me.FSyncProcessBatchID})", "", "")
                                        SmartDBLogger.Instance.WriteToLog($"Error Found {Me.AcClientSocketSyncID} - {ErrLog.Text}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                                    End If

                                Catch ex As Exception
                                    ErrLog.Add(ex.ToString)
                                    SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {ErrLog.Text}", $"Task: {Me.AcClientSocketSyncID} ({Me.FSyncProcessBatchID})", "", "")
                                    SmartDBLogger.Instance.WriteToLog($"Error Found {Me.AcClientSocketSyncID} - {ex.Message}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                                    Me.ProcessLog = ErrLog
                                End Try
                                ' The trigger goes back to Auto so that the next run needs
                                ' auto-run or a new manual request.
                                Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            End Try
                            ' Leaves the method once the run is handled; the outer Finally still
                            ' resets the state and re-enables the buttons.
                            Return
                        Catch ex As Exception
                            SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {ex.Message}", $"Task: {Me.AcClientSocketSyncID} ({Me.FSyncProcessBatchID})", "", "")
                            SmartDBLogger.Instance.WriteToLog($"Error Found {Me.AcClientSocketSyncID} - {ex.Message}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)

                            InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                            Windows.Forms.Application.DoEvents()
                        Finally
                            ' Runs on every path after a login succeeds, so ProcessIsRunning is
                            ' always cleared and the buttons come back even if the run throws.
                            Me.ProcessNextRunTime = Now.AddMinutes(Me.ProcessAutoRunInMinute)
                            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
                            Me.ProcessIsRunning = False
                            Me.ProcessIsDownloadAll = False
                            InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                            Me.tmrMaster.Enabled = True
                            Me.DoEnableButtons(True)

                            Me.AfterProcessFinalized()
                        End Try
                    Else
                        ' A failed login or closed SQL connection gives a short retry: at 10:00
                        ' the next attempt is set for 10:03, whatever the configured interval.
                        Me.ProcessNextRunTime = Now.AddMinutes(3)
                        SmartFileLogger.Instance.WriteToLog($"Task Completed with Error {Me.AcClientSocketSyncID} - {$"Faild to connect to server. Retry again in 3 minutes. Next run: {Me.ProcessNextRunTime.ToString}"}", $"Task: {Me.AcClientSocketSyncID} ({Me.FSyncProcessBatchID})", "", "")
                        SmartDBLogger.Instance.WriteToLog($"Error Found {Me.AcClientSocketSyncID} - {$"Faild to connect to server. Retry again in 3 minutes. Next run: {Me.ProcessNextRunTime.ToString}"}", $"Task: {Me.AcClientSocketSyncID}", Me.AcClientSocketSyncID, Me.SyncProcessBatchID, True)
                        InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                        Windows.Forms.Application.DoEvents()
                    End If
                Else
                    ' Not due yet; only the label is refreshed.
                    InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                    Windows.Forms.Application.DoEvents()
                End If
            Else
                ' With auto-run off and an Auto trigger, the due time follows the clock, so a run
                ' starts on the first tick after auto-run is switched on.
                Me.ProcessNextRunTime = Now
                InvokeIfRequired_Label(Me.lblNextProcessTime, $"Next run: {Me.ProcessNextRunTime.ToString}")
                Windows.Forms.Application.DoEvents()
            End If


        Finally
            ' Covers the paths where DoSyncTask returns without reaching the inner Finally, such
            ' as an exception thrown before the timer is stopped.
            If Not Me.tmrMaster.Enabled Then
                Me.tmrMaster.Enabled = True
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets this task's auto-run flag and interval from the checkbox and fixed defaults, then from
    ''' its row in dtSetting if one exists, and shows them in the controls. It always sets the first
    ''' due time, even if loading fails.
    ''' </summary>
    Public Sub LoadSetting()
        Dim ErrLog As SmartAccErrMsgList = New SmartAccErrMsgList
        Try
            FLoadingSetting = True

            Me.ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
            ' Default interval: 5 minutes for "Member" and "Stock", 30 for all other tasks; a
            ' matching settings row replaces it.
            If Me.AcClientSocketSyncID = "Member" Or Me.AcClientSocketSyncID = "Stock" Then
                Me.ProcessAutoRunInMinute = 5
            Else
                Me.ProcessAutoRunInMinute = 30
            End If

            Me.ProcessTriggerMethod = ProcessTriggerMethodEnum.Auto
            If dtSetting IsNot Nothing Then
                If dtSetting.Rows.Count > 0 Then
                    ' Rows.Find searches on the table's primary key. With no key defined it
                    ' throws, which the Catch below logs and stores in ProcessLog.
                    Dim dr As DataRow = dtSetting.Rows.Find(Me.AcClientSocketSyncID)
                    If dr IsNot Nothing Then
                        ' Only the exact text "Y" turns auto-run on; any other value, including
                        ' "y" or DBNull, turns it off.
                        Me.ProcessAutoRunEnabled = dr("SyncAutoRunEnabled").ToString.Equals("Y")
                        ' Convert.ToInt32 throws on DBNull or on text that is not a number; the
                        ' Catch then leaves the defaults set above.
                        Me.ProcessAutoRunInMinute = Convert.ToInt32(dr("SyncAutoRunInMinute"))
                        Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                        Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    End If
                Else
                    Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                    Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                    SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {Me.AcClientSocketSyncID}", $"LoadSetting", "", "")
                End If
            Else
                Me.chkSyncAutoRunEnabled.Checked = Me.ProcessAutoRunEnabled
                Me.txtSyncAutoRunInMinute.EditValue = Me.ProcessAutoRunInMinute
                SmartFileLogger.Instance.WriteToLog($"No setting record found. Task: {Me.AcClientSocketSyncID}", $"LoadSetting", "", "")
            End If


        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Error LoadSetting. Task: {Me.AcClientSocketSyncID}", $"LoadSetting", "", "")

            ErrLog.Add(ex.ToString)
            Me.ProcessLog = ErrLog
        Finally
            ' The flag is cleared before the due time is set, so edits made after loading are
            ' saved again.
            FLoadingSetting = False
            ' First run after loading: "CashSales" after 1 minute, "Member" and "Stock" after 3,
            ' all others after 5. For example, loading at 09:00 schedules "Stock" for 09:03
            ' whatever its saved interval.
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
    ''' Saves the minute editor and checkbox to the database, then copies them into the run
    ''' settings. The copy also happens when the save fails, so the running schedule can differ from
    ''' the stored one until the next load.
    ''' </summary>
    Public Sub UpdateSynchronizeSettings()
        Dim ErrLog As SmartAccErrMsgList = New SmartAccErrMsgList
        Try

            Dim cmdAcClientSocket As SmartCommand = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            cmdAcClientSocket.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            cmdAcClientSocket.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            ' The editor value is passed unconverted; the handler that calls this method only does
            ' so for values above 0.
            cmdAcClientSocket.SetParameter("SyncAutoRunInMinute", Me.txtSyncAutoRunInMinute.EditValue)
            If Me.chkSyncAutoRunEnabled.Checked Then
                cmdAcClientSocket.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                cmdAcClientSocket.SetParameter("SyncAutoRunEnabled", "N")
            End If
            cmdAcClientSocket.ExecuteNonQueryCommand(ErrLog)
            cmdAcClientSocket = Nothing
            If ErrLog.Count > 0 Then
                ' A reported error is turned into an exception so it goes through the same
                ' log-and-store path as a thrown one.
                Throw New Exception(ErrLog.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {Me.AcClientSocketSyncID}{vbCrLf}{ex.Message}", $"UpdateSynchronizeSettings", "", "")

            ErrLog.Add(ex.ToString)
            Me.ProcessLog = ErrLog
        End Try
        Me.ProcessAutoRunEnabled = Me.chkSyncAutoRunEnabled.Checked
        Me.ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
    End Sub
    ''' <summary>
    ''' Called from the checkbox Click handler. It sends and applies the opposite of the box's
    ''' Checked value as read at that moment, so both the database and ProcessAutoRunEnabled get the
    ''' negated state.
    ''' </summary>
    Public Sub UpdateSynchronizeSettingsTriggerByCheckBox()
        Dim ErrLog As SmartAccErrMsgList = New SmartAccErrMsgList
        Try

            Dim cmdAcClientSocket As SmartCommand = New SmartCommand("Exec pfSetAcClientSocketSyncAsSetting @AcClientSocketID#s, @AcClientSocketSyncID#s, @SyncAutoRunInMinute#n, @SyncAutoRunEnabled#s")
            cmdAcClientSocket.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            cmdAcClientSocket.SetParameter("AcClientSocketSyncID", Me.AcClientSocketSyncID)
            ' A minute value that is not positive is replaced by the current interval; for
            ' example, an editor value of 0 with a 30-minute interval sends 30.
            cmdAcClientSocket.SetParameter("SyncAutoRunInMinute", If(Me.txtSyncAutoRunInMinute.EditValue > 0, Me.txtSyncAutoRunInMinute.EditValue, ProcessAutoRunInMinute))
            If Not Me.chkSyncAutoRunEnabled.Checked Then
                cmdAcClientSocket.SetParameter("SyncAutoRunEnabled", "Y")
            Else
                cmdAcClientSocket.SetParameter("SyncAutoRunEnabled", "N")
            End If
            cmdAcClientSocket.ExecuteNonQueryCommand(ErrLog)
            cmdAcClientSocket = Nothing
            If ErrLog.Count > 0 Then
                Throw New Exception(ErrLog.Text)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog($"Failed to update setting for Task: {Me.AcClientSocketSyncID}{vbCrLf}{ex.Message}", $"UpdateSynchronizeSettings", "", "")

            ErrLog.Add(ex.ToString)
            Me.ProcessLog = ErrLog
        End Try
        Me.ProcessAutoRunEnabled = Not Me.chkSyncAutoRunEnabled.Checked
        ' The interval only changes for a positive editor value, which matches the value sent to
        ' the database above.
        If Me.txtSyncAutoRunInMinute.EditValue > 0 Then Me.ProcessAutoRunInMinute = Me.txtSyncAutoRunInMinute.EditValue
    End Sub

    ''' <summary>
    ''' Shows the error list after a failed run, otherwise the success or elapsed-time summary from
    ''' ProcessLogDetail.
    ''' </summary>
    Private Sub btnProcessState_Click(sender As Object, e As EventArgs) Handles btnProcessState.Click
        Using frmLog As cli20020ProcessLog = New cli20020ProcessLog
            If Me.ProcessStatus = ProcessStatusEnum.Failed Then
                frmLog.mmLog.Text = Me.ProcessLog.Text
            Else
                frmLog.mmLog.Text = Me.ProcessLogDetail
            End If
            frmLog.ShowDialog()
        End Using
    End Sub


    Private Sub txtSyncAutoRunInMinute_ValueChanged(sender As Object, e As EventArgs) Handles txtSyncAutoRunInMinute.ValueChanged
        ' Writes to the database only when the user changes the value and it is above 0; changes
        ' made by LoadSetting are ignored.
        If Not FLoadingSetting AndAlso Me.txtSyncAutoRunInMinute.EditValue > 0 Then
            Me.UpdateSynchronizeSettings()
        End If

    End Sub

    Private Sub chkSyncAutoRunEnabled_Click(sender As Object, e As EventArgs) Handles chkSyncAutoRunEnabled.Click
        Me.UpdateSynchronizeSettingsTriggerByCheckBox()
    End Sub
    ''' <summary>
    ''' Has no effect while the whole control is disabled, so the editors keep their current enabled
    ''' state until the control is enabled again.
    ''' </summary>
    Public Sub SetSettingEnable(IsEnable As Boolean)
        If Me.Enabled Then
            Me.txtSyncAutoRunInMinute.Enabled = IsEnable
            Me.chkSyncAutoRunEnabled.Enabled = IsEnable
        End If
    End Sub
    Private Sub chkSyncAutoRunEnabled_KeyDown(sender As Object, e As KeyEventArgs) Handles chkSyncAutoRunEnabled.KeyDown
        ' Space is consumed, so the checkbox cannot be toggled from the keyboard.
        If e.KeyCode = Keys.Space Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Passes each file in the command directory to the file manager; each file it reports as
    ''' handled makes the task due at once, and the next timer tick starts the run.
    ''' FMySmartSyncFileManager must be set before this is called.
    ''' </summary>
    Public Sub DoProcessBatchCommand()
        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(FMySmartSyncFileManager.TargetSyncCommandDirectory)

        For Each fi As System.IO.FileInfo In di.GetFiles()
            If FMySmartSyncFileManager.DoProcessBatchFile(fi.FullName, fi.Name) Then
                Me.ProcessNextRunTime = Now
            End If
        Next

    End Sub

    ''' <summary>
    ''' DoSyncTask runs on a thread-pool thread, so this and the helpers below move the change onto
    ''' the control's UI thread with a blocking Invoke. They skip disposed controls and discard any
    ''' exception, so a closed form does not stop a sync.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(param_Label As DevExpress.XtraEditors.LabelControl, strText As String)
        Try
            If Not param_Label.IsDisposed Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(New DEL_0VOID_PARAM(Sub()
                                                               param_Label.Text = strText
                                                           End Sub))
                Else
                    param_Label.Text = strText
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub InvokeIfRequired_Label_Visible(param_Label As DevExpress.XtraEditors.LabelControl, paramVisible As Boolean)
        Try
            If Not param_Label.IsDisposed Then
                If param_Label.InvokeRequired Then
                    param_Label.Invoke(New DEL_0VOID_PARAM(Sub()
                                                               param_Label.Visible = paramVisible
                                                           End Sub))
                Else
                    param_Label.Visible = paramVisible
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, paramPosition As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(New DEL_0VOID_PARAM(Sub()
                                                                    param_pbarMaster.Position = paramPosition
                                                                End Sub))
                Else
                    param_pbarMaster.Position = paramPosition
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, paramMaximum As Integer)
        Try
            If Not param_pbarMaster.IsDisposed Then
                If param_pbarMaster.InvokeRequired Then
                    param_pbarMaster.Invoke(New DEL_0VOID_PARAM(Sub()
                                                                    param_pbarMaster.Properties.Maximum = paramMaximum
                                                                End Sub))
                Else
                    param_pbarMaster.Properties.Maximum = paramMaximum
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Image index values used by this control: 2 when a run starts, 0 after success, 1 after
    ''' failure, 3 when a manual request starts waiting for the semaphore.
    ''' </summary>
    Protected Sub InvokeIfRequired_btnProcessState_SetImageIndex(param_btnProcessState As DevExpress.XtraEditors.SimpleButton, param_ImageIndex As Integer)
        Try
            If Not param_btnProcessState.IsDisposed Then
                If Me.btnProcessState.InvokeRequired Then
                    param_btnProcessState.Invoke(New DEL_0VOID_PARAM(Sub()
                                                                         param_btnProcessState.ImageIndex = param_ImageIndex
                                                                     End Sub))
                Else
                    param_btnProcessState.ImageIndex = param_ImageIndex
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Turns the four action buttons on or off so that no new request can start during a run. Only
    ''' direct children of gcMain are checked, and only buttons with these exact names.
    ''' </summary>
    Protected Sub DoEnableButtons(paramEnabled As Boolean)
        Try
            For Each ex As Control In Me.gcMain.Controls
                If TypeOf ex Is DevExpress.XtraEditors.SimpleButton Then
                    If ex.Name.Equals("btnUpdate") Or ex.Name.Equals("btnDownloadAll") Or ex.Name.Equals("btnUpload") Or ex.Name.Equals("btnSynchronize") Then
                        If Not ex.IsDisposed Then
                            If ex.InvokeRequired Then
                                ex.Invoke(New DEL_0VOID_PARAM(Sub()
                                                                  ex.Enabled = paramEnabled
                                                              End Sub))
                            Else
                                ex.Enabled = paramEnabled
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Calls the base behaviour, shows the request as waiting, then queues a full DoSyncTask behind
    ''' the shared semaphore. The label text is the semaphore's free count and whether this task is
    ''' running; for example, "0/Y" means the slot is taken and this task is the one running.
    ''' </summary>
    Protected Overrides Async Sub DoUploadNow()
        MyBase.DoUploadNow()
        Me.InvokeIfRequired_btnProcessState_SetImageIndex(Me.btnProcessState, 3)
        If Me.ProcessIsRunning Then
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
        Else
            Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
        End If
        ' May wait for another control's run to finish; DoSyncTask then decides whether this task
        ' is due.
        Await semaphoreSlim.WaitAsync()
        Try
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            ' Released in Finally, so a throwing DoSyncTask cannot hold the only slot and stall
            ' every other control.
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Same queueing as DoUploadNow, after the base process-now behaviour.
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
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Same queueing as DoUploadNow; DoSyncTask clears ProcessIsDownloadAll after the run.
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
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Same queueing as DoUploadNow, after the base update behaviour.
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
            Await Task.Run(Sub()
                               Me.DoSyncTask()
                           End Sub).ConfigureAwait(False)
        Finally
            semaphoreSlim.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Runs each second on a timer thread. It shows the countdown, then waits for the shared
    ''' semaphore and runs DoSyncTask, which returns quickly if the task is not due. Ticks can queue
    ''' on the semaphore while another control is running.
    ''' </summary>
    Protected Async Sub timer_Elapsed(sender As Object, e As EventArgs)
        If Not Me.DesignMode Then
            If Me.FEnabledSyncThreadToken Then
                ' For example, a due time of 10:05:00 at 10:04:30 shows "Running in: 30 sec"; an
                ' overdue task shows a negative number until it runs.
                Dim ts As TimeSpan = Me.ProcessNextRunTime - Now
                Dim strText As String = $"Running in: {ts.TotalSeconds.ToString("n0")} sec"
                Me.InvokeIfRequired_Label(Me.lblCountDownToRun, strText)
                If Me.ProcessIsRunning Then
                    Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/Y")
                Else
                    Me.InvokeIfRequired_Label(Me.lblSemaphoreSlimCurrentCount, $"{semaphoreSlim.CurrentCount.ToString}/N")
                End If
                Await semaphoreSlim.WaitAsync()
                Try
                    Await Task.Run(Sub()
                                       Me.DoSyncTask()
                                   End Sub).ConfigureAwait(False)
                Finally
                    semaphoreSlim.Release()
                End Try
            End If
        End If
    End Sub

End Class
