''' <summary>
''' Runs the GrabFoodMenuBatch sync with download-all and update buttons; StartProcess builds a
''' SyncGrabFoodMenuBatchInfo from the control's download-all flag, batch ID and sync ID.
''' </summary>
Public Class cli90470SyncGrabFoodMenuBatch
    Inherits SmartSyncControlBase

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.GrabFoodMenuBatch.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim objSync As New SyncGrabFoodMenuBatchInfo(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = AcClientSocketSyncID
        ' This call also hands over lblProgressStatus, between the progress bar and the log; the
        ' other sync controls here pass only the bar and the log.
        objSync.SynchronizeData(Me.pbarMaster, lblProgressStatus, Me.ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
