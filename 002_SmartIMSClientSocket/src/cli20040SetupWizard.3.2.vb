' Saves the setup wizard's client-socket-as-server settings, and writes server and POS connection
' details to the embedded store. The save path reinitialises the SQL client from the current
' connection string and logs in. It then checks that this socket's ID exists on the server,
' updates the server record and the POS SysSetting table, and only then writes locally. Shortcut
' keys reveal hidden buttons, and one of them leads to a password-gated restore wizard.
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Remoting
Imports SmartAccLibrary

Partial Public Class cli20040SetupWizard
    Inherits smartScreenBase

    Private Sub btnSaveSettingClientAsServer_Click(sender As Object, e As EventArgs) Handles btnSaveSettingClientAsServer.Click

        ' Button1 is the default, so pressing Enter confirms Yes.
        Dim dResult = MessageBox.Show("Are you sure you want to save the settings?", "Save Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

        If dResult <> System.Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Try
            ' The reinit must come before the login and the commands, so that they all use the
            ' connection string the form currently describes.
            SmartSQLClient.ReInitInstance(getConnectionString())

            'Start Perfrom Login
            Me.PerformLogin()

            Dim errList As New SmartAccErrMsgList
            Dim cmd As New SmartCommand("Select AcClientSocketID From AcClientSocket WHERE AcClientSocketID=@AcClientSocketID#s")
            cmd.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            Dim dt As DataTable = cmd.ExecuteDataTable(errList)

            ' An empty result stops the save before anything is written, and any errors the lookup
            ' put in errList are shown with the message.
            If dt.Rows.Count = 0 Then
                MessageBox.Show("Client Socket ID not found in server, please make sure the client socket is register properly." & vbCrLf & errList.Text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'Update Server about the Terminal Port
            Dim cmdUpdateClientSocket As New SmartCommand("Update AcClientSocket Set ParentServerPort=@ParentServerPort#s, EditDate=GETDATE() Where AcClientSocketID=@AcClientSocketID#s")
            ' The same port text goes to the server record here and to the POS SysSetting table
            ' below, which keeps both in step.
            cmdUpdateClientSocket.SetParameter("ParentServerPort", txtClientSocketPort.Text)
            cmdUpdateClientSocket.SetParameter("AcClientSocketID", SmartClientEmbeddedDB.Instance.AcClientSocketID)
            cmdUpdateClientSocket.ExecuteNonQueryCommand(errList)

            'POS Database Table: SysSetting
            Dim cmdAddColumn As New SmartSQLClientCommand("IF COL_LENGTH('SysSetting','POSServerPort') IS NULL BEGIN ALTER TABLE SysSetting ADD POSServerPort INT END")
            ' The COL_LENGTH check adds the column only when it is missing, so repeated saves on
            ' the same POS database do not fail here.
            cmdAddColumn.ExecuteNonQueryCommand(errList)

            ' There is no WHERE clause, so every SysSetting row gets the port.
            Dim cmdUpdateSysSetting As New SmartSQLClientCommand("Update SysSetting Set POSServerPort=@POSServerPort#s")
            cmdUpdateSysSetting.SetParameter("POSServerPort", txtClientSocketPort.Text)
            cmdUpdateSysSetting.ExecuteNonQueryCommand(errList)

            ' errList collects failures from all three commands. A failed server update does not
            ' stop the POS commands, but any error skips the local writes below.
            If errList.Count > 0 Then
                MessageBox.Show("Error Updating POS Database Setting, please make sure the Server and POS connection is valid." & vbCrLf & errList.Text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' dsMaster is passed to CreateXML before AcceptChanges, so its rows are still marked
            ' as changed when it is handed over.
            SmartDaConnection.CreateXML(dsMaster)
            SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(txtClientSocketPort.Text)

            dsMaster.AcceptChanges()

            MessageBox.Show("Setting successfully saved. You will need to restart application later in order to refresh the connection.", "Reminder", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Any exception, including one from the reinit or the login, ends the save here and
            ' skips the local writes that had not yet run.
            MessageBox.Show(ex.Message, "Save Connection Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub cli20040SetupWizard_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+P and Ctrl+R only make their buttons visible, and nothing in this handler hides
        ' them again.
        If e.Control Then
            If e.KeyCode = Keys.P Then
                btnSaveStep3Retrieve.Visible = True
            ElseIf e.KeyCode = Keys.R Then
                btnRestorePOSData.Visible = True
            End If
        End If
    End Sub

    Private Sub DoSave_Step1_And_Step2_Info()

        ' The server details are written and then refreshed before UpdatePOSSetting runs, so that
        ' call sees them.
        SmartClientEmbeddedDB.Instance.WritePropertyServerRegisterDetail(STR_AcServerConnectionName, txtAcServerProtocol.Text, txtAcServerIPHost.Text, txtAcServerPort.Text)
        SmartClientEmbeddedDB.Instance.WritePropertyServerConnectionDetail(STR_AcServerConnectionName, cbDatabase.Text, tbUserName.Text, tbPassword.Text, txtEnableLogActivity.EditValue.ToString, txtSyncManagerName.EditValue.ToString)

        SmartClientEmbeddedDB.Instance.RefreshProperty()

        '' updating POS setting
        UpdatePOSSetting()

        ' The reinit follows the first UpdatePOSSetting, and the connection string it uses is the
        ' one then stored with the POS connection details.
        SmartSQLClient.ReInitInstance(getConnectionString)

        SmartClientEmbeddedDB.Instance.WritePropertyPOSConnectionDetail(DatabaseInstanceName, DatabaseName, UserName, Password, getYNFromBoolean(IsIntegratedSecurity), getConnectionString)
        SmartClientEmbeddedDB.Instance.WritePropertyPOSRunScript("N")

        SmartClientEmbeddedDB.Instance.WritePropertyDynaModRunScript("IsRunScript_DynaMod_MultiThreadEnabled", "N")
        ' A second refresh and UpdatePOSSetting pick up the POS details and the "N" script flags
        ' that were just written.
        SmartClientEmbeddedDB.Instance.RefreshProperty()

        '' updating POS setting
        UpdatePOSSetting()

    End Sub

    Private Sub DoShowRestoreWizardScreen()
        Using Screen As New cli20060RestoreWizard
            Screen.ShowDialog()
        End Using
    End Sub

    Private Sub btnRestorePOSData_Click(sender As Object, e As EventArgs) Handles btnRestorePOSData.Click
        ' Password stays empty if this dialog is closed without pressing its button, so that case
        ' falls through to the error message.
        Using screen As New cli20042PasswordInput
            screen.ShowDialog()

            If screen.Password = "53307082" Then
                DoShowRestoreWizardScreen()
            Else
                MessageBox.Show("Incorrect password.", "Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Using
    End Sub

End Class
