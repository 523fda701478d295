' Main tray-resident window of a client socket service. On load it allows only one instance per
' executable path, starts a RemObjects server channel on the configured port, checks the MAC
' address and license, and prepares the POS SysSetting table. A three-minute timer repeatedly runs
' PerformLogin, which signs in to the central server and verifies the POS database, the POS
' counter, version compatibility and the client socket record, then opens the download/upload
' child form once. A one-second background timer only drives the countdown label; it shares
' FTestConnectionIntervalCounter with the login timer through Interlocked calls. bAllowSyncData
' gates both callers of PerformLogin, and bIsCheckLicense decides whether PerformLogin repeats the
' license check; actions that clear bAllowSyncData end by calling CheckMACAddress, which sets it
' again.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports RemObjects.SDK.Server
Imports System.IO
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartAcc.Security
Imports System.Net.Sockets
Imports System.IO.Compression
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports System.Timers

Public Class cli00000

#Region "Local Variables"

    ''' <summary>
    ''' Fires every 180000 ms (three minutes) once the form loads; each tick retries PerformLogin
    ''' when sync is allowed and registration data is complete.
    ''' </summary>
    Private WithEvents timerAutoLogin As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Fires every six hours to delete files older than seven days from the Download folder under
    ''' the startup path.
    ''' </summary>
    Private WithEvents timerCleaner As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Service name passed to every SmartConnectionLib.ResetInstance call together with the server
    ''' URL.
    ''' </summary>
    Const STR_SmartIMSService As String = "SmartIMSService"

    ''' <summary>
    ''' One-second System.Timers.Timer whose Elapsed handler runs off the UI thread, which is why
    ''' the countdown uses Interlocked and the label is updated through InvokeIfRequired_Label.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer
    ''' <summary>
    ''' Seconds left before the next automatic connection test, shown in lblRetryLogin; decremented
    ''' by timer_Elapsed and reset to 180 by both timers, matching the three-minute auto-login
    ''' interval.
    ''' </summary>
    Private FTestConnectionIntervalCounter As Integer = 180
    Private FIsRequiredForRestartApplication As Boolean

#End Region

