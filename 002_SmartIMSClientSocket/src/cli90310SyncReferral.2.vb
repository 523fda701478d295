''' <summary>
''' Drives Referral syncing. The constructor fixes AcClientSocketSyncID to the Referral enum name,
''' and each StartProcess creates a new SyncReferral from ProcessIsDownloadAll, sets its batch and
''' sync IDs, then runs SynchronizeData against pbarMaster and ProcessLog. Buttons call
''' DoDownloadAllNow or DoUpdateNow.
''' </summary>
Public Class cli90310SyncReferral
    Inherits SmartSyncControlBase


    Public Sub New()
        InitializeComponent()
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Referral.ToString
    End Sub

    Protected Overrides Sub StartProcess()

        DoSyncJob()

    End Sub

    Private Sub DoSyncJob()
        Dim lSyncReferral As New SyncReferral(ProcessIsDownloadAll)
        lSyncReferral.SyncProcessBatchID = SyncProcessBatchID
        lSyncReferral.AcClientSocketSyncID = AcClientSocketSyncID
        lSyncReferral.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
