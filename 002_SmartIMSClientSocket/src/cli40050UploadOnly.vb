' Shows a form that logs in to the remote service with stored credentials, checks that server and
' POS versions are compatible, and then queues every sync control for an immediate upload. Control
' runs from Shown to PerformLoginByRemoteCall, then InitSynchronize, then ProcessAllUploadsNow,
' and each step runs only if the one before it succeeded. A visible lblStatus marks a failed
' login, and FSettingsLoaded marks settings that loaded. One settings DataTable is shared through
' the Shared dtSetting field of three base classes. IsFormOpened is true from Shown until
' FormClosing.
Imports System.Data
Imports SmartAccLibrary.SmartAccLib
Imports SmartAccLibrary
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Views.Grid
Imports SmartAccLibrary.SmartAcc.Security
Public Class cli40050UploadOnly
    Inherits smartScreenBase
    ''' <summary>
    ''' Lets outside code see whether the form is on screen. It is false for a new instance, set
    ''' true in Shown, and cleared again in FormClosing.
    ''' </summary>
    Public Property IsFormOpened() As Boolean
        Get
            Return FIsFormOpened
        End Get
        Set(value As Boolean)
            FIsFormOpened = value
        End Set
    End Property
    Dim FIsFormOpened As Boolean
    ''' <summary>
    ''' Set only when InitSynchronize gets through every LoadSetting call without an exception. It
    ''' stays False otherwise, which stops ProcessAllUploadsNow from running.
    ''' </summary>
    Dim FSettingsLoaded As Boolean
    ''' <summary>
    ''' Service name passed to SmartConnectionLib.ResetInstance when the connection is rebuilt after
    ''' a failed login.
    ''' </summary>
    Const STR_SmartIMSService As String = "SmartIMSService"


    Public Sub New()
        InitializeComponent()
        IsFormOpened = False

    End Sub
    ''' <summary>
    ''' Loads the sync settings rows for the socket ID typed into cli00000's text box, publishes
    ''' them to the sync base classes, and then has each sync control load its own settings from
    ''' them. Any exception shows an error and closes the form.
    ''' </summary>
    Private Sub InitSynchronize()
        ' Lets the form repaint before the blocking database query runs.
        Application.DoEvents()
        Try
            Dim err As SmartAccErrMsgList = New SmartAccErrMsgList
            Dim cmdGetSetting As New SmartCommand("SELECT a.SyncAutoRunInMinute,a.SyncAutoRunEnabled,a.AcClientSocketSyncID" &
                                         " FROM AcClientSocketSyncAs a" &
                                         " WHERE a.AcClientSocketID = @AcClientSocketID#s")
            cmdGetSetting.SetParameter("AcClientSocketID", My.Forms.cli00000.txtAcClientSocketID.Text)
            Dim dt1 As DataTable = cmdGetSetting.ExecuteDataTable(err)

            If err.Count > 0 Then
                Throw New ApplicationException(String.Format("Exception Occured: {0}",
                           err.Text))
            End If
            ' All three classes get the same DataTable reference. The primary key set below
            ' through SmartSyncControlBase therefore also applies to the other two classes.
            SmartSyncControlBase.dtSetting = dt1
            SmartSyncControlBaseMemberOnly.dtSetting = dt1
            SmartSyncControlBaseUploadOnly.dtSetting = dt1

            If SmartSyncControlBase.dtSetting IsNot Nothing Then
                ' Keys the table on AcClientSocketSyncID so rows can be found with Rows.Find. The
                ' key is added only when none exists yet, so calling this again does not replace
                ' it.
                If SmartSyncControlBase.dtSetting.PrimaryKey.Length = 0 Then
                    SmartSyncControlBase.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBase.dtSetting.Columns("AcClientSocketSyncID")}
                End If
            End If

            If err.Count > 0 Then
                Throw New ApplicationException(String.Format("Exception Occured: {0}",
                           err.Text))
            End If

            ' The controls load in this order. If one throws, the rest are skipped and the Catch
            ' runs, so FSettingsLoaded stays False.
            With myCli90130SyncTimeAttendance
                .LoadSetting()
            End With
            With myCli90151SyncCashCountProgressOnly
                .LoadSetting()
            End With
            With myCli90141SyncCashSalesProgressOnly
                .LoadSetting()
            End With
            With myCli90170SyncStaffMeal
                .LoadSetting()
            End With
            With myCli90160SyncCashInOut
                .LoadSetting()
            End With
            With myCli90100SyncPOSUser
                .LoadSetting()
            End With
            With myCli90110SyncMember
                .LoadSetting()
            End With
            With myCli90190SyncConfirmSales
                .LoadSetting()
            End With
            With myCli90200SyncVoucher
                .LoadSetting()
            End With
            myCli90220SyncPOSConfiguration.LoadSetting()
            myCli90230SyncSalesman.LoadSetting()
            ' Reached only after all eleven LoadSetting calls have returned.
            FSettingsLoaded = True

        Catch ex As Exception
            ' On failure the form closes, and the caller in Shown skips
            ' ProcessAllUploadsNow.
            MessageBox.Show(String.Format("Unable to load setting for synchronization process.{0}{1}",
                                          vbCrLf,
                                          ex.Message),
                            "Failed to Load Setting",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try


    End Sub
    ''' <summary>
    ''' Pulls the form to the front and keeps it above other windows as soon as it loads.
    ''' </summary>
    Private Sub cli40050UploadOnly_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Activate()
        Me.TopMost = True
        Me.BringToFront()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Clears the download-all flag on each of the eleven sync controls and sets each next run time
    ''' to the current moment. Shown calls this only after InitSynchronize has loaded settings into
    ''' those same controls.
    ''' </summary>
    Private Sub ProcessAllUploadsNow()
        With myCli90130SyncTimeAttendance
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90151SyncCashCountProgressOnly
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90160SyncCashInOut
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90141SyncCashSalesProgressOnly
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90170SyncStaffMeal
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90100SyncPOSUser
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90110SyncMember
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90190SyncConfirmSales
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90200SyncVoucher
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90220SyncPOSConfiguration
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With
        With myCli90230SyncSalesman
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now
        End With

    End Sub
    ''' <summary>
    ''' Runs the whole login, settings and upload sequence once each time the form is shown.
    ''' Activation is repeated after the blocking work so the form comes back to the front when it
    ''' finishes.
    ''' </summary>
    Private Sub cli40050UploadOnly_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        IsFormOpened = True
        Me.Activate()
        Me.TopMost = True
        Me.BringToFront()
        Application.DoEvents()
        ' Keeps the designer from running the remote login.
        If Not Me.DesignMode Then
            ' Hidden first, so the check below reflects only this login attempt.
            lblStatus.Visible = False
            Application.DoEvents()
            PerformLoginByRemoteCall()
            ' lblStatus doubles as the failure flag. Any failed or aborted login in
            ' PerformLoginByRemoteCall makes it visible, and only then are settings loading and
            ' the uploads skipped.
            If Not lblStatus.Visible Then
                InitSynchronize()
                If FSettingsLoaded Then
                    ProcessAllUploadsNow()
                End If
            End If
        End If
        Me.Activate()
        Me.TopMost = True
        Me.BringToFront()
        Application.DoEvents()
        ' Logged on every Shown, whether the login and uploads succeeded or not.
        SmartFileLogger.Instance.WriteToLog("Form Shown", "Download/Upload Screen", "", "")
    End Sub

    Private Sub cli40050UploadOnly_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.IsFormOpened = False
        SmartFileLogger.Instance.WriteToLog("Form Closing", "Download/Upload Screen", "", "")


    End Sub

    ''' <summary>
    ''' Logs in with the last user name, encrypted password and database saved in the embedded DB.
    ''' On success it loads POS and iCenter system data, rejects incompatible versions and confirms
    ''' the client socket is registered. Each failure sets lblStatus visible. A rejected login
    ''' resets the connection, an exception after login reinitialises the SQL client, and any other
    ''' exception resets both.
    ''' </summary>
    Private Sub PerformLoginByRemoteCall()
        Try
            ' The password is Triple DES encrypted with the library's key and IV before it is sent
            ' to the login service.
            Dim ss As New SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey(), SmartAccSecureKey.SmartTripleDesIV)
            If SmartConnectionLib.Instance.SmartLoginService.Login(SmartClientEmbeddedDB.Instance.LastUserName,
                                                                   ss.Encrypt(SmartClientEmbeddedDB.Instance.LastPassword),
                                                                   SmartClientEmbeddedDB.Instance.LastDatabaseName,
                                                                   SmartConnectionLib.Instance.SmartUserInfo) Then
                Try

                    Dim poscounterdnload As String = SmartSQLClient.Instance.GetPOSCounterDownload()
                    SmartSQLClient.Instance.GetPOSSysParam()

                    ' Versions are compared as strings, so the order only holds while both sides
                    ' keep the "yyyy.n Build nnnn" form with fixed-width numbers. These exits log
                    ' out and show lblStatus.
                    If SmartUpdaterInfo.Instance.POSSocketCompatibleVersion > "2024.3 Build 0008" Then
                        SmartLib.CloseAllMDI(Me)
                        SmartConnectionLib.Instance.SmartLoginService.Logout()
                        lblStatus.Visible = True
                        Exit Sub

                    End If
                    ' Rejects a POS whose version sorts below the minimum build. Like the check
                    ' above, it closes MDI children and logs out.
                    If SmartUpdaterInfo.Instance.POSVersion < "2024.3 Build 0000" Then
                        SmartLib.CloseAllMDI(Me)
                        SmartConnectionLib.Instance.SmartLoginService.Logout()
                        lblStatus.Visible = True
                        Exit Sub

                    End If

                    SmartSQLClient.Instance.GetiCenterAcSystem()

                    ' The same upper and lower bounds are applied to iCenter, using values loaded
                    ' by GetiCenterAcSystem just above.
                    If SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion > "2024.3 Build 0008" Then
                        SmartLib.CloseAllMDI(Me)
                        SmartConnectionLib.Instance.SmartLoginService.Logout()
                        lblStatus.Visible = True
                        Exit Sub

                    End If
                    If SmartUpdaterInfo.Instance.iCenterVersion < "2024.3 Build 0000" Then
                        SmartLib.CloseAllMDI(Me)
                        SmartConnectionLib.Instance.SmartLoginService.Logout()
                        lblStatus.Visible = True
                        Exit Sub

                    End If

                    ' Confirms the embedded DB's socket ID exists on the server. Zero rows means
                    ' the socket is not registered, so the code logs out and flags failure without
                    ' closing MDI children.
                    Dim cmdCheckClientSocket As New SmartCommand("Select 1 as rCount From AcClientSocket Where AcClientSocketID=@AcClientSocketID#s")
                    Dim err As New SmartAccErrMsgList

                    cmdCheckClientSocket.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                    Dim dt1 As DataTable = cmdCheckClientSocket.ExecuteDataTable(err)
                    If err.Count > 0 Then
                        ' Thrown into the inner Catch, which flags the failure and reinitialises
                        ' the SQL client.
                        Throw New ApplicationException(String.Format("Exception Occured: {0}", err.Text))
                    End If
                    If dt1.Rows.Count < 1 Then
                        SmartConnectionLib.Instance.SmartLoginService.Logout()
                        lblStatus.Visible = True
                        Exit Sub
                    End If


                    ' Success path, which only logs. lblStatus stays hidden, so Shown goes on to
                    ' load settings.
                    SmartFileLogger.Instance.WriteToLog("Opening", "Download/Upload Screen", "", "")
                    Application.DoEvents()

                    SmartFileLogger.Instance.WriteToLog("Opened", "Download/Upload Screen", "", "")


                Catch ex As Exception
                    ' Failure after a successful login. It reinitialises the SQL client but keeps
                    ' the current connection instance.
                    lblStatus.Visible = True
                    Application.DoEvents()
                    SmartFileLogger.Instance.WriteToLog("Unable to Login (0) " & vbCrLf & ex.ToString, "Download/Upload Screen", "", "")
                    SmartLib.CloseAllMDI(Me)
                    SmartSQLClient.ReInitInstance()
                End Try
            Else
                lblStatus.Visible = True
                Application.DoEvents()
                SmartFileLogger.Instance.WriteToLog("Unable to Login (1)", "Download/Upload Screen", "", "")
                SmartLib.CloseAllMDI(Me)
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin",
                                                                SmartClientEmbeddedDB.Instance.AcServerIPHost,
                                                                SmartClientEmbeddedDB.Instance.AcServerPort,
                                                                SmartClientEmbeddedDB.Instance.AcServerProtocol), STR_SmartIMSService, False)
            End If
        Catch ex As Exception
            ' Catches exceptions from encryption, from Login itself, or from the inner handlers.
            ' It resets both the SQL client and the connection.
            lblStatus.Visible = True
            Application.DoEvents()
            SmartFileLogger.Instance.WriteToLog("Unable to Login (2)" & vbCrLf & ex.ToString, "Download/Upload Screen", "", "")
            SmartSQLClient.ReInitInstance()
            SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin",
                                                                SmartClientEmbeddedDB.Instance.AcServerIPHost,
                                                                SmartClientEmbeddedDB.Instance.AcServerPort,
                                                                SmartClientEmbeddedDB.Instance.AcServerProtocol), STR_SmartIMSService, False)
            SmartLib.CloseAllMDI(Me)

        End Try


    End Sub


    ''' <summary>
    ''' Closing raises FormClosing, which clears IsFormOpened and logs the close.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
