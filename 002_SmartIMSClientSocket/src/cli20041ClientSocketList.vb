''' <summary>
''' Lets the user pick a client socket from a grid and, after a Yes confirmation, hands back its
''' AcClientSocketID, AcLocationID and TerminalID through public fields. The caller reads these
''' fields after the form closes. They stay empty when the user cancels, declines or the list is
''' empty, because only the confirmed OK path sets them.
''' </summary>
Public Class cli20041ClientSocketList

    Public ClientSocketID As String = String.Empty
    Public LocationID As String = String.Empty
    Public TerminalNo As String = String.Empty

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If gvList.DataRowCount > 0 Then
            If MessageBox.Show("Are you sure you want to restore " & gvList.GetFocusedRowCellValue("AcClientSocketID").ToString & " to this computer?", "Restore Socket", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ClientSocketID = gvList.GetFocusedRowCellValue("AcClientSocketID").ToString
                LocationID = gvList.GetFocusedRowCellValue("AcLocationID").ToString
                TerminalNo = gvList.GetFocusedRowCellValue("TerminalID").ToString
                Me.Close()
            End If
        Else
            MessageBox.Show("No record selected.", "No Record", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

End Class
