Imports System.Data.Sql
Imports System.Security
Imports SmartStoreLibrary
Imports SmartSQLCompact
Imports System.Net.Dns
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartAcc.Security
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors.Controls
Imports System.ComponentModel
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports SmartIMSClientSocket.SmartConnectionLib
Imports SmartIMSClientSocket.SmartIMSLibrary.SmartSecurity
Imports RemObjects.DataAbstract
Partial Public Class cli20040SetupWizard
    Inherits smartScreenBase

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        servers = SqlDataSourceEnumerator.Instance()
        tableServers = New DataTable()

    End Sub

    ''' <summary>
    ''' Reading returns whatever text is in the database combo box, so it can be a name that is not
    ''' in the list.
    ''' </summary>
    Public Property Database() As String
        Get
            Return cbDatabase.Text
        End Get
        Set(Value As String)
            cbDatabase.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the combo box's whole item list with the given names.
    ''' </summary>
    Public WriteOnly Property Databases() As String()
        Set(Value As String())
            cbDatabase.Properties.Items.Clear()
            cbDatabase.Properties.Items.AddRange(Value)
        End Set
    End Property

    ''' <summary>
    ''' An empty string leaves the selection as it is. A name not in the list makes IndexOf return
    ''' -1, and that is assigned to SelectedIndex, which leaves no item selected.
    ''' </summary>
    Public WriteOnly Property DefaultDatabase() As String
        Set(value As String)
            If value <> "" Then cbDatabase.SelectedIndex = cbDatabase.Properties.Items.IndexOf(value)
        End Set
    End Property

    ''' <summary>
    ''' This property and the next three return the editor's EditValue as text, or an empty string
    ''' when the editor holds no value, so callers never get Nothing.
    ''' </summary>
    Public ReadOnly Property DatabaseInstanceName() As String
        Get
            If cboSQLServerInstanceName.EditValue IsNot Nothing Then
                Return cboSQLServerInstanceName.EditValue.ToString()
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property DatabaseName() As String
        Get
            If cboDatabaseName.EditValue IsNot Nothing Then
                Return cboDatabaseName.EditValue.ToString()
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property UserName() As String
        Get
            If txtUserName.EditValue IsNot Nothing Then
                Return txtUserName.EditValue.ToString()
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property Password() As String
        Get
            If txtPassword.EditValue IsNot Nothing Then
                Return txtPassword.EditValue.ToString()
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property IsIntegratedSecurity() As Boolean
        Get
            Return chkIntegratedSecurity.Checked
        End Get
    End Property
    ''' <summary>
    ''' Fills the form from the embedded settings singleton: the server address fields, the login
    ''' fields, the log flag, the sync manager name, then the POS database fields. A stored flag of
    ''' "Y" checks its box, and any other value leaves it unchecked.
    ''' </summary>
    Private Sub cli20040SetupWizard_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        txtAcServerProtocol.EditValue = SmartClientEmbeddedDB.Instance.AcServerProtocol
        txtAcServerIPHost.Text = SmartClientEmbeddedDB.Instance.AcServerIPHost
        txtAcServerPort.Text = SmartClientEmbeddedDB.Instance.AcServerPort

        tbUserName.Text = SmartClientEmbeddedDB.Instance.LastUserName
        tbPassword.Text = SmartClientEmbeddedDB.Instance.LastPassword
        cbDatabase.Text = SmartClientEmbeddedDB.Instance.LastDatabaseName
        txtEnableLogActivity.Checked = SmartClientEmbeddedDB.Instance.EnableLogFile.Equals("Y")
        txtSyncManagerName.EditValue = SmartClientEmbeddedDB.Instance.SyncManagerName

        cboSQLServerInstanceName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseInstance
        cboDatabaseName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseName
        txtUserName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseUserName
        txtPassword.EditValue = SmartClientEmbeddedDB.Instance.POSDatabasePassword
        chkIntegratedSecurity.Checked = SmartClientEmbeddedDB.Instance.POSDatabaseIsIntegratedSecurity.Equals("Y")

        ' LoadData runs only after the POS instance, database and credential editors hold their
        ' saved values.
        LoadData()

        AddHandler btnConnString.ButtonClick, AddressOf OnRepositoryItemButtonEdit_ButtonClick

        txtAcClientSocketID.Text = SmartClientEmbeddedDB.Instance.AcClientSocketID
        txtTerminalID.Text = SmartClientEmbeddedDB.Instance.TerminalID

    End Sub

    ''' <summary>
    ''' Runs these steps in order: log in with the typed credentials, check that the saved client
    ''' socket ID has a row in AcClientSocket, test the POS database connection, and only then write
    ''' the server details into SysSetting. If any check fails, the method returns without writing;
    ''' login results show through the status labels. Only the last step's exceptions are caught and
    ''' shown in a message box.
    ''' </summary>
    Private Sub UpdatePOSSetting()

        If PerformLogin() Then
            ' Only the row count of this query is used; the AcLocationID value itself is never
            ' read here.
            Dim sc As New SmartCommand("Select AcLocationID From AcClientSocket WITH (NOLOCK) WHERE AcClientSocketID = @AcClientSocketID#s")
            sc.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            Dim msg As New SmartAccErrMsgList
            Dim dt As DataTable = sc.ExecuteDataTable(msg)
            If dt.Rows.Count > 0 Then
                If TestPOSDatabaseConnection() Then
                    Try

                        ' The UPDATE has no WHERE clause, so every row of SysSetting receives the
                        ' same values.
                        Dim sp As New SmartSQLClientCommand("Update SysSetting Set DownHost=@DownHost#s, Downport=@Downport#s, DownDbName=@DownDbName#s, DownUserName=@DownUserName#s, DownPassword=@DownPassword#s, DownCounter=@DownCounter#s, UpCounter=@UpCounter#s")
                        Dim strDownHostUrl As String = String.Format("{1}://{0}", SmartClientEmbeddedDB.Instance().AcServerIPHost, SmartClientEmbeddedDB.Instance().AcServerProtocol)
                        ' Built from the same key and IV as in PerformLogin, so the stored
                        ' password is encrypted the same way as the one sent at login.
                        Dim sec As New SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey(), SmartAccSecureKey.SmartTripleDesIV())

                        sp.SetParameter("DownHost", strDownHostUrl)
                        sp.SetParameter("Downport", SmartClientEmbeddedDB.Instance().AcServerPort)
                        sp.SetParameter("DownDbName", SmartClientEmbeddedDB.Instance().LastDatabaseName)
                        sp.SetParameter("DownUserName", SmartClientEmbeddedDB.Instance().LastUserName)
                        sp.SetParameter("DownPassword", sec.Encrypt(SmartClientEmbeddedDB.Instance().LastPassword))
                        ' The down counter and the up counter both take the location looked up for
                        ' the saved client socket ID.
                        sp.SetParameter("DownCounter", SmartSQLClient.Instance.GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance.AcClientSocketID))
                        sp.SetParameter("UpCounter", SmartSQLClient.Instance.GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance.AcClientSocketID))

                        sp.ExecuteNonQueryCommand()
                    Catch ex As Exception
                        MessageBox.Show($"Error Updating POS Database Setting{vbCrLf}{vbCrLf}{ex.ToString()}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' Writes the same message to all four status labels. It colors them green when bIsSuccess is
    ''' True and red otherwise, so all four always show the latest outcome.
    ''' </summary>
    Private Sub RefreshLabelStatus(strMessage As String, bIsSuccess As Boolean)
        lblConnectStatus.Text = strMessage
        lblConnectStatus2.Text = strMessage
        lblConnectStatus3.Text = strMessage
        lblConnectStatus4.Text = strMessage
        If bIsSuccess = True Then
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
    ''' <summary>
    ''' Saves only after the user answers Yes. It writes the register detail and the connection
    ''' detail under STR_AcServerConnectionName, then calls RefreshProperty. This comes before
    ''' UpdatePOSSetting, which reads the host, port and login values back from the singleton rather
    ''' than from the text boxes.
    ''' </summary>
    Private Sub btnSaveStep01_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveStep01.Click
        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            SmartClientEmbeddedDB.Instance().WritePropertyServerRegisterDetail(STR_AcServerConnectionName, txtAcServerProtocol.Text, txtAcServerIPHost.Text, txtAcServerPort.Text)
            ' The log flag and sync manager name are passed as their editors' EditValue text.
            ' ToString throws if either EditValue is Nothing.
            SmartClientEmbeddedDB.Instance().WritePropertyServerConnectionDetail(STR_AcServerConnectionName, cbDatabase.Text, tbUserName.Text, tbPassword.Text, txtEnableLogActivity.EditValue.ToString, txtSyncManagerName.EditValue.ToString)
            SmartClientEmbeddedDB.Instance().RefreshProperty()
            RefreshLabelStatus("DynaMod database connection information saved.", True)
            UpdatePOSSetting()
        End If
    End Sub
    Private Sub btnRetrieveDatabaseListing_Click(sender As System.Object, e As System.EventArgs) Handles btnRetrieveDatabaseListing.Click
        RetrieveDatabaseListing()
    End Sub
    Private Sub RetrieveDatabaseListing()
        Try
            Dim url As String = String.Format("{2}://{0}:{1}/bin", txtAcServerIPHost.Text, txtAcServerPort.Text, txtAcServerProtocol.Text)
            ' Resets the shared connection instance to the new URL. PerformLogin goes through that
            ' same instance, so a login made after this uses the address typed here.
            SmartConnectionLib.ResetInstance(url, STR_SmartIMSService, False)
            Databases = SmartConnectionLib.Instance.SmartLoginService.GetConnectionNames
            ' A previously saved database name wins. The server's default connection name is used
            ' only when nothing has been saved yet.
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
    ''' Encrypts the typed password with the triple DES key and IV, then passes the user name,
    ''' encrypted password, chosen database and the connection's SmartUserInfo to Login. The result
    ''' is True only when Login returns True. A False result and an exception both return False but
    ''' set different messages; the exception message points the user back to the step 1 inputs.
    ''' </summary>
    Private Function PerformLogin() As Boolean
        Dim bReturn As Boolean = False
        Try
            Dim sec As New SmartAccSecurity(SmartAccSecureKey.SmartTripleDesKey(), SmartAccSecureKey.SmartTripleDesIV())

            If SmartConnectionLib.Instance.SmartLoginService.Login(tbUserName.Text, sec.Encrypt(tbPassword.Text), cbDatabase.Text, SmartConnectionLib.Instance.SmartUserInfo) Then
                RefreshLabelStatus("Successfully to login to DynaMod Database.", True)
                bReturn = True
            Else
                RefreshLabelStatus("Failed to login to DynaMod Database. Please input correct user name and password.", False)
                bReturn = False
            End If
        Catch ex As Exception
            RefreshLabelStatus("Failed to login to DynaMod Database. Please make sure all information had been input in Step 1.", False)
            bReturn = False
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' The returned value is discarded here, because PerformLogin already reports its outcome
    ''' through the status labels.
    ''' </summary>
    Private Sub btnTestLogin_Click(sender As System.Object, e As System.EventArgs) Handles btnTestLogin.Click
        PerformLogin()
    End Sub

End Class
