Imports SmartAccLibrary

''' <summary>
''' Stock image panel whose StartProcess override builds a new SyncStockImage job from the panel's
''' download-all flag, batch ID and sync ID. It then runs the job against the progress bar and log.
''' </summary>
Public Class cli90120SyncStockImage
    Public Sub New()

        ' This call is required by the Windows Form Designer.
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
            ' No status label is passed, unlike the Member and Cash Sales panels, so only the bar
            ' and log show progress.
            .SynchronizeData(pbarMaster, ProcessLog)
        End With

    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
