''' <summary>
''' Drives Lalamove syncing. The constructor stores the Lalamove enum name in AcClientSocketSyncID.
''' Each StartProcess makes a fresh SyncLalamove from ProcessIsDownloadAll and passes on
''' SyncProcessBatchID and that ID before SynchronizeData reports through pbarMaster and ProcessLog.
''' Buttons trigger DoDownloadAllNow or DoUpdateNow.
''' </summary>
Public Class cli90330SyncLalamove
    Inherits SmartSyncControlBase


    Public Sub New()
        InitializeComponent()
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Lalamove.ToString
    End Sub

    Protected Overrides Sub StartProcess()

        DoSyncJob()

    End Sub
    Private Sub DoSyncJob()
        Dim lSyncLalamove As New SyncLalamove(ProcessIsDownloadAll)
        lSyncLalamove.SyncProcessBatchID = SyncProcessBatchID
        lSyncLalamove.AcClientSocketSyncID = AcClientSocketSyncID
        lSyncLalamove.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
