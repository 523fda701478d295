''' <summary>
''' Runs stock image synchronization. The constructor sets the StockImage sync ID, and StartProcess
''' runs a SyncStockImage job with the batch and sync IDs. The download-all and update buttons hand
''' off to the base-class runs.
''' </summary>
Public Class cli90120SyncStockImage
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.StockImage.ToString

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        With New SyncStockImage(Me.ProcessIsDownloadAll)
            .SyncProcessBatchID = Me.SyncProcessBatchID
            .AcClientSocketSyncID = Me.AcClientSocketSyncID
            ' Unlike the POS user and member jobs, this job gets no status label, only the
            ' progress bar and the log.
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
