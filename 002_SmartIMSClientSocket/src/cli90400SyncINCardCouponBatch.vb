''' <summary>
''' Tags itself with the INCardCouponBatch sync ID and, when the process starts, runs one
''' SyncINCardCouponBatch download job; Download All and Update just call the base's
''' DoDownloadAllNow and DoUpdateNow.
''' </summary>
Public Class cli90400SyncINCardCouponBatch
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.INCardCouponBatch.ToString
    End Sub
    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        Dim oSyncINCardCouponBatch As New SyncINCardCouponBatch(ProcessIsDownloadAll)
        oSyncINCardCouponBatch.SyncProcessBatchID = SyncProcessBatchID
        oSyncINCardCouponBatch.AcClientSocketSyncID = Me.AcClientSocketSyncID
        ' Unlike the other panels, this one also passes lblProgressStatus, which its designer
        ' makes visible, so the worker can write text status beside the bar.
        oSyncINCardCouponBatch.SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Call DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Call DoUpdateNow()
    End Sub
End Class
