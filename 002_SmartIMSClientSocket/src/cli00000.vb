Imports System.Data.SqlClient
Imports SmartAccLibrary
Imports DevExpress.XtraEditors
Imports DevExpress.LookAndFeel
Imports RemObjects.DataAbstract.Server

''' <summary>
''' Main window of the client socket: it deploys support files, opens the listening server channel,
''' checks the licence, and then logs in to the remote server on a fixed timer to open the
''' configured sync screen. It also cleans old downloads, runs dropped batch files and lives in the
''' tray.
''' </summary>
Public Class cli00000

#Region "Constant"

    ''' <summary>
    ''' Service name passed to every SmartConnectionLib.ResetInstance call, together with the URL
    ''' built from the stored protocol, host and port.
    ''' </summary>
    Const STR_SmartIMSService As String = "SmartIMSService"

#End Region

#Region "Private Variable"

    Private WithEvents timerAutoLogin As Timer = New Timer
    Private WithEvents timerCleaner As Timer = New Timer
    ''' <summary>
    ''' One-second thread-pool timer that only drives the on-screen countdown to the next connection
    ''' test; the actual test runs from timerAutoLogin on the UI thread.
    ''' </summary>
    Private tmrMaster As System.Timers.Timer
    ''' <summary>
    ''' Seconds left until the next connection test. It is shared between the thread-pool countdown
    ''' and the UI-thread login tick, so every change goes through Interlocked.
    ''' </summary>
    Private FTestConnectionIntervalCounter As Integer = 180
    Private FIsRequiredForRestartApplication As Boolean
    ''' <summary>
    ''' Gate for automatic and manual logins. It is cleared while setup, updates or a
    ''' counter-mismatch dialog are in progress, and set back to True by CheckMACAddress and the
    ''' mismatch handler.
    ''' </summary>
    Dim bAllowSyncData As Boolean = True
    ''' <summary>
    ''' True once a licence decision has been reached. PerformLogin then skips the licence check
    ''' until setup resets this to False or a licence login fails.
    ''' </summary>
    Dim bIsCheckLicense As Boolean = False
    ''' <summary>
    ''' Makes NewDBStructure run at most once per process, whichever sync screen is opened first.
    ''' </summary>
    Dim bIsRunNewDBStructure As Boolean = False
    ''' <summary>
    ''' Download/upload child form. While it exists, the failure paths leave MDI children open
    ''' instead of calling CloseAllMDI.
    ''' </summary>
    Public FCli40040DownloadUpload As cli40040DownloadUpload = Nothing
    Public FCli40060ProcessManager As cli40060ProcessManager = Nothing

#End Region

#Region "Public Property"
    Public Property IsRequiredForRestartApplication() As Boolean
        Get
            Return FIsRequiredForRestartApplication
        End Get
        Set(value As Boolean)
            FIsRequiredForRestartApplication = value
        End Set
    End Property

    ''' <summary>
    ''' Compatibility results of the last successful login. PerformLogin sets all four back to True
    ''' before re-evaluating them.
    ''' </summary>
    Public Property bIsClientSocketCompatibleWithPOS() As Boolean = True
    Public Property bIsPOSCompatibleWithClientSocket() As Boolean = True
    Public Property bIsClientSocketCompatibleWithDynaMod() As Boolean = True
    Public Property bIsDynaModCompatibleWithClientSocket() As Boolean = True

