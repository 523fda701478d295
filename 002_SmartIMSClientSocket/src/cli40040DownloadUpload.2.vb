' Partial form class that starts with its opened flag cleared and can write a fixed back-end
' integration type plus a socket ID from cli00000's text box into SysSetting.
Imports SmartSQLClientCommand

Partial Public Class cli40040DownloadUpload
    Inherits smartScreenBase

    Public Property IsFormOpened() As Boolean
        Get
            Return FIsFormOpened
        End Get
        Set(value As Boolean)
            FIsFormOpened = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        IsFormOpened = False
    End Sub

    Private Sub cli40040DownloadUpload_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub UpdateBackEndIntegration()
        Try

            ' With no WHERE clause, every SysSetting row gets these values.
            Dim cmd As New SmartSQLClientCommand("Update SysSetting Set BackEndIntegrationType='DYNAMOD', AcClientSocketID=@AcClientSocketID#s ")

            cmd.SetParameter("AcClientSocketID", cli00000.txtAcClientSocketID.Text)
            cmd.ExecuteNonQueryCommand()

        Catch ex As Exception
            ' Failures are only logged, so callers see no error.
            SmartFileLogger.Instance().WriteToLog(String.Format("Failed to update SysSetting at POS DB. {0}", ex.Message), "UpdateBackEndIntegration", "", "")
        End Try
    End Sub
End Class
