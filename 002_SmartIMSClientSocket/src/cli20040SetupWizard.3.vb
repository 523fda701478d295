' Runs the later steps of a setup wizard that links this client socket to a central server and a
' local POS database. The retrieve paths log in, point SmartConnectionLib at the server and load
' location or client socket rows. Registration or restore then records the ID, terminal and
' location in SmartClientEmbeddedDB and calls UpdatePOSSetting. Step 1 and Step 2 settings are
' saved before each retrieve, so the server and POS connections reflect the current screen values.
' Verification checks all three steps, and connection settings are kept in dsMaster and written
' back as XML.
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports System.IO
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid


Partial Public Class cli20040SetupWizard
    Inherits smartScreenBase

    ''' <summary>
    ''' Fills cboAcLocation with every location joined to its company. RetrieveDatabaseListing and
    ''' PerformLogin run first. The service connection is then rebuilt from the Step 1 fields and a
    ''' second login is made through SmartLoginService. That login passes SmartUserInfo, which
    ''' registration later reads for CreateBy and EditBy.
    ''' </summary>
    Private Sub RetrieveLocationFromICenter()
        Dim m_SQLMsg As New SmartAccLibrary.SmartAccErrMsgList
        Try
            RetrieveDatabaseListing()
            If PerformLogin() Then
                Dim serviceName As String = STR_SmartIMSService
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", txtAcServerIPHost.Text, txtAcServerPort.Text, txtAcServerProtocol.Text), serviceName, True)
                ' The password is encrypted with the library's Triple DES key and IV before it is
                ' sent. The user name and database go as plain text.
                Dim s As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)
                If SmartConnectionLib.Instance().SmartLoginService.Login(tbUserName.Text, s.Encrypt(tbPassword.Text), cbDatabase.Text, SmartConnectionLib.Instance().SmartUserInfo) Then
                    Dim dt As DataTable
                    ' LocationAtCompany joins the two IDs with '@', so location L01 of company C01
                    ' becomes L01@C01. It is a single string that is unique across companies even
                    ' when location IDs repeat.
                    Dim sc As New SmartCommand("Select a.AcLocationID, a.AcLocationDesc, a.AcCompanyID, b.AcCompanyName, a.AcLocationID + '@' + a.AcCompanyID As LocationAtCompany From AcLocation a JOIN AcCompany b ON a.AcCompanyID = b.AcCompanyID")
                    dt = sc.ExecuteDataTable(m_SQLMsg)
                    ' Failures are collected in m_SQLMsg instead of being thrown, so an empty list
                    ' is the success test.
                    If m_SQLMsg.Count = 0 Then
                        RefreshLabelStatus("Location list retrieved. Please choose your desired location for database synchronization.", True)
                        cboAcLocation.Properties.DataSource = dt
                        cboAcLocation.Properties.DisplayMember = "LocationAtCompany"
                        ' Display and value both use the composite string. RegisterClientSocket
                        ' gets the separate company and location IDs from the selected row, not
                        ' from this value.
                        cboAcLocation.Properties.ValueMember = "LocationAtCompany"
                    Else
                        RefreshLabelStatus("Unable to retrieve location list from GalsaRo database. Please try again.", False)
                        MessageBox.Show(String.Format("Unable to retrieve location list from GalsaRo database. Please try again.{0}{0}{1}", vbCrLf, m_SQLMsg.Text), "Retrieve Location List", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    RefreshLabelStatus("Failed to login. Please try again.", False)
                End If
            Else
                RefreshLabelStatus("Failed to login. Please try again.", False)
            End If
        Catch ex As Exception
            ' Any exception, including a bad host or port in the service address, ends here with
            ' only a status message. The exception text is not shown.
            RefreshLabelStatus("Unable to retrieve location list from GalsaRo database. Please ensure you'd input correct information in Step 1.", False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new AcClientSocket row on the server and then stores the same registration
    ''' locally. Checks run in this order, and each one stops the method: both text fields are
    ''' filled in, login succeeds, the ID is not already on the server, a location is chosen, and
    ''' the user confirms. Nothing is written until every check passes.
    ''' </summary>
    Private Sub RegisterClientSocket()
        If txtAcClientSocketID.Text = String.Empty Then
            MessageBox.Show("Please input for Client Socket ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtAcClientSocketID.Focus()
            Exit Sub
        End If
        If txtTerminalID.Text = String.Empty Then
            MessageBox.Show("Please input for Terminal ID of Client Socket ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtTerminalID.Focus()
            Exit Sub
        End If
        If Not PerformLogin() Then
            RefreshLabelStatus("Failed to login. Please try again.", False)
            Exit Sub
        End If
        Dim m_SQLMsg As New SmartAccLibrary.SmartAccErrMsgList
        Try
            ' Only the existence of a row matters here, so the query returns the constant 1 rather
            ' than any columns.
            Dim sc As New SmartCommand("Select 1 As Record From AcClientSocket Where AcClientSocketID = @AcClientSocketID#s")
            sc.SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
            Dim dt As DataTable = sc.ExecuteDataTable(m_SQLMsg)
            ' A query error is reported separately from a duplicate ID, so a failed lookup is
            ' never taken to mean the ID is free.
            If m_SQLMsg.Count > 0 Then
                MessageBox.Show(m_SQLMsg.Text, "Check Client Socket ID Is Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If dt.Rows.Count > 0 Then
                MessageBox.Show(String.Format("Client Socket ID: {0} already exists. Please use another ID.", txtAcClientSocketID.EditValue), "Register", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        Catch ex As Exception
            m_SQLMsg.Add(ex.ToString)
            MessageBox.Show(m_SQLMsg.Text, "Check Client Socket ID Is Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' Comparing against the placeholder text stops GetSelectedDataRow below from returning no
        ' row when nothing was picked.
        If cboAcLocation.Text = "[Please choose a client socket location]" Then
            MessageBox.Show("Please input for Client Socket Location ID.", "Register", MessageBoxButtons.OK, MessageBoxIcon.Error)
            cboAcLocation.Focus()
            Exit Sub
        End If

        If MessageBox.Show("Register Client Socket?", "Register", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            'Register client socket to i-Center Server
            Dim m_SQLMsgServer As New SmartAccLibrary.SmartAccErrMsgList
            Try
                ' dv is the row bound to the chosen LocationAtCompany value. Its AcCompanyID and
                ' AcLocationID columns fill the insert and the local record.
                Dim dv As DataRowView = cboAcLocation.GetSelectedDataRow()
                Dim sqlInsertClientSocketToServer As String = "Insert Into AcClientSocket(AcClientSocketID, AcClientSocketDesc, AcCompanyID, AcLocationID, TerminalID, IsAutoRun, AutoRunInMinute, IsFreshDownloadAll, IsActive, IsEnabledRemote, ParentServerIP, ParentServerPort, ParentDatabaseName, CreateBy, CreateDate, EditBy, EditDate, Stamp) VALUES(@AcClientSocketID#s, @AcClientSocketDesc#s, @AcCompanyID#s, @AcLocationID#s, @TerminalID#s, @IsAutoRun#s, @AutoRunInMinute#n, @IsFreshDownloadAll#s, @IsActive#s, @IsEnabledRemote#s, @ParentServerIP#s, @ParentServerPort#n, @ParentDatabaseName#s,  @CreateBy#s, GetDate(), @EditBy#s, GetDate(), 0)"
                Dim scClientSocketToServer As New SmartCommand(sqlInsertClientSocketToServer)
                With scClientSocketToServer
                    .SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
                    ' The description is set to the ID itself, since the screen has no description
                    ' field.
                    .SetParameter("AcClientSocketDesc", txtAcClientSocketID.EditValue.ToString)
                    .SetParameter("AcCompanyID", dv("AcCompanyID").ToString())
                    .SetParameter("AcLocationID", dv("AcLocationID").ToString())
                    .SetParameter("TerminalID", txtTerminalID.EditValue.ToString)
                    ' New sockets start with fixed settings: auto run off with a 30 minute
                    ' interval, no fresh full download, active, and remote off. The parent port is
                    ' the embedded database's current client socket port.
                    .SetParameter("IsAutoRun", "N")
                    .SetParameter("AutoRunInMinute", 30)
                    .SetParameter("IsFreshDownloadAll", "N")
                    .SetParameter("IsActive", "Y")
                    .SetParameter("IsEnabledRemote", "N")
                    .SetParameter("ParentServerIP", "localhost")
                    .SetParameter("ParentServerPort", SmartClientEmbeddedDB.Instance().ClientSocketPort)
                    .SetParameter("ParentDatabaseName", "TouchPOS")
                    .SetParameter("CreateBy", SmartConnectionLib.Instance().SmartUserInfo.UserID)
                    .SetParameter("EditBy", SmartConnectionLib.Instance().SmartUserInfo.UserID)
                    .ExecuteNonQueryCommand(m_SQLMsgServer)
                    'Update Sync Status AcClientSocket
                    .SQL = "Exec pfGenAcClientSocketSyncAs @AcClientSocketID#s"
                    .SetParameter("AcClientSocketID", txtAcClientSocketID.EditValue.ToString)
                    .ExecuteNonQueryCommand(m_SQLMsgServer)
                End With
                ' When the server insert or the sync procedure fails, the method exits before the
                ' embedded database is changed. Local state then never claims a registration the
                ' server lacks.
                If m_SQLMsgServer.Count > 0 Then
                    RefreshLabelStatus(String.Format("Register Client Socket ID: {0} failed. Please retry.", txtAcClientSocketID.EditValue), False)
                    MessageBox.Show(String.Format("Register Client Socket ID: {0} failed." & vbCrLf & vbCrLf & m_SQLMsgServer.Text, txtAcClientSocketID.EditValue), "Register", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                'Insert to embedded database
                SmartClientEmbeddedDB.Instance().WritePropertyClientSocketRegistrationDetail(txtAcClientSocketID.Text, txtAcClientSocketID.Text, txtTerminalID.Text, dv("AcLocationID").ToString(), SmartClientEmbeddedDB.Instance().ClientSocketPort.ToString(), False)
                SmartClientEmbeddedDB.Instance().RefreshProperty()
                UpdatePOSSetting()
                RefreshLabelStatus(String.Format("Register Client Socket ID: {0} succeed.", txtAcClientSocketID.EditValue), True)

            Catch ex As Exception
                m_SQLMsgServer.Add(ex.ToString())
                ' The Add just above always makes this count positive, so the failure message is
                ' always shown for an exception.
                If m_SQLMsgServer.Count > 0 Then
                    RefreshLabelStatus(String.Format("Register Client Socket ID: {0} failed. Please retry.", txtAcClientSocketID.EditValue), False)
                    MessageBox.Show(String.Format("Register Client Socket ID: {0} failed." & vbCrLf & vbCrLf & m_SQLMsgServer.Text, txtAcClientSocketID.EditValue), "Register", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Restores an existing registration instead of creating one. After the same double login as
    ''' the location retrieve, every server client socket with its location is listed. The row
    ''' picked in cli20041ClientSocketList is copied into the embedded database and the Step 3
    ''' fields.
    ''' </summary>
    Private Sub RetrieveClientSocketFromICenter()
        Dim m_SQLMsg As New SmartAccLibrary.SmartAccErrMsgList
        Dim dt As DataTable
        Try
            RetrieveDatabaseListing()
            If PerformLogin() Then
                Dim serviceName As String = STR_SmartIMSService
                SmartConnectionLib.ResetInstance(String.Format("{2}://{0}:{1}/bin", txtAcServerIPHost.Text, txtAcServerPort.Text, txtAcServerProtocol.Text), serviceName, True)
                Dim s As New SmartAccLibrary.SmartAcc.Security.SmartAccSecurity(SmartAccLibrary.SmartAccSecureKey.SmartTripleDesKey, SmartAccLibrary.SmartAccSecureKey.SmartTripleDesIV)
                If SmartConnectionLib.Instance().SmartLoginService.Login(tbUserName.Text, s.Encrypt(tbPassword.Text), cbDatabase.Text, SmartConnectionLib.Instance().SmartUserInfo) Then
                    Dim sc As New SmartCommand("Select a.AcClientSocketID, a.AcLocationID, b.AcLocationDesc, a.TerminalID From AcClientSocket a Join AcLocation b On a.AcLocationID = b.AcLocationID")
                    dt = sc.ExecuteDataTable(m_SQLMsg)
                    If m_SQLMsg.Count > 0 Then
                        MessageBox.Show(String.Format("Failed to retrieve client socket list, please try again.{0}{0}{1}", vbCrLf, m_SQLMsg.Text), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    ' An empty result shows its own message and returns before the picker opens,
                    ' so the picker never appears with no rows.
                    If dt.Rows.Count = 0 Then
                        MessageBox.Show("No record found.", "Empty Record", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    Using frm As New cli20041ClientSocketList()
                        frm.grdList.DataSource = dt
                        frm.ShowDialog()

                        ' An empty ClientSocketID means the dialog closed without a choice, and
                        ' nothing is written.
                        If frm.ClientSocketID <> String.Empty Then
                            ' The port argument is the fixed string "18099", not the configured
                            ' ClientSocketPort used by registration. The final flag is True.
                            SmartClientEmbeddedDB.Instance().WritePropertyClientSocketRegistrationDetail(frm.ClientSocketID, frm.ClientSocketID, frm.TerminalNo, frm.LocationID, "18099", True)
                            SmartClientEmbeddedDB.Instance().RefreshProperty()
                            txtAcClientSocketID.Text = frm.ClientSocketID
                            txtTerminalID.Text = frm.TerminalNo
                            UpdatePOSSetting()
                            RefreshLabelStatus(String.Format("Restore Client Socket ID: {0} succeed.", frm.ClientSocketID), True)
                        End If
                    End Using
                Else
                    RefreshLabelStatus("Failed to login. Please try again.", False)
                End If
            Else
                RefreshLabelStatus("Failed to login. Please try again.", False)
            End If
        Catch ex As Exception
            RefreshLabelStatus("Unable to retrieve client socket list from GalsaRo database. Please ensure you'd input correct information in Step 1.", False)
        End Try
    End Sub

    Private Sub btnRetrieveLocationFromICenter_Click(sender As Object, e As EventArgs) Handles btnRetrieveLocationFromICenter.Click
        'Save Step 1 and Step 2 info
        DoSave_Step1_And_Step2_Info()
        RetrieveLocationFromICenter()
    End Sub

    Private Sub btnSaveStep3Setting_Click(sender As Object, e As EventArgs) Handles btnSaveStep3Setting.Click
        RegisterClientSocket()
    End Sub

    Private Sub btnSaveStep3Retrieve_Click(sender As Object, e As EventArgs) Handles btnSaveStep3Retrieve.Click
        ' The restore-by-retrieve path is gated behind a password dialog. The button itself is
        ' also hidden until Ctrl+P is pressed.
        Using frm As New cli20042PasswordInput
            frm.ShowDialog()
            If frm.Password = "<SUPPORT_PASSWORD>" Then
                'Save Step 1 and Step 2 info
                DoSave_Step1_And_Step2_Info()
                RetrieveClientSocketFromICenter()
            Else
                MessageBox.Show("Incorrect password.", "Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Using
    End Sub

    Private Function VerifyStep1() As Boolean
        Return Me.PerformLogin()
    End Function

    Private Function VerifyStep2() As Boolean
        Return Me.TestPOSDatabaseConnection()
    End Function

    Private Function VerifyStep3() As Boolean
        ' Step 3 counts as done once the embedded database holds any non-empty client socket ID,
        ' whether it came from registration or restore.
        Return SmartClientEmbeddedDB.Instance().AcClientSocketID <> String.Empty
    End Function

    Private Sub btnVerify_Click(sender As Object, e As EventArgs) Handles btnVerify.Click
        ' Clearing all three results first keeps an earlier pass from showing while the new checks
        ' run. Each step then lands on index 0 for pass or 1 for fail.
        txtStep1Result.SelectedIndex = -1
        txtStep2Result.SelectedIndex = -1
        txtStep3Result.SelectedIndex = -1

        'Verify Step 1
        If Me.VerifyStep1 Then
            txtStep1Result.SelectedIndex = 0
        Else
            txtStep1Result.SelectedIndex = 1
        End If

        'Verify Step 2
        If Me.VerifyStep2 Then
            txtStep2Result.SelectedIndex = 0
        Else
            txtStep2Result.SelectedIndex = 1
        End If

        'Verify Step 3
        If Me.VerifyStep3() Then
            txtStep3Result.SelectedIndex = 0
        Else
            txtStep3Result.SelectedIndex = 1
        End If

        ' All three results are already computed, so the non-short-circuit And only compares them.
        If txtStep1Result.SelectedIndex = 0 And txtStep2Result.SelectedIndex = 0 And txtStep3Result.SelectedIndex = 0 Then
            RefreshLabelStatus("All steps verified successfully. The data synchronization should be able to work now.", True)

            'update column ClientSocketFilePath
            Dim sql As String = "UPDATE SysSetting SET ClientSocketFilePath=@ClientSocketFilePath#s"
            Dim sc As New SmartSQLClientCommand(sql)
            sc.SetParameter("ClientSocketFilePath", Application.ExecutablePath)
            Dim errMsg As New SmartAccLibrary.SmartAccErrMsgList
            sc.ExecuteNonQueryCommand(errMsg)
            If errMsg.Count > 0 Then
                MessageBox.Show(String.Format("Update column (ClientSocketFilePath) to POS Database Setting unsuccessfully"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Else
            RefreshLabelStatus("Some steps verified failed. The data synchronization will not able to work until all verification pass.", False)
        End If

    End Sub
    '***************************************************
    '* Validate Connection String
    '***************************************************
    Private Sub cboSQLServerInstanceName_EditValueChanged(sender As Object, e As EventArgs) Handles cboSQLServerInstanceName.EditValueChanged
        ' Setting EditValue in code, including the temporary retrieving text in the button
        ' handlers, also raises this event, so validation runs then too.
        ValidateConnectionString()
    End Sub

    Private Sub cboDatabaseName_EditValueChanged(sender As Object, e As EventArgs) Handles cboDatabaseName.EditValueChanged
        ValidateConnectionString()
    End Sub

    '***************************************************
    '* Find SQL Server Instance
    '***************************************************
    Private Sub cboSQLServerInstanceName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles cboSQLServerInstanceName.ButtonClick
        ' The server list is built only while tableServers is empty, so later clicks reuse the
        ' first result. If enumeration returns no rows, the next click tries again.
        If tableServers.Rows.Count = 0 Then
            Try
                cboSQLServerInstanceName.EditValue = "Retrieving...please wait."
                tableServers = servers.GetDataSources()
                Dim _serverList As New List(Of String)
                For Each row As DataRow In tableServers.Rows
                    ' Default instances have an empty InstanceName and are listed by server name
                    ' alone. Named ones join both parts, so PC1 with SQLEXPRESS becomes
                    ' PC1\SQLEXPRESS.
                    If String.IsNullOrEmpty(row("InstanceName").ToString()) Then
                        _serverList.Add(row("ServerName").ToString())
                    Else
                        _serverList.Add(row("ServerName") & "\" & row("InstanceName"))
                    End If
                Next
                cboSQLServerInstanceName.Properties.Items.AddRange(_serverList)
            Finally
                ' The Finally block puts back the stored POS instance even when enumeration
                ' throws, replacing the retrieving text. There is no Catch, so the exception still
                ' reaches the caller.
                cboSQLServerInstanceName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseInstance
            End Try
        End If

    End Sub

    '***************************************************
    '* Find SQL Server Instance Database
    '***************************************************
    Private Sub cboDatabaseName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles cboDatabaseName.ButtonClick
        Dim _databaseList As New List(Of String)
        ' Instance server Name
        If cboSQLServerInstanceName.Text = "" Then
            MessageBox.Show("You must select a server.", "Retrieve Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Get the Instance (Server name)
        Dim _serverInstance As String = cboSQLServerInstanceName.Text
        ' The listing always uses Windows authentication against master, whatever credentials are
        ' set for the POS connection.
        Dim _connection1 As String = "Data Source=" & _serverInstance & " ;Integrated Security=True;Initial Catalog=master"
        ' Get the list of database
        Dim _sql1 As String
        ' As with the server list, databases are loaded only once. Changing the server afterwards
        ' does not reload them, because the items are never cleared.
        If cboDatabaseName.Properties.Items.Count = 0 Then
            Try
                cboDatabaseName.EditValue = "Retrieving...please wait."
                ' Pull database
                Using sqlConn1 As New SqlConnection(_connection1)
                    sqlConn1.Open()
                    _sql1 = "select name from sys.databases;"
                    Dim sqlComm1 As New SqlCommand(_sql1, sqlConn1)
                    Dim dr As SqlDataReader = sqlComm1.ExecuteReader
                    While dr.Read()
                        _databaseList.Add(dr(0).ToString())
                    End While
                    cboDatabaseName.Properties.Items.AddRange(_databaseList)
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Retrieve Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' The stored POS database name is put back after loading or after an error,
                ' replacing the temporary retrieving text.
                cboDatabaseName.EditValue = SmartClientEmbeddedDB.Instance.POSDatabaseName
            End Try
        End If
    End Sub

    Private Sub LoadData()
        ' The connection file sits beside the executable and is named after the assembly. For
        ' example, folder C:\App and assembly SmartIMSClientSocket give
        ' C:\App\SmartIMSClientSocket.daConnections.
        Dim dc As New SmartDaConnection(String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, ".daConnections"))

        ' Both tables are cleared before the import, so calling LoadData again replaces the rows
        ' instead of duplicating them.
        dsMaster.Tables("ConnectionMaster").Rows.Clear()
        dsMaster.Tables("ConnectionDetail").Rows.Clear()

        ' ImportRow copies each row's values and row state into dsMaster's own tables, keeping
        ' them separate from the SmartDaConnection object.
        For Each dr As DataRow In dc.DtMaster.Rows
            dsMaster.Tables("ConnectionMaster").ImportRow(dr)
        Next


        For Each dr As DataRow In dc.DtConnection.Rows
            dsMaster.Tables("ConnectionDetail").ImportRow(dr)
        Next

        txtClientSocketPort.Text = SmartClientEmbeddedDB.Instance().ClientSocketPort
    End Sub
    '***************************************************
    '* grdMaster_ButtonClick
    '***************************************************
    Private Sub OnRepositoryItemButtonEdit_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        ' This handler has no Handles clause, so it only runs where it is attached to the
        ' repository button in code. The focused view may be a detail view, so the view is read at
        ' click time.
        Dim curView As GridView = CType(grdMaster.FocusedView, GridView)
        Dim connectionString As String = curView.GetFocusedRowCellValue("ConnectionString").ToString

        Using dig As New SmartServerSocketROConnectionDialog(connectionString)
            If dig.ShowDialog() = DialogResult.OK Then
                ' The cell changes only when the dialog returns OK. Cancelling leaves the old
                ' connection string as it was.
                curView.SetFocusedRowCellValue("ConnectionString", dig.buildConnectionString())
            End If
        End Using
    End Sub

    ''' <summary>
    ''' New master rows start as non-default MSSQL connections named New Connection. Users then only
    ''' need to edit the connection string.
    ''' </summary>
    Private Sub gvMaster_InitNewRow(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.InitNewRowEventArgs) Handles gvMaster.InitNewRow
        Dim view As GridView = CType(grdMaster.FocusedView, GridView)

        view.SetFocusedRowCellValue("Default", "False")
        view.SetFocusedRowCellValue("ConnectionType", "MSSQL")

        view.SetFocusedRowCellValue("Description", "New Connection")

    End Sub

    Private Sub btnSaveSettingClientAsServer_Click(sender As Object, e As EventArgs) Handles btnSaveSettingClientAsServer.Click

        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.Yes Then
            Try
                ' The POS client is rebuilt from the current screen values before any POS-side
                ' command below runs.
                SmartSQLClient.ReInitInstance(getConnectionString())


                ' The login result is ignored. A failed login shows up through the lookup that
                ' follows.
                PerformLogin()
                'Check Client Socket ID is on Server
                Dim m_SQLMsg As New SmartAccLibrary.SmartAccErrMsgList
                Dim m_SqlCmd As New SmartCommand("Select AcClientSocketID From AcClientSocket WHERE AcClientSocketID=@AcClientSocketID#s")
                m_SqlCmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance().AcClientSocketID)
                Dim dt As DataTable = m_SqlCmd.ExecuteDataTable(m_SQLMsg)
                ' A query error also returns no rows, so it lands in this message, with the error
                ' text added.
                If dt.Rows.Count = 0 Then
                    'Return to close popup form
                    MessageBox.Show("Client Socket ID not found in server, please make sure the client socket is register properly." & vbCrLf & m_SQLMsg.Text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                'Update AcClientSocket
                Dim scUpdateServerClientSocket As New SmartCommand("Update AcClientSocket Set ParentServerPort=@ParentServerPort#s, EditDate=GETDATE() Where AcClientSocketID=@AcClientSocketID#s")
                With scUpdateServerClientSocket
                    .SetParameter("ParentServerPort", txtClientSocketPort.Text)
                    .SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance().AcClientSocketID)
                    .ExecuteNonQueryCommand(m_SQLMsg)
                End With
                'Update POS Setting (SQL file)
                Dim scAddColumnPOSServerPort As New SmartSQLClientCommand("IF COL_LENGTH('SysSetting','POSServerPort') IS NULL BEGIN ALTER TABLE SysSetting ADD POSServerPort INT END")
                scAddColumnPOSServerPort.ExecuteNonQueryCommand(m_SQLMsg)

                Dim scUpdatePOSSetting As New SmartSQLClientCommand("Update SysSetting Set POSServerPort=@POSServerPort#s")
                scUpdatePOSSetting.SetParameter("POSServerPort", txtClientSocketPort.Text)
                scUpdatePOSSetting.ExecuteNonQueryCommand(m_SQLMsg)

                ' All three commands share m_SQLMsg. Any failure stops the method before the XML
                ' file and embedded port are written, so local settings change only after the
                ' database updates succeed.
                If m_SQLMsg.Count > 0 Then
                    MessageBox.Show("Error Updating POS Database Setting, please make sure the Server and POS connection is valid." & vbCrLf & m_SQLMsg.Text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                'Update Sync DB
                SmartDaConnection.CreateXML(dsMaster)
                SmartClientEmbeddedDB.Instance().WritePropertyClientSocketRegistrationDetail(txtClientSocketPort.Text)
                ' AcceptChanges follows CreateXML, so grid rows count as unchanged only once they
                ' have been saved to the file.
                dsMaster.AcceptChanges()
                MessageBox.Show("Setting successfully saved. You will need to restart application later in order to refresh the connection.", "Reminder", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Save Connection Settings", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
        End If

    End Sub

    Private Sub cli20040SetupWizard_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+P reveals the restore-by-retrieve button and Ctrl+R reveals the POS restore button.
        ' Under Windows Forms rules, the form gets these keys while a child control has focus only
        ' if key preview is enabled.
        If e.Control Then
            If e.KeyCode = Keys.P Then
                btnSaveStep3Retrieve.Visible = True
            ElseIf e.KeyCode = Keys.R Then
                btnRestorePOSData.Visible = True
            End If
        End If
    End Sub

    '***************************************************
    '* Do Save Connection Detail
    '***************************************************
    Private Sub DoSave_Step1_And_Step2_Info()
        'Set Server (GalsaRo) Connection Detail
        SmartClientEmbeddedDB.Instance().WritePropertyServerRegisterDetail(STR_AcServerConnectionName, txtAcServerProtocol.Text, txtAcServerIPHost.Text, txtAcServerPort.Text)
        ' Server settings are written and reloaded, and UpdatePOSSetting is applied, before the
        ' POS group is handled.
        SmartClientEmbeddedDB.Instance().WritePropertyServerConnectionDetail(STR_AcServerConnectionName, cbDatabase.Text, tbUserName.Text, tbPassword.Text, txtEnableLogActivity.EditValue.ToString(), txtSyncManagerName.EditValue.ToString())
        SmartClientEmbeddedDB.Instance().RefreshProperty()
        UpdatePOSSetting()
        'Set POS (Sync) Connection Detail
        SmartSQLClient.ReInitInstance(getConnectionString)
        SmartClientEmbeddedDB.Instance().WritePropertyPOSConnectionDetail(DatabaseInstanceName, DatabaseName, UserName, Password, getYNFromBoolean(IsIntegratedSecurity), getConnectionString)
        ' The run-script flag is reset to N on every save.
        SmartClientEmbeddedDB.Instance.WritePropertyPOSRunScript("N")
        SmartClientEmbeddedDB.Instance().RefreshProperty()
        UpdatePOSSetting()
    End Sub

    Private Sub DoShowRestoreWizardScreen()
        Using frm As New cli20060RestoreWizard
            frm.ShowDialog()
        End Using
    End Sub

    Private Sub btnRestorePOSData_Click(sender As Object, e As EventArgs) Handles btnRestorePOSData.Click
        ' Uses the same password gate as btnSaveStep3Retrieve_Click. A wrong entry only shows an
        ' error, and the restore wizard does not open.
        Using frm As New cli20042PasswordInput
            frm.ShowDialog()
            If frm.Password = "<SUPPORT_PASSWORD>" Then
                Me.DoShowRestoreWizardScreen()
            Else
                MessageBox.Show("Incorrect password.", "Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Using
    End Sub

End Class
