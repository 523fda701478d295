' Runs a three-step setup form for a client socket, followed by a final check of all three steps.
' Step one connects to a DynaMod application server, step two points at a POS SQL Server database,
' and step three registers the socket in the DynaMod database. Settings live in the
' SmartClientEmbeddedDB singleton: Load copies them into the editors, and each save writes them
' back and calls RefreshProperty before UpdatePOSSetting, which reads the saved values rather than
' the form. Server work goes through the shared SmartConnectionLib and SmartSQLClient instances,
' which RetrieveDatabaseListing and TestPOSDatabaseConnection re-create from the current form
' values. Every outcome is reported in lblConnectStatus, and the save handlers read its red colour
' back as a failure flag.
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports System.Data.SqlClient
Imports SmartIMSClientSocket.SmartAccLibrary.SmartAcc.Security
Imports RemObjects.DataAbstract.Server
Imports SmartIMSClientSocket.SmartAccLibrary

Public Class cli20030SetupConnection

#Region "Declaration"
    ''' <summary>
    ''' Service name passed to SmartConnectionLib.ResetInstance along with the URL built from the
    ''' form's host, port and protocol.
    ''' </summary>
    Const STR_SmartIMSService = "SmartIMSService"
    Private FDatabaseInstanceName As String
    Private FDatabaseName As String
    Private FUserName As String
    Private FPassword As String
    Private FIntegratedSecurity As Boolean
#End Region

