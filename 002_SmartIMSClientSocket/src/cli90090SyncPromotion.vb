' Runs the promotion sync: the constructor sets the Promotion sync ID, and the overridden
' StartProcess starts a SyncStockPromotion worker with the form's IDs, progress bar, status label
' and log.
Imports SmartSyncControl

Public Class cli90090SyncPromotion

    Sub New()
        InitializeComponent()
        AcClientSocketSyncID = AcClientSocketSyncIDEnum.Promotion.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        'Run sync process
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        With New SyncStockPromotion(ProcessIsDownloadAll)
            .SyncProcessBatchID = SyncProcessBatchID
            .AcClientSocketSyncID = AcClientSocketSyncID
            .SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
        End With

    End Sub

    ''' <summary>
    ''' This form offers only an upload button.
    ''' </summary>
    Private Sub btnUpload_Click(sender As System.Object, e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
