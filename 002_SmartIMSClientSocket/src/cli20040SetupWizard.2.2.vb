' Drives a multi-step setup wizard that connects this client to a remote service and a local SQL
' Server POS database. Step 1 is a login through PerformLogin. Step 2 builds and tests the POS
' connection string and stores it in SmartClientEmbeddedDB. Step 3 either registers a new
' AcClientSocket record on the server or restores an existing one, and also records the result in
' SmartClientEmbeddedDB. Registration reads company and location IDs from the table bound by the
' location retrieval, so that retrieval must run first. Verify re-runs all three checks and, when
' they pass, adds and fills a ClientSocketFilePath column in the POS database.
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports SmartIMSClientSocket.SmartUtilities
Imports SmartAccLibrary
Imports SmartAccLibraryClient
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class cli20040SetupWizard
    Inherits smartScreenBase

    ''' <summary>
    ''' Builds the POS connection string from the wizard's instance, database and credential
    ''' properties. The preview box, the connection test and the saved settings all use this one
    ''' builder, so they see the same string. With integrated security, the user ID and password are
    ''' left out entirely. Example: instance SRV\SQL and database POS give "Data
    ''' Source=SRV\SQL;Initial Catalog=POS;Integrated Security=True;Asynchronous Processing = True".
    ''' </summary>
    Private Function getConnectionString() As String
        Dim strConnectionString As String = String.Empty

        If IsIntegratedSecurity Then
            strConnectionString = String.Format("Data Source={0};Initial Catalog={1};Integrated Security=True;Asynchronous Processing = True",
                                            DatabaseInstanceName,
                                            DatabaseName)
        Else
            ' With SQL authentication a user ID or password holding ; = or quotes is placed in the string quoted.
            strConnectionString = String.Format("Data Source={0};Initial Catalog={1};Persist Security Info=True;User ID={2};Password={3};Asynchronous Processing = True",
                                            DatabaseInstanceName,
                                            DatabaseName,
                                            SmartLib.QuoteConnectionValue(UserName),
                                            SmartLib.QuoteConnectionValue(Password))
        End If

        Return strConnectionString
    End Function

    ''' <summary>
    ''' Maps a flag to the "Y"/"N" text used by the embedded settings store, so True becomes "Y" and
    ''' False becomes "N".
    ''' </summary>
    Private Function getYNFromBoolean(value As Boolean) As String
        If value Then Return "Y"
        Return "N"
    End Function

    ''' <summary>
    ''' Tests nothing; it only rebuilds the preview text from the current inputs, which is why every
    ''' input handler below calls it after a change.
    ''' </summary>
    Private Sub ValidateConnectionString()
        Me.txtConnectionString.EditValue = getConnectionString()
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
    ''' Re-initialises the shared SmartSQLClient instance with the current string before testing, so
    ''' that instance holds the entered values whether or not the test passes. The outcome is
    ''' reported on the status label and also returned, which lets VerifyStep2 reuse this method.
    ''' </summary>
    Private Function TestPOSDatabaseConnection() As Boolean
        Dim _IsTestDBConnectionSuccess As Boolean = False

        SmartSQLClient.ReInitInstance(getConnectionString)

        If SmartSQLClient.Instance.TestConnection Then
            Me.RefreshLabelStatus("Success to connect to POS database: " & Me.DatabaseName, True)
            _IsTestDBConnectionSuccess = True
        Else
            Me.RefreshLabelStatus("Failed to connect to POS database: " & Me.DatabaseName, False)
            _IsTestDBConnectionSuccess = False
        End If
        Return _IsTestDBConnectionSuccess
    End Function

    Private Sub btnTestPOSConnection_Click(sender As Object, e As EventArgs) Handles btnTestPOSConnection.Click
        Me.TestPOSDatabaseConnection()
    End Sub

    Private Sub btnSaveStep2Setting_Click(sender As Object, e As EventArgs) Handles btnSaveStep2Setting.Click
        ' Training-mode databases are rejected by name before the user is asked anything or
        ' anything is written. ToLower makes the match case-insensitive, so mixed-case spellings
        ' of either name are caught too.
        If Me.DatabaseName.ToLower() = "touchpostrainingmode" Or Me.DatabaseName.ToLower() = "touchfnbtrainingmode" Then
            MessageBox.Show("Not allow to setup connection to POS Training Mode database", "POS Training Mode", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.Yes Then

            ' Testing first prior to save setting
            SmartSQLClient.ReInitInstance(getConnectionString)

            ' Nothing is written unless this fresh connection test succeeds, so the store is only
            ' updated with a connection that passed at save time.
            If SmartSQLClient.Instance.TestConnection Then

                ' The writes go in a fixed order: connection details first, then both run-script
                ' flags reset to "N", then RefreshProperty, then UpdatePOSSetting. Both client
                ' socket paths below follow the same write, refresh, update order.
                SmartClientEmbeddedDB.Instance.WritePropertyPOSConnectionDetail(Me.DatabaseInstanceName, Me.DatabaseName, Me.UserName, Me.Password, getYNFromBoolean(Me.IsIntegratedSecurity), getConnectionString)
                SmartClientEmbeddedDB.Instance.WritePropertyPOSRunScript("N")
                SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "N")
                SmartClientEmbeddedDB.Instance.RefreshProperty()
                UpdatePOSSetting()
                ' The success text is shown only when the status label is not red, so a failure
                ' status already shown in red is kept.
                If lblConnectStatus.Appearance.ForeColor <> Color.Red Then
                    Me.RefreshLabelStatus("POS database connection information saved.", True)
                End If
            Else
                Me.RefreshLabelStatus("Unable to save POS database connection. Failed to connect to POS database: " & Me.DatabaseName, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the step 3 location drop-down. It logs in twice: first PerformLogin, then a direct
    ''' SmartLoginService.Login against the service rebuilt from the step 1 boxes. Only after both
    ''' logins does it query AcLocation joined with AcCompany. Any exception, such as a bad host or
    ''' port, lands in the catch with a generic status message.
    ''' </summary>
    Private Sub RetrieveLocationFromICenter()
        Dim _objErrList As New SmartAccErrMsgList

        Try
            Me.RetrieveDatabaseListing()

            If PerformLogin() Then
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", txtAcServerIPHost.Text, txtAcServerPort.Text, txtAcServerProtocol.Text), STR_SmartIMSService, True)

                ' The password is encrypted with a SmartAccSecurity built from the library's
                ' TripleDES key and IV before it reaches Login. SmartUserInfo from the same
                ' instance is passed to Login and is later read for CreateBy and EditBy during
                ' registration.
                Dim oSecurity As SmartAccLibrary.SmartAcc.Security.SmartAccSecurity = New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)

                If SmartConnectionLib.Instance.SmartLoginService.Login(Me.tbUserName.Text,
                                                                      oSecurity.Encrypt(Me.tbPassword.Text),
                                                                      Me.cbDatabase.Text,
                                                                      SmartConnectionLib.Instance.SmartUserInfo) Then
                    ' LocationAtCompany joins the two IDs with "@", so location L01 of company C01
                    ' gives "L01@C01". It serves as both display text and value. The separate ID
                    ' columns stay in each bound row for RegisterClientSocket to read.
                    Dim _dtbDataTable As DataTable = New SmartCommand("Select a.AcLocationID, a.AcLocationDesc, a.AcCompanyID, b.AcCompanyName, a.AcLocationID + '@' + a.AcCompanyID As LocationAtCompany From AcLocation a JOIN AcCompany b ON a.AcCompanyID = b.AcCompanyID").ExecuteDataTable(_objErrList)

                    ' Query errors are collected in the list rather than thrown, so the list count
                    ' decides success; on failure, the list text is shown in the message box.
                    If _objErrList.Count = 0 Then
                        Me.RefreshLabelStatus("Location list retrieved. Please choose your desired location for database synchronization.", True)
                        Me.cboAcLocation.Properties.DataSource = _dtbDataTable
                        Me.cboAcLocation.Properties.DisplayMember = "LocationAtCompany"
                        Me.cboAcLocation.Properties.ValueMember = "LocationAtCompany"
                    Else
                        Me.RefreshLabelStatus("Unable to retrieve location list from DynaMod database. Please try again.", False)
                        MessageBox.Show(String.Format("Unable to retrieve location list from DynaMod database. Please try again.{0}{0}{1}", ControlChars.NewLine, _objErrList.Text), "Retrieve Location List", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    Me.RefreshLabelStatus("Failed to login. Please try again.", False)
                End If
            Else
                Me.RefreshLabelStatus("Failed to login. Please try again.", False)
            End If
        Catch _ex As Exception
            Me.RefreshLabelStatus("Unable to retrieve location list from DynaMod database. Please ensure you'd input correct information in Step 1.", False)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the inputs, checks the ID is unused on the server, inserts the AcClientSocket row
    ''' and runs pfGenAcClientSocketSyncAs for it. Only after both server steps succeed does it
    ''' record the registration in the embedded store. Each failed check focuses its field and
    ''' returns, so the confirmation prompt appears only after every check has passed.
    ''' </summary>
    Private Sub RegisterClientSocket()


        If txtAcClientSocketID.Text = String.Empty Then
            MessageBox.Show(String.Format("Please input for Client Socket ID."), "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtAcClientSocketID.Focus()
            Return
        End If

        If txtTerminalID.Text = String.Empty Then
            MessageBox.Show(String.Format("Please input for Terminal ID of Client Socket ID."), "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtTerminalID.Focus()
            Return
        End If

        ' Unlike the two retrieve methods, this method does not reset the service connection
        ' before querying.
        If Not PerformLogin() Then
            Me.RefreshLabelStatus("Failed to login. Please try again.", False)
            Return
        End If

        Dim _ErrList As New SmartAccErrMsgList
        Try

            ' Parameter markers carry a type suffix: #s for text and #n for numbers, as used
            ' below. Any returned row means the ID is already taken, and registration stops.
            Dim _command As New SmartCommand("Select 1 As Record From AcClientSocket Where AcClientSocketID = @AcClientSocketID#s")
            _command.SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
            If _command.ExecuteDataTable(_ErrList).Rows.Count > 0 Then
                MessageBox.Show(String.Format("Client Socket ID: {0} already exists. Please use another ID.", txtAcClientSocketID.EditValue), "Register", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        Catch _ex As Exception
            ' A failed duplicate check also stops registration, so no insert is attempted without
            ' the check having run.
            _ErrList.Add(_ex.ToString)
            MessageBox.Show(_ErrList.Text, "Check Client Socket ID Is Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' The combo's placeholder text counts as no selection.
        If cboAcLocation.Text = "[Please choose a client socket location]" Then
            MessageBox.Show(String.Format("Please input for Client Socket Location ID."), "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            cboAcLocation.Focus()
            Return
        End If

        If MessageBox.Show("Register Client Socket?", "Register", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim _ErrList2 As New SmartAccErrMsgList

            Try
                ' The selected row comes from the table bound by RetrieveLocationFromICenter, so
                ' its AcCompanyID and AcLocationID columns exist only after locations have been
                ' retrieved.
                Dim _DataRowView As DataRowView = Me.cboAcLocation.GetSelectedDataRow
                ' A new socket starts active, with auto-run off, a 30-minute auto-run interval, no
                ' fresh download and remote access off. Its parent server is localhost on the
                ' local client socket port. Stamp starts at 0, and both dates come from the
                ' server's GetDate().
                Dim _StrSQL As String = "Insert Into AcClientSocket(AcClientSocketID, AcClientSocketDesc, AcCompanyID, AcLocationID, TerminalID, IsAutoRun, AutoRunInMinute, IsFreshDownloadAll, IsActive, IsEnabledRemote, ParentServerIP, ParentServerPort, ParentDatabaseName, " & _
                                        "CreateBy, CreateDate, EditBy, EditDate, Stamp) VALUES(@AcClientSocketID#s, @AcClientSocketDesc#s, @AcCompanyID#s, @AcLocationID#s, @TerminalID#s, @IsAutoRun#s, @AutoRunInMinute#n, @IsFreshDownloadAll#s, @IsActive#s, @IsEnabledRemote#s, @ParentServerIP#s, @ParentServerPort#n, @ParentDatabaseName#s, " & _
                                        " @CreateBy#s, GetDate(), @EditBy#s, GetDate(), 0)"

                Dim _MyCmd As New SmartCommand(_StrSQL)
                _MyCmd.SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
                ' The description is set to the same text as the ID.
                _MyCmd.SetParameter("AcClientSocketDesc", txtAcClientSocketID.EditValue.ToString)

                _MyCmd.SetParameter("AcCompanyID", _DataRowView("AcCompanyID").ToString)
                _MyCmd.SetParameter("AcLocationID", _DataRowView("AcLocationID").ToString)
                _MyCmd.SetParameter("TerminalID", txtTerminalID.EditValue.ToString)
                _MyCmd.SetParameter("IsAutoRun", "N")
                _MyCmd.SetParameter("AutoRunInMinute", 30)
                _MyCmd.SetParameter("IsFreshDownloadAll", "N")
                _MyCmd.SetParameter("IsActive", "Y")
                _MyCmd.SetParameter("IsEnabledRemote", "N")

                _MyCmd.SetParameter("ParentServerIP", "localhost")
                _MyCmd.SetParameter("ParentServerPort", SmartClientEmbeddedDB.Instance.ClientSocketPort)
                _MyCmd.SetParameter("ParentDatabaseName", "TouchPOS")
                _MyCmd.SetParameter("CreateBy", SmartConnectionLib.Instance.SmartUserInfo.UserID)
                _MyCmd.SetParameter("EditBy", SmartConnectionLib.Instance.SmartUserInfo.UserID)
                _MyCmd.ExecuteNonQueryCommand(_ErrList2)
                ' Errors are collected rather than thrown, so each step throws on its own to reach
                ' the catch. The procedure call reuses the same command and the same error list,
                ' so it runs only when the insert left the list empty.
                If _ErrList2.Count > 0 Then Throw New Exception("Insert into AcClientSocket failed.")

                _MyCmd.SQL = "Exec pfGenAcClientSocketSyncAs @AcClientSocketID#s"
                _MyCmd.SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
                _MyCmd.ExecuteNonQueryCommand(_ErrList2)
                If _ErrList2.Count > 0 Then Throw New Exception("pfGenAcClientSocketSyncAs failed.")

                ' The local store is written only after both server steps have succeeded. The
                ' final argument here is False, while the restore path passes True.
                SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(txtAcClientSocketID.Text, txtAcClientSocketID.Text, txtTerminalID.Text, _DataRowView("AcLocationID").ToString, SmartClientEmbeddedDB.Instance.ClientSocketPort, False)
                SmartClientEmbeddedDB.Instance.RefreshProperty()
                UpdatePOSSetting()
                Me.RefreshLabelStatus(String.Format("Register Client Socket ID: {0} succeed.", txtAcClientSocketID.EditValue), True)

            Catch _ex As Exception
                _ErrList2.Add(_ex.ToString)
                If _ErrList2.Count > 0 Then
                    Me.RefreshLabelStatus(String.Format("Register Client Socket ID: {0} failed. Please retry.", txtAcClientSocketID.EditValue), False)
                    MessageBox.Show(String.Format("Register Client Socket ID: {0} failed." & vbCrLf & vbCrLf & _ErrList2.Text, txtAcClientSocketID.EditValue), "Register", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Restores a socket that already exists on the server instead of creating one. It uses the
    ''' same two-stage login as the location retrieval, then lists every AcClientSocket with its
    ''' location description. The user picks one in cli20041ClientSocketList, and the pick is copied
    ''' into the embedded store and the step 3 boxes.
    ''' </summary>
    Private Sub RetrieveClientSocketFromICenter()
        Dim _objErrList As New SmartAccErrMsgList

        Try
            Me.RetrieveDatabaseListing()

            If PerformLogin() Then
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", Me.txtAcServerIPHost.Text, Me.txtAcServerPort.Text, Me.txtAcServerProtocol.Text), STR_SmartIMSService, True)
                Dim oSecurity As SmartAccLibrary.SmartAcc.Security.SmartAccSecurity = New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)
                If SmartConnectionLib.Instance.SmartLoginService.Login(Me.tbUserName.Text,
                                                                      oSecurity.Encrypt(Me.tbPassword.Text),
                                                                      Me.cbDatabase.Text,
                                                                      SmartConnectionLib.Instance.SmartUserInfo) Then
                    Dim _dtbDataTable As DataTable = New SmartCommand("Select a.AcClientSocketID, a.AcLocationID, b.AcLocationDesc, a.TerminalID From AcClientSocket a Join AcLocation b On a.AcLocationID = b.AcLocationID").ExecuteDataTable(_objErrList)

                    If _objErrList.Count > 0 Then
                        MessageBox.Show(String.Format("Failed to retrieve client socket list, please try again.{0}{0}{1}", ControlChars.NewLine, _objErrList.Text), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        ' An empty result is reported separately from a query error, so the two
                        ' cases get different messages.
                        If _dtbDataTable.Rows.Count = 0 Then
                            MessageBox.Show("No record found.", "Empty Record", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            ' The Using block disposes the dialog only after its ClientSocketID,
                            ' TerminalNo and LocationID have been read. An empty ClientSocketID
                            ' means nothing was picked, and nothing is written.
                            Using _cli20041ClientSocketList As New cli20041ClientSocketList
                                _cli20041ClientSocketList.grdList.DataSource = _dtbDataTable
                                _cli20041ClientSocketList.ShowDialog()

                                If _cli20041ClientSocketList.ClientSocketID <> String.Empty Then
                                    ' Unlike RegisterClientSocket, the port argument here is the
                                    ' fixed text "18099" rather than the embedded store's
                                    ' ClientSocketPort, and the final argument is True.
                                    SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(_cli20041ClientSocketList.ClientSocketID, _cli20041ClientSocketList.ClientSocketID, _cli20041ClientSocketList.TerminalNo, _cli20041ClientSocketList.LocationID, "18099", True)
                                    SmartClientEmbeddedDB.Instance.RefreshProperty()
                                    Me.txtAcClientSocketID.Text = _cli20041ClientSocketList.ClientSocketID
                                    Me.txtTerminalID.Text = _cli20041ClientSocketList.TerminalNo
                                    UpdatePOSSetting()
                                    Me.RefreshLabelStatus(String.Format("Restore Client Socket ID: {0} succeed.", _cli20041ClientSocketList.ClientSocketID), True)
                                End If
                            End Using
                        End If 'End If _dtbDataTable.Rows.Count = 0 Then

                    End If
                Else
                    Me.RefreshLabelStatus("Failed to login. Please try again.", False)
                End If
            Else
                Me.RefreshLabelStatus("Failed to login. Please try again.", False)
            End If
        Catch _ex As Exception
            Me.RefreshLabelStatus("Unable to retrieve client socket list from DynaMod database. Please ensure you'd input correct information in Step 1.", False)
        End Try
    End Sub

    Private Sub btnRetrieveLocationFromICenter_Click(sender As Object, e As EventArgs) Handles btnRetrieveLocationFromICenter.Click
        ' DoSave_Step1_And_Step2_Info runs before the login and location query.
        DoSave_Step1_And_Step2_Info()
        Me.RetrieveLocationFromICenter()
    End Sub

    Private Sub btnSaveStep3Setting_Click(sender As Object, e As EventArgs) Handles btnSaveStep3Setting.Click
        Me.RegisterClientSocket()
    End Sub

    Private Sub btnSaveStep3Retrieve_Click(sender As Object, e As EventArgs) Handles btnSaveStep3Retrieve.Click
        ' Restore is gated by cli20042PasswordInput. Only an exact match with the fixed literal
        ' proceeds; any other entry, including an empty one, shows an error.
        Using _cli20042PasswordInput As New cli20042PasswordInput
            _cli20042PasswordInput.ShowDialog()

            If _cli20042PasswordInput.Password = "53307082" Then
                DoSave_Step1_And_Step2_Info()
                RetrieveClientSocketFromICenter()
            Else
                MessageBox.Show("Incorrect password.", "Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Each VerifyStep function re-runs its check live rather than reading a saved result. Step 1
    ''' logs in again, and step 2 tests the connection again, which also rewrites the status label.
    ''' </summary>
    Private Function VerifyStep1() As Boolean
        Return PerformLogin()
    End Function

    Private Function VerifyStep2() As Boolean
        Return Me.TestPOSDatabaseConnection
    End Function

    ''' <summary>
    ''' Step 3 passes once the embedded store holds a non-empty client socket ID, which both the
    ''' register and restore paths write.
    ''' </summary>
    Private Function VerifyStep3() As Boolean
        Return (SmartClientEmbeddedDB.Instance.AcClientSocketID <> String.Empty)
    End Function

    Private Sub btnVerify_Click(sender As Object, e As EventArgs) Handles btnVerify.Click
        ' All three results are cleared to -1 first, then set to 0 for pass or 1 for fail. Each
        ' check runs even if an earlier one failed, and the closing branch reads the three
        ' indices.
        Me.txtStep1Result.SelectedIndex = -1
        Me.txtStep2Result.SelectedIndex = -1
        Me.txtStep3Result.SelectedIndex = -1

        If VerifyStep1() Then
            Me.txtStep1Result.SelectedIndex = 0
        Else
            Me.txtStep1Result.SelectedIndex = 1
        End If

        If VerifyStep2() Then
            Me.txtStep2Result.SelectedIndex = 0
        Else
            Me.txtStep2Result.SelectedIndex = 1
        End If

        If VerifyStep3() Then
            Me.txtStep3Result.SelectedIndex = 0
        Else
            Me.txtStep3Result.SelectedIndex = 1
        End If

        ' show the verification information
        If Me.txtStep1Result.SelectedIndex = 0 And Me.txtStep2Result.SelectedIndex = 0 And Me.txtStep3Result.SelectedIndex = 0 Then
            Me.RefreshLabelStatus("All steps verified successfully. The data synchronization should be able to work now.", True)

            ' ============================================================================
            ' Patch for GetGPRS feature: Add ClientSocketFilePath column to SysSetting
            ' ============================================================================
            Try
                Dim sb As New StringBuilder
                ' IF NOT EXISTS against sys.columns makes the column addition idempotent, so
                ' pressing Verify again does not fail on a column that already exists.
                sb.AppendLine("IF NOT EXISTS (SELECT * FROM sys.columns WHERE Name = N'ClientSocketFilePath' AND Object_ID = Object_ID(N'SysSetting')) BEGIN")
                sb.AppendLine("ALTER TABLE SysSetting ADD ClientSocketFilePath NVARCHAR(200) NULL")
                sb.AppendLine("END")

                Dim _updateCmd As New SmartSQLClientCommand(sb.ToString)

                _updateCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                ' A failure here is shown but does not stop the update below.
                MessageBox.Show("Error updating database: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            '' ============================================================================

            ' ============================================================================
            'Patch for update ClientSocketFilePath into client db to support GetGPRS
            ' ============================================================================
            If Not String.IsNullOrEmpty(txtAcClientSocketID.Text) Then

                ' The UPDATE has no WHERE clause, so every SysSetting row receives the full path
                ' of the running executable. It runs only when the client socket ID box is
                ' non-empty, and any failure is read from the error list.
                Dim cmd As SmartSQLClientCommand = New SmartSQLClientCommand("UPDATE SysSetting SET ClientSocketFilePath=@ClientSocketFilePath#s")
                cmd.SetParameter("ClientSocketFilePath", Application.ExecutablePath)
                Dim ErrList As SmartAccErrMsgList = New SmartAccErrMsgList
                cmd.ExecuteNonQueryCommand(ErrList)


                If ErrList.Count > 0 Then
                    MessageBox.Show(String.Format("Update column (ClientSocketFilePath) to POS Database Setting unsuccessfully"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

            End If

            ' End ClientSocketFilePath update
            ' ============================================================================

        Else
            Me.RefreshLabelStatus("Some steps verified failed. The data synchronization will not able to work until all verification pass.", False)
        End If
    End Sub

    Private Sub cboSQLServerInstanceName_EditValueChanged(sender As Object, e As EventArgs) Handles cboSQLServerInstanceName.EditValueChanged
        ValidateConnectionString()
    End Sub

    Private Sub cboDatabaseName_EditValueChanged(sender As Object, e As EventArgs) Handles cboDatabaseName.EditValueChanged
        ValidateConnectionString()
    End Sub

    Private Sub cboSQLServerInstanceName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles cboSQLServerInstanceName.ButtonClick
        ' The server list is enumerated only while tableServers is empty, so the lookup runs at
        ' most once while it keeps returning rows. Entries are "server" or "server\instance"; for
        ' example, server PC1 with instance SQLEXPRESS gives "PC1\SQLEXPRESS". The Finally puts
        ' the stored instance name back over the "Retrieving" placeholder. There is no Catch, so
        ' an enumeration error still propagates after that.
        If Me.tableServers.Rows.Count = 0 Then
            Try
                cboSQLServerInstanceName.EditValue = "Retrieving...please wait."
                Me.tableServers = servers.GetDataSources()
                Dim instances = New List(Of String)()
                For Each row As DataRow In Me.tableServers.Rows
                    If String.IsNullOrEmpty(row("InstanceName").ToString) Then
                        instances.Add(row("ServerName").ToString)
                    Else
                        instances.Add(row("ServerName") & "\" & row("InstanceName"))
                    End If
                Next
                Me.cboSQLServerInstanceName.Properties.Items.AddRange(instances)
            Finally
                cboSQLServerInstanceName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseInstance
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Lists databases by querying sys.databases in master with Windows authentication, whatever
    ''' the integrated-security checkbox says. The list is fetched only while the combo is empty, so
    ''' it reflects the server selected at that first fetch. Errors are shown, and the Finally puts
    ''' the stored database name back over the placeholder.
    ''' </summary>
    Private Sub cboDatabaseName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles cboDatabaseName.ButtonClick
        Dim items As List(Of String) = New List(Of String)()
        If Me.cboSQLServerInstanceName.Text = "" Then
            MessageBox.Show("You must select a server.", "Retrieve Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim ServerName As String = Me.cboSQLServerInstanceName.Text
        Dim sConnectionString As String = "Data Source=" & ServerName & " ;Integrated Security=True;Initial Catalog=master"
        Dim sCommand As String
        If Me.cboDatabaseName.Properties.Items.Count = 0 Then
            Try
                cboDatabaseName.EditValue = "Retrieving...please wait."
                Using dbConnectioin = New SqlConnection(sConnectionString)
                    dbConnectioin.Open()
                    sCommand = "select name from sys.databases;"
                    Dim sqlcommand = New SqlCommand(sCommand, dbConnectioin)
                    Dim reader As SqlDataReader = sqlcommand.ExecuteReader()
                    While reader.Read()
                        items.Add(reader(0).ToString)
                    End While
                    Me.cboDatabaseName.Properties.Items.AddRange(items)
                End Using
            Catch ex As Exception
                MessageBox.Show("Unable to retrieve database list: " & ex.Message, "Retrieve Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                cboDatabaseName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseName
            End Try
        End If
    End Sub

    Private Sub LoadData()

        ' The connection file sits beside the executable and is named after the assembly;
        ' directory D and assembly A give "D\A.daConnections". Both tables are cleared before rows
        ' are imported, so reloading replaces the rows rather than appending. ImportRow copies
        ' each row into this form's dataset.
        Dim FItems As New SmartDaConnection(String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, ".daConnections"))
        Me.dsMaster.Tables("ConnectionMaster").Rows.Clear()
        Me.dsMaster.Tables("ConnectionDetail").Rows.Clear()
        For Each rowItem As DataRow In FItems.DtMaster.Rows
            Me.dsMaster.Tables("ConnectionMaster").ImportRow(rowItem)
        Next
        For Each rowItem As DataRow In FItems.DtConnection.Rows
            Me.dsMaster.Tables("ConnectionDetail").ImportRow(rowItem)
        Next

        Me.txtClientSocketPort.Text = SmartClientEmbeddedDB.Instance.ClientSocketPort
    End Sub

    ''' <summary>
    ''' Has no Handles clause. It opens a dialog seeded with the ConnectionString cell of the
    ''' focused row in the grid's focused view. The built string is written back only when the
    ''' dialog returns OK.
    ''' </summary>
    Private Sub OnRepositoryItemButtonEdit_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)

        Dim gridView1 As DevExpress.XtraGrid.Views.Grid.GridView = CType(Me.grdMaster.FocusedView, DevExpress.XtraGrid.Views.Grid.GridView)
        Dim cellValue As String = gridView1.GetFocusedRowCellValue("ConnectionString").ToString()
        Using cliDialog As New SmartServerSocketROConnectionDialog(cellValue)
            If cliDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                gridView1.SetFocusedRowCellValue("ConnectionString", cliDialog.buildConnectionString())
            End If
        End Using
    End Sub

    ''' <summary>
    ''' New grid rows start as MSSQL connections described as "New Connection", with Default stored
    ''' as the text "False".
    ''' </summary>
    Private Sub gvMaster_InitNewRow(sender As Object, e As DevExpress.XtraGrid.Views.Grid.InitNewRowEventArgs) Handles gvMaster.InitNewRow

        Dim gridView1 As DevExpress.XtraGrid.Views.Grid.GridView = CType(Me.grdMaster.FocusedView, DevExpress.XtraGrid.Views.Grid.GridView)
        gridView1.SetFocusedRowCellValue("Default", "False")
        gridView1.SetFocusedRowCellValue("ConnectionType", "MSSQL")
        gridView1.SetFocusedRowCellValue("Description", "New Connection")

    End Sub

End Class
