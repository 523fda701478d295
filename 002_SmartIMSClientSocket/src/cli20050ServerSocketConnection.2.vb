' Hosts a settings form for the client's database connections and its socket port. LoadData fills
' the ConnectionMaster and ConnectionDetail tables of dsMaster from a SmartDaConnection built on a
' path under the application folder, and reads the port from SmartClientEmbeddedDB. The grid edits
' dsMaster, and a button editor opens a connection dialog for the focused row. Saving, either by
' button or on closing, hands dsMaster to SmartDaConnection.CreateXML and writes the port. Only
' after both writes succeed does it accept the changes and update loadedPort, which together mark
' the form as clean.
Imports SmartAccLibrary

Public Class cli20050ServerSocketConnection
    ''' <summary>
    ''' Port text as last loaded or saved. The closing check compares against it to detect an
    ''' unsaved port edit.
    ''' </summary>
    Private loadedPort As String

    Private Sub LoadData()

        ' The path joins the folder, the assembly name and the extension, so folder C:\App and
        ' assembly Client give C:\App\Client.daConnections.
        Dim lclsConnection As SmartDaConnection = New SmartDaConnection(String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, ".daConnections"))

        ' Both tables are cleared first so that a reload from Undo replaces the grid rows instead
        ' of appending to them.
        dsMaster.Tables("ConnectionMaster").Rows.Clear()
        dsMaster.Tables("ConnectionDetail").Rows.Clear()

        For Each drw As DataRow In lclsConnection.DtMaster.Rows
            dsMaster.Tables("ConnectionMaster").ImportRow(drw)
        Next

        For Each drw As DataRow In lclsConnection.DtConnection.Rows
            dsMaster.Tables("ConnectionDetail").ImportRow(drw)
        Next

        txtPort.Text = SmartClientEmbeddedDB.Instance.ClientSocketPort
        ' Resets the baseline so a fresh load counts as unchanged.
        loadedPort = txtPort.Text

    End Sub
    Private Sub cli20050ServerSocketConnection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadData()
        ' The handler is attached once per form instance, because Load runs once and Undo calls
        ' LoadData directly.
        AddHandler btnConnString.ButtonClick, AddressOf OnRepositoryItemButtonEdit_ButtonClick
    End Sub

    ''' <summary>
    ''' Discards unsaved grid and port edits by reloading from the same sources as Load.
    ''' </summary>
    Private Sub btnUndoSettings_Click(sender As Object, e As EventArgs) Handles btnUndoSettings.Click
        LoadData()
    End Sub

    Private Sub OnRepositoryItemButtonEdit_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        Dim lclsGridView As DevExpress.XtraGrid.Views.Grid.GridView = CType(grdMaster.FocusedView, DevExpress.XtraGrid.Views.Grid.GridView)
        ' The focused row's current string seeds the dialog. On Cancel the cell is left as it was.
        Dim strConStr As String = lclsGridView.GetFocusedRowCellValue("ConnectionString").ToString()
        Using dlg As New SmartROConnectionDialog(strConStr)
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                lclsGridView.SetFocusedRowCellValue("ConnectionString", dlg.buildConnectionString)
            End If
        End Using
    End Sub

    Private Sub gvMaster_InitNewRow(sender As Object, e As DevExpress.XtraGrid.Views.Grid.InitNewRowEventArgs) Handles gvMaster.InitNewRow
        Dim lclsGridView As DevExpress.XtraGrid.Views.Grid.GridView = CType(grdMaster.FocusedView, DevExpress.XtraGrid.Views.Grid.GridView)

        ' Each new row starts with these defaults before the user edits it.
        lclsGridView.SetFocusedRowCellValue("Default", "False")
        lclsGridView.SetFocusedRowCellValue("ConnectionType", "MSSQL")
        lclsGridView.SetFocusedRowCellValue("Description", "New Connection")
    End Sub

    Private Sub btnSaveSetting_Click(sender As Object, e As EventArgs) Handles btnSaveSetting.Click

        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settigns", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            Try
                SmartDaConnection.CreateXML(dsMaster)
                SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(Me.txtPort.Text)
                ' Clearing pending changes here keeps the closing check from prompting again for
                ' edits already saved.
                dsMaster.AcceptChanges()
                loadedPort = Me.txtPort.Text
                MessageBox.Show("Setting successfully saved. You need to restart application in order to refresh the connection.", "Reminder", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Save Connection Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If
    End Sub

    Private Sub cli20050ServerSocketConnection_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Pushes any value still being edited into dsMaster so HasChanges sees it. The port is not
        ' in dsMaster, so it is compared with the one loaded.
        Me.Validate()

        If dsMaster.HasChanges() OrElse Me.txtPort.Text <> loadedPort Then
            ' Answering No lets the form close and drops the unsaved edits.
            If MessageBox.Show("Do you want to save your setting before close this form?", "Save Change", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Try
                    SmartDaConnection.CreateXML(dsMaster)
                    SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(Me.txtPort.Text)
                    ' Runs only after both writes succeed. If either throws, the changes stay
                    ' pending and the form stays open.
                    dsMaster.AcceptChanges()
                    MessageBox.Show("Setting successfully saved. You need to restart application in order to refresh the connection.", "Reminder", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Save Connection Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                End Try

            End If
        End If
    End Sub
End Class
