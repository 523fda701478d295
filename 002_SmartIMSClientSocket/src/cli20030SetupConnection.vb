' A three-step setup screen for a sync client. Step 1 points SmartConnectionLib at the remote
' login service, lists its databases and tests a login. Step 2 builds a SQL Server connection
' string for the local POS database and tests it through SmartSQLClient. Step 3 inserts an
' AcClientSocket row on the server. Each save writes its values into SmartClientEmbeddedDB, calls
' RefreshProperty, then calls UpdatePOSSetting, which reads those stored values back to fill the
' POS SysSetting table. The colour of lblConnectStatus is shared state: red marks the last
' failure, and the save handlers check it before reporting success.
Imports SmartIMSClientSocket.SmartIMSLibrary
Public Class cli20030SetupConnection
    Inherits smartScreenBase
    ''' <summary>
    ''' Service name passed to SmartConnectionLib.ResetInstance when the database listing is
    ''' fetched.
    ''' </summary>
    Private Const STR_SmartIMSService As String = "SmartIMSService"
    Private FDatabaseInstanceName As String
    Private FDatabaseName As String
    Private FUserName As String
    Private FPassword As String
    Private FIntegratedSecurity As Boolean

    Public Property Database() As String
        Get
            Return cbDatabase.Text
        End Get

        Set(ByVal Value As String)
            cbDatabase.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the whole drop-down list, so names from an earlier listing do not remain.
    ''' </summary>
    Public WriteOnly Property Databases() As String()
        Set(ByVal Value As String())
            cbDatabase.Items.Clear()
            cbDatabase.Items.AddRange(Value)
        End Set
    End Property

    ''' <summary>
    ''' An empty name leaves the selection as it is. A name not in the list gives IndexOf -1, which
    ''' leaves no item selected.
    ''' </summary>
    Public WriteOnly Property DefaultDatabase() As String
        Set(ByVal value As String)
            If value = "" Then Exit Property
            cbDatabase.SelectedIndex = cbDatabase.Items.IndexOf(value)
        End Set
    End Property


    ''' <summary>
    ''' This and the next three properties return String.Empty when the editor holds Nothing, so
    ''' getConnectionString never has to format a null value.
    ''' </summary>
    Public ReadOnly Property DatabaseInstanceName() As String
        Get

            If Not txtSQLServerInstanceName.EditValue Is Nothing Then
                Return txtSQLServerInstanceName.EditValue.ToString
            Else
                Return String.Empty
            End If
        End Get
    End Property


    Public ReadOnly Property DatabaseName() As String
        Get
            If Not txtDatabaseName.EditValue Is Nothing Then
                Return txtDatabaseName.EditValue.ToString
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            If Not txtUserName.EditValue Is Nothing Then
                Return txtUserName.EditValue.ToString
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            If Not txtPassword.EditValue Is Nothing Then
                Return txtPassword.EditValue.ToString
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

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Fills every editor from the settings last saved in SmartClientEmbeddedDB. Flags are stored
    ''' as "Y"/"N" strings, and only an exact "Y" ticks the box, so "y" or an empty string leaves it
    ''' unticked.
    ''' </summary>
    Private Sub cli20030SetupConnection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtAcServerConnectionName.Text = SmartClientEmbeddedDB.Instance.AcServerConnectionName
        txtAcServerProtocol.EditValue = SmartClientEmbeddedDB.Instance.AcServerProtocol
        txtAcServerIPHost.Text = SmartClientEmbeddedDB.Instance.AcServerIPHost
        txtAcServerPort.Text = SmartClientEmbeddedDB.Instance.AcServerPort
        tbUserName.Text = SmartClientEmbeddedDB.Instance.LastUserName
        tbPassword.Text = SmartClientEmbeddedDB.Instance.LastPassword
        cbDatabase.Text = SmartClientEmbeddedDB.Instance.LastDatabaseName
        txtEnableLogActivity.Checked = SmartClientEmbeddedDB.Instance.EnableLogFile.Equals("Y")
        txtSyncManagerName.EditValue = SmartClientEmbeddedDB.Instance.SyncManagerName

        ' Assigning the POS editors here raises their EditValueChanged handlers below, which
        ' rebuild txtConnectionString from the loaded values.
        txtSQLServerInstanceName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseInstance
        txtDatabaseName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseName
        txtUserName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseUserName
        txtPassword.EditValue = SmartClientEmbeddedDB.Instance.POSDatabasePassword
        chkIntegratedSecurity.Checked = SmartClientEmbeddedDB.Instance.POSDatabaseIsIntegratedSecurity.Equals("Y")

        txtAcClientSocketID.Text = SmartClientEmbeddedDB.Instance.AcClientSocketID
        txtAcClientSocketDesc.Text = SmartClientEmbeddedDB.Instance.AcClientSocketDescription
        txtTerminalID.Text = SmartClientEmbeddedDB.Instance.TerminalID
    End Sub

    ''' <summary>
    ''' Runs after every save. It needs a successful login, an AcClientSocket row for the stored
    ''' socket ID, and a working POS connection. If any of these fails it writes nothing, and the
    ''' failing step has already set a red status, except when the row lookup returns no rows.
    ''' </summary>
    Private Sub UpdatePOSSetting()
        If PerformLogin() = True Then
            ' The socket ID comes from SmartClientEmbeddedDB, not from the text box. Callers
            ' therefore write and refresh the stored settings first.
            Dim lCommand As New SmartCommand("Select AcLocationID From AcClientSocket WITH (NOLOCK) WHERE AcClientSocketID = @AcClientSocketID#s")
            lCommand.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)

            Dim lErrMsg As New SmartAccErrMsgList
            Dim lDataTable As DataTable = lCommand.ExecuteDataTable(lErrMsg)

            If lDataTable.Rows.Count > 0 Then
                ' TestPOSDatabaseConnection also re-initialises the shared SmartSQLClient with the
                ' form's connection string, so GetAcLocationByClientSocketID below runs against
                ' that database.
                If TestPOSDatabaseConnection() = True Then

                    Try
                        ' The statement has no WHERE clause, so it sets these columns on every
                        ' SysSetting row.
                        Dim lCommandUpdate As New SmartSQLClientCommand("Update SysSetting Set DownHost=@DownHost#s, Downport=@Downport#s, DownDbName=@DownDbName#s, DownUserName=@DownUserName#s, DownPassword=@DownPassword#s, DownCounter=@DownCounter#s, UpCounter=@UpCounter#s")
                        Dim lConnectionString As String = String.Format("{1}://{0}", SmartClientEmbeddedDB.Instance.AcServerIPHost, SmartClientEmbeddedDB.Instance.AcServerProtocol)
                        Dim lSecurity As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)

                        lCommandUpdate.SetParameter("DownHost", lConnectionString)
                        lCommandUpdate.SetParameter("Downport", SmartClientEmbeddedDB.Instance.AcServerPort)
                        lCommandUpdate.SetParameter("DownDbName", SmartClientEmbeddedDB.Instance.LastDatabaseName)
                        lCommandUpdate.SetParameter("DownUserName", SmartClientEmbeddedDB.Instance.LastUserName)
                        ' The password is stored encrypted with the same TripleDES key and IV that
                        ' PerformLogin uses.
                        lCommandUpdate.SetParameter("DownPassword", lSecurity.Encrypt(SmartClientEmbeddedDB.Instance.LastPassword))
                        ' DownCounter and UpCounter both receive the same location ID, looked up
                        ' from the stored socket ID.
                        lCommandUpdate.SetParameter("DownCounter", SmartSQLClient.Instance.GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance.AcClientSocketID))
                        lCommandUpdate.SetParameter("UpCounter", SmartSQLClient.Instance.GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance.AcClientSocketID))

                        lCommandUpdate.ExecuteNonQueryCommand()
                    Catch ex As Exception
                        ' Only the message box reports this error. The label keeps the green
                        ' status left by TestPOSDatabaseConnection.
                        MessageBox.Show($"Error Updating POS Database Setting{vbNewLine}{vbNewLine}{ex.ToString}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Besides showing the text, the colour set here is read back by the save handlers as the
    ''' success or failure flag.
    ''' </summary>
    Private Sub RefreshLabelStatus(strMessage As String, bIsSuccess As Boolean)
        lblConnectStatus.Text = strMessage
        If bIsSuccess = True Then
            lblConnectStatus.Appearance.ForeColor = Color.Green
        Else
            lblConnectStatus.Appearance.ForeColor = Color.Red
        End If
    End Sub
    Private Sub btnSaveStep01_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveStep01.Click
        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            ' The server address and the login details are both written before RefreshProperty,
            ' because UpdatePOSSetting reads them back from the same instance.
            SmartClientEmbeddedDB.Instance.WritePropertyServerRegisterDetail(txtAcServerConnectionName.Text, txtAcServerProtocol.Text, txtAcServerIPHost.Text, txtAcServerPort.Text)
            SmartClientEmbeddedDB.Instance.WritePropertyServerConnectionDetail(txtAcServerConnectionName.Text, cbDatabase.Text, tbUserName.Text, tbPassword.Text, txtEnableLogActivity.EditValue.ToString, txtSyncManagerName.EditValue.ToString)
            SmartClientEmbeddedDB.Instance.RefreshProperty()
            UpdatePOSSetting()
            ' A failure that UpdatePOSSetting or PerformLogin just set stays shown.
            If lblConnectStatus.Appearance.ForeColor <> Color.Red Then
                RefreshLabelStatus("GalsaRo database connection information saved.", True)
            End If
        End If
    End Sub

    Private Sub btnRetrieveDatabaseListing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetrieveDatabaseListing.Click
        RetrieveDatabaseListing()
    End Sub

    Private Sub RetrieveDatabaseListing()
        Try
            SmartConnectionLib.ResetInstance($"{txtAcServerProtocol.Text}://{txtAcServerIPHost.Text}:{txtAcServerPort.Text}/bin", STR_SmartIMSService, False)
            Databases = SmartConnectionLib.Instance.SmartLoginService.GetConnectionNames

            ' The database last saved is preferred. The server's default connection name is used
            ' only when nothing has been saved yet.
            If SmartClientEmbeddedDB.Instance.LastDatabaseName = String.Empty Then

                DefaultDatabase = SmartConnectionLib.Instance.SmartLoginService.GetDefaultConnectionName
            Else
                DefaultDatabase = SmartClientEmbeddedDB.Instance.LastDatabaseName
            End If

            RefreshLabelStatus("Database listing retrieved. Please choose the desired database for data synchronization.", True)

        Catch ex As Exception
            ' Any exception, including a bad address or an unreachable server, ends here with a
            ' red status. The drop-down list may then still hold the previous listing.
            RefreshLabelStatus("Failed to retrieve database listing. Please input correct IP Address/Host Name, Port Number, and Security Protocol.", False)
        End Try
    End Sub
    ''' <summary>
    ''' Logs in with the typed credentials against whichever SmartConnectionLib instance is current,
    ''' normally the one set by RetrieveDatabaseListing. It returns True only on an accepted login.
    ''' Rejected credentials and exceptions both return False with a red status, but with different
    ''' messages.
    ''' </summary>
    Private Function PerformLogin() As Boolean
        Dim bResult As Boolean = False
        Try

            Dim rSecurity As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)
            ' The password is sent encrypted. SmartUserInfo is passed in and is later the source
            ' of the UserID that RegisterClientSocket writes as CreateBy and EditBy.
            Dim _IsLoginSucceed As Boolean = SmartConnectionLib.Instance.SmartLoginService.Login(tbUserName.Text, rSecurity.Encrypt(tbPassword.Text), cbDatabase.Text, SmartConnectionLib.Instance.SmartUserInfo)
            If _IsLoginSucceed = True Then
                RefreshLabelStatus("Successfully to login to GalsaRo Database.", True)
                bResult = True
            Else
                RefreshLabelStatus("Failed to login to GalsaRo Database. Please input correct user name and password.", False)
                bResult = False
            End If
        Catch ex As Exception
            RefreshLabelStatus("Failed to login to GalsaRo Database. Please make sure all information had been input in Step 1.", False)
            bResult = False
        End Try
        Return bResult

    End Function

    Private Sub btnTestLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestLogin.Click
        PerformLogin()
    End Sub

    ''' <summary>
    ''' With integrated security, instance "POS01" and database "Shop" give "Data
    ''' Source=POS01;Initial Catalog=Shop;Integrated Security=True;MultipleActiveResultSets = True".
    ''' Otherwise the user name and password are added through SmartLib.QuoteConnectionValue, while
    ''' the instance and database names are inserted as typed.
    ''' </summary>
    Private Function getConnectionString() As String
        Dim strConnectionString As String = String.Empty
        If IsIntegratedSecurity = True Then
            strConnectionString = String.Format("Data Source={0};Initial Catalog={1};Integrated Security=True;MultipleActiveResultSets = True", DatabaseInstanceName, DatabaseName)
        Else
            strConnectionString = String.Format("Data Source={0};Initial Catalog={1};Persist Security Info=True;User ID={2};Password={3};MultipleActiveResultSets = True", DatabaseInstanceName, DatabaseName, SmartLib.QuoteConnectionValue(UserName), SmartLib.QuoteConnectionValue(Password))
        End If

        Return strConnectionString
    End Function

    ''' <summary>
    ''' Produces the "Y"/"N" form that the Load handler compares against.
    ''' </summary>
    Private Function getYNFromBoolean(value As Boolean) As String
        If value = True Then
            Return "Y"
        End If
        Return "N"
    End Function

    ''' <summary>
    ''' Shows the connection string built from the current field values; the five handlers below
    ''' call it on every edit.
    ''' </summary>
    Private Sub ValidateConnectionString()
        Me.txtConnectionString.EditValue = getConnectionString()
    End Sub

    Private Sub txtSQLServerInstanceName_EditValueChanged(sender As Object, e As EventArgs) Handles txtSQLServerInstanceName.EditValueChanged
        ValidateConnectionString()
    End Sub

    Private Sub txtDatabaseName_EditValueChanged(sender As Object, e As EventArgs) Handles txtDatabaseName.EditValueChanged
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
    ''' The ReInitInstance call replaces the application-wide SmartSQLClient with one built from the
    ''' unsaved form values. This happens even for a plain test, and the instance stays in place
    ''' after the test.
    ''' </summary>
    Private Function TestPOSDatabaseConnection() As Boolean
        Dim bResult As Boolean = False
        SmartSQLClient.ReInitInstance(getConnectionString)
        If SmartSQLClient.Instance.TestConnection = True Then
            RefreshLabelStatus("Success to connect to POS database: " & DatabaseName, True)
            bResult = True
        Else
            RefreshLabelStatus("Failed to connect to POS database: " & DatabaseName, False)
            bResult = False
        End If

        Return bResult
    End Function
    Private Sub btnTestPOSConnection_Click(sender As Object, e As EventArgs) Handles btnTestPOSConnection.Click
        TestPOSDatabaseConnection()
    End Sub

    Private Sub btnSaveStep2Setting_Click(sender As Object, e As EventArgs) Handles btnSaveStep2Setting.Click
        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            SmartSQLClient.ReInitInstance(getConnectionString)

            If SmartSQLClient.Instance.TestConnection = True Then
                ' Saved only after a live test succeeds. Both the separate fields and the
                ' assembled connection string are stored.
                SmartClientEmbeddedDB.Instance.WritePropertyPOSConnectionDetail(DatabaseInstanceName, DatabaseName, UserName, Password, getYNFromBoolean(IsIntegratedSecurity), getConnectionString)
                SmartClientEmbeddedDB.Instance.RefreshProperty()
                ' UpdatePOSSetting logs in and tests the POS connection again. The "saved" message
                ' appears only if neither of those checks turned the label red.
                UpdatePOSSetting()
                If lblConnectStatus.Appearance.ForeColor <> Color.Red Then
                    RefreshLabelStatus("POS database connection information saved.", True)
                End If
            Else
                RefreshLabelStatus("Unable to save POS database connection. Failed to connect to POS database: " & DatabaseName, False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fills the location picker from the server. The display column joins location and company as
    ''' "LOC1@COMP1", and RegisterClientSocket splits that text back on '@'.
    ''' </summary>
    Private Sub RetrieveLocationFromICenter()
        Dim lErrMsg As New SmartAccErrMsgList
        Try
            Dim lCommand As New SmartCommand("Select a.AcLocationID, a.AcLocationDesc, a.AcCompanyID, b.AcCompanyName, a.AcLocationID + '@' + a.AcCompanyID As LocationAtCompany From AcLocation a JOIN AcCompany b ON a.AcCompanyID = b.AcCompanyID")


            Dim lData As DataTable = lCommand.ExecuteDataTable(lErrMsg)
            Me.cboAcLocation.Properties.DataSource = lData
            Me.cboAcLocation.Properties.DisplayMember = "LocationAtCompany"
            RefreshLabelStatus("Location list retrieved. Please choose your desired location for database synchronization.", True)
        Catch ex As Exception
            RefreshLabelStatus("Unable to retrieve location list from GalsaRo database. Please ensure you'd input correct information in Step 1.", False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks run in this order: socket ID, terminal ID, server-side duplicate check, description,
    ''' and location choice. The first failure shows a message, focuses its field and stops.
    ''' </summary>
    Private Sub RegisterClientSocket()
        ' The ID and terminal checks trim their text, but the description check further down
        ' compares the raw text.
        If Trim(Me.txtAcClientSocketID.Text) = String.Empty Then
            MessageBox.Show("Please input for description of Client Socket ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtAcClientSocketID.Focus()
            Exit Sub
        End If
        If Trim(Me.txtTerminalID.Text) = String.Empty Then
            MessageBox.Show("Please input for Terminal ID of Client Socket ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtTerminalID.Focus()
            Exit Sub
        End If

        Dim lErrMsg As New SmartAccErrMsgList
        Try

            ' A failed duplicate check is reported and stops registration.
            Dim lCommand As New SmartCommand("Select 1 As Record From AcClientSocket Where AcClientSocketID = @AcClientSocketID#s")
            With lCommand
                .SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
                Dim lData As DataTable = .ExecuteDataTable(lErrMsg)
                If lErrMsg.Count > 0 Then
                    MessageBox.Show(lErrMsg.Text, "Check Client Socket ID Is Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If lData.Rows.Count > 0 Then
                    MessageBox.Show($"Client Socket ID: {txtAcClientSocketID.EditValue} already exists. Please use another ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End With
        Catch ex As Exception
            lErrMsg.Add(ex.ToString)
            MessageBox.Show(lErrMsg.Text, "Check Client Socket ID Is Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        If Me.txtAcClientSocketDesc.Text = String.Empty Then
            MessageBox.Show("Please input for description of socket.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtAcClientSocketDesc.Focus()
            Exit Sub
        End If

        ' The placeholder text counts as no choice. Any other text is split on '@' below.
        If Me.cboAcLocation.Text = "[Please choose a client socket location]" Then
            MessageBox.Show("Please input for Client Socket Location ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.cboAcLocation.Focus()
            Exit Sub
        End If

        ' The insert and the procedure call below write to the server. The local settings change
        ' only after both report no errors.
        If MessageBox.Show($"Register Client Socket?", "Register", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim lErr As New SmartAccErrMsgList
            Try
                Dim lCommandInsert As New SmartCommand("Insert Into AcClientSocket(AcClientSocketID, AcClientSocketDesc, AcCompanyID, AcLocationID, TerminalID, IsAutoRun, AutoRunInMinute, IsFreshDownloadAll, CreateBy, CreateDate, EditBy, EditDate, Stamp) VALUES(@AcClientSocketID#s, @AcClientSocketDesc#s, @AcCompanyID#s, @AcLocationID#s, @TerminalID#s, @IsAutoRun#s, @AutoRunInMinute#n, @IsFreshDownloadAll#s,  @CreateBy#s, GetDate(), @EditBy#s, GetDate(), 0)")

                With lCommandInsert
                    .SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
                    .SetParameter("AcClientSocketDesc", txtAcClientSocketDesc.EditValue.ToString)
                    ' For the text "LOC1@COMP1", index 1 gives the company "COMP1" and index 0
                    ' gives the location "LOC1".
                    .SetParameter("AcCompanyID", cboAcLocation.Text.Split("@"c)(1).ToString)
                    .SetParameter("AcLocationID", cboAcLocation.Text.Split("@"c)(0).ToString)
                    .SetParameter("TerminalID", txtTerminalID.EditValue.ToString)
                    ' A new socket starts with auto-run off, a 60-minute interval, fresh
                    ' download-all off, and stamp 0. The server's GetDate() supplies both
                    ' timestamps.
                    .SetParameter("IsAutoRun", "N")
                    .SetParameter("AutoRunInMinute", 60)
                    .SetParameter("IsFreshDownloadAll", "N")
                    .SetParameter("CreateBy", SmartConnectionLib.Instance.SmartUserInfo.UserID)
                    .SetParameter("EditBy", SmartConnectionLib.Instance.SmartUserInfo.UserID)

                    .ExecuteNonQueryCommand(lErr)

                    ' The same command object is reused to run pfGenAcClientSocketSyncAs for the
                    ' new ID, but only when the insert reported no errors.
                    If lErr.Count = 0 Then
                        .SQL = "Exec pfGenAcClientSocketSyncAs @AcClientSocketID#s"
                        .SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
                        .ExecuteNonQueryCommand(lErr)
                    End If

                End With

                If lErr.Count > 0 Then
                    RefreshLabelStatus($"Register Client Socket ID: {txtAcClientSocketID.EditValue} failed. Please retry.", False)
                    MessageBox.Show($"Register Client Socket ID: {txtAcClientSocketID.EditValue} failed.{vbNewLine}{vbNewLine}" + lErr.Text, "Register", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If


                ' Only the location part of the picker text is stored locally. UpdatePOSSetting
                ' then finds the new AcClientSocket row through this stored ID.
                SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(Me.txtAcClientSocketID.Text, Me.txtAcClientSocketDesc.Text, Me.txtTerminalID.Text, cboAcLocation.Text.Split("@"c)(0).ToString, "18099", False)
                SmartClientEmbeddedDB.Instance.RefreshProperty()
                UpdatePOSSetting()
                ' This success status replaces whatever status UpdatePOSSetting left.
                RefreshLabelStatus($"Register Client Socket ID: {txtAcClientSocketID.EditValue} succeed.", True)
            Catch ex As Exception
                lErr.Add(ex.ToString)
                If lErr.Count > 0 Then
                    RefreshLabelStatus($"Register Client Socket ID: {txtAcClientSocketID.EditValue} failed. Please retry.", False)
                    MessageBox.Show($"Register Client Socket ID: {txtAcClientSocketID.EditValue} failed.{vbNewLine}{vbNewLine}" + lErr.Text, "Register", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End Try
        End If
    End Sub
    Private Sub btnRetrieveLocationFromICenter_Click(sender As Object, e As EventArgs) Handles btnRetrieveLocationFromICenter.Click
        RetrieveLocationFromICenter()
    End Sub

    Private Sub btnSaveStep3Setting_Click(sender As Object, e As EventArgs) Handles btnSaveStep3Setting.Click
        RegisterClientSocket()
    End Sub

    ''' <summary>
    ''' Step 1 passes when a login with the current form values succeeds.
    ''' </summary>
    Private Function VerifyStep1() As Boolean
        Dim bResult As Boolean = False
        bResult = PerformLogin()

        Return bResult
    End Function

    ''' <summary>
    ''' Step 2 passes when the POS connection built from the form succeeds. The test also
    ''' re-initialises the shared SmartSQLClient.
    ''' </summary>
    Private Function VerifyStep2() As Boolean
        Dim bResult As Boolean = False
        bResult = TestPOSDatabaseConnection()
        Return bResult
    End Function

    ''' <summary>
    ''' Step 3 checks only that a socket ID is stored locally; it does not query the server.
    ''' </summary>
    Private Function VerifyStep3() As Boolean
        Dim bResult As Boolean = False


        If SmartClientEmbeddedDB.Instance.AcClientSocketID <> String.Empty Then
            bResult = True
        End If

        Return bResult
    End Function
    ''' <summary>
    ''' The three result pickers are cleared to -1, then set to 0 for pass or 1 for fail. Every step
    ''' runs even after an earlier one fails. The final message replaces the status text that each
    ''' step wrote.
    ''' </summary>
    Private Sub btnVerify_Click(sender As Object, e As EventArgs) Handles btnVerify.Click
        txtStep1Result.SelectedIndex = -1
        txtStep2Result.SelectedIndex = -1
        txtStep3Result.SelectedIndex = -1

        If VerifyStep1() = True Then
            txtStep1Result.SelectedIndex = 0
        Else
            txtStep1Result.SelectedIndex = 1
        End If

        If VerifyStep2() = True Then
            txtStep2Result.SelectedIndex = 0
        Else
            txtStep2Result.SelectedIndex = 1
        End If

        If VerifyStep3() = True Then
            txtStep3Result.SelectedIndex = 0
        Else
            txtStep3Result.SelectedIndex = 1
        End If

        If txtStep1Result.SelectedIndex = 0 And txtStep2Result.SelectedIndex = 0 And txtStep3Result.SelectedIndex = 0 Then
            RefreshLabelStatus("All steps verified successfully. The data synchronization should be able to work now.", True)
        Else
            RefreshLabelStatus("Some steps verified failed. The data synchronization will not able to work until all verification pass.", False)
        End If

    End Sub
End Class
