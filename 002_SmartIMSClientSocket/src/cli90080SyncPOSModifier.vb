' Runs the POS modifier sync: the constructor sets the POSModifier sync ID, and the overridden
' StartProcess starts a SyncPOSModifier worker with the form's IDs, progress bar and log.
Imports SmartSyncControl

Public Class cli90080SyncPOSModifier

    Sub New()
        InitializeComponent()
        AcClientSocketSyncID = AcClientSocketSyncIDEnum.POSModifier.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        'Run sync process
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        ' A fresh worker is built on every run, so both IDs are copied onto it each time before
        ' SynchronizeData.
        With New SyncPOSModifier(ProcessIsDownloadAll)
            .SyncProcessBatchID = SyncProcessBatchID
            .AcClientSocketSyncID = AcClientSocketSyncID
            ' No status label is passed, so only the progress bar and log show progress.
            .SynchronizeData(pbarMaster, ProcessLog)
        End With

    End Sub

    Private Sub btnDownloadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