#Region "Property"
    Public Property Database As String
        Get
            Return cbDatabase.Text
        End Get
        Set(ByVal value As String)
            cbDatabase.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the whole drop-down list instead of appending to it, so a second retrieval does not
    ''' duplicate names.
    ''' </summary>
    Public WriteOnly Property Databases As String()
        Set(ByVal value As String())
            cbDatabase.Items.Clear()
            cbDatabase.Items.AddRange(value)
        End Set
    End Property

    ''' <summary>
    ''' An empty name leaves the current selection alone. A name missing from the list makes IndexOf
    ''' return -1, and that -1 is passed to SelectedIndex as is.
    ''' </summary>
    Public WriteOnly Property DefaultDatabase As String
        Set(ByVal value As String)
            If value <> "" Then
                cbDatabase.SelectedIndex = cbDatabase.Items.IndexOf(value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' This and the next three properties turn a Nothing EditValue into an empty string, so
    ''' getConnectionString never has to handle Nothing.
    ''' </summary>
    Public ReadOnly Property DatabaseInstanceName As String
        Get
            If Me.txtSQLServerInstanceName.EditValue IsNot Nothing Then
                Return Me.txtSQLServerInstanceName.EditValue.ToString
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property DatabaseName As String
        Get
            If Me.txtDatabaseName.EditValue IsNot Nothing Then
                Return Me.txtDatabaseName.EditValue.ToString
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property UserName As String
        Get
            If Me.txtUserName.EditValue IsNot Nothing Then
                Return Me.txtUserName.EditValue.ToString
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property Password As String
        Get
            If Me.txtPassword.EditValue IsNot Nothing Then
                Return Me.txtPassword.EditValue.ToString
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property IsIntegratedSecurity As Boolean
        Get
            Return Me.chkIntegratedSecurity.Checked
        End Get
    End Property

#End Region

#Region "Component Create by vb.net Design itself "

    ''' <summary>
    ''' Fills every step's editors from the saved singleton settings. The log and
    ''' integrated-security check boxes are ticked only when the stored flag is exactly "Y".
    ''' Changing the POS editor values here runs their EditValueChanged handlers, which rebuild the
    ''' connection string display.
    ''' </summary>
    Private Sub cli20030SetupConnection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Step 01: Setting up DynaMod Database
        txtAcServerConnectionName.Text = SmartClientEmbeddedDB.Instance.AcServerConnectionName
        txtAcServerProtocol.EditValue = SmartClientEmbeddedDB.Instance.AcServerProtocol
        txtAcServerIPHost.Text = SmartClientEmbeddedDB.Instance.AcServerIPHost
        txtAcServerPort.Text = SmartClientEmbeddedDB.Instance.AcServerPort
        tbUserName.Text = SmartClientEmbeddedDB.Instance().LastUserName
        tbPassword.Text = SmartClientEmbeddedDB.Instance().LastPassword
        cbDatabase.Text = SmartClientEmbeddedDB.Instance().LastDatabaseName
        txtEnableLogActivity.Checked = SmartClientEmbeddedDB.Instance().EnableLogFile.Equals("Y")
        'Sync manager name
        txtSyncManagerName.EditValue = SmartClientEmbeddedDB.Instance().SyncManagerName

        'Step 02: Setting up POS Database
        txtSQLServerInstanceName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseInstance
        txtDatabaseName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseName
        txtUserName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseUserName
        txtPassword.EditValue = SmartClientEmbeddedDB.Instance().POSDatabasePassword
        chkIntegratedSecurity.Checked = SmartClientEmbeddedDB.Instance.POSDatabaseIsIntegratedSecurity.Equals("Y")

        'Step 03: Setting up Client Socket Registration
        txtAcClientSocketID.Text = SmartClientEmbeddedDB.Instance.AcClientSocketID
        txtAcClientSocketDesc.Text = SmartClientEmbeddedDB.Instance.AcClientSocketDescription
        txtTerminalID.Text = SmartClientEmbeddedDB.Instance.TerminalID
    End Sub

    ''' <summary>
    ''' Copies the saved server settings into the POS database's SysSetting table. This happens only
    ''' when three conditions hold: the login succeeds, the stored client socket ID exists in
    ''' AcClientSocket, and the POS connection test passes. When the socket is not registered yet,
    ''' nothing is written and the label keeps the login result. Because all values come from
    ''' SmartClientEmbeddedDB, callers must write and RefreshProperty first.
    ''' </summary>
    Private Sub UpdatePOSSetting()
        If PerformLogin() Then 'For Writing to database purpose, we have to perform login first. 
            ' Checks through the DynaMod session that the socket saved in Step 3 is registered.
            ' The AcLocationID column itself is not read.
            Dim oLocalCmd As New SmartCommand("Select AcLocationID From AcClientSocket WITH (NOLOCK) WHERE AcClientSocketID = @AcClientSocketID#s")

            oLocalCmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance().AcClientSocketID)
            Dim errList As New SmartAccErrMsgList

            Dim dt As DataTable

            dt = oLocalCmd.ExecuteDataTable(errList)

            If dt.Rows.Count > 0 Then
                ' Also re-creates SmartSQLClient from the form's POS fields, and the update below
                ' runs against that instance.
                If Me.TestPOSDatabaseConnection Then
                    Try

                        ' The UPDATE has no WHERE clause, so it sets these columns on every row of
                        ' SysSetting.
                        Dim oCmd As New SmartSQLClientCommand("Update SysSetting Set DownHost=@DownHost#s, Downport=@Downport#s, DownDbName=@DownDbName#s, DownUserName=@DownUserName#s, DownPassword=@DownPassword#s, DownCounter=@DownCounter#s, UpCounter=@UpCounter#s")
                        Dim strHost As String = String.Format("{1}://{0}", SmartClientEmbeddedDB.Instance().AcServerIPHost, SmartClientEmbeddedDB.Instance().AcServerProtocol)
                        Dim oLibSAcc As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)

                        oCmd.SetParameter("DownHost", strHost)
                        oCmd.SetParameter("Downport", SmartClientEmbeddedDB.Instance().AcServerPort)
                        oCmd.SetParameter("DownDbName", SmartClientEmbeddedDB.Instance().LastDatabaseName)
                        oCmd.SetParameter("DownUserName", SmartClientEmbeddedDB.Instance().LastUserName)
                        ' The saved DynaMod password is encrypted before it is stored in the POS
                        ' database.
                        oCmd.SetParameter("DownPassword", oLibSAcc.Encrypt(SmartClientEmbeddedDB.Instance().LastPassword))
                        ' DownCounter and UpCounter both get the location that SmartSQLClient
                        ' looks up for the registered socket ID.
                        oCmd.SetParameter("DownCounter", SmartSQLClient.Instance().GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance().AcClientSocketID))
                        oCmd.SetParameter("UpCounter", SmartSQLClient.Instance().GetAcLocationByClientSocketID(SmartClientEmbeddedDB.Instance().AcClientSocketID))
                        oCmd.ExecuteNonQueryCommand()

                    Catch ex As Exception
                        MessageBox.Show(String.Format("Error Updating POS Database Setting{0}{0}{1}", vbCrLf, ex.ToString), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End If

        End If
    End Sub
#End Region

#Region "Step: Save AcServer Setting & Set connection to DynaMod database"
    ''' <summary>
    ''' Green marks success and red marks failure. Callers compare the colour with Red afterwards,
    ''' so a new status must always go through here.
    ''' </summary>
    Private Sub RefreshLabelStatus(strMessage As String, bIsSuccess As Boolean)
        lblConnectStatus.Text = strMessage

        If bIsSuccess = True Then
            lblConnectStatus.Appearance.ForeColor = System.Drawing.Color.Green
        Else
            lblConnectStatus.Appearance.ForeColor = System.Drawing.Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Saves what the form holds, not what was last tested. RefreshProperty reloads the singleton
    ''' so that UpdatePOSSetting sees the new host, port, database, user and password.
    ''' </summary>
    Private Sub btnSaveStep01_Click(sender As Object, e As EventArgs) Handles btnSaveStep01.Click
        'Save i-Center Database Connection Setting
        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.Yes Then

            SmartClientEmbeddedDB.Instance.WritePropertyServerRegisterDetail(txtAcServerConnectionName.Text, txtAcServerProtocol.Text, txtAcServerIPHost.Text, txtAcServerPort.Text)
            SmartClientEmbeddedDB.Instance.WritePropertyServerConnectionDetail(txtAcServerConnectionName.Text, cbDatabase.Text, tbUserName.Text, tbPassword.Text, txtEnableLogActivity.EditValue.ToString, txtSyncManagerName.EditValue.ToString)
            SmartClientEmbeddedDB.Instance.RefreshProperty()

            UpdatePOSSetting()

            ' A failure that UpdatePOSSetting or PerformLogin just set stays shown.
            If lblConnectStatus.Appearance.ForeColor <> System.Drawing.Color.Red Then
                RefreshLabelStatus("DynaMod database connection information saved.", True)
            End If
        End If
    End Sub

    Private Sub btnRetrieveDatabaseListing_Click(sender As Object, e As EventArgs) Handles btnRetrieveDatabaseListing.Click
        Me.RetrieveDatabaseListing()
    End Sub

    ''' <summary>
    ''' Points SmartConnectionLib at the unsaved form values, then lists the server's connection
    ''' names. The last saved database is preselected, or the server's default when none was saved
    ''' yet. Any failure, including a bad host or port, only turns the label red.
    ''' </summary>
    Private Sub RetrieveDatabaseListing()
        Try
            SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", txtAcServerIPHost.Text, txtAcServerPort.Text, txtAcServerProtocol.Text), STR_SmartIMSService, False)

            Me.Databases = SmartConnectionLib.Instance.SmartLoginService.GetConnectionNames
            If SmartClientEmbeddedDB.Instance().LastDatabaseName = String.Empty Then
                Me.DefaultDatabase = SmartConnectionLib.Instance.SmartLoginService.GetDefaultConnectionName
            Else
                Me.DefaultDatabase = SmartClientEmbeddedDB.Instance().LastDatabaseName
            End If

            RefreshLabelStatus("Database listing retrieved. Please choose the desired database for data synchronization.", True)
        Catch ex As Exception
            RefreshLabelStatus("Failed to retrieve database listing. Please input correct IP Address/Host Name, Port Number, and Security Protocol.", False)
        End Try
    End Sub

    ''' <summary>
    ''' Logs in with the form's user, encrypted password and database through whatever service
    ''' SmartConnectionLib.Instance currently holds. It returns True only when Login reports
    ''' success. An exception, for instance when no server is reachable, gives False with a message
    ''' pointing back to Step 1.
    ''' </summary>
    Private Function PerformLogin() As Boolean
        Dim bIsLoginSuccess As Boolean = False
        Try
            'Perform Login Loging process
            Dim oLibSAcc As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)

            'Perform Login to DynaMod database using LoginService
            Dim oLoginService As SmartIMSLibrary.ISmartMultiDBLoginService
            oLoginService = SmartConnectionLib.Instance.SmartLoginService

            ' SmartConnectionLib.Instance.SmartUserInfo is handed to Login, and
            ' RegisterClientSocket later reads its UserID for CreateBy and EditBy.
            If oLoginService.Login(tbUserName.Text, oLibSAcc.Encrypt(tbPassword.Text), cbDatabase.Text, SmartConnectionLib.Instance.SmartUserInfo) Then
                RefreshLabelStatus("Successfully to login to DynaMod Database.", True)
                bIsLoginSuccess = True
            Else
                RefreshLabelStatus("Failed to login to DynaMod Database. Please input correct user name and password.", False)
                bIsLoginSuccess = False
            End If
        Catch ex As Exception
            RefreshLabelStatus("Failed to login to DynaMod Database. Please make sure all information had been input in Step 1.", False)
            bIsLoginSuccess = False
        End Try
        Return bIsLoginSuccess
    End Function

    Private Sub btnTestLogin_Click(sender As Object, e As EventArgs) Handles btnTestLogin.Click
        Me.PerformLogin()
    End Sub
