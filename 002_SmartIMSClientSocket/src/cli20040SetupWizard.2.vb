Imports System.Data.Sql
Imports DevExpress.XtraEditors
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartAcc.Security

Partial Public Class cli20040SetupWizard
    Inherits smartScreenBase

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        bsMaster.DataMember = "ConnectionMaster"

        servers = SqlDataSourceEnumerator.Instance
        tableServers = New DataTable
    End Sub

    Public Property Database() As String
        Get
            Return cbDatabase.Text
        End Get
        Set(value As String)
            cbDatabase.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the whole drop-down list rather than appending, so calling RetrieveDatabaseListing
    ''' again never leaves duplicate names.
    ''' </summary>
    Public WriteOnly Property Databases() As String()
        Set(value As String())
            cbDatabase.Properties.Items.Clear()
            cbDatabase.Properties.Items.AddRange(value)
        End Set
    End Property

    ''' <summary>
    ''' An empty name leaves the current selection alone; a name missing from the list makes IndexOf
    ''' return -1, which is then assigned as the selected index.
    ''' </summary>
    Public WriteOnly Property DefaultDatabase() As String
        Set(value As String)
            If Not value = "" Then
                cbDatabase.SelectedIndex = cbDatabase.Properties.Items.IndexOf(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each of these readers returns String.Empty instead of Nothing when the editor is blank, so
    ''' getConnectionString can format them without a null check.
    ''' </summary>
    Public ReadOnly Property DatabaseInstanceName As String
        Get
            If cboSQLServerInstanceName.EditValue IsNot Nothing Then
                Return cboSQLServerInstanceName.EditValue.ToString
            End If

            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DatabaseName As String
        Get
            If cboDatabaseName.EditValue IsNot Nothing Then
                Return cboDatabaseName.EditValue.ToString
            End If

            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property UserName As String
        Get
            If txtUserName.EditValue IsNot Nothing Then
                Return txtUserName.EditValue.ToString
            End If

            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property Password As String
        Get
            If txtPassword.EditValue IsNot Nothing Then
                Return txtPassword.EditValue.ToString
            End If

            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property IsIntegratedSecurity As Boolean
        Get
            Return chkIntegratedSecurity.Checked
        End Get
    End Property

    ''' <summary>
    ''' Fills every editor from the values kept in SmartClientEmbeddedDB. Setting the user name,
    ''' password and integrated-security editors can fire their EditValueChanged handlers, which
    ''' rebuild the connection-string preview as the form opens.
    ''' </summary>
    Private Sub cli20040SetupWizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtAcServerProtocol.EditValue = SmartClientEmbeddedDB.Instance.AcServerProtocol
        txtAcServerIPHost.Text = SmartClientEmbeddedDB.Instance.AcServerIPHost
        txtAcServerPort.Text = SmartClientEmbeddedDB.Instance.AcServerPort
        tbUserName.Text = SmartClientEmbeddedDB.Instance.LastUserName
        tbPassword.Text = SmartClientEmbeddedDB.Instance.LastPassword
        cbDatabase.Text = SmartClientEmbeddedDB.Instance.LastDatabaseName
        ' Only the exact text "Y" ticks the box; any other stored value, including "y", leaves it
        ' unticked.
        txtEnableLogActivity.Checked = SmartClientEmbeddedDB.Instance.EnableLogFile.Equals("Y")
        txtSyncManagerName.EditValue = SmartClientEmbeddedDB.Instance.SyncManagerName

        cboSQLServerInstanceName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseInstance
        cboDatabaseName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseName
        txtUserName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseUserName
        txtPassword.EditValue = SmartClientEmbeddedDB.Instance.POSDatabasePassword
        ' This check reads the same "Y" flag that getYNFromBoolean writes when the Step 2 settings
        ' are saved.
        chkIntegratedSecurity.Checked = SmartClientEmbeddedDB.Instance.POSDatabaseIsIntegratedSecurity.Equals("Y")

        LoadData()

        ' Attached here rather than by a Handles clause, so the button reacts only after Load has
        ' run.
        AddHandler btnConnString.ButtonClick, AddressOf OnRepositoryItemButtonEdit_ButtonClick

        txtAcClientSocketID.Text = SmartClientEmbeddedDB.Instance.AcClientSocketID
        txtTerminalID.Text = SmartClientEmbeddedDB.Instance.TerminalID
    End Sub

    ''' <summary>
    ''' Pushes the saved server settings into the POS database in a fixed order: log in to the
    ''' remote login service, confirm the saved client socket ID has a row in AcClientSocket, test
    ''' the POS connection, then run the update. A failure at any stage stops the chain without an
    ''' error here. Only the update itself sits inside the Try. All values come from
    ''' SmartClientEmbeddedDB, not from the editors, so callers must write and refresh the settings
    ''' first.
    ''' </summary>
    Private Sub UpdatePOSSetting()
        If PerformLogin() Then
            Dim objGetBranch As New SmartCommand("Select AcLocationID From AcClientSocket WITH (NOLOCK) WHERE AcClientSocketID = @AcClientSocketID#s")
            objGetBranch.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)

            Dim sAccErrMsgList As New SmartAccErrMsgList
            If objGetBranch.ExecuteDataTable(sAccErrMsgList).Rows.Count > 0 Then
                ' Besides testing, this call re-points the shared SmartSQLClient instance at the
                ' POS connection string built from the form, and the location lookups below use
                ' that instance.
                If TestPOSDatabaseConnection() Then
                    Try
                        ' The statement has no WHERE clause, so the same values are written to
                        ' every row of SysSetting.
                        Dim objCmd As New SmartSQLClientCommand("Update SysSetting Set DownHost=@DownHost#s, Downport=@Downport#s, DownDbName=@DownDbName#s, DownUserName=@DownUserName#s, DownPassword=@DownPassword#s, DownCounter=@DownCounter#s, UpCounter=@UpCounter#s")
                        Dim strURLPrefix As String = String.Format("{1}://{0}", SmartClientEmbeddedDB.Instance.AcServerIPHost, SmartClientEmbeddedDB.Instance.AcServerProtocol)
                        Dim objSecurity As New SmartAcc.Security.SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey, SmartAccSecureKey.SmartTripleDesIV)
                        objCmd.SetParameter("DownHost", strURLPrefix)
                        objCmd.SetParameter("Downport", SmartClientEmbeddedDB.Instance.AcServerPort)
                        objCmd.SetParameter("DownDbName", SmartClientEmbeddedDB.Instance.LastDatabaseName)
                        objCmd.SetParameter("DownUserName", SmartClientEmbeddedDB.Instance.LastUserName)
                        ' The stored password is encrypted with the same key and IV that
                        ' PerformLogin uses before it is written to the POS table.
                        objCmd.SetParameter("DownPassword", objSecurity.Encrypt(SmartClientEmbeddedDB.Instance.LastPassword))
                        ' DownCounter and UpCounter both receive the location looked up for the
                        ' same client socket ID. The lookup runs twice, once for each.
                        objCmd.SetParameter("DownCounter", SmartSQLClient.Instance.GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance.AcClientSocketID))
                        objCmd.SetParameter("UpCounter", SmartSQLClient.Instance().GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance().AcClientSocketID))

                        objCmd.ExecuteNonQueryCommand()

                    Catch ex As Exception
                        MessageBox.Show(String.Format("Error Updating POS Database Setting{0}{0}{1}", vbNewLine, ex.ToString), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows one message on all four status labels at once. Green or red also acts as the success
    ''' flag that both save handlers read back after calling UpdatePOSSetting.
    ''' </summary>
    Private Sub RefreshLabelStatus(ByVal strMessage As String, ByVal bIsSuccess As Boolean)
        lblConnectStatus.Text = strMessage
        lblConnectStatus2.Text = strMessage
        lblConnectStatus3.Text = strMessage
        lblConnectStatus4.Text = strMessage

        If bIsSuccess Then
            lblConnectStatus.Appearance.ForeColor = Color.Green
            lblConnectStatus2.Appearance.ForeColor = Color.Green
            lblConnectStatus3.Appearance.ForeColor = Color.Green
            lblConnectStatus4.Appearance.ForeColor = Color.Green
        Else
            lblConnectStatus.Appearance.ForeColor = Color.Red
            lblConnectStatus2.Appearance.ForeColor = Color.Red
            lblConnectStatus3.Appearance.ForeColor = Color.Red
            lblConnectStatus4.Appearance.ForeColor = Color.Red
        End If
    End Sub

    Private Sub btnSaveStep01_Click(sender As Object, e As EventArgs) Handles btnSaveStep01.Click
        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            ' The settings are written and RefreshProperty is called before UpdatePOSSetting,
            ' because that method reads the stored values rather than the editors.
            SmartClientEmbeddedDB.Instance.WritePropertyServerRegisterDetail(STR_AcServerConnectionName, txtAcServerProtocol.Text, txtAcServerIPHost.Text, txtAcServerPort.Text)
            SmartClientEmbeddedDB.Instance.WritePropertyServerConnectionDetail(STR_AcServerConnectionName, cbDatabase.Text, tbUserName.Text, tbPassword.Text, txtEnableLogActivity.EditValue.ToString, txtSyncManagerName.EditValue.ToString)
            SmartClientEmbeddedDB.Instance.RefreshProperty()

            UpdatePOSSetting()

            ' If UpdatePOSSetting stopped early without touching the labels, for example because
            ' no AcClientSocket row was found, the colour left by the last earlier status message
            ' decides whether the saved message appears.
            If lblConnectStatus.Appearance.ForeColor <> Color.Red Then
                RefreshLabelStatus("DynaMod database connection information saved.", True)
            End If
        End If

    End Sub

    Private Sub btnRetrieveDatabaseListing_Click(sender As Object, e As EventArgs) Handles btnRetrieveDatabaseListing.Click
        RetrieveDatabaseListing()
    End Sub

    Private Sub RetrieveDatabaseListing()

        Try
            ' Rebuilds the connection to the remote service from the Step 1 editors. Protocol,
            ' host and port are joined with "://" and ":" and followed by "/bin".
            SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", txtAcServerIPHost.Text, txtAcServerPort.Text, txtAcServerProtocol.Text), STR_SmartIMSService, False)
            Databases = SmartConnectionLib.Instance.SmartLoginService.GetConnectionNames
            ' If no database was saved before, the server's default connection name is
            ' preselected; otherwise the saved name is preselected.
            If SmartClientEmbeddedDB.Instance.LastDatabaseName = String.Empty Then
                DefaultDatabase = SmartConnectionLib.Instance.SmartLoginService.GetDefaultConnectionName
            Else
                DefaultDatabase = SmartClientEmbeddedDB.Instance.LastDatabaseName
            End If

            RefreshLabelStatus("Database listing retrieved. Please choose the desired database for data synchronization.", True)
        Catch ex As Exception
            RefreshLabelStatus("Failed to retrieve database listing. Please input correct IP Address/Host Name, Port Number, and Security Protocol.", False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the service connection that RetrieveDatabaseListing set up. The password is encrypted
    ''' before it is sent. A False reply and an exception both return False, but they show different
    ''' messages so the user can tell bad credentials from an unreachable service.
    ''' </summary>
    Private Function PerformLogin() As Boolean
        Dim bLoginResult As Boolean = False

        Try
            Dim objSecurity As New SmartAcc.Security.SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey, SmartAccSecureKey.SmartTripleDesIV)
            bLoginResult = SmartConnectionLib.Instance.SmartLoginService.Login(tbUserName.Text, objSecurity.Encrypt(tbPassword.Text), cbDatabase.Text, SmartConnectionLib.Instance.SmartUserInfo)

            If bLoginResult Then
                RefreshLabelStatus("Successfully to login to DynaMod Database.", True)
                Return True
            Else
                RefreshLabelStatus("Failed to login to DynaMod Database. Please input correct user name and password.", False)
                Return False
            End If

        Catch ex As Exception
            RefreshLabelStatus("Failed to login to DynaMod Database. Please make sure all information had been input in Step 1.", False)
            Return False
        End Try

    End Function

    Private Sub btnTestLogin_Click(sender As Object, e As EventArgs) Handles btnTestLogin.Click
        PerformLogin()
    End Sub

    ''' <summary>
    ''' Builds the POS connection string from the editors. With integrated security the user name
    ''' and password are left out. Otherwise only those two values go through QuoteConnectionValue;
    ''' the instance and database names are inserted as typed.
    ''' </summary>
    Private Function getConnectionString() As String
        Dim strConnectionString As String = String.Empty

        If IsIntegratedSecurity Then
            strConnectionString = String.Format("Data Source={0};Initial Catalog={1};Integrated Security=True;Asynchronous Processing = True", DatabaseInstanceName, DatabaseName)
        Else
            strConnectionString = String.Format("Data Source={0};Initial Catalog={1};Persist Security Info=True;User ID={2};Password={3};Asynchronous Processing = True", DatabaseInstanceName, DatabaseName, SmartLib.QuoteConnectionValue(UserName), SmartLib.QuoteConnectionValue(Password))
        End If

        Return strConnectionString
    End Function

    ''' <summary>
    ''' The reverse of the "Y" checks in Load: True gives "Y" and False gives "N".
    ''' </summary>
    Private Function getYNFromBoolean(ByVal value As Boolean) As String
        If value Then
            Return "Y"
        End If

        Return "N"
    End Function

    ''' <summary>
    ''' Refreshes the read-only preview from the current editor values; it does not test the
    ''' connection.
    ''' </summary>
    Private Sub ValidateConnectionString()
        txtConnectionString.EditValue = getConnectionString()
    End Sub

    Private Sub txtSQLServerInstanceName_EditValueChanged(sender As Object, e As EventArgs)
        ValidateConnectionString()
    End Sub

    Private Sub txtDatabaseName_EditValueChanged(sender As Object, e As EventArgs)
        ValidateConnectionString()
    End Sub

    Private Sub txtUserName_EditValueChanged(sender As Object, e As EventArgs) Handles txtUserName.EditValueChanged
        ValidateConnectionString()
    End Sub

    Private Sub txtPassword_EditValueChanged(sender As Object, e As EventArgs) Handles txtPassword.EditValueChanged
        ValidateConnectionString()
    End Sub

    Private Sub chkIntegratedSecurity_EditValueChanged(sender As Object, e As EventArgs) Handles chkIntegratedSecurity.EditValueChanged
        ValidateConnectionString()
    End Sub

    ''' <summary>
    ''' Re-initialises the shared SmartSQLClient with the current string before testing it, so the
    ''' instance stays pointed at the new database even when the test fails.
    ''' </summary>
    Private Function TestPOSDatabaseConnection() As Boolean
        Dim bIsPOSDBConnected As Boolean = False

        SmartSQLClient.ReInitInstance(getConnectionString)
        If SmartSQLClient.Instance.TestConnection() Then
            RefreshLabelStatus("Success to connect to POS database: " & DatabaseName, True)
            bIsPOSDBConnected = True
        Else
            RefreshLabelStatus("Failed to connect to POS database: " & DatabaseName, False)
            bIsPOSDBConnected = False
        End If

        Return bIsPOSDBConnected
    End Function

    Private Sub btnTestPOSConnection_Click(sender As Object, e As EventArgs) Handles btnTestPOSConnection.Click
        TestPOSDatabaseConnection()
    End Sub


    ''' <summary>
    ''' Tests the POS connection before writing anything, so a database that cannot be reached is
    ''' never saved. After saving, UpdatePOSSetting repeats the test and also needs the Step 1
    ''' server settings to be stored already.
    ''' </summary>
    Private Sub btnSaveStep2Setting_Click(sender As Object, e As EventArgs) Handles btnSaveStep2Setting.Click
        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            SmartSQLClient.ReInitInstance(getConnectionString)
            If SmartSQLClient.Instance.TestConnection() Then
                SmartClientEmbeddedDB.Instance().WritePropertyPOSConnectionDetail(DatabaseInstanceName, DatabaseName, UserName, Password, getYNFromBoolean(IsIntegratedSecurity), getConnectionString)
                ' Stores "N" for the POS run-script setting on each successful save.
                SmartClientEmbeddedDB.Instance().WritePropertyPOSRunScript("N")
                SmartClientEmbeddedDB.Instance.RefreshProperty()

                UpdatePOSSetting()

                ' The same colour check as in Step 1 keeps any red message set by UpdatePOSSetting
                ' instead of covering it with the saved message.
                If lblConnectStatus.Appearance.ForeColor <> Color.Red Then
                    RefreshLabelStatus("POS database connection information saved.", True)
                End If
            Else
                RefreshLabelStatus("Unable to save POS database connection. Failed to connect to POS database: " & DatabaseName, False)
            End If
        End If
    End Sub

End Class
