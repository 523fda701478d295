''' <summary>
''' Runs the POS data backup upload job. The constructor sets the POSDataBackup sync ID.
''' StartProcess builds a SyncPOSDataBackup with the download-all flag, copies the batch and sync
''' IDs into it, and runs SynchronizeData with the progress bar, status label and log. The Upload
''' button calls DoUploadNow.
''' </summary>
Public Class cli90440SyncPOSDataBackup
    Inherits SmartSyncControlBaseUploadPOSDataBackup


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSDataBackup.ToString

    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSyncPOSDataBackup As New SyncPOSDataBackup(Me.ProcessIsDownloadAll)

        aSyncPOSDataBackup.SyncProcessBatchID = Me.SyncProcessBatchID
        aSyncPOSDataBackup.AcClientSocketSyncID = Me.AcClientSocketSyncID
        aSyncPOSDataBackup.SynchronizeData(pbarMaster, lblProgressStatus, Me.ProcessLog)

    End Sub


    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub
End Class