#End Region

#Region "Step: Inputting and saving POS Database Setting"

    ''' <summary>
    ''' Builds the POS connection string from the editors. For example, instance SRV01 and database
    ''' POS with integrated security give "Data Source=SRV01;Initial Catalog=POS;Integrated
    ''' Security=True;MultipleActiveResultSets = True". Otherwise the user ID and password are added
    ''' through SmartLib.QuoteConnectionValue, while the instance and database names go in unquoted.
    ''' </summary>
    Private Function getConnectionString() As String
        Dim strConnectionString As String = String.Empty
        If Me.IsIntegratedSecurity = True Then
            strConnectionString = String.Format("Data Source={0};Initial Catalog={1};Integrated Security=True;MultipleActiveResultSets = True", Me.DatabaseInstanceName, Me.DatabaseName)
        Else
            strConnectionString = String.Format("Data Source={0};Initial Catalog={1};Persist Security Info=True;User ID={2};Password={3};MultipleActiveResultSets = True", Me.DatabaseInstanceName, Me.DatabaseName, SmartLib.QuoteConnectionValue(Me.UserName), SmartLib.QuoteConnectionValue(Me.Password))
        End If
        Return strConnectionString
    End Function

    ''' <summary>
    ''' Produces the "Y"/"N" form that Load compares against when it restores the
    ''' integrated-security check box.
    ''' </summary>
    Private Function getYNFromBoolean(value As Boolean) As String
        Dim strYN As String
        If value Then
            strYN = "Y"
        Else
            strYN = "N"
        End If
        Return strYN
    End Function
    ''' <summary>
    ''' Only refreshes the read-only display of the connection string; nothing is saved or tested
    ''' here.
    ''' </summary>
    Private Sub ValidateConnectionString()
        txtConnectionString.EditValue = getConnectionString()
    End Sub
    Private Sub txtSQLServerInstanceName_EditValueChanged(sender As Object, e As EventArgs) Handles txtSQLServerInstanceName.EditValueChanged
        Me.ValidateConnectionString()
    End Sub
    Private Sub txtDatabaseName_EditValueChanged(sender As Object, e As EventArgs) Handles txtDatabaseName.EditValueChanged
        Me.ValidateConnectionString()
    End Sub
    Private Sub txtUserName_EditValueChanged(sender As Object, e As EventArgs) Handles txtUserName.EditValueChanged
        Me.ValidateConnectionString()
    End Sub
    Private Sub txtPassword_EditValueChanged(sender As Object, e As EventArgs) Handles txtPassword.EditValueChanged
        Me.ValidateConnectionString()
    End Sub
    Private Sub chkIntegratedSecurity_EditValueChanged(sender As Object, e As EventArgs) Handles chkIntegratedSecurity.EditValueChanged
        Me.ValidateConnectionString()
    End Sub
    ''' <summary>
    ''' Re-creates the shared SmartSQLClient from the current, possibly unsaved, form values before
    ''' testing it. Any later SmartSQLClient user therefore works against these values until the
    ''' next re-initialisation.
    ''' </summary>
    Private Function TestPOSDatabaseConnection() As Boolean
        Dim bIsConnectionSuccess As Boolean = False
        SmartSQLClient.ReInitInstance(getConnectionString)

        If SmartSQLClient.Instance.TestConnection Then
            RefreshLabelStatus("Success to connect to POS database: " & DatabaseName, True)
            bIsConnectionSuccess = True
        Else
            RefreshLabelStatus("Failed to connect to POS database: " & DatabaseName, False)
            bIsConnectionSuccess = False
        End If

        Return bIsConnectionSuccess
    End Function
    Private Sub btnTestPOSConnection_Click(sender As Object, e As EventArgs) Handles btnTestPOSConnection.Click
        Me.TestPOSDatabaseConnection()
    End Sub

    ''' <summary>
    ''' Writes the POS settings only after a fresh connection test passes, storing the flag as
    ''' "Y"/"N" together with the full connection string. UpdatePOSSetting then tests again and
    ''' pushes the server settings into SysSetting.
    ''' </summary>
    Private Sub btnSaveStep2Setting_Click(sender As Object, e As EventArgs) Handles btnSaveStep2Setting.Click
        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.Yes Then

            SmartSQLClient.ReInitInstance(getConnectionString)

            If SmartSQLClient.Instance.TestConnection Then

                SmartClientEmbeddedDB.Instance.WritePropertyPOSConnectionDetail(DatabaseInstanceName, DatabaseName, Me.UserName, Me.Password, getYNFromBoolean(IsIntegratedSecurity), getConnectionString)
                SmartClientEmbeddedDB.Instance.RefreshProperty()
                UpdatePOSSetting()

                If lblConnectStatus.Appearance.ForeColor <> System.Drawing.Color.Red Then
                    RefreshLabelStatus("POS database connection information saved.", True)
                End If
            Else
                RefreshLabelStatus("Unable to save POS database connection. Failed to connect to POS database: " & DatabaseName, False)
            End If

        End If

    End Sub

