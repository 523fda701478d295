' Runs the POS configuration sync from this form. The constructor stores the enum name as the sync
' ID, and the StartProcess override builds a SyncPOSConfiguration from the form's download-all
' flag, batch ID and sync ID, then synchronizes.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils


Public Class cli90220SyncPOSConfiguration

    Public Sub New()
        InitializeComponent()
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSConfiguration.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim objSync As New SyncPOSConfiguration(Me.ProcessIsDownloadAll)
        ' Both IDs are set before SynchronizeData runs, so the run carries this form's batch and
        ' sync identity.
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = Me.AcClientSocketSyncID

        objSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub
End Class
