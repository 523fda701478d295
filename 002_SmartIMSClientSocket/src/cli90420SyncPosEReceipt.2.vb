''' <summary>
''' Runs the POSEReceipt sync: the constructor stores that enum name as the sync ID, and each
''' StartProcess passes it and the batch ID to a new SyncPOSEReceipt.
''' </summary>
Public Class cli90420SyncPosEReceipt
    Inherits SmartSyncControlBase

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSEReceipt.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim objSync As New SyncPOSEReceipt(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        ' Both IDs are set before SynchronizeData is called so the job runs under this control's
        ' batch and sync IDs.
        objSync.AcClientSocketSyncID = AcClientSocketSyncID
        objSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnSynchronize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSynchronize.Click
        DoUpdateNow()
    End Sub
End Class
