Imports SmartAccLibrary

''' <summary>
''' Runs the typed SQL on the DynaMod server through SmartCommand and shows the result rows.
''' </summary>
Public Class cli50010DynamicQuery

    Private Sub btnExecute_Click(sender As Object, e As EventArgs) Handles btnExecute.Click
        Dim cmd As SmartCommand
        Dim errorList As New SmartAccErrMsgList
        Dim dtResult As DataTable

        Me.Cursor = Cursors.WaitCursor
        Try
            cmd = New SmartCommand(mmSQL.Text)
            dtResult = cmd.ExecuteDataTable(errorList)
            If errorList.Count > 0 Then
                MessageBox.Show(errorList.Text, "Dynamic Query", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                grdResult.DataSource = dtResult
            End If
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
