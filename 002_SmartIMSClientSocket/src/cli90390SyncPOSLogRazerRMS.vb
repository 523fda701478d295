''' <summary>
''' Tags itself with the POSLogRazerRMS sync ID and, when the process starts, hands the upload to a
''' SyncPOSLogRazerRMS worker; the Upload button just calls the base's DoUploadNow.
''' </summary>
Public Class cli90390SyncPOSLogRazerRMS
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSLogRazerRMS.ToString
    End Sub
    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        ' A new worker is built for each run, taking the batch ID and download-all flag current at
        ' that moment.
        Dim oSyncPOSLogRazerRMS As New SyncPOSLogRazerRMS(ProcessIsDownloadAll)
        oSyncPOSLogRazerRMS.SyncProcessBatchID = SyncProcessBatchID
        oSyncPOSLogRazerRMS.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oSyncPOSLogRazerRMS.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Call DoUploadNow()
    End Sub
End Class
