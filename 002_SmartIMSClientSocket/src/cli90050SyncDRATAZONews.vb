Public Class cli90050SyncDRATAZONews
    ''' <summary>
    ''' Takes the sync ID from the POSNews enum member's name.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSNews.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    ''' <summary>
    ''' Builds a fresh SyncDRATAZONews for each run, setting the batch and sync IDs before
    ''' SynchronizeData reports into the progress bar and log.
    ''' </summary>
    Private Sub DoSyncJob()
        Dim oDoProcess As New SyncDRATAZONews(Me.ProcessIsDownloadAll)
        oDoProcess.SyncProcessBatchID = Me.SyncProcessBatchID
        oDoProcess.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oDoProcess.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    ''' <summary>
    ''' This panel's only manual button calls DoUpdateNow.
    ''' </summary>
    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        DoUpdateNow()
    End Sub
End Class