#End Region

    ''' <summary>
    ''' Supplies the watched batch-command folder and processes each batch file found there.
    ''' </summary>
    Private FMySmartBatchFileManager As SmartBatchFileManager = New SmartBatchFileManager

#Region "Constructor"

    Public Sub New()
        InitializeComponent()

    End Sub

#End Region

#Region "System Code x86 => x64"

    ''' <summary>
    ''' Registers the extra skin set and enables skinning of form title bars, so skin names assigned
    ''' later in Load can be applied.
    ''' </summary>
    Public Shared Sub Main()
        DevExpress.UserSkins.BonusSkins.Register()
        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
    End Sub

#End Region

    Private Sub cli00000_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim currentProcess As Process = Process.GetCurrentProcess()
        Dim processId As Integer = currentProcess.Id
        ' All running processes with this executable's process name, including this one.
        Dim runningProcessList() As Process = Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName)
        Dim traverseFileList As Generic.List(Of String) = New Generic.List(Of String)
        Try
            ' With more than one instance running, the paths of the other instances are collected
            ' first. This instance kills itself only if another one was started from the same
            ' executable file, while copies started from other folders may run side by side. Any
            ' access failure, for example reading MainModule, is swallowed.
            If runningProcessList.Length > 1 Then
                For Each p As Process In runningProcessList
                    If Not (p.Id = processId) Then
                        traverseFileList.Add(p.MainModule.FileName)
                    End If
                Next
                '------------------------------------------------Looping Kill Process BEGIN------------------------------------------------
                For Each p As Process In runningProcessList
                    If (p.Id = processId) Then
                        Dim thisProcessFilePath As String = p.MainModule.FileName
                        If (traverseFileList.Contains(thisProcessFilePath)) Then
                            p.Kill()
                        End If
                        ' Only the current process is examined, so the loop stops as soon as it is
                        ' found.
                        Exit For
                    End If
                Next
                '------------------------------------------------Looping Kill Process END------------------------------------------------
            End If
        Catch ex As Exception
        End Try

        DefaultBarAndDockingController1.Controller.LookAndFeel.SkinName = "Metropolis"
        DefaultLookAndFeel1.LookAndFeel.SkinName = "Metropolis"
        Const bIs64Bit As Boolean = True  ''DEVX21.2
        Me.Text = String.Format("{0} {1} Build {2} (x64) for DORVANEX", "DynaMod Client Socket", "2024.3", "0008") '' DEVX21.2

        ' bIs64Bit is a constant, so the switch button always offers the x64-to-x86 direction.
        If bIs64Bit Then
            biSwitch.Caption = "x64 to x86"
        Else
            biSwitch.Caption = "x86 to x64"
        End If
        ' A working connections file is created from the shipped default only when it is missing,
        ' so local edits to an existing file are never overwritten.
        If System.IO.File.Exists("SmartIMSClientSocket.daConnections.default") = True Then '' DevX20.1
            If System.IO.File.Exists("SmartIMSClientSocket.daConnections") = False Then '' DevX20.1
                Try '' DevX20.1
                    System.IO.File.Copy("SmartIMSClientSocket.daConnections.default", "SmartIMSClientSocket.daConnections", True) '' DevX20.1
                Catch ex As Exception '' DevX20.1
                    MessageBox.Show(String.Format("Unable to generate 'SmartIMSClientSocket.daConnections' file. {0}{0}{1}", vbCrLf, ex.Message), "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Error) '' DevX20.1
                End Try '' DevX20.1
            End If '' DevX20.1
        End If '' DevX20.1

        Dim strSmartIMSClientSocketConLibFileName As String = "SmartIMSClientSocketConLib.dll"
        ' The connector DLL is copied into each of the two fixed install folders that exist. A
        ' first deployment reports a copy failure, while an overwrite of an existing copy fails
        ' silently, for example when the target is locked by a running program.
        If System.IO.File.Exists(strSmartIMSClientSocketConLibFileName) = True Then
            Dim strTouchPOSDefaultPath As String = "C:\SmartAcc\TouchPOS"
            Dim strTouchFandBDefaultPath As String = "C:\SmartAcc\TouchF&B"
            Dim strTouchPOSCopyedDLLFilePath As String = String.Format("C:\SmartAcc\TouchPOS\{0}", strSmartIMSClientSocketConLibFileName)
            Dim strFandBCopyedDLLFilePath As String = String.Format("C:\SmartAcc\TouchF&B\{0}", strSmartIMSClientSocketConLibFileName)
            '' Start Copy Community Pack DLL to TouchPOS & FandB '' DevX21.2
            If System.IO.Directory.Exists(strTouchPOSDefaultPath) = True Then ' TouchPOS Exists
                If System.IO.File.Exists(strTouchPOSCopyedDLLFilePath) = False Then ' DLL not exists
                    Try
                        System.IO.File.Copy(strSmartIMSClientSocketConLibFileName, strTouchPOSCopyedDLLFilePath, True)
                    Catch ex As Exception
                        MessageBox.Show(String.Format("Unable to deploy 'SmartIMSClientSocketConLib.dll to {2}'. {0}{0}{1}", vbCrLf, ex.Message, strTouchPOSDefaultPath), "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Else ' DLL exists force update dll
                    Try
                        System.IO.File.Copy(strSmartIMSClientSocketConLibFileName, strTouchPOSCopyedDLLFilePath, True)
                    Catch ex As Exception

                    End Try
                End If
            End If
            If System.IO.Directory.Exists(strTouchFandBDefaultPath) = True Then ' TouchF&B Exists
                If System.IO.File.Exists(strFandBCopyedDLLFilePath) = False Then
                    Try
                        System.IO.File.Copy(strSmartIMSClientSocketConLibFileName, strFandBCopyedDLLFilePath, True)
                    Catch ex As Exception
                        MessageBox.Show(String.Format("Unable to deploy 'SmartIMSClientSocketConLib.dll to {2}'. {0}{0}{1}", vbCrLf, ex.Message, strTouchFandBDefaultPath), "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Else
                    Try
                        System.IO.File.Copy(strSmartIMSClientSocketConLibFileName, strFandBCopyedDLLFilePath, True)
                    Catch ex As Exception

                    End Try
                End If
            End If
            '' End Copy Community Pack DLL to TouchPOS & FandB '' DevX21.2
        End If
        ' Stored settings are reloaded first, because the dashboard, the registration check and
        ' the channel port below all read them.
        SmartClientEmbeddedDB.Instance.RefreshProperty()

        RefreshConnectionDashBoard()
        ' A fixed phrase in the title is shortened, and the text is cut to 63 characters, since
        ' NotifyIcon.Text rejects strings of 64 or more characters.
        Dim strNotifyIconText As String = String.Format("{0}-{1}", Me.Text.Replace("Sample Retail Group", "SRG"), txtAcClientSocketID.Text)
        If strNotifyIconText.Length >= 64 Then
            strNotifyIconText = strNotifyIconText.Substring(0, 63)
        End If
        nfiMain.Text = strNotifyIconText
        SmartFileLogger.Instance().WriteToLog("Open", "Program")
        SmartFileLogger.Instance().WriteToLog(String.Format("{0}", Me.Text), "Program")
        Me.txtTest03_ClientSocketConnection.SelectedIndex = 0
        CheckMACAddress()
        If IsInformationRegistered() Then
            SmartSQLClient.ReInitInstance()
            SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance().AcServerIPHost, SmartClientEmbeddedDB.Instance().AcServerPort, SmartClientEmbeddedDB.Instance().AcServerProtocol), STR_SmartIMSService, False)
        End If

        ' The channel is closed and deactivated so that its port can be taken from the stored
        ' ClientSocketPort before it is reopened. 524288000 bytes is a 500 MB request limit. A
        ' failure here is shown but does not stop the rest of the start-up.
        Try
            serverChannel.Close()
            serverChannel.Active = False
            serverChannel.Port = CInt(SmartClientEmbeddedDB.Instance().ClientSocketPort)
            Configuration.Load()
            sessionManager.Timeout = 10000
            connectionManager.Load()
            serverChannel.SecurityOptions.MaxRequestSize = 524288000
            serverChannel.SecurityOptions.MaxRequestTime = 900
            serverChannel.Open()
            serverChannel.Active = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error on Start Server Channel", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' The first licence check runs only after the channel is up, and only when the client is
        ' registered and sync is allowed.
        CheckLicense()

        Application.DoEvents()
        ' The countdown and timerAutoLogin both start at 180 seconds, so the displayed countdown
        ' ends roughly when the login tick fires.
        FTestConnectionIntervalCounter = 180
        timerAutoLogin.Interval = 180000
        timerAutoLogin.Enabled = True

        ' 6 × 3,600,000 ms is six hours between cleanups of the download folder.
        timerCleaner.Interval = 6 * 3600000
        timerCleaner.Enabled = True

        ' Elapsed fires on a thread-pool thread, so timer_Elapsed updates the label through
        ' InvokeIfRequired_Label.
        If Not Me.DesignMode Then
            tmrMaster = New System.Timers.Timer(1000)
            tmrMaster.Enabled = True
            AddHandler tmrMaster.Elapsed, AddressOf timer_Elapsed
        End If

        ' The watcher only reports files created from now on, so batch files already waiting in
        ' the folder are processed once here.
        With fsWatcherBatchCommand
            .Path = FMySmartBatchFileManager.TargetBatchCommandDirectory
            .EnableRaisingEvents = True
            Call DoProcessBatchCommand()
        End With
        MinimizeToTray()

        Try
            ' Adds the ClientSocketFilePath column to SysSetting if it is missing, then stores
            ' this executable's full path in it. The table update reports errors through
            ' errorList, while other failures land in the Catch; both only change the status
            ' label.
            If Not String.IsNullOrEmpty(SmartClientEmbeddedDB.Instance().AcClientSocketID) Then

                Dim sbSQL As New Text.StringBuilder
                Dim cmd As SmartSQLClientCommand
                sbSQL.AppendLine("IF NOT EXISTS (SELECT * FROM sys.columns WHERE Name = N'ClientSocketFilePath' AND Object_ID = Object_ID(N'SysSetting')) BEGIN")
                sbSQL.AppendLine("ALTER TABLE SysSetting ADD ClientSocketFilePath NVARCHAR(200) NULL")
                sbSQL.AppendLine("END")
                cmd = New SmartSQLClientCommand(sbSQL.ToString)
                cmd.ExecuteNonQueryCommandWithoutTry()
                cmd = New SmartSQLClientCommand("UPDATE SysSetting SET ClientSocketFilePath=@ClientSocketFilePath#s")
                cmd.SetParameter("ClientSocketFilePath", currentProcess.MainModule.FileName)
                Dim errorList As New SmartAccErrMsgList
                cmd.ExecuteNonQueryCommand(errorList)
                If errorList.Count > 0 Then
                    lblConnectStatus.Text = "Update column (ClientSocketFilePath) to POS Database Setting unsuccessfully"
                    lblConnectStatus.Visible = True
                End If
            End If
        Catch ex As Exception
            lblConnectStatus.Text = "Error updating database: Failed to connect to server. Please retry."
            lblConnectStatus.Visible = True
        End Try
    End Sub

#Region "biSetupConnectivity"

    ''' <summary>
    ''' Sync and the licence flag are cleared and the session is closed before the wizard opens.
    ''' Afterwards settings, the dashboard and both client singletons are rebuilt from the wizard's
    ''' result, and the Finally re-enables sync even if something failed.
    ''' </summary>
    Private Sub biSetupConnectivity_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biSetupConnectivity.ItemClick
        Try
            bAllowSyncData = False
            bIsCheckLicense = False
            PerformSignOut()
            SmartLib.CloseAllMDI(Me)
            Using frm As New cli20040SetupWizard
                frm.ShowDialog()
                SmartClientEmbeddedDB.Instance.RefreshProperty()
                RefreshConnectionDashBoard()
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance().AcServerIPHost, SmartClientEmbeddedDB.Instance().AcServerPort, SmartClientEmbeddedDB.Instance().AcServerProtocol), STR_SmartIMSService, False)
                SmartSQLClient.ReInitInstance()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error on Setup Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            lblConnectStatus.Visible = False
            CheckMACAddress()
        End Try
    End Sub

    ''' <summary>
    ''' Copies stored settings into the dashboard fields. Other methods read these text boxes, for
    ''' example txtAcClientSocketID in PerformLogin and CheckValidAcLocationID, so this must run
    ''' after every RefreshProperty.
    ''' </summary>
    Private Sub RefreshConnectionDashBoard()
        txtICenterDatabase.Text = SmartClientEmbeddedDB.Instance.LastDatabaseName
        txtAcClientSocketID.Text = SmartClientEmbeddedDB.Instance.AcClientSocketID
        txtPOSDatabaseName.Text = SmartClientEmbeddedDB.Instance.POSDatabaseName
        txtTerminalID.Text = SmartClientEmbeddedDB.Instance.TerminalID
        txtClientSocketPort.Text = SmartClientEmbeddedDB.Instance.ClientSocketPort
    End Sub

    ''' <summary>
    ''' Registered means all five stored values are non-empty. For example, a blank stored password
    ''' makes this False, and neither the timer nor the button will attempt a login.
    ''' </summary>
    Private Function IsInformationRegistered() As Boolean
        Dim bIsRegistered As Boolean = False
        bIsRegistered = SmartClientEmbeddedDB.Instance.LastDatabaseName <> String.Empty AndAlso
            SmartClientEmbeddedDB.Instance.LastUserName <> String.Empty AndAlso
            SmartClientEmbeddedDB.Instance.LastPassword <> String.Empty AndAlso
            SmartClientEmbeddedDB.Instance.AcClientSocketID <> String.Empty AndAlso
            SmartClientEmbeddedDB.Instance.POSDatabaseName <> String.Empty
        Return bIsRegistered
    End Function

#End Region

#Region "Perform Login"

    ''' <summary>
    ''' One connection-test cycle with these steps. It checks the licence once, logs in to the
    ''' remote server, and checks that the POS database is open and its counter matches the
    ''' registration. It then evaluates version compatibility and opens whichever sync screen the
    ''' server configures. The test combos use index 0 for a passed test and 1 for a failed one:
    ''' each is preset to the pessimistic value and then updated as the steps succeed.
    ''' </summary>
    Private Sub PerformLogin()
        Try
            InvokeIfRequired_Label(lblRetryLogin, String.Format("Test connection in progress..."))
            If bIsCheckLicense = False Then
                ' A failed or refused licence check ends the cycle before any login; the reason is
                ' already on the status label.
                If CheckLicenseIsTwoInOne() = False Then
                    Exit Sub
                End If
            End If
            txtTest01_iCenterConnection.SelectedIndex = 1
            txtTest02_POSDatabaseConnection.SelectedIndex = 0
            txtTest03_ClientSocketConnection.SelectedIndex = 0
            lblConnectStatus.Visible = False
            lblConnectDatabase.Visible = False
            Me.lblConnectStatus.Text = "Failed to connect to server. Please retry."
            RefreshConnectionDashBoard()
            Dim Security As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey, SmartAccSecureKey.SmartTripleDesIV)
            ' The stored password is encrypted with the library's triple-DES key and IV before it
            ' is sent. The login fills the shared SmartUserInfo.
            If SmartConnectionLib.Instance().SmartLoginService.Login(SmartClientEmbeddedDB.Instance().LastUserName, Security.Encrypt(SmartClientEmbeddedDB.Instance().LastPassword), SmartClientEmbeddedDB.Instance().LastDatabaseName, SmartConnectionLib.Instance().SmartUserInfo) Then
                Try
                    txtTest01_iCenterConnection.SelectedIndex = 0
                    lblConnectDatabase.Visible = False
                    If SmartSQLClient.Instance().CheckConnectionIsOpen Then
                        txtTest02_POSDatabaseConnection.SelectedIndex = 0
                        Dim strAcLocationID As String = SmartSQLClient.Instance().GetPOSCounterDownload()
                        ' A counter mismatch the user declines, or fails to fix, marks the socket
                        ' test failed and logs out. This keeps the session from staying open until
                        ' the next tick.
                        If CheckValidAcLocationID(strAcLocationID) = False Then
                            txtTest03_ClientSocketConnection.SelectedIndex = 1
                            ' Children are closed only when no download/upload form exists. Once
                            ' created, that form stays open across failed cycles.
                            If FCli40040DownloadUpload Is Nothing Then
                                SmartLib.CloseAllMDI(Me)
                            End If
                            SmartConnectionLib.Instance().SmartLoginService.Logout()
                            Exit Sub
                        End If
                    Else
                        If FCli40040DownloadUpload Is Nothing Then
                            SmartLib.CloseAllMDI(Me)
                        End If
                        lblConnectDatabase.Visible = True
                        txtTest02_POSDatabaseConnection.SelectedIndex = 1
                        Exit Sub
                    End If

                    SmartSQLClient.Instance().GetPOSSysParam()

                    ' The four flags are reset each cycle, so a mismatch seen earlier is cleared
                    ' after either side is upgraded.
                    bIsClientSocketCompatibleWithPOS = True
                    bIsPOSCompatibleWithClientSocket = True
                    bIsClientSocketCompatibleWithDynaMod = True
                    bIsDynaModCompatibleWithClientSocket = True


                    ' Versions are compared as strings, character by character, not as numbers.
                    ' For example, a required build ending in 0010 sorts after one ending in 0008
                    ' because '1' > '0'. Only the first failing condition of each pair is
                    ' reported, a later message overwrites the label, and incompatibility does not
                    ' stop the cycle.
                    If "2024.3 Build 0008" < SmartUpdaterInfo.Instance().POSSocketCompatibleVersion Then 'DEVX21.2
                        Me.lblConnectStatus.Text = String.Format("Client Socket version is not compatible with POS system. Please upgrade client socket to {0}.", SmartUpdaterInfo.Instance().POSSocketCompatibleVersion)
                        Me.lblConnectStatus.Visible = True
                        bIsClientSocketCompatibleWithPOS = False
                    ElseIf "2024.3 Build 0000" > SmartUpdaterInfo.Instance().POSVersion Then 'DEVX21.2
                        Me.lblConnectStatus.Text = "POS version is not compatible with client socket. Please upgrade POS system to 2024.3 Build 0000." 'DEVX21.2
                        Me.lblConnectStatus.Visible = True
                        bIsPOSCompatibleWithClientSocket = False
                    End If


                    SmartSQLClient.Instance().GetiCenterAcSystem()
                    If "2024.3 Build 0008" < SmartUpdaterInfo.Instance().iCenterSocketCompatibleVersion Then 'DEVX21.2
                        Me.lblConnectStatus.Text = String.Format("Client Socket version is not compatible with DynaMod. Please upgrade client socket to {0}.", SmartUpdaterInfo.Instance().iCenterSocketCompatibleVersion)
                        Me.lblConnectStatus.Visible = True
                        bIsClientSocketCompatibleWithDynaMod = False
                    ElseIf "2024.3 Build 0000" > SmartUpdaterInfo.Instance().iCenterVersion Then 'DEVX21.2
                        Me.lblConnectStatus.Text = "DynaMod version is not compatible with client socket. Please upgrade DynaMod to 2024.3 Build 0000." 'DEVX21.2
                        Me.lblConnectStatus.Visible = True
                        bIsDynaModCompatibleWithClientSocket = False
                    End If
                    ' The sync screen is chosen by the stored SyncManagerName, which the two
                    ' branches compare exactly against the form class names.
                    If SmartClientEmbeddedDB.Instance().SyncManagerName.Equals("cli40040DownloadUpload") Then
                        If FCli40040DownloadUpload Is Nothing OrElse FCli40040DownloadUpload.IsDisposed Then
                            FCli40040DownloadUpload = New cli40040DownloadUpload
                        End If
                        ' IsFormOpened keeps the 180-second cycle from reopening the screen. The
                        ' server setting is re-read only on the cycle that opens it.
                        If FCli40040DownloadUpload.IsFormOpened = False Then
                            Dim cmd As SmartCommand
                            Dim errorList As SmartAccErrMsgList
                            Dim dtAcClientSocket As DataTable

                            ' Fetches this socket's server-side settings. No row, or an error,
                            ' means the registration is unusable, so the session is logged out.
                            cmd = New SmartCommand("EXEC pfGetAcClientSocketSetting @AcClientSocketID#s")
                            errorList = New SmartAccErrMsgList
                            cmd.SetParameter("AcClientSocketID", txtAcClientSocketID.Text)
                            dtAcClientSocket = cmd.ExecuteDataTable(errorList)
                            If errorList.Count > 0 Then
                                SmartFileLogger.Instance.WriteToLog(String.Format("Unable to retrieve Client Socket detail in the server. {0}", errorList.Text), "Download/Upload Screen")
                                Me.lblConnectStatus.Text = String.Format("Unable to retrieve Client Socket detail in the server. {0}", errorList.Text)
                                Me.lblConnectStatus.Visible = True
                                SmartConnectionLib.Instance().SmartLoginService.Logout()
                                Exit Sub
                            Else
                                If dtAcClientSocket.Rows.Count < 1 Then
                                    Me.lblConnectStatus.Text = "Unable to retrieve Client Socket detail in the server. Please re-register Client Socket."
                                    Me.lblConnectStatus.Visible = True
                                    SmartConnectionLib.Instance().SmartLoginService.Logout()
                                    Exit Sub
                                End If
                                Dim dr As DataRow
                                Dim strIsEnableLogFile As String
                                Dim strSyncManagerName As String
                                dr = dtAcClientSocket.Rows(0)

                                strIsEnableLogFile = dr("IsEnableLogFile").ToString
                                strSyncManagerName = dr("SyncManagerName").ToString

                                ' The server's log and sync-manager settings are saved locally. If
                                ' the server now names another manager, this cycle stops and the
                                ' next one takes the other branch through the refreshed
                                ' SyncManagerName.
                                SmartClientEmbeddedDB.Instance.WritePropertyServerConnectionSetting(strIsEnableLogFile, strSyncManagerName)
                                SmartClientEmbeddedDB.Instance.RefreshProperty()

                                If strSyncManagerName <> "cli40040DownloadUpload" Then
                                    Exit Sub
                                End If
                            End If
                            If Not bIsRunNewDBStructure Then
                                SmartSQLClient.Instance().NewDBStructure()
                                bIsRunNewDBStructure = True
                            End If
                            SmartFileLogger.Instance.WriteToLog("Opening", "Download/Upload Screen") '' DevX21.2

                            ' The main form must be shown, though minimized, before hosting an MDI
                            ' child. The checkbox is set before CallMDI, and its change handler
                            ' then disables settings on the child if it already exists.
                            Me.Show() '' DevX21.2
                            WindowState = FormWindowState.Minimized

                            chkSetting.EditValue = True
                            SmartLib.CallMDI(Me, FCli40040DownloadUpload)
                            FCli40040DownloadUpload.IsFormOpened = True
                            Application.DoEvents()
                            SmartFileLogger.Instance.WriteToLog("Opened", "Download/Upload Screen")

                        End If
                    ElseIf SmartClientEmbeddedDB.Instance().SyncManagerName.Equals("cli40060ProcessManager") Then
                        If FCli40060ProcessManager Is Nothing OrElse FCli40060ProcessManager.IsDisposed Then
                            FCli40060ProcessManager = New cli40060ProcessManager
                        End If
                        If FCli40060ProcessManager.IsFormOpened = False Then
                            If Not bIsRunNewDBStructure Then
                                SmartSQLClient.Instance().NewDBStructure()
                                bIsRunNewDBStructure = True
                            End If
                            Me.Show()
                            WindowState = FormWindowState.Minimized
                            SmartLib.CallMDI(Me, FCli40060ProcessManager)
                        End If
                    End If

                Catch ex As Exception
                    SmartSQLClient.ReInitInstance()
                    txtTest02_POSDatabaseConnection.SelectedIndex = 1
                    SmartFileLogger.Instance.WriteToLog(String.Format("Unable to Login (0). {0}{1}.", vbCrLf, ex.ToString), "Download/Upload Screen")
                    If FCli40040DownloadUpload Is Nothing Then
                        SmartLib.CloseAllMDI(Me)
                    End If
                    lblConnectDatabase.Visible = True
                End Try
                ' Runs after a successful login even if a later step failed. It hides the window
                ' only when the minimize option is checked.
                MinimizeToTray()
            Else
                ' A refused login rebuilds both clients from stored settings, so the next tick
                ' starts from fresh connections.
                SmartSQLClient.ReInitInstance()
                SmartFileLogger.Instance.WriteToLog("Unable to Login (1)", "Download/Upload Screen")
                txtTest01_iCenterConnection.SelectedIndex = 1
                Me.lblConnectStatus.Text = "Failed to connect to server. Please retry."
                Me.lblConnectStatus.Visible = True
                If FCli40040DownloadUpload Is Nothing Then
                    SmartLib.CloseAllMDI(Me)
                End If
                PerformSignOut()
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance().AcServerIPHost, SmartClientEmbeddedDB.Instance().AcServerPort, SmartClientEmbeddedDB.Instance().AcServerProtocol), STR_SmartIMSService, False)
            End If
        Catch ex As Exception
            ' Any unexpected error takes the same path as a refused login, and is also logged with
            ' its full exception text.
            SmartFileLogger.Instance.WriteToLog(String.Format("Unable to Login (2). {0}{1}.", vbCrLf, ex.ToString), "Download/Upload Screen")
            SmartSQLClient.ReInitInstance()
            txtTest01_iCenterConnection.SelectedIndex = 1
            PerformSignOut()
            SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", SmartClientEmbeddedDB.Instance().AcServerIPHost, SmartClientEmbeddedDB.Instance().AcServerPort, SmartClientEmbeddedDB.Instance().AcServerProtocol), STR_SmartIMSService, False)
            Me.lblConnectStatus.Text = "Failed to connect to server. Please retry."
            txtTest01_iCenterConnection.SelectedIndex = 1
            Me.lblConnectStatus.Visible = True
            If FCli40040DownloadUpload Is Nothing Then
                SmartLib.CloseAllMDI(Me)
            End If
        Finally
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Logs out, reporting only the status text on failure. Children are closed unless the
    ''' download/upload form exists.
    ''' </summary>
    Public Sub PerformSignOut()
        Try
            SmartConnectionLib.Instance().SmartLoginService.Logout()
        Catch ex As Exception
            Me.lblConnectStatus.Text = "Failed to connect to server. Please retry."
            Me.lblConnectStatus.Visible = True
        Finally
            If FCli40040DownloadUpload Is Nothing Then
                SmartLib.CloseAllMDI(Me)
            End If
        End Try
    End Sub

    Private Sub CloseApplication()
        SmartFileLogger.Instance.WriteToLog("Closed", "Program")

        ' Application.Exit asks the message loops to stop and returns, so a caller's following
        ' statements still run.
        Application.Exit()
    End Sub

    Private Sub biDownloadUpload_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biDownloadUpload.ItemClick
        ' A manual run uses the same gate as the timer, so it does nothing while setup or a
        ' mismatch dialog has sync disabled.
        If Me.bAllowSyncData And IsInformationRegistered() Then
            PerformLogin()
        End If
    End Sub

    Private Sub biClose_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biClose.ItemClick
        ' The close button only hides the window; the process ends through the tray menu's Close
        ' item.
        MinimizeToTray(True)
    End Sub

    Private Sub MinimizeToTrayToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinimizeToTrayToolStripMenuItem.Click
        MinimizeToTray()
    End Sub

    Private Sub nfiMain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles nfiMain.DoubleClick
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Show()
            Me.WindowState = FormWindowState.Maximized
        Else
            MinimizeToTrayToolStripMenuItem.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Hides the window to the tray when the minimize option is checked, or unconditionally when
    ''' Close is True.
    ''' </summary>
    Private Sub MinimizeToTray(Optional ByVal Close As Boolean = False)
        If chkMinimize.EditValue = True Or Close = True Then
            Me.WindowState = FormWindowState.Minimized
            Me.Hide()
            Me.Visible = False
            nfiMain.Visible = True
            Application.DoEvents()
        End If
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseToolStripMenuItem.Click
        CloseApplication()
    End Sub

    Private Sub ShowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ShowToolStripMenuItem.Click
        Me.Show()
        Me.WindowState = FormWindowState.Maximized
    End Sub

    ''' <summary>
    ''' Sync stays disabled while the updater runs, and CheckMACAddress re-enables it afterwards,
    ''' including after an error.
    ''' </summary>
    Private Sub biCheckUpdates_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biCheckUpdates.ItemClick
        Try
            bAllowSyncData = False
            SmartLib.CloseAllMDI(Me)
            SmartUpdaterInfo.OpenSmartUpdater()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error on Check Updates", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            CheckMACAddress()
        End Try
    End Sub