#Region "Local Properties"

    Public Property IsRequiredForRestartApplication() As Boolean
        Get
            Return FIsRequiredForRestartApplication
        End Get
        Set(ByVal Value As Boolean)
            FIsRequiredForRestartApplication = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Master switch for synchronization: both login entry points skip PerformLogin while it is
    ''' False. MAC mismatch, POS counter mismatch, license failures, setup and update actions clear
    ''' it; CheckMACAddress and CheckValidAcLocationID set it back to True.
    ''' </summary>
    Private bAllowSyncData As Boolean = True
    ''' <summary>
    ''' True once CheckLicenseIsTwoInOne reaches a settled result, pass or fail, so PerformLogin
    ''' stops repeating the license check; it stays False after a failed license login or an
    ''' exception so the next attempt checks again, and the setup wizard clears it.
    ''' </summary>
    Private bIsCheckLicense As Boolean = False
    ''' <summary>
    ''' Makes SmartSQLClient.Instance.NewDBStructure run at most once per process, on the first
    ''' login that goes on to open the download/upload form.
    ''' </summary>
    Private bIsRunNewDBStructure As Boolean = False
    ''' <summary>
    ''' Download/upload child form, Nothing until a login opens it. Every failure path closes all
    ''' MDI children only while this is Nothing, so once created the open child survives later
    ''' sign-outs and failed logins.
    ''' </summary>
    Public FCli40040DownloadUpload As cli40040DownloadUpload = Nothing

    ''' <summary>
    ''' Compatibility results of the last PerformLogin; all four are reset to True before each
    ''' version check and only a failed comparison sets one to False. Public so code outside this
    ''' form can read them.
    ''' </summary>
    Public Property bIsClientSocketCompatibleWithPOS As Boolean = True
    Public Property bIsPOSCompatibleWithClientSocket As Boolean = True
    Public Property bIsClientSocketCompatibleWithDynaMod As Boolean = True
    Public Property bIsDynaModCompatibleWithClientSocket As Boolean = True

    ''' <summary>
    ''' Supplies the directory watched for batch commands and processes each file found there.
    ''' </summary>
    Private FMySmartBatchFileManager As New SmartBatchFileManager

    ''' <summary>
    ''' Registers the bonus skins, enables skinning of form borders and forces a look-and-feel
    ''' refresh; it opens no window itself.
    ''' </summary>
    Public Shared Sub Main()
        DevExpress.UserSkins.BonusSkins.Register()
        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
    End Sub

    Private Sub cli00000_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The current process ID is compared below with every process sharing this process name to
        ' detect a duplicate launch.
        Dim currentProcess As Process = Process.GetCurrentProcess()
        Dim processId As Integer = currentProcess.Id

        'exclude other app files
        Dim allProcesses() As Process = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
        ' Collects the executable paths of the other same-named processes; a copy of the program
        ' running from a different folder does not count as a duplicate.
        Dim listOfFiles As New List(Of String)

        ' Reading MainModule of another process can throw, so any failure in this check is ignored
        ' and startup continues.
        Try
            If allProcesses.Length > 1 Then
                For Each p As Process In allProcesses
                    If p.Id <> processId Then
                        listOfFiles.Add(p.MainModule.FileName)
                    End If
                Next

                'Get current process running file path
                For Each p As Process In allProcesses
                    If p.Id = processId Then
                        Dim sTeamViewer As String = p.MainModule.FileName
                        ' Path not shared with any other running instance, so this instance keeps
                        ' running.
                        If Not listOfFiles.Contains(sTeamViewer) Then
                            Exit For
                        Else
                            'this is second instance process, close it
                            p.Kill()
                            Exit For
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
        End Try

        'set skin
        DefaultBarAndDockingController1.Controller.LookAndFeel.SkinName = "Metropolis"
        DefaultLookAndFeel1.LookAndFeel.SkinName = "Metropolis"

        Me.Text = String.Format("{0} {1} Build {2} (x64)", "DynaMod Client Socket", "2025.3", "0002")
        ' Caption of the button that switches to the 32-bit build through biSwitch_ItemClick.
        biSwitch.Caption = "x64 to x86"

        ' Creates the working connections file from the shipped default only when the working file
        ' does not exist yet, so an edited file is never overwritten; a copy failure is shown but
        ' startup continues.
        If File.Exists("SmartIMSClientSocket.daConnections.default") Then
            If Not File.Exists("SmartIMSClientSocket.daConnections") Then
                Try
                    File.Copy("SmartIMSClientSocket.daConnections.default", "SmartIMSClientSocket.daConnections", True)
                Catch ex As Exception
                    MessageBox.Show(String.Format("Unable to generate 'SmartIMSClientSocket.daConnections' file. {0}{0}{1}",
                                                  vbCrLf,
                                                  ex.Message),
                                    "DynaMod Client Socket",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)
                End Try
            End If
        End If

        ' Reloads settings from the embedded store before the dashboard text boxes, the tooltip
        ' and the connection calls read them.
        SmartClientEmbeddedDB.Instance.RefreshProperty()
        RefreshConnectionDashBoard()
        Dim strNotifyTooltip As String = String.Format("{0}-{1}", Me.Text, Me.txtAcClientSocketID.Text)
        ' Tray icon text must stay under 64 characters or setting it throws, so longer text keeps
        ' only its first 63 characters, cutting into the client socket ID part first.
        If strNotifyTooltip.Length >= 64 Then
            strNotifyTooltip = strNotifyTooltip.Substring(0, 63)
        End If
        nfiMain.Text = strNotifyTooltip
        SmartFileLogger.Instance.WriteToLog("Open", "Program", "", "")
        SmartFileLogger.Instance.WriteToLog(String.Format("{0}", Me.Text), "Program", "", "")
        ' The code sets index 0 on success and 1 on failure for the three test indicators.
        Me.txtTest03_ClientSocketConnection.SelectedIndex = 0

        ' Runs before the registration check so bAllowSyncData already reflects whether this
        ' machine still has the registered MAC address.
        CheckMACAddress()
        If IsInformationRegistered() = True Then
            SmartSQLClient.ReInitInstance()
            SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance.AcServerIPHost, SmartClientEmbeddedDB.Instance.AcServerPort, SmartClientEmbeddedDB.Instance.AcServerProtocol), STR_SmartIMSService, False)
        End If
        Try
            ' The channel is closed and deactivated first so the port and request limits are set
            ' while it is idle, then it is reopened on the configured client socket port.
            Me.serverChannel.Close()
            Me.serverChannel.Active = False
            ' CInt throws on a non-numeric or empty port setting; that lands in the catch below,
            ' which only shows a message and leaves the channel closed.
            Me.serverChannel.Port = CInt(SmartClientEmbeddedDB.Instance.ClientSocketPort)
            RemObjects.DataAbstract.Server.Configuration.Load()
            Me.sessionManager.Timeout = 10000
            ' Loads the Data Abstract connection definitions after the connections file was
            ' ensured earlier in this method.
            connectionManager.Load()
            ' 524288000 bytes is 500 × 1024 × 1024, a 500 MB ceiling per request, and 900 is the
            ' request time limit.
            Me.serverChannel.SecurityOptions.MaxRequestSize = 524288000
            Me.serverChannel.SecurityOptions.MaxRequestTime = 900
            Me.serverChannel.Open()
            Me.serverChannel.Active = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error on Start Server Channel", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Runs the license check at startup only when sync is allowed and registration is
        ' complete; its outcome is carried by bIsCheckLicense and bAllowSyncData.
        CheckLicense()
        ' Lets pending window messages run so the form repaints after the possibly slow license
        ' login.
        Application.DoEvents()

        ' Starts the countdown at 180 seconds to match the 180000 ms auto-login interval set next.
        FTestConnectionIntervalCounter = 180
        timerAutoLogin.Interval = 180000
        timerAutoLogin.Enabled = True
        timerCleaner.Interval = 21600000 '6 hours
        timerCleaner.Enabled = True

        'Check All Timer
        If Not Me.DesignMode Then
            ' Created only outside the designer; it counts the 180 seconds down and switches
            ' itself off at zero until timerAutoLogin_Tick turns it back on.
            tmrMaster = New System.Timers.Timer(1000) 'Timer raises Elapsed event every second
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If

        ' Watches the batch command directory so newly created .bat files are run without a
        ' restart.
        With fsWatcherBatchCommand
            .Path = FMySmartBatchFileManager.TargetBatchCommandDirectory
            .EnableRaisingEvents = True
        End With

        ' Handles batch files already waiting in the directory, since the watcher only reports
        ' files created from now on.
        DoProcessBatchCommand()

        ' Hides to the tray at startup only when chkMinimize is checked.
        MinimizeToTray()

        'Add ClientSocketFilePath column to POS SysSetting table if not exist
        Try
            ' Skipped when no client socket ID is registered yet.
            If Not String.IsNullOrEmpty(SmartClientEmbeddedDB.Instance.AcClientSocketID) Then
                Dim sb As New System.Text.StringBuilder
                ' Idempotent schema change: the column is added only when sys.columns does not
                ' list ClientSocketFilePath for SysSetting.
                sb.AppendLine("IF NOT EXISTS (SELECT * FROM sys.columns WHERE Name = N'ClientSocketFilePath' AND Object_ID = Object_ID(N'SysSetting')) BEGIN")
                sb.AppendLine("ALTER TABLE SysSetting ADD ClientSocketFilePath NVARCHAR(200) NULL")
                sb.AppendLine("END")

                Dim smartsqlclientcmd As New SmartSQLClientCommand(sb.ToString)
                ' Run with no error list; any exception from either command is reported by the
                ' catch below as a connection failure.
                smartsqlclientcmd.ExecuteNonQueryCommandWithoutTry()

                Dim smartsqlclientcmd2 As New SmartSQLClientCommand("UPDATE SysSetting SET ClientSocketFilePath=@ClientSocketFilePath#s")
                ' Writes the running executable's full path into ClientSocketFilePath; the
                ' statement has no WHERE clause, so it applies to every SysSetting row.
                smartsqlclientcmd2.SetParameter("ClientSocketFilePath", currentProcess.MainModule.FileName)
                Dim er As New SmartAccErrMsgList
                smartsqlclientcmd2.ExecuteNonQueryCommand(er)

                ' Errors from this update are collected in er instead of thrown, so they get their
                ' own status text.
                If er.Count > 0 Then
                    Me.lblConnectStatus.Text = "Update column (ClientSocketFilePath) to POS Database Setting unsuccessfully"
                    Me.lblConnectStatus.Visible = True
                End If
            End If
        Catch ex As Exception
            Me.lblConnectStatus.Text = "Error updating database: Failed to connect to server. Please retry."
            Me.lblConnectStatus.Visible = True
        End Try
    End Sub

    Private Sub biSetupConnectivity_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles biSetupConnectivity.ItemClick
        Try
            ' Sync and the license flag are cleared so no auto-login runs during the wizard and
            ' the license is checked again on the next login.
            bAllowSyncData = False
            bIsCheckLicense = False
            PerformSignOut()
            SmartLib.CloseAllMDI(Me)
            ' After the wizard closes, settings are reloaded and both connection singletons
            ' rebuilt from them, whether or not anything changed.
            Using frm As New cli20040SetupWizard
                frm.ShowDialog()
                SmartClientEmbeddedDB.Instance.RefreshProperty()
                RefreshConnectionDashBoard()
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance.AcServerIPHost, SmartClientEmbeddedDB.Instance.AcServerPort, SmartClientEmbeddedDB.Instance.AcServerProtocol), STR_SmartIMSService, False)
                SmartSQLClient.ReInitInstance()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error on Setup Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.lblConnectStatus.Visible = False
            ' Re-evaluates the MAC address, which is what sets bAllowSyncData back to True after
            ' the wizard; it stays False only on a mismatch.
            CheckMACAddress()
        End Try
    End Sub

    ''' <summary>
    ''' Copies the stored registration settings into the dashboard fields; txtAcClientSocketID,
    ''' txtTerminalID and txtClientSocketPort are read back when the registration is rewritten in
    ''' CheckValidAcLocationID.
    ''' </summary>
    Private Sub RefreshConnectionDashBoard()

        txtICenterDatabase.Text = SmartClientEmbeddedDB.Instance.LastDatabaseName
        txtAcClientSocketID.Text = SmartClientEmbeddedDB.Instance.AcClientSocketID
        txtPOSDatabaseName.Text = SmartClientEmbeddedDB.Instance.POSDatabaseName
        txtTerminalID.Text = SmartClientEmbeddedDB.Instance.TerminalID
        txtClientSocketPort.Text = SmartClientEmbeddedDB.Instance.ClientSocketPort

    End Sub

    ''' <summary>
    ''' True only when all five values are non-empty; an empty database, user, password, client
    ''' socket ID or POS database name counts as unregistered and blocks login.
    ''' </summary>
    Private Function IsInformationRegistered() As Boolean
        Return (Not SmartClientEmbeddedDB.Instance.LastDatabaseName = String.Empty) AndAlso
               (Not SmartClientEmbeddedDB.Instance.LastUserName = String.Empty) AndAlso
               (Not SmartClientEmbeddedDB.Instance.LastPassword = String.Empty) AndAlso
               (Not SmartClientEmbeddedDB.Instance.AcClientSocketID = String.Empty) AndAlso
               (Not SmartClientEmbeddedDB.Instance.POSDatabaseName = String.Empty)
    End Function

