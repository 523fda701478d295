' Edits the client's database connection list and its socket port. LoadData fills dsMaster's
' ConnectionMaster and ConnectionDetail tables from a .daConnections file beside the executable
' and reads the port from the embedded client database. The grid edits those rows, and its button
' opens a dialog that rebuilds the focused row's connection string. The save button and the
' closing prompt both write the dataset back as XML, store the port and accept changes, so later
' checks compare against the saved state.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout.Utils
Imports SmartAccBase
Imports SmartMatbuElement
Imports SmartXMLProvider
Imports SmartXMLProviderDB
Public Class cli20050ServerSocketConnection

    ''' <summary>
    ''' Port text as last loaded or saved. LoadData and the save button set it.
    ''' </summary>
    Private loadedPort As String

    Private Sub LoadData()
        ' The file path is the application directory, a backslash, the assembly name and
        ' ".daConnections". For a directory App and an assembly Client, that gives
        ' App\Client.daConnections.
        Dim SmartDaConnection As New SmartDaConnection(String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, ".daConnections"))
        Dim drRow As DataRow
        ' The tables are cleared first so that a reload from the undo button replaces the rows
        ' instead of adding duplicates.
        With dsMaster
            .Tables("ConnectionMaster").Rows.Clear()
            .Tables("ConnectionDetail").Rows.Clear()
        End With
        ' ImportRow copies each source row's values and row state into dsMaster's table of the
        ' same role.
        For Each drRow In SmartDaConnection.DtMaster.Rows
            dsMaster.Tables("ConnectionMaster").ImportRow(drRow)
        Next
        For Each drRow In SmartDaConnection.DtConnection.Rows
            dsMaster.Tables("ConnectionDetail").ImportRow(drRow)
        Next


        txtPort.Text = SmartClientEmbeddedDB.Instance.ClientSocketPort
        ' Resetting the baseline here means that after an undo, closing does not treat the port as
        ' edited.
        loadedPort = txtPort.Text

    End Sub

    Public Sub New()
        InitializeComponent()
        bsMaster.DataMember = "ConnectionMaster"
    End Sub

    Private Sub cli20050ServerSocketConnection_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadData()
        ' The handler is attached at each Load, which is after InitializeComponent has created
        ' btnConnString.
        AddHandler btnConnString.ButtonClick, AddressOf OnRepositoryItemButtonEdit_ButtonClick
    End Sub

    Private Sub btnUndoSettings_Click(sender As Object, e As EventArgs) Handles btnUndoSettings.Click
        Call LoadData()
    End Sub

    Private Sub OnRepositoryItemButtonEdit_ButtonClick(sender As Object, e As ButtonPressedEventArgs)
        Dim gv As GridView = grdMaster.FocusedView
        ' The focused row's current string seeds the dialog. The cell changes only when the dialog
        ' returns OK.
        Dim enteredConnectionString As String = gv.GetFocusedRowCellValue("ConnectionString").ToString()
        Using dlg As New SmartServerSocketROConnectionDialog(enteredConnectionString)
            If dlg.ShowDialog() = DialogResult.OK Then
                gv.SetFocusedRowCellValue("ConnectionString", dlg.buildConnectionString())
            End If
        End Using
    End Sub

    Private Sub gvMaster_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles gvMaster.InitNewRow
        Dim gv As GridView = grdMaster.FocusedView
        ' New rows start as non-default MSSQL entries. The Default flag is stored as the text
        ' "False".
        gv.SetFocusedRowCellValue("Default", "False")
        gv.SetFocusedRowCellValue("ConnectionType", "MSSQL")
        gv.SetFocusedRowCellValue("Description", "New Connection")
    End Sub

    Private Sub btnSaveSetting_Click(sender As Object, e As EventArgs) Handles btnSaveSetting.Click
        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settigns", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            Try
                ' The XML is written first, then the port, then the changes are accepted. If
                ' either write throws, AcceptChanges is skipped, so HasChanges stays true and
                ' closing asks again.
                SmartDaConnection.CreateXML(Me.dsMaster)
                SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(txtPort.Text)
                dsMaster.AcceptChanges()
                loadedPort = txtPort.Text
                MessageBox.Show("Setting successfully saved. You need to restart application in order to refresh the connection.", "Reminder", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Save Connection Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub cli20050ServerSocketConnection_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Validate commits any cell still being edited, so HasChanges sees it.
        Me.Validate()
        ' txtPort is not bound to dsMaster, so the port is compared with the one loaded.
        If dsMaster.HasChanges() OrElse txtPort.Text <> loadedPort Then
            If MessageBox.Show("Do you want to save your setting before close this form?", "Save Change", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Try
                    ' The same save sequence as the save button. On failure, the catch below
                    ' cancels the close.
                    SmartDaConnection.CreateXML(Me.dsMaster)
                    SmartClientEmbeddedDB.Instance.WritePropertyClientSocketRegistrationDetail(txtPort.Text)
                    dsMaster.AcceptChanges()
                    MessageBox.Show("Setting successfully saved. You need to restart application in order to refresh the connection.", "Reminder", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    ' The error is shown and closing is cancelled, so the form stays open with its edits.
                    MessageBox.Show(ex.Message, "Save Connection Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                End Try
            End If
        End If

    End Sub

End Class