#Region "BackgroundWorker"

    ''' <summary>
    ''' Runs on the UI thread every 180 seconds. The countdown timer is paused during the test
    ''' because PerformLogin can block on the network or on dialogs, and it resumes from a fresh 180
    ''' seconds. Sync being disabled or the client being unregistered is shown as a failed socket
    ''' test.
    ''' </summary>
    Private Sub timerAutoLogin_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerAutoLogin.Tick
        tmrMaster.Enabled = False
        InvokeIfRequired_Label(lblRetryLogin, String.Format("Test connection in progress..."))
        Me.txtTest01_iCenterConnection.SelectedIndex = 1
        If bAllowSyncData And IsInformationRegistered() Then
            txtTest03_ClientSocketConnection.SelectedIndex = 0
            PerformLogin()
        Else
            txtTest03_ClientSocketConnection.SelectedIndex = 1
        End If
        System.Threading.Interlocked.Exchange(FTestConnectionIntervalCounter, 180)
        tmrMaster.Enabled = True
    End Sub

#End Region

    Private Sub txtICenterDatabase_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtICenterDatabase.KeyDown
        ' Ctrl+F12 in the database field is the only way shown to open the dynamic query form.
        If e.KeyData = (Keys.Control Or Keys.F12) Then
            SmartLib.CallMDI(Me, My.Forms.cli50010DynamicQuery)
        End If
    End Sub

    Private Sub cli00000_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Releases the listening port when the form closes.
        If serverChannel.Active = True Then
            serverChannel.Close()
        End If
    End Sub

    ''' <summary>
    ''' Only re-enables sync; no address is examined.
    ''' </summary>
    Private Sub CheckMACAddress()
        bAllowSyncData = True
    End Sub

    ''' <summary>
    ''' Returns True when no counter is registered locally or the POS counter matches it. On a
    ''' mismatch the user may rewrite the POS download/upload settings with this socket's server
    ''' address, credentials and counter code. Sync is disabled while the dialog is open, so the
    ''' timer cannot start another login, and it is re-enabled on every exit.
    ''' </summary>
    Private Function CheckValidAcLocationID(ByVal strAcLocationID As String) As Boolean
        If SmartClientEmbeddedDB.Instance.AcLocationID.ToString <> String.Empty Then
            If strAcLocationID <> SmartClientEmbeddedDB.Instance.AcLocationID.ToString Then
                bAllowSyncData = False
                Me.Show()
                If MessageBox.Show("POS Counter is not match with the registerd client socket, do you want to update POS counter to '" & SmartClientEmbeddedDB.Instance.AcLocationID.ToString & "'?", "POS Counter Mismatched", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    Try
                        Dim strAcLocationIDCode As String
                        Dim cmd As SmartSQLClientCommand
                        Dim strDownHostUrl As String
                        Dim Security As SmartAccLibrary.SmartAcc.Security.SmartAccSecurity
                        Dim errList As SmartAccErrMsgList

                        strAcLocationIDCode = SmartSQLClient.Instance.GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance.AcClientSocketID)
                        cmd = New SmartSQLClientCommand("Update SysSetting Set DownHost=@DownHost#s, Downport=@Downport#s, DownDbName=@DownDbName#s, DownUserName=@DownUserName#s, DownPassword=@DownPassword#s, DownCounter=@DownCounter#s, UpCounter=@UpCounter#s")
                        strDownHostUrl = String.Format("{1}://{0}", SmartClientEmbeddedDB.Instance().AcServerIPHost, SmartClientEmbeddedDB.Instance().AcServerProtocol)
                        Security = New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)

                        cmd.SetParameter("DownHost", strDownHostUrl)
                        cmd.SetParameter("Downport", SmartClientEmbeddedDB.Instance().AcServerPort)
                        cmd.SetParameter("DownDbName", SmartClientEmbeddedDB.Instance().LastDatabaseName)
                        cmd.SetParameter("DownUserName", SmartClientEmbeddedDB.Instance().LastUserName)
                        cmd.SetParameter("DownPassword", Security.Encrypt(SmartClientEmbeddedDB.Instance().LastPassword))
                        cmd.SetParameter("DownCounter", strAcLocationIDCode)
                        cmd.SetParameter("UpCounter", strAcLocationIDCode)
                        errList = New SmartAccErrMsgList
                        ' Errors are read from errList straight after this call.
                        cmd.ExecuteNonQueryCommandAsync(errList)
                        If errList.Count > 0 Then
                            bAllowSyncData = True
                            MessageBox.Show(String.Format("Error Updating POS Database Setting{0}{0}{1}", vbCrLf, errList.Text), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If

                        ' The local registration is rewritten with the counter code returned by
                        ' the server, so the next check compares against it. The success path
                        ' falls through to Return True.
                        SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(txtAcClientSocketID.Text, txtAcClientSocketID.Text, txtTerminalID.Text, strAcLocationIDCode, txtClientSocketPort.Text, False)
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


    Private Sub biSwitch_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biSwitch.ItemClick
        Dim strMessage As String = String.Empty
        Const bIs64Bit As Boolean = True ' DevX21.2

        If bIs64Bit Then
            strMessage = "Are you sure you want to switch from 64bit to 32bit version?"
        Else
            strMessage = "Are you sure you want to switch from 32bit to 64bit version?"
        End If

        ' The process is closed before the switch is started, and a switch error is shown as
        ' information.
        If MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Try
                Call CloseApplication()
                Call SmartUpdaterInfo.DoSwitch_x86_x64()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Smart Switcher", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Decides whether sync may proceed under the licence and records in bIsCheckLicense that a
    ''' decision was made. A failed licence login leaves that flag False, so the next cycle retries.
    ''' A refusal also clears bAllowSyncData, which stops later automatic cycles until something
    ''' sets it back.
    ''' </summary>
    Private Function CheckLicenseIsTwoInOne() As Boolean
        Dim bReturn As Boolean = False
        Try

            Dim bIsLicenseCheckRequired As Boolean = True
            Dim bIs64Bit As Boolean = False
            If bIsLicenseCheckRequired = True Then

                If bIs64Bit = True Then
                    If SmartClientEmbeddedDB.Instance.AcServerIPHost.Contains("127.0.0.1") Or SmartClientEmbeddedDB.Instance.AcServerIPHost.ToLower.Contains("localhost") Then

                    Else
                        bReturn = False
                        bIsCheckLicense = True
                        bAllowSyncData = False
                        lblConnectStatus.Text = "Standalone License Key server connection must be localhost or 127.0.0.1"
                        lblConnectStatus.Visible = True
                        MessageBox.Show("Standalone server connection must be localhost or 127.0.0.1", "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return bReturn
                    End If
                End If


                ' A successful login refreshes the licence singleton, so the activation and key
                ' flags below reflect the server's current licence.
                If LicenseLogin() = True Then
                    SmartLicenseInfo.ResetInstance()
                    If SmartLicenseInfo.Instance.ProductIsActivate = True Then
                        If bIs64Bit = True And SmartLicenseInfo.Instance.ProductTwoInOneKey = False Then
                            bReturn = False
                            bIsCheckLicense = True
                            bAllowSyncData = False
                            lblConnectStatus.Text = "DynaMod License type is not Standalone, unable to proceed synchronization"
                            lblConnectStatus.Visible = True
                            MessageBox.Show("DynaMod License type is not Standalone, unable to proceed synchronization.", "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return bReturn
                        ElseIf bIs64Bit = False And SmartLicenseInfo.Instance.ProductTwoInOneKey = True Then
                            If CheckLAN() = True Then
                                bReturn = True
                                bIsCheckLicense = True
                            Else
                                bReturn = False
                                bIsCheckLicense = True
                                bAllowSyncData = False
                                lblConnectStatus.Text = "Server connection does not allow external network, unable to proceed synchronization"
                                lblConnectStatus.Visible = True
                                MessageBox.Show("Server connection does not allow external network, unable to proceed synchronization." & vbCrLf & "(Connection string can only contain numeric, eg: 192.168.1.255)", "DynaMod Client Socket", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return bReturn
                            End If
                        Else
                            bReturn = True
                            bIsCheckLicense = True
                        End If


                    Else ' Trial
                        bReturn = True
                        bIsCheckLicense = True
                    End If
                Else
                    bReturn = False
                    bIsCheckLicense = False
                End If
            Else
                bReturn = True
                bIsCheckLicense = True
            End If
        Catch ex As Exception
            bReturn = False
            bIsCheckLicense = False
            lblConnectStatus.Text = "Failed to check license, please try again."
            lblConnectStatus.Visible = True

        End Try

        Return bReturn
    End Function

    Private Function LicenseLogin() As Boolean
        Dim bReturn As Boolean = False
        Try
            Dim Security As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)
            If SmartConnectionLib.Instance.SmartLoginService.Login(SmartClientEmbeddedDB.Instance.LastUserName, Security.Encrypt(SmartClientEmbeddedDB.Instance().LastPassword), SmartClientEmbeddedDB.Instance.LastDatabaseName, SmartConnectionLib.Instance.SmartUserInfo) Then
                bReturn = True
            Else
                lblConnectStatus.Text = "Failed to connect to server. Please retry."
                lblConnectStatus.Visible = True
                bReturn = False

            End If
        Catch ex As Exception
            lblConnectStatus.Text = "Failed to connect to server. Please retry."
            lblConnectStatus.Visible = True
            bReturn = False

        End Try
        Return bReturn
    End Function

    Private Sub CheckLicense()
        If Me.bAllowSyncData And IsInformationRegistered() Then
            CheckLicenseIsTwoInOne()
        End If
    End Sub

    Private Function CheckLAN() As Boolean
        Try
            Dim strDBServer As String = SmartClientEmbeddedDB.Instance.AcServerIPHost
            If strDBServer.Contains("127.0.0.1") = True Then
                Return True
            End If
            If strDBServer.ToLower.Contains("localhost") = True Then
                Return True
            End If
            Dim strIP As String = String.Empty

            Dim oHostEntry As System.Net.IPHostEntry
            oHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
            ' If several IPv4 addresses exist, the last one listed wins. With none, strIP stays
            ' empty and the length test below returns False.
            For Each objIP As System.Net.IPAddress In oHostEntry.AddressList
                If objIP.AddressFamily.ToString() = System.Net.Sockets.AddressFamily.InterNetwork.ToString() Then
                    strIP = objIP.ToString()
                End If
            Next

            Dim strSplitIP As String() = strIP.Split("."c)
            Dim strDBIP As String() = strDBServer.Split("."c)
            If strSplitIP.Length < 4 Then
                Return False
            End If
            If strDBIP.Length < 4 Then
                Return False
            End If

            If strSplitIP.Length >= 4 And strDBIP.Length >= 4 Then

                Dim strCompareTo As String = strDBIP(0).ToString
                strCompareTo = strCompareTo.Replace("/", "")
                strCompareTo = strCompareTo.Replace("\", "")
                If strSplitIP(0).ToString() = strCompareTo.ToString() And strSplitIP(1).ToString() = strDBIP(1).ToString() Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            bIsCheckLicense = False
            lblConnectStatus.Text = "Failed to check license, please try again."
            lblConnectStatus.Visible = True
            Return False
        End Try
    End Function

    Private Sub chkSetting_EditValueChanged(sender As Object, e As EventArgs) Handles chkSetting.EditValueChanged
        ' While the setting checkbox is checked, the download/upload form's settings are disabled;
        ' unchecking enables them.
        If chkSetting.EditValue = True Then
            If FCli40040DownloadUpload IsNot Nothing Then
                FCli40040DownloadUpload.SetSettingEnable(False)
            End If
        Else
            If FCli40040DownloadUpload IsNot Nothing Then
                FCli40040DownloadUpload.SetSettingEnable(True)
            End If
        End If
    End Sub

    Private Sub timerCleaner_Tick(sender As Object, e As EventArgs) Handles timerCleaner.Tick
        Try
            ' Deletes files in the Download folder whose last write is more than seven days old; a
            ' file written eight days ago is removed. A missing folder or a locked file ends the
            ' pass silently until the next six-hour tick.
            Dim sDirectoryInfo As New System.IO.DirectoryInfo(Application.StartupPath & "\Download")
            Dim sFileInfo() As System.IO.FileInfo = sDirectoryInfo.GetFiles()
            For Each info In sFileInfo
                If ((Now - info.LastWriteTime).TotalDays > 7) Then
                    info.Delete()
                End If
            Next
        Catch ex As Exception
            ' no need handle anything
        End Try
    End Sub

    Private Sub fsWatcherBatchCommand_Created(sender As Object, e As IO.FileSystemEventArgs) Handles fsWatcherBatchCommand.Created
        ' Any new .bat file triggers processing of every file in the folder, not just the one
        ' created.
        If e.Name.EndsWith(".bat") = True Then
            Call DoProcessBatchCommand()
        End If
    End Sub

    Private Sub DoProcessBatchCommand()
        Dim sDirectoryInfo As New System.IO.DirectoryInfo(FMySmartBatchFileManager.TargetBatchCommandDirectory)
        Dim sFileInfo() As System.IO.FileInfo = sDirectoryInfo.GetFiles()
        For Each info In sFileInfo
            FMySmartBatchFileManager.DoProcessBatchFile(info.FullName, info.Name)
        Next

    End Sub

    Private Sub timer_Elapsed(sender As Object, e As EventArgs)
        If (Not Me.DesignMode) Then
            ' Decrement returns the new value, so the label shows one more: the first tick after a
            ' reset turns 180 into 179 and shows 180 secs. At zero the countdown stops itself
            ' until timerAutoLogin restarts it.
            Dim nCounter As Integer = System.Threading.Interlocked.Decrement(FTestConnectionIntervalCounter)
            InvokeIfRequired_Label(lblRetryLogin, String.Format("Test connection in {0} secs...", (nCounter + 1).ToString))
            If nCounter <= 0 Then
                tmrMaster.Enabled = False
                System.Threading.Interlocked.Exchange(FTestConnectionIntervalCounter, 180)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets the label text on its owning UI thread, invoking when called from a thread-pool timer.
    ''' Disposed labels are skipped, and errors, for example during shutdown, are ignored.
    ''' </summary>
    Protected Sub InvokeIfRequired_Label(ByVal param_Label As DevExpress.XtraEditors.LabelControl, ByVal strText As String)
        Try
            If Not param_Label.IsDisposed Then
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


    Private Sub cli00000_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub
End Class
