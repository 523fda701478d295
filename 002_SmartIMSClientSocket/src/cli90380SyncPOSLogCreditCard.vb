''' <summary>
''' Tags itself with the POSLogCreditCard sync ID and, when the process starts, hands the upload to
''' a SyncPOSLogCreditCard worker; the Upload button just calls the base's DoUploadNow.
''' </summary>
Public Class cli90380SyncPOSLogCreditCard
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSLogCreditCard.ToString
    End Sub
    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        Dim oSyncPOSLogCreditCard As New SyncPOSLogCreditCard(ProcessIsDownloadAll)
        oSyncPOSLogCreditCard.SyncProcessBatchID = SyncProcessBatchID
        oSyncPOSLogCreditCard.AcClientSocketSyncID = Me.AcClientSocketSyncID
        ' Progress goes to this panel's bar and errors to the base's ProcessLog, with no status
        ' label passed.
        oSyncPOSLogCreditCard.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Call DoUploadNow()
    End Sub
End Class
