' Runs the POS user sync: the constructor sets the POSUser sync ID, and the overridden
' StartProcess starts a SyncPOSUser worker with the form's IDs, progress bar and log.
Imports SmartSyncControl

Public Class cli90100SyncPOSUser

    Sub New()
        InitializeComponent()
        AcClientSocketSyncID = AcClientSocketSyncIDEnum.POSUser.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        'Run sync process
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        With New SyncPOSUser(ProcessIsDownloadAll)
            .SyncProcessBatchID = SyncProcessBatchID
            .AcClientSocketSyncID = AcClientSocketSyncID
            .SynchronizeData(pbarMaster, ProcessLog)
        End With

    End Sub

    ''' <summary>
    ''' One synchronize button stands in for separate update and download-all buttons.
    ''' </summary>
    Private Sub btnSynchronize_Click(sender As System.Object, e As System.EventArgs) Handles btnSynchronize.Click
        DoProcessNow()
    End Sub

End Class
