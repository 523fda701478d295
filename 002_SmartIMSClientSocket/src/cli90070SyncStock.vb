' Runs the stock sync: the constructor tags the form with the Stock sync ID, and the overridden
' StartProcess hands a new SyncStock worker the form's IDs, progress bar, status label and log.
Imports SmartSyncControl

Public Class cli90070SyncStock

    Sub New()
        InitializeComponent()
        AcClientSocketSyncID = AcClientSocketSyncIDEnum.Stock.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        'Run sync process
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        ' Of the workers in these forms, only this one also receives the form itself as a
        ' constructor argument.
        With New SyncStock(ProcessIsDownloadAll, Me)
            .SyncProcessBatchID = SyncProcessBatchID
            .AcClientSocketSyncID = AcClientSocketSyncID
            .SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
        End With

    End Sub

    Private Sub btnUpdate_Click(sender As System.Object, e As System.EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub

    Private Sub btnDownloadAll_Click(sender As System.Object, e As System.EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub
End Class
