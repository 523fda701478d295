''' <summary>
''' Dialog that stores the typed text in Password only when its button closes it.
''' </summary>
Public Class cli20042PasswordInput

    Public Password As String = String.Empty

    Private Sub BtnPassword_Click(sender As Object, e As EventArgs) Handles btnPassword.Click
        Password = txtPassword.Text
        Me.Close()
    End Sub

End Class
