''' <summary>
''' Runs the POSSetting sync. The inherited StartProcess hook builds a SyncPOSSetting worker, copies
''' this form's batch and sync IDs onto it, and lets it report through the master progress bar and
''' log.
''' </summary>
Public Class cli90280SyncPOSSetting

    Public Sub New()

        InitializeComponent()

        ' The enum name, as a string, is the ID that DoSyncJob later copies onto the worker.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSSetting.ToString

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim iSyncProcess As New SyncPOSSetting(ProcessIsDownloadAll)
        iSyncProcess.SyncProcessBatchID = SyncProcessBatchID
        iSyncProcess.AcClientSocketSyncID = AcClientSocketSyncID

        iSyncProcess.SynchronizeData(pbarMaster, ProcessLog)

    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
