''' <summary>
''' Runs the POSLogCreditCard sync. It offers only an upload button, not the download-all and update
''' buttons of the sibling sync forms.
''' </summary>
Public Class cli90380SyncPOSLogCreditCard

    Public Sub New()

        InitializeComponent()

        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSLogCreditCard.ToString

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' Each run gets a new worker. It receives the inherited download-all flag, then this
        ' form's IDs, before SynchronizeData is called.
        Dim iSyncProcess As New SyncPOSLogCreditCard(ProcessIsDownloadAll)
        iSyncProcess.SyncProcessBatchID = SyncProcessBatchID
        iSyncProcess.AcClientSocketSyncID = AcClientSocketSyncID

        iSyncProcess.SynchronizeData(pbarMaster, ProcessLog)

    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
