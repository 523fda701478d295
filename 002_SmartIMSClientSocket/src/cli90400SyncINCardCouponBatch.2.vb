''' <summary>
''' INCardCouponBatch sync control: both buttons hand off to the base class, and the overridden
''' StartProcess runs DoSyncJob, which builds a SyncINCardCouponBatch worker from the base class's
''' download-all flag and batch ID.
''' </summary>
Public Class cli90400SyncINCardCouponBatch
    Inherits SmartSyncControlBase

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.INCardCouponBatch.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' A new worker is built on each run, so no worker state carries over between runs.
        Dim oSyncINCardCouponBatch As New SyncINCardCouponBatch(ProcessIsDownloadAll)
        oSyncINCardCouponBatch.SyncProcessBatchID = SyncProcessBatchID
        oSyncINCardCouponBatch.AcClientSocketSyncID = AcClientSocketSyncID
        oSyncINCardCouponBatch.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog)
    End Sub


    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Me.DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Me.DoUpdateNow()
    End Sub

End Class
