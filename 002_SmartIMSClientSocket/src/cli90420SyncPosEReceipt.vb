''' <summary>
''' POSEReceipt sync control with one button that calls DoUpdateNow, while StartProcess creates a
''' SyncPOSEReceipt worker carrying the base class's flag, batch ID and sync ID.
''' </summary>
Public Class cli90420SyncPosEReceipt
    Inherits SmartSyncControlBase

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSEReceipt.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim oSyncPOSEReceipt As New SyncPOSEReceipt(ProcessIsDownloadAll)
        oSyncPOSEReceipt.SyncProcessBatchID = SyncProcessBatchID
        oSyncPOSEReceipt.AcClientSocketSyncID = AcClientSocketSyncID
        ' As in the Notice2GoStore control, no status label is passed to the worker.
        oSyncPOSEReceipt.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub


    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        Me.DoUpdateNow()
    End Sub

End Class