#Region "Call Web Service"
    ''' <summary>
    ''' Runs one full connection test and, on success, opens the download/upload form: optional
    ''' license check, server login, POS database check, POS counter check, version checks, then the
    ''' client socket record from the server. Each failure updates a test indicator or status label
    ''' and returns early, logging out where the server login had succeeded. An exception after
    ''' login rebuilds the SQL client; a rejected login or an outer exception also signs out and
    ''' rebuilds the server connection.
    ''' </summary>
    Private Sub PerformLogin()
        Try
            InvokeIfRequired_Label(Me.lblRetryLogin, String.Format("Test connection in progress..."))
            ' The license check runs only until it has settled once; a False result ends this
            ' attempt before any indicator is reset.
            If bIsCheckLicense = False Then
                If CheckLicenseIsTwoInOne() = False Then
                    Exit Sub
                End If
            End If

            ' Shows the server test as failed until the login below succeeds.
            txtTest01_iCenterConnection.SelectedIndex = 1
            txtTest02_POSDatabaseConnection.SelectedIndex = 0
            txtTest03_ClientSocketConnection.SelectedIndex = 0

            Me.lblConnectStatus.Visible = False
            Me.lblConnectDatabase.Visible = False
            lblConnectStatus.Text = "Failed to connect to server. Please retry."
            RefreshConnectionDashBoard()
            ' The stored password is encrypted with the triple-DES key and IV before it is sent to
            ' the login service.
            Dim sps As New SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey, SmartAccSecureKey.SmartTripleDesIV)
            If SmartConnectionLib.Instance.SmartLoginService.Login(SmartClientEmbeddedDB.Instance.LastUserName,
            sps.Encrypt(SmartClientEmbeddedDB.Instance.LastPassword),
            SmartClientEmbeddedDB.Instance.LastDatabaseName,
            SmartConnectionLib.Instance.SmartUserInfo) = True Then
                Try
                    txtTest01_iCenterConnection.SelectedIndex = 0
                    Me.lblConnectDatabase.Visible = False
                    ' The POS database must be reachable before the POS counter and system
                    ' parameters can be read.
                    If SmartSQLClient.Instance.CheckConnectionIsOpen Then
                        txtTest02_POSDatabaseConnection.SelectedIndex = 0
                        ' POS counter configured in the POS database; it must match the location
                        ' registered for this client socket.
                        Dim sCounter = SmartSQLClient.Instance.GetPOSCounterDownload

                        ' An unresolved mismatch marks the client socket test failed and logs out
                        ' of the server.
                        If CheckValidAcLocationID(sCounter) = False Then
                            txtTest03_ClientSocketConnection.SelectedIndex = 1
                            If FCli40040DownloadUpload Is Nothing Then
                                SmartLib.CloseAllMDI(Me)
                            End If
                            SmartConnectionLib.Instance.SmartLoginService.Logout()
                            Exit Sub
                        End If
                    Else
                        If FCli40040DownloadUpload Is Nothing Then
                            SmartLib.CloseAllMDI(Me)
                        End If
                        Me.lblConnectDatabase.Visible = True
                        txtTest02_POSDatabaseConnection.SelectedIndex = 1
                        Exit Sub
                    End If

                    ' Called before the POS comparisons below, which read their version values
                    ' from SmartUpdaterInfo.
                    SmartSQLClient.Instance.GetPOSSysParam()

                    'start check prog version
                    bIsClientSocketCompatibleWithPOS = True
                    bIsPOSCompatibleWithClientSocket = True
                    bIsClientSocketCompatibleWithDynaMod = True
                    bIsDynaModCompatibleWithClientSocket = True

                    'Check Client Socket
                    If "2025.3 Build 0002" < SmartUpdaterInfo.Instance.POSSocketCompatibleVersion Then
                        lblConnectStatus.Text = String.Format("Client Socket version is not compatible with POS system. Please upgrade client socket to {0}.", SmartUpdaterInfo.Instance.POSSocketCompatibleVersion)
                        lblConnectStatus.Visible = True
                        bIsClientSocketCompatibleWithPOS = False
                    ElseIf "2024.2 Build 0000" > SmartUpdaterInfo.Instance.POSVersion Then
                        lblConnectStatus.Text = "POS version is not compatible with client socket. Please upgrade POS system to 2024.2 Build 0000."
                        lblConnectStatus.Visible = True
                        bIsPOSCompatibleWithClientSocket = False
                    End If

                    ' Loads the central system values read by the second pair of comparisons.
                    SmartSQLClient.Instance.GetiCenterAcSystem()

                    'Check Client Socket
                    If "2025.3 Build 0002" < SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion Then
                        lblConnectStatus.Text = String.Format("Client Socket version is not compatible with DynaMod. Please upgrade client socket to {0}.", SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion)
                        lblConnectStatus.Visible = True
                        bIsClientSocketCompatibleWithDynaMod = False
                    ElseIf "2024.2 Build 0000" > SmartUpdaterInfo.Instance.iCenterVersion Then
                        lblConnectStatus.Text = "DynaMod version is not compatible with client socket. Please upgrade DynaMod to 2024.2 Build 0000."
                        lblConnectStatus.Visible = True
                        bIsDynaModCompatibleWithClientSocket = False
                    End If

                    ' Continues only when the stored sync manager is this download/upload form;
                    ' otherwise the login ends here without opening any form.
                    If SmartClientEmbeddedDB.Instance.SyncManagerName.Equals("cli40040DownloadUpload") Then
                        ' Recreated when it was never built or has been disposed, so a closed form
                        ' can be opened again.
                        If FCli40040DownloadUpload Is Nothing OrElse FCli40040DownloadUpload.IsDisposed Then
                            FCli40040DownloadUpload = New cli40040DownloadUpload
                        End If
                        ' IsFormOpened keeps the three-minute retries from reopening the form; the
                        ' steps below run only until it has been opened.
                        If FCli40040DownloadUpload.IsFormOpened = False Then
                            SmartUpdaterInfo.Create_ClientSocket_MultiThread_Enabled()

                            Dim acClientSocketSQL As New SmartCommand("SELECT * FROM AcClientSocket WHERE AcClientSocketID = @AcClientSocketID#s")
                            Dim er01 As New SmartAccErrMsgList
                            acClientSocketSQL.SetParameter("AcClientSocketID", Me.txtAcClientSocketID.Text)
                            ' Looks up this client socket on the server; a query error, no row, or
                            ' IsActive equal to "N" each log out and stop.
                            Dim dtAcClientSocket As DataTable = acClientSocketSQL.ExecuteDataTable(er01)
                            If er01.Count > 0 Then
                                SmartFileLogger.Instance.WriteToLog(String.Format("Unable to retrieve Client Socket detail in the server. {0}", er01.Text), "Download/Upload Screen", "", "")
                                lblConnectStatus.Text = String.Format("Unable to retrieve Client Socket detail in the server. {0}", er01.Text)
                                lblConnectStatus.Visible = True
                                SmartConnectionLib.Instance.SmartLoginService.Logout()
                                Exit Sub
                            End If
                            If dtAcClientSocket.Rows.Count < 1 Then
                                lblConnectStatus.Text = "Unable to retrieve Client Socket detail in the server. Please re-register Client Socket."
                                lblConnectStatus.Visible = True
                                SmartConnectionLib.Instance.SmartLoginService.Logout()
                                Exit Sub
                            End If
                            Dim dr As DataRow = dtAcClientSocket.Rows.Item(0)
                            ' Only the exact value "N" blocks; any other IsActive value is treated
                            ' as active.
                            If dr.Item("IsActive").ToString = "N" Then
                                SmartFileLogger.Instance.WriteToLog(String.Format("Client Socket is inactive. {0}", er01.Text), "Download/Upload Screen", "", "")
                                lblConnectStatus.Text = String.Format("Client Socket is inactive. {0}", er01.Text)
                                lblConnectStatus.Visible = True
                                SmartConnectionLib.Instance.SmartLoginService.Logout()
                                Exit Sub
                            End If
                            Dim sEnableLogFile As String = dr.Item("IsEnableLogFile").ToString
                            Dim sSyncManagerName As String = dr.Item("SyncManagerName").ToString
                            ' The server's log setting and sync manager name overwrite the local
                            ' ones, and the refresh makes them current before the name is tested
                            ' again.
                            SmartClientEmbeddedDB.Instance.WritePropertyServerConnectionSetting(sEnableLogFile, sSyncManagerName)
                            SmartClientEmbeddedDB.Instance.RefreshProperty()
                            ' The server record may name a different sync manager; then the form
                            ' is not opened.
                            If Not sSyncManagerName = "cli40040DownloadUpload" Then
                                Exit Sub
                            End If
                            If bIsRunNewDBStructure = False Then
                                SmartSQLClient.Instance.NewDBStructure()
                                bIsRunNewDBStructure = True
                            End If
                            SmartFileLogger.Instance.WriteToLog("Opening", "Download/Upload Screen", "", "")
                            ' The main window is shown then minimized before the child opens, and
                            ' checking chkSetting calls SetSettingEnable(False) on the child
                            ' through chkSetting_EditValueChanged.
                            Me.Show()
                            Me.WindowState = FormWindowState.Minimized
                            chkSetting.EditValue = True

                            SmartLib.CallMDI(Me, FCli40040DownloadUpload)
                            ' Marked opened only after CallMDI, so a failure above leaves it
                            ' unopened and the next retry tries again.
                            FCli40040DownloadUpload.IsFormOpened = True
                            Application.DoEvents()
                            SmartFileLogger.Instance.WriteToLog("Opened", "Download/Upload Screen", "", "")
                        End If
                    End If
                    'end check prog version
                Catch ex As Exception
                    ' Any failure after the server login is treated as a POS database problem: the
                    ' SQL client is rebuilt and the POS test marked failed.
                    SmartSQLClient.ReInitInstance()
                    txtTest02_POSDatabaseConnection.SelectedIndex = 1
                    ' The numbers (0), (1) and (2) in these log messages tell apart an exception
                    ' after login, a rejected login and an exception outside the login.
                    SmartFileLogger.Instance.WriteToLog(String.Format("Unable to Login (0). {0}{1}.", vbCrLf, ex.ToString), "Download/Upload Screen", "", "")
                    If FCli40040DownloadUpload Is Nothing Then
                        SmartLib.CloseAllMDI(Me)
                    End If
                    Me.lblConnectDatabase.Visible = True
                End Try
                ' Hides to the tray after a successful server login if chkMinimize is checked.
                MinimizeToTray()
            Else
                ' Login rejected: the SQL client and the server connection are rebuilt so the next
                ' attempt starts fresh.
                SmartSQLClient.ReInitInstance()
                SmartFileLogger.Instance.WriteToLog("Unable to Login (1)", "Download/Upload Screen", "", "")
                txtTest01_iCenterConnection.SelectedIndex = 1
                lblConnectStatus.Text = "Failed to connect to server. Please retry."
                lblConnectStatus.Visible = True
                If FCli40040DownloadUpload Is Nothing Then
                    SmartLib.CloseAllMDI(Me)
                End If
                PerformSignOut()
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance.AcServerIPHost, SmartClientEmbeddedDB.Instance.AcServerPort, SmartClientEmbeddedDB.Instance.AcServerProtocol), STR_SmartIMSService, False)
            End If
        Catch ex As Exception
            SmartFileLogger.Instance.WriteToLog(String.Format("Unable to Login (2). {0}{1}.", vbCrLf, ex.ToString), "Download/Upload Screen", "", "")
            SmartSQLClient.ReInitInstance()
            txtTest01_iCenterConnection.SelectedIndex = 1
            PerformSignOut()
            SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance.AcServerIPHost, SmartClientEmbeddedDB.Instance.AcServerPort, SmartClientEmbeddedDB.Instance.AcServerProtocol), STR_SmartIMSService, False)
            lblConnectStatus.Text = "Failed to connect to server. Please retry."
            txtTest01_iCenterConnection.SelectedIndex = 1
            lblConnectStatus.Visible = True
            If FCli40040DownloadUpload Is Nothing Then
                SmartLib.CloseAllMDI(Me)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Logs out of the server; a failure only sets the status text. MDI children are closed only
    ''' while the download/upload form has never been created.
    ''' </summary>
    Public Sub PerformSignOut()
        Try
            SmartConnectionLib.Instance.SmartLoginService.Logout()
        Catch ex As Exception
            lblConnectStatus.Text = "Failed to connect to server. Please retry."
            lblConnectStatus.Visible = True
        Finally
            If FCli40040DownloadUpload Is Nothing Then
                SmartLib.CloseAllMDI(Me)
            End If
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Logs the close before Application.Exit, the only path here that ends the program; the close
    ''' button and tray toggle only hide the window.
    ''' </summary>
    Private Sub CloseApplication()
        SmartFileLogger.Instance.WriteToLog("Closed", "Program", "", "")
        Application.Exit()
    End Sub

    Private Sub biDownloadUpload_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biDownloadUpload.ItemClick
        ' Manual trigger for the same login the auto-login timer runs, behind the same guards.
        If bAllowSyncData And IsInformationRegistered() Then
            PerformLogin()
        End If
    End Sub

    Private Sub biClose_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biClose.ItemClick
        ' Passes True so the window always goes to the tray regardless of chkMinimize; the program
        ' keeps running.
        MinimizeToTray(True)
    End Sub

    Private Sub MinimizeToTrayToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MinimizeToTrayToolStripMenuItem.Click
        MinimizeToTray()
    End Sub

    Private Sub nfiMain_DoubleClick(sender As Object, e As EventArgs) Handles nfiMain.DoubleClick
        ' Double-clicking the tray icon toggles: a minimized window is restored maximized,
        ' otherwise the minimize menu item is clicked, which hides it only when chkMinimize is
        ' checked.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Show()
            Me.WindowState = FormWindowState.Maximized
        Else
            MinimizeToTrayToolStripMenuItem.PerformClick()
        End If
    End Sub

    Private Sub MinimizeToTray(Optional Close As Boolean = False)
        ' Does nothing unless chkMinimize is checked or the caller forces it; the tray icon is
        ' made visible so the hidden window can be brought back.
        If chkMinimize.EditValue = True Or Close = True Then
            Me.WindowState = FormWindowState.Minimized
            Me.Hide()
            Me.Visible = False
            Me.nfiMain.Visible = True
            Application.DoEvents()
        End If
    End Sub

    Private Sub CloseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseToolStripMenuItem.Click
        CloseApplication()
    End Sub

    Private Sub ShowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowToolStripMenuItem.Click
        Me.Show()
        Me.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub biCheckUpdates_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles biCheckUpdates.ItemClick
        Try
            ' Sync stops before the updater opens; CheckMACAddress in Finally re-enables it unless
            ' the MAC check fails.
            bAllowSyncData = False
            SmartLib.CloseAllMDI(Me)
            SmartUpdaterInfo.OpenSmartUpdater()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error on Check Updates", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            CheckMACAddress()
        End Try
    End Sub

    Private Sub timerAutoLogin_Tick(sender As Object, e As EventArgs) Handles timerAutoLogin.Tick
        ' The countdown timer is paused while the login runs so the label does not tick during the
        ' attempt.
        tmrMaster.Enabled = False
        InvokeIfRequired_Label(Me.lblRetryLogin, String.Format("Test connection in progress..."))
        txtTest01_iCenterConnection.SelectedIndex = 1
        If bAllowSyncData And IsInformationRegistered() Then
            txtTest03_ClientSocketConnection.SelectedIndex = 0
            PerformLogin()
        Else
            ' Registration incomplete or sync blocked: the client socket test is shown as failed
            ' and no login is tried.
            txtTest03_ClientSocketConnection.SelectedIndex = 1
        End If

        ' Restarts the 180-second countdown after every attempt, in step with this timer's next
        ' tick in 180000 ms.
        System.Threading.Interlocked.Exchange(FTestConnectionIntervalCounter, 180)
        tmrMaster.Enabled = True
    End Sub

    Private Sub txtICenterDatabase_KeyDown(sender As Object, e As KeyEventArgs) Handles txtICenterDatabase.KeyDown
        ' Ctrl+F12 in the database field opens the dynamic query form as an MDI child.
        If e.KeyData = (Keys.Control Or Keys.F12) Then
            SmartLib.CallMDI(Me, My.Forms.cli50010DynamicQuery)
        End If
    End Sub

    Private Sub cli00000_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Stops the server channel if it is still active when the form closes.
        If Me.serverChannel.Active Then
            Me.serverChannel.Close()
        End If
    End Sub

    ''' <summary>
    ''' With a stored MAC address, sync is allowed only if some network interface reports the same
    ''' physical address; PhysicalAddress.ToString gives the bytes as hex digits without separators,
    ''' so the stored value is compared in that form. With no stored MAC, sync is allowed.
    ''' </summary>
    Private Sub CheckMACAddress()
        If Not SmartClientEmbeddedDB.Instance.MACAddress.ToString = String.Empty Then
            Dim bIsMACExists As Boolean = False
            For Each item As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                If item.GetPhysicalAddress.ToString = SmartClientEmbeddedDB.Instance.MACAddress.ToString Then
                    bIsMACExists = True
                    Exit For
                End If
            Next
            If bIsMACExists = False Then
                txtTest03_ClientSocketConnection.SelectedIndex = 1
                SmartFileLogger.Instance.WriteToLog("SocketID", "Different MAC Address", "", "")
                lblConnectStatus.Text = "The current Client Socket ID is not registered in this computer, please re-register Client Socket."
                lblConnectStatus.Visible = True
                bAllowSyncData = False
            Else
                bAllowSyncData = True
            End If
        Else
            bAllowSyncData = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True when no location is registered or the POS counter equals it. On a mismatch the
    ''' user may rewrite the POS SysSetting download and upload settings with this client socket's
    ''' server details and location and store that location locally; declining or any error returns
    ''' False. bAllowSyncData is False only while the question is open and is True again on every
    ''' exit path.
    ''' </summary>
    Private Function CheckValidAcLocationID(strAcLocationID As String) As Boolean
        If Not SmartClientEmbeddedDB.Instance.AcLocationID.ToString = String.Empty Then
            If Not strAcLocationID = SmartClientEmbeddedDB.Instance.AcLocationID.ToString Then
                bAllowSyncData = False
                Me.Show()
                ' The default button is No, so pressing Enter declines the update.
                If MessageBox.Show("POS Counter is not match with the registerd client socket, do you want to update POS counter to '" & SmartClientEmbeddedDB.Instance.AcLocationID.ToString & "'?", "POS Counter Mismatched", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    Try
                        ' The new location comes from the server record of this client socket, not
                        ' from the POS counter read earlier.
                        Dim AcLocationID = SmartSQLClient.Instance().GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance.AcClientSocketID)
                        Dim strCommand = "Update SysSetting Set DownHost=@DownHost#s, Downport=@Downport#s, DownDbName=@DownDbName#s, DownUserName=@DownUserName#s, DownPassword=@DownPassword#s, DownCounter=@DownCounter#s, UpCounter=@UpCounter#s"
                        Dim sqlupdateclientsocketisregister As New SmartSQLClientCommand(strCommand)
                        Dim AcServerIPHost As String = String.Format("{1}://{0}", SmartClientEmbeddedDB.Instance.AcServerIPHost, SmartClientEmbeddedDB.Instance.AcServerProtocol)

                        Dim sps As New SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey, SmartAccSecureKey.SmartTripleDesIV)

                        sqlupdateclientsocketisregister.SetParameter("DownHost", AcServerIPHost)
                        sqlupdateclientsocketisregister.SetParameter("Downport", SmartClientEmbeddedDB.Instance.AcServerPort)
                        sqlupdateclientsocketisregister.SetParameter("DownDbName", SmartClientEmbeddedDB.Instance.LastDatabaseName)
                        sqlupdateclientsocketisregister.SetParameter("DownUserName", SmartClientEmbeddedDB.Instance.LastUserName)
                        ' Stored encrypted with the same triple-DES key and IV used for the server
                        ' login.
                        sqlupdateclientsocketisregister.SetParameter("DownPassword", sps.Encrypt(SmartClientEmbeddedDB.Instance.LastPassword))
                        ' Download and upload counters are both set to the same location.
                        sqlupdateclientsocketisregister.SetParameter("DownCounter", AcLocationID)
                        sqlupdateclientsocketisregister.SetParameter("UpCounter", AcLocationID)
                        Dim Errors01 As New SmartAccErrMsgList
                        sqlupdateclientsocketisregister.ExecuteNonQueryCommandAsync(Errors01)
                        If Errors01.Count > 0 Then
                            bAllowSyncData = True
                            MessageBox.Show(String.Format("Error Updating POS Database Setting{0}{0}{1}", vbCrLf, Errors01.Text), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If

                        ' Saves the new location with the other registration values from the
                        ' dashboard, so the next comparison matches.
                        SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(Me.txtAcClientSocketID.Text, Me.txtAcClientSocketID.Text, Me.txtTerminalID.Text, AcLocationID, Me.txtClientSocketPort.Text, False)
                        bAllowSyncData = True
                    Catch ex As Exception
                        bAllowSyncData = True
                        MessageBox.Show(String.Format("Error Updating POS Database Setting{0}{0}{1}", vbCrLf, ex.ToString), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End Try

                Else
                    bAllowSyncData = True
                    MessageBox.Show("Unable to proceed synchronization for incompatible POS counter!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

            End If
        End If
        Return True
    End Function

    Private Sub biSwitch_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles biSwitch.ItemClick
        Dim strMessage As String = String.Empty
        strMessage = "Are you sure you want to switch from 64bit to 32bit version?"
        If MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Try
                ' Application.Exit returns to its caller, so the switcher below still starts after
                ' the windows are told to close.
                CloseApplication()
                SmartUpdaterInfo.DoSwitch_x86_x64()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Smart Switcher", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the installed POS license allows synchronization with the configured server.
    ''' It looks up the first product name, then the second if the first is not activated; with
    ''' neither activated the check passes. With an activated product it logs in and compares
    ''' two-in-one flags: a local two-in-one key needs a localhost server and a two-in-one server
    ''' license, a two-in-one server license with an ordinary local key needs a same-subnet server,
    ''' other cases pass. Settled failures set bIsCheckLicense and clear bAllowSyncData; a failed
    ''' login or an exception leaves bIsCheckLicense False.
    ''' </summary>
    Private Function CheckLicenseIsTwoInOne() As Boolean
        Dim bLicensingPassed As Boolean = False

        Try
            Dim bCheckProductPOS As Boolean = False
            Dim bCheckProductTwoInOne As Boolean = False

            SmartLicenseData.FindLicenseInfo("TouchPOS")
            If SmartLicenseData.Instance.ProductIsActivate = True Then
                bCheckProductPOS = True
                If SmartLicenseData.Instance.ProductTwoInOneKey = True Then
                    bCheckProductTwoInOne = True
                End If
            Else
                SmartLicenseData.FindLicenseInfo("TouchFNB")

                If SmartLicenseData.Instance.ProductIsActivate = True Then
                    bCheckProductPOS = True
                    If SmartLicenseData.Instance.ProductTwoInOneKey = True Then
                        bCheckProductTwoInOne = True
                    End If
                End If
            End If

            If bCheckProductPOS Then
                'check 2InOne Server Host Name
                If bCheckProductTwoInOne Then
                    If (SmartClientEmbeddedDB.Instance.AcServerIPHost.Contains("127.0.0.1") = False) And (SmartClientEmbeddedDB.Instance.AcServerIPHost.ToLower.Contains("localhost") = False) Then
                        bLicensingPassed = False
                        bIsCheckLicense = True
                        bAllowSyncData = False
                        lblConnectStatus.Text = "Standalone License Key server connection must be localhost or 127.0.0.1"
                        lblConnectStatus.Visible = True
                        MessageBox.Show("Standalone server connection must be localhost or 127.0.0.1", "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return bLicensingPassed
                    End If
                End If

                ' Signs in with the stored credentials; on success the license singleton is reset
                ' before its values are read.
                If LicenseLogin() Then
                    SmartLicenseInfo.ResetInstance()

                    If SmartLicenseInfo.Instance.ProductIsActivate Then
                        'check 2InOne Server Host Name
                        If (bCheckProductTwoInOne = True) And (SmartLicenseInfo.Instance.ProductTwoInOneKey = False) Then
                            bLicensingPassed = False
                            bIsCheckLicense = True
                            bAllowSyncData = False
                            lblConnectStatus.Text = "DynaMod License type is not Standalone, unable to proceed synchronization"
                            lblConnectStatus.Visible = True
                            MessageBox.Show("DynaMod License type is not Standalone, unable to proceed synchronization.", "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return bLicensingPassed
                        ElseIf (bCheckProductTwoInOne = False) And (SmartLicenseInfo.Instance.ProductTwoInOneKey = True) Then
                            If CheckLAN() = True Then
                                bLicensingPassed = True
                                bIsCheckLicense = True
                                Return bLicensingPassed
                            Else
                                bLicensingPassed = False
                                bIsCheckLicense = True
                                bAllowSyncData = False
                                lblConnectStatus.Text = "Server connection does not allow external network, unable to proceed synchronization"
                                lblConnectStatus.Visible = True
                                MessageBox.Show("Server connection does not allow external network, unable to proceed synchronization." & vbCrLf & "(Connection string can only contain numeric, eg: 192.168.1.255)", "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return bLicensingPassed
                            End If
                        End If

                        bLicensingPassed = True
                        bIsCheckLicense = True
                    Else
                        ' Server license not activated: the check passes.
                        bLicensingPassed = True
                        bIsCheckLicense = True
                    End If
                Else
                    ' Login failed: bIsCheckLicense stays False so the next PerformLogin checks
                    ' again.
                    bLicensingPassed = False
                    bIsCheckLicense = False
                End If

            Else
                ' No activated local product: the check passes.
                bLicensingPassed = True
                bIsCheckLicense = True
            End If

        Catch ex As Exception
            bLicensingPassed = False
            bIsCheckLicense = False
            lblConnectStatus.Text = "Failed to check license, please try again."
            lblConnectStatus.Visible = True
        End Try
        Return bLicensingPassed
    End Function

    ''' <summary>
    ''' Same login call as PerformLogin; a False return or an exception sets the failure text. There
    ''' is no logout here, so a successful login stays signed in.
    ''' </summary>
    Private Function LicenseLogin() As Boolean
        Dim bLicensingPassed As Boolean = False
        Try
            Dim sps As New SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey, SmartAccSecureKey.SmartTripleDesIV)
            If SmartConnectionLib.Instance.SmartLoginService.Login(SmartClientEmbeddedDB.Instance.LastUserName,
               sps.Encrypt(SmartClientEmbeddedDB.Instance.LastPassword),
               SmartClientEmbeddedDB.Instance.LastDatabaseName,
               SmartConnectionLib.Instance.SmartUserInfo) Then

                bLicensingPassed = True

            Else
                lblConnectStatus.Text = "Failed to connect to server. Please retry."
                lblConnectStatus.Visible = True
                bLicensingPassed = False
            End If
        Catch ex As Exception
            lblConnectStatus.Text = "Failed to connect to server. Please retry."
            lblConnectStatus.Visible = True
            bLicensingPassed = False
        End Try

        Return bLicensingPassed
    End Function

    ''' <summary>
    ''' The return value is not used; the outcome is kept in bIsCheckLicense and bAllowSyncData.
    ''' </summary>
    Private Sub CheckLicense()
        If bAllowSyncData And IsInformationRegistered() Then
            CheckLicenseIsTwoInOne()
        End If
    End Sub

    Private Function CheckLAN() As Boolean
        Try
            Dim strServerHostName As String = SmartClientEmbeddedDB.Instance.AcServerIPHost
            Dim strComputerHostName As String = String.Empty
            If strServerHostName.Contains("127.0.0.1") Then
                Return True
            ElseIf strServerHostName.ToLower.Contains("localhost") Then
                Return True
            Else
                ' When several IPv4 addresses exist, the last one in the list is used.
                For Each ip As System.Net.IPAddress In System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList
                    If ip.AddressFamily.ToString = AddressFamily.InterNetwork.ToString Then
                        strComputerHostName = ip.ToString()
                    End If
                Next

                Dim arComputerHostName = strComputerHostName.Split(".")
                Dim arServerHostName = strServerHostName.Split(".")

                If arComputerHostName.Length < 4 Then
                    Return False
                End If

                If arServerHostName.Length < 4 Then
                    Return False
                End If

                If arComputerHostName.Length >= 4 And arServerHostName.Length >= 4 Then
                    Dim arServer0 As String = arServerHostName(0).ToString
                    arServer0 = arServer0.Replace("/", "")
                    arServer0 = arServer0.Replace("\", "")
                    If (arComputerHostName(0).ToString = arServer0.ToString) And (arComputerHostName(1).ToString = arServerHostName(1).ToString) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            ' A name lookup or parsing error fails the check and leaves bIsCheckLicense False so
            ' it runs again.
            bIsCheckLicense = False
            lblConnectStatus.Text = "Failed to check license, please try again."
            lblConnectStatus.Visible = True
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checked disables the settings on the download/upload form and unchecked enables them;
    ''' nothing happens before that form exists.
    ''' </summary>
    Private Sub chkSetting_EditValueChanged(sender As Object, e As EventArgs) Handles chkSetting.EditValueChanged
        If chkSetting.EditValue = True Then
            If Not FCli40040DownloadUpload Is Nothing Then
                FCli40040DownloadUpload.SetSettingEnable(False)
            End If
        ElseIf Not FCli40040DownloadUpload Is Nothing Then
            FCli40040DownloadUpload.SetSettingEnable(True)
        End If
    End Sub

    Private Sub timerCleaner_Tick(sender As Object, e As EventArgs) Handles timerCleaner.Tick
        Try
            Dim di As New IO.DirectoryInfo(Application.StartupPath & "\Download")
            Dim diar1 As IO.FileInfo() = di.GetFiles
            Dim dra As IO.FileInfo
            For Each dra In diar1
                ' Age is measured from the last write time; any error, such as a missing folder or
                ' a locked file, ends the pass silently and leaves the remaining files for the
                ' next tick.
                If (Now - dra.LastWriteTime).TotalDays > 7 Then
                    dra.Delete()
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        ' Only a .bat name triggers a pass, but the pass hands every file in the directory to the
        ' manager.
        If e.Name.EndsWith(".bat") Then
            DoProcessBatchCommand()
        End If
    End Sub

    Private Sub DoProcessBatchCommand()
        Dim di As New IO.DirectoryInfo(FMySmartBatchFileManager.TargetBatchCommandDirectory)
        Dim diar1 As IO.FileInfo() = di.GetFiles
        Dim dra As IO.FileInfo

        For Each dra In diar1
            ' Each file is passed with both its full path and its bare name.
            FMySmartBatchFileManager.DoProcessBatchFile(dra.FullName, dra.Name)
        Next

    End Sub

    Private Sub timer_Elapsed(ByVal sender As Object, ByVal e As EventArgs)
        If Not Me.DesignMode Then
            ' Decrement returns the new value, so the label shows one more: on the first tick 180
            ' becomes 179 and "180 secs" is shown. At zero the timer stops itself and the counter
            ' is reset to 180; timerAutoLogin_Tick turns it back on.
            Dim nCounter As Integer = System.Threading.Interlocked.Decrement(FTestConnectionIntervalCounter)
            InvokeIfRequired_Label(Me.lblRetryLogin, String.Format("Test connection in {0} secs...", (nCounter + 1).ToString))
            If nCounter <= 0 Then
                tmrMaster.Enabled = False
                System.Threading.Interlocked.Exchange(FTestConnectionIntervalCounter, 180)
            End If
        End If
    End Sub

#Region "Invoke"
    ''' <summary>
    ''' Marshals the text onto the label's UI thread when called from the timer thread; a disposed
    ''' label or any exception, such as one during shutdown, is ignored.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(param_Label As LabelControl, strText As String)
        Try
            If param_Label.IsDisposed Then Exit Sub
            If param_Label.InvokeRequired Then
                param_Label.Invoke(New MethodInvoker(Sub() param_Label.Text = strText))
            Else
                param_Label.Text = strText
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

    Private Sub cli00000_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub

End Class