#End Region

#Region "Step: Register Client Socket"

    ''' <summary>
    ''' Loads every location with its company into the location drop-down. Each row shows as
    ''' "LocationID@CompanyID", for example "LOC1@COMP1", which RegisterClientSocket later splits on
    ''' '@'.
    ''' </summary>
    Private Sub RetrieveLocationFromICenter()
        Dim errList As New SmartAccErrMsgList
        Try
            Dim oLocalCmd As New SmartCommand("Select a.AcLocationID, a.AcLocationDesc, a.AcCompanyID, b.AcCompanyName, a.AcLocationID + '@' + a.AcCompanyID As LocationAtCompany From AcLocation a JOIN AcCompany b ON a.AcCompanyID = b.AcCompanyID")
            cboAcLocation.Properties.DataSource = oLocalCmd.ExecuteDataTable(errList)
            cboAcLocation.Properties.DisplayMember = "LocationAtCompany"

            RefreshLabelStatus("Location list retrieved. Please choose your desired location for database synchronization.", True)
        Catch ex As Exception
            RefreshLabelStatus("Unable to retrieve location list from DynaMod database. Please ensure you'd input correct information in Step 1.", False)
        End Try
    End Sub
    ''' <summary>
    ''' Checks the input in a fixed order, stopping at the first problem: socket ID, terminal ID, a
    ''' duplicate ID in the DynaMod database, description, then location. After confirmation it
    ''' inserts the socket row, runs pfGenAcClientSocketSyncAs, saves the registration locally, and
    ''' calls UpdatePOSSetting.
    ''' </summary>
    Private Sub RegisterClientSocket()
        ' Validate User Input
        If Trim(txtAcClientSocketID.Text) = "" Then
            MessageBox.Show("Please input for description of Client Socket ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtAcClientSocketID.Focus()
            Exit Sub
        End If

        If Trim(txtTerminalID.Text) = "" Then
            MessageBox.Show("Please input for Terminal ID of Client Socket ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtTerminalID.Focus()
            Exit Sub
        End If
        Dim errList As New SmartAccErrMsgList
        Try
            ' If this duplicate check fails, the error is shown and registration stops.
            Dim oCmd As New SmartCommand("Select 1 As Record From AcClientSocket Where AcClientSocketID = @AcClientSocketID#s")
            oCmd.SetParameter("AcClientSocketID", Me.txtAcClientSocketID.EditValue.ToString)
            Dim oData As DataTable = oCmd.ExecuteDataTable(errList)
            If errList.Count > 0 Then
                MessageBox.Show(errList.Text, "Check Client Socket ID Is Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If oData.Rows.Count > 0 Then
                MessageBox.Show(String.Format("Client Socket ID: {0} already exists. Please use another ID.", txtAcClientSocketID.EditValue), "Register", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        Catch ex As Exception
            errList.Add(ex.ToString)
            MessageBox.Show(errList.Text, "Check Client Socket ID Is Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        If txtAcClientSocketDesc.Text = String.Empty Then
            MessageBox.Show("Please input for description of socket.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtAcClientSocketDesc.Focus()
            Exit Sub
        Else
        End If

        ' The location counts as unchosen only while the editor shows exactly this placeholder
        ' text.
        If cboAcLocation.Text = "[Please choose a client socket location]" Then
            MessageBox.Show("Please input for Client Socket Location ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.cboAcLocation.Focus()
            Exit Sub
        End If

        If MessageBox.Show("Register Client Socket?", "Register", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim errList2 As New SmartAccErrMsgList
            Try
                ' New sockets start with IsAutoRun "N", AutoRunInMinute 60 and IsFreshDownloadAll
                ' "N", and get server timestamps with Stamp 0.
                Dim strSQL As String = "Insert Into AcClientSocket(AcClientSocketID, AcClientSocketDesc, AcCompanyID, AcLocationID, TerminalID, IsAutoRun, AutoRunInMinute, IsFreshDownloadAll, CreateBy, CreateDate, EditBy, EditDate, Stamp) VALUES(@AcClientSocketID#s, @AcClientSocketDesc#s, @AcCompanyID#s, @AcLocationID#s, @TerminalID#s, @IsAutoRun#s, @AutoRunInMinute#n, @IsFreshDownloadAll#s,  @CreateBy#s, GetDate(), @EditBy#s, GetDate(), 0)"
                Dim oLocalCmd As New SmartCommand(strSQL)

                oLocalCmd.SetParameter("AcClientSocketID", Me.txtAcClientSocketID.EditValue.ToString)
                oLocalCmd.SetParameter("AcClientSocketDesc", Me.txtAcClientSocketDesc.EditValue.ToString)
                ' Expects one '@' between location and company. For example, "LOC1@COMP1" gives
                ' company "COMP1" and location "LOC1". Text without '@' throws here and is
                ' reported by the Catch below.
                oLocalCmd.SetParameter("AcCompanyID", cboAcLocation.Text.Split("@")(1).ToString)
                oLocalCmd.SetParameter("AcLocationID", cboAcLocation.Text.Split("@")(0).ToString)
                oLocalCmd.SetParameter("TerminalID", Me.txtTerminalID.EditValue.ToString)
                oLocalCmd.SetParameter("IsAutoRun", "N")
                oLocalCmd.SetParameter("AutoRunInMinute", 60)
                oLocalCmd.SetParameter("IsFreshDownloadAll", "N")
                oLocalCmd.SetParameter("CreateBy", SmartConnectionLib.Instance().SmartUserInfo.UserID)
                oLocalCmd.SetParameter("EditBy", SmartConnectionLib.Instance().SmartUserInfo.UserID)

                oLocalCmd.ExecuteNonQueryCommand(errList2)

                ' The stored procedure runs only after a clean insert. Its errors go into the same
                ' list, so one check below covers both calls.
                If errList2.Count = 0 Then
                    oLocalCmd.SQL = "Exec pfGenAcClientSocketSyncAs @AcClientSocketID#s"
                    oLocalCmd.SetParameter("AcClientSocketID", Me.txtAcClientSocketID.EditValue.ToString)
                    oLocalCmd.ExecuteNonQueryCommand(errList2)
                End If

                oLocalCmd = Nothing

                If errList2.Count > 0 Then
                    RefreshLabelStatus(String.Format("Register Client Socket ID: {0} failed. Please retry.", Me.txtAcClientSocketID.EditValue), False)
                    MessageBox.Show(String.Format("Register Client Socket ID: {0} failed." & vbCrLf & vbCrLf & errList2.Text, Me.txtAcClientSocketID.EditValue), "Register", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' The local copy is written only after both server calls succeed, so VerifyStep3
                ' passes only for a socket that was registered.
                SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(txtAcClientSocketID.Text, txtAcClientSocketDesc.Text, txtTerminalID.Text, cboAcLocation.Text.Split("@")(0).ToString, "18099", False)
                SmartClientEmbeddedDB.Instance.RefreshProperty()
                ' Now that the socket row exists, the SysSetting update in UpdatePOSSetting can
                ' run.
                UpdatePOSSetting()
                ' This success text replaces whatever status UpdatePOSSetting left on the label.
                RefreshLabelStatus(String.Format("Register Client Socket ID: {0} succeed.", Me.txtAcClientSocketID.EditValue), True)
            Catch ex As Exception
                ' After the Add the list holds at least one message, so the failure branch below
                ' is the one that runs.
                errList2.Add(ex.ToString)
                If errList2.Count > 0 Then
                    RefreshLabelStatus(String.Format("Register Client Socket ID: {0} failed. Please retry.", Me.txtAcClientSocketID.EditValue), False)
                    MessageBox.Show(String.Format("Register Client Socket ID: {0} failed." & vbCrLf & vbCrLf & errList2.Text, Me.txtAcClientSocketID.EditValue), "Register", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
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
#End Region

#Region "Final Step: Connectivity Verification"
    ''' <summary>
    ''' Performs a real login with the form's current Step 1 values.
    ''' </summary>
    Private Function VerifyStep1() As Boolean
        Return PerformLogin()
    End Function

    ''' <summary>
    ''' Tests the form's current POS values and re-creates SmartSQLClient as a side effect.
    ''' </summary>
    Private Function VerifyStep2() As Boolean
        Return TestPOSDatabaseConnection()
    End Function

    ''' <summary>
    ''' Checks only that a socket ID is stored locally; the server is not queried.
    ''' </summary>
    Private Function VerifyStep3() As Boolean
        Return SmartClientEmbeddedDB.Instance.AcClientSocketID <> String.Empty
    End Function

    ''' <summary>
    ''' Each result box is cleared to -1 and then set to index 0 for pass or 1 for fail. Steps 1 and
    ''' 2 write their own status to the label, but the summary at the end replaces it.
    ''' </summary>
    Private Sub btnVerify_Click(sender As Object, e As EventArgs) Handles btnVerify.Click
        txtStep1Result.SelectedIndex = -1
        txtStep2Result.SelectedIndex = -1
        txtStep3Result.SelectedIndex = -1

        If VerifyStep1() Then
            txtStep1Result.SelectedIndex = 0
        Else
            txtStep1Result.SelectedIndex = 1
        End If

        If VerifyStep2() Then
            txtStep2Result.SelectedIndex = 0
        Else
            txtStep2Result.SelectedIndex = 1
        End If

        If VerifyStep3() Then
            txtStep3Result.SelectedIndex = 0
        Else
            txtStep3Result.SelectedIndex = 1
        End If

        ' All three indexes must be 0 for the success message; any single failure gives the red
        ' summary.
        If txtStep1Result.SelectedIndex = 0 And txtStep2Result.SelectedIndex = 0 And txtStep3Result.SelectedIndex = 0 Then
            RefreshLabelStatus("All steps verified successfully. The data synchronization should be able to work now.", True)
        Else
            RefreshLabelStatus("Some steps verified failed. The data synchronization will not able to work until all verification pass.", False)
        End If
    End Sub

#End Region


End Class
