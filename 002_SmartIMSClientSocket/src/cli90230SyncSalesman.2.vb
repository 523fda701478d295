Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils


Public Class cli90230SyncSalesman

    Public Sub New()
        InitializeComponent()
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Salesman.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim objSync As New SyncSalesman(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = Me.AcClientSocketSyncID

        ' Unlike the other sync forms, this call also passes the status label, so progress text is
        ' shown beside the bar.
        objSync.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog)
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub
End Class
