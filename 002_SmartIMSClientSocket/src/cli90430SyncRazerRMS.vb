''' <summary>
''' Drives the RazerRMS sync. The constructor sets the sync ID to the enum's name. The StartProcess
''' override then builds a SyncRazerRMS with the download-all flag, copies the batch and sync IDs
''' into it, and calls SynchronizeData with the progress bar and log.
''' </summary>
Public Class cli90430SyncRazerRMS

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.RazerRMS.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim s As New SyncRazerRMS(Me.ProcessIsDownloadAll)
        s.SyncProcessBatchID = Me.SyncProcessBatchID
        s.AcClientSocketSyncID = Me.AcClientSocketSyncID
        s.SynchronizeData(pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As System.Object, e As System.EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As System.Object, e As System.EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
