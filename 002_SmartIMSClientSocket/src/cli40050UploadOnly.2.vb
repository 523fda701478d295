' Shows a screen that signs in to the remote service with the stored credentials, checks it
' against the server, loads the sync settings and then marks every upload sync control to run at
' once. The Shown handler drives the steps in order: login, then InitSynchronize, then
' ProcessAllUploadsNow. lblStatus being visible is the failure flag between these steps:
' PerformLoginByRemoteCall shows it on any failed check, and the later steps run only while it
' stays hidden. IsFormOpened is set when the form is shown and cleared when it closes, so a close
' during setup stops the uploads from being scheduled.
Imports SmartAccLibrary

Public Class cli40050UploadOnly
    Inherits smartScreenBase

    ''' <summary>
    ''' True from the Shown handler until FormClosing; it is read after InitSynchronize to find out
    ''' whether that step closed the form.
    ''' </summary>
    Private FIsFormOpened As Boolean
    ''' <summary>
    ''' Service name passed to SmartConnectionLib.ResetInstance whenever the connection is rebuilt
    ''' after a failed login.
    ''' </summary>
    Private Const STR_SmartIMSService As String = "SmartIMSService"

    Public Property IsFormOpened() As Boolean
        Get
            Return FIsFormOpened
        End Get
        Set(ByVal value As Boolean)
            FIsFormOpened = value
        End Set
    End Property


    Public Sub New()
        InitializeComponent()
        IsFormOpened = False
    End Sub

    ''' <summary>
    ''' Loads this client socket's sync rows into a DataTable and hands it to the four sync base
    ''' classes, then has each of the eleven sync controls read its settings. On any error it shows
    ''' a message box and closes the form, which clears IsFormOpened through FormClosing.
    ''' </summary>
    Private Sub InitSynchronize()

        ' Lets pending window messages run before the blocking database call.
        Application.DoEvents()

        Try

            Dim er As New SmartAccErrMsgList

            Dim cmdGetSetting As New SmartCommand("SELECT a.SyncAutoRunInMinute,a.SyncAutoRunEnabled,a.AcClientSocketSyncID " & _
                       "FROM AcClientSocketSyncAs a " & _
                       "WHERE a.AcClientSocketID = @AcClientSocketID#s")
            cmdGetSetting.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            Dim dtData As DataTable = cmdGetSetting.ExecuteDataTable(er)

            ' The command reports failures through er rather than by throwing, so the error is
            ' logged here and rethrown to reach the Catch that closes the form.
            If er.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog(String.Format("Failed to load AcClientSocketSyncAs from DynaMod. {0}", er.Text), "InitSynchronize", "", "")
                Throw New ApplicationException(String.Format("Exception Occured: {0}", er.Text))
            End If

            ' The four fields are set to the same DataTable object, so a key set through one field
            ' is seen through all of them.
            SmartSyncControlBase.dtSetting = dtData
            SmartSyncControlBaseUploadOnly.dtSetting = dtData
            SmartSyncControlBaseMemberOnly.dtSetting = dtData
            SmartSyncControlBasePOSUpdate.dtSetting = dtData

            ' Gives the table a key on AcClientSocketSyncID, if it has none, so rows can be found
            ' by that ID; a Nothing table is left alone.
            If Not SmartSyncControlBase.dtSetting Is Nothing AndAlso SmartSyncControlBase.dtSetting.PrimaryKey.Length = 0 Then
                SmartSyncControlBase.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBase.dtSetting.Columns("AcClientSocketSyncID")}
            End If

            If Not SmartSyncControlBaseUploadOnly.dtSetting Is Nothing AndAlso SmartSyncControlBaseUploadOnly.dtSetting.PrimaryKey.Length = 0 Then
                SmartSyncControlBaseUploadOnly.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseUploadOnly.dtSetting.Columns("AcClientSocketSyncID")}
            End If

            If Not SmartSyncControlBaseMemberOnly.dtSetting Is Nothing AndAlso SmartSyncControlBaseMemberOnly.dtSetting.PrimaryKey.Length = 0 Then
                SmartSyncControlBaseMemberOnly.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBaseMemberOnly.dtSetting.Columns("AcClientSocketSyncID")}
            End If

            If Not SmartSyncControlBasePOSUpdate.dtSetting Is Nothing AndAlso SmartSyncControlBasePOSUpdate.dtSetting.PrimaryKey.Length = 0 Then
                SmartSyncControlBasePOSUpdate.dtSetting.PrimaryKey = New DataColumn() {SmartSyncControlBasePOSUpdate.dtSetting.Columns("AcClientSocketSyncID")}
            End If

            ' Runs after the shared tables are keyed, so every control reads the settings already
            ' in place.
            myCli90130SyncTimeAttendance.LoadSetting()
            myCli90151SyncCashCountProgressOnly.LoadSetting()
            myCli90141SyncCashSalesProgressOnly.LoadSetting()
            myCli90170SyncStaffMeal.LoadSetting()
            myCli90160SyncCashInOut.LoadSetting()
            myCli90100SyncPOSUser.LoadSetting()
            myCli90110SyncMember.LoadSetting()
            myCli90190SyncConfirmSales.LoadSetting()
            myCli90200SyncVoucher.LoadSetting()
            myCli90220SyncPOSConfiguration.LoadSetting()
            myCli90230SyncSalesman.LoadSetting()

        Catch ex As Exception
            MessageBox.Show(String.Format("Unable to load setting for synchronization process.{0}{1}", vbCrLf, ex.Message), "Failed to Load Setting", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Brings the form to the top on load; the Shown handler does this again after its long-running
    ''' work.
    ''' </summary>
    Private Sub cli40050UploadOnly_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Activate()
        Me.TopMost = True
        Me.BringToFront()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets all eleven controls from InitSynchronize the same way: the download-all flag off and
    ''' the next run time to the current moment. It is called only when login and setting loading
    ''' both succeeded.
    ''' </summary>
    Private Sub ProcessAllUploadsNow()

        With myCli90130SyncTimeAttendance
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90151SyncCashCountProgressOnly
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90160SyncCashInOut
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90141SyncCashSalesProgressOnly
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90170SyncStaffMeal
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90100SyncPOSUser
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90110SyncMember
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90190SyncConfirmSales
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90200SyncVoucher
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90220SyncPOSConfiguration
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

        With myCli90230SyncSalesman
            .ProcessIsDownloadAll = False
            .ProcessNextRunTime = Now()
        End With

    End Sub

    Private Sub cli40050UploadOnly_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Set first so that a close later in this handler, for example from InitSynchronize, can
        ' clear it before ProcessAllUploadsNow is considered.
        IsFormOpened = True
        Activate()
        Me.TopMost = True
        Me.BringToFront()
        System.Windows.Forms.Application.DoEvents()

        If Not DesignMode Then

            ' Hidden before login because PerformLoginByRemoteCall shows it on every failure path,
            ' and the check below reads it as the result.
            lblStatus.Visible = False
            Application.DoEvents()

            PerformLoginByRemoteCall()

            If lblStatus.Visible = False Then
                InitSynchronize()

                ' If InitSynchronize closed the form, IsFormOpened is now False and nothing is
                ' scheduled.
                If IsFormOpened Then ProcessAllUploadsNow()
            End If

        End If

        ' Brings the form forward again, since the login and setting loads may have let other
        ' windows come in front.
        Activate()
        Me.TopMost = True
        Me.BringToFront()
        System.Windows.Forms.Application.DoEvents()

        SmartFileLogger.Instance.WriteToLog("Form Shown", "Download/Upload Screen", "", "")
    End Sub

    ''' <summary>
    ''' Clearing the flag here covers every way the form closes, including btnOK and the error path
    ''' in InitSynchronize.
    ''' </summary>
    Private Sub cli40050UploadOnly_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        IsFormOpened = False
        SmartFileLogger.Instance.WriteToLog("Form Closing", "Download/Upload Screen", "", "")
    End Sub


    ''' <summary>
    ''' Logs in with the stored user name, encrypted password and database name, then rejects the
    ''' session on a version mismatch or an unknown socket ID. Each rejection shows lblStatus, and
    ''' most also log out and close the MDI children. A failed login or an exception also rebuilds
    ''' the connection objects, so the next attempt starts fresh.
    ''' </summary>
    Private Sub PerformLoginByRemoteCall()

        Try
            ' The stored password is Triple-DES encrypted with the fixed key and IV before it is
            ' sent to Login.
            Dim sec As New SmartAcc.Security.SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey, SmartAccSecureKey.SmartTripleDesIV)

            If SmartConnectionLib.Instance.SmartLoginService.Login(SmartClientEmbeddedDB.Instance.LastUserName, _
                                                                           sec.Encrypt(SmartClientEmbeddedDB.Instance.LastPassword), _
                                                                           SmartClientEmbeddedDB.Instance.LastDatabaseName, _
                                                                           SmartConnectionLib.Instance.SmartUserInfo) Then

                Try

                    SmartSQLClient.Instance.GetPOSCounterDownload()
                    SmartSQLClient.Instance.GetPOSSysParam()

                    ' The versions are compared as strings, character by character, not as
                    ' numbers. For example, "2025.3 Build 0002" < "2025.4 Build 0000" is True at
                    ' the '3' versus '4', so that server value is rejected. The order holds only
                    ' while both strings share the same fixed-width layout.
                    If "2025.3 Build 0002" < SmartUpdaterInfo.Instance.POSSocketCompatibleVersion Then

                        SmartLib.CloseAllMDI(Me)

                        SmartConnectionLib.Instance.SmartLoginService.Logout()

                        lblStatus.Visible = True
                        Exit Sub
                    ElseIf "2024.2 Build 0000" > SmartUpdaterInfo.Instance.POSVersion Then

                        SmartLib.CloseAllMDI(Me)

                        SmartConnectionLib.Instance.SmartLoginService.Logout()

                        lblStatus.Visible = True
                        Exit Sub
                    End If

                    ' The iCenter system info is fetched only after both POS checks pass; the same
                    ' pair of bounds is then applied to the iCenter values.
                    SmartSQLClient.Instance.GetiCenterAcSystem()

                    If "2025.3 Build 0002" < SmartUpdaterInfo.Instance.iCenterSocketCompatibleVersion Then

                        SmartLib.CloseAllMDI(Me)

                        SmartConnectionLib.Instance.SmartLoginService.Logout()

                        lblStatus.Visible = True
                        Exit Sub
                    ElseIf "2024.2 Build 0000" > SmartUpdaterInfo.Instance.iCenterVersion Then

                        SmartLib.CloseAllMDI(Me)

                        SmartConnectionLib.Instance.SmartLoginService.Logout()

                        lblStatus.Visible = True
                        Exit Sub
                    End If

                    ' Confirms that a row exists on the server for this client's AcClientSocketID;
                    ' if no row is returned, the session is logged out and treated as failed.
                    Dim smartCmd As New SmartCommand("Select 1 as rCount From AcClientSocket Where AcClientSocketID=@AcClientSocketID#s")
                    Dim ers As New SmartAccErrMsgList
                    smartCmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
                    Dim dt As DataTable = smartCmd.ExecuteDataTable(ers)
                    If ers.Count > 0 Then Throw New ApplicationException(String.Format("Exception Occured: {0}", ers.Text))

                    If dt.Rows.Count < 1 Then

                        SmartConnectionLib.Instance.SmartLoginService.Logout()
                        lblStatus.Visible = True
                        Exit Sub
                    End If

                    SmartFileLogger.Instance.WriteToLog("Opening", "Download/Upload Screen", "", "")
                    Application.DoEvents()
                    SmartFileLogger.Instance.WriteToLog("Opened", "Download/Upload Screen", "", "")

                Catch ex As Exception
                    lblStatus.Visible = True

                    Application.DoEvents()

                    SmartFileLogger.Instance.WriteToLog("Unable to Login (0) " & vbCrLf & ex.ToString(), "Download/Upload Screen", "", "")

                    SmartLib.CloseAllMDI(Me)

                    SmartSQLClient.ReInitInstance()
                End Try
            Else

                lblStatus.Visible = True

                Application.DoEvents()

                SmartFileLogger.Instance.WriteToLog("Unable to Login (1)", "Download/Upload Screen", "", "")

                SmartLib.CloseAllMDI(Me)

                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", _
                                                               SmartClientEmbeddedDB.Instance.AcServerIPHost, _
                                                               SmartClientEmbeddedDB.Instance.AcServerPort, _
                                                               SmartClientEmbeddedDB.Instance.AcServerProtocol), STR_SmartIMSService, False)

            End If

        Catch ex As Exception

            lblStatus.Visible = True

            Application.DoEvents()

            SmartFileLogger.Instance.WriteToLog("Unable to Login (2)" & vbCrLf & ex.ToString(), "Download/Upload Screen", "", "")
            SmartSQLClient.ReInitInstance()

            SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", _
                                                               SmartClientEmbeddedDB.Instance.AcServerIPHost, _
                                                               SmartClientEmbeddedDB.Instance.AcServerPort, _
                                                               SmartClientEmbeddedDB.Instance.AcServerProtocol), STR_SmartIMSService, False)

            SmartLib.CloseAllMDI(Me)

        End Try

    End Sub

    ''' <summary>
    ''' Closing here goes through FormClosing, which clears IsFormOpened and logs the close.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
