''' <summary>
''' Tags itself with the POSReceiptEmail sync ID and, when the process starts, runs one
''' SyncPOSReceiptEmail download job; the Download All and Update buttons just call the base's
''' DoDownloadAllNow and DoUpdateNow.
''' </summary>
Public Class cli90370SyncPOSReceiptEmail
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSReceiptEmail.ToString
    End Sub
    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        ' A new worker is built for each run, so it takes whatever ProcessIsDownloadAll and
        ' SyncProcessBatchID hold when that run starts.
        Dim oSyncPOSReceiptEmail As New SyncPOSReceiptEmail(ProcessIsDownloadAll)
        oSyncPOSReceiptEmail.SyncProcessBatchID = SyncProcessBatchID
        oSyncPOSReceiptEmail.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oSyncPOSReceiptEmail.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Call DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Call DoUpdateNow()
    End Sub
End Class
