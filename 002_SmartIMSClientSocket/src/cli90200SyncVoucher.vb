''' <summary>
''' Runs the voucher sync from a panel that offers Download All and Update buttons beside the
''' schedule; StartProcess builds a SyncVoucher with the panel's download-all flag, batch ID and
''' sync ID.
''' </summary>
Public Class cli90200SyncVoucher

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Voucher.ToString
    End Sub

   
    Private Sub DoSyncJob()
        ' ProcessIsDownloadAll is read only here, when the job is built, so it must already hold
        ' the wanted mode when StartProcess runs.
        Dim objSync As New SyncVoucher(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = Me.AcClientSocketSyncID
        objSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
End Class
