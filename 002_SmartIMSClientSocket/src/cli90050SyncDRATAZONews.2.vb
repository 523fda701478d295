Public Class cli90050SyncDRATAZONews

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSNews.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        ' A new sync object is built on every run, so the download-all flag is read when the run
        ' starts.
        Dim oSync As New SyncDRATAZONews(Me.ProcessIsDownloadAll)
        oSync.SyncProcessBatchID = Me.SyncProcessBatchID
        oSync.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub


    ''' <summary>
    ''' This is the panel's only button and it always runs an update; no download-all is offered
    ''' here.
    ''' </summary>
    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        Me.DoUpdateNow()
    End Sub
End Class
