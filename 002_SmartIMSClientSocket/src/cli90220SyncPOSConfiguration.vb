''' <summary>
''' Runs the till configuration upload, with an Upload button beside the schedule; StartProcess
''' builds a SyncPOSConfiguration carrying the panel's download-all flag, batch ID and sync ID, then
''' synchronizes against the progress bar and log.
''' </summary>
Public Class cli90220SyncPOSConfiguration

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSConfiguration.ToString
    End Sub

   
    Private Sub DoSyncJob()
        Dim objSync As New SyncPOSConfiguration(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = Me.AcClientSocketSyncID
        objSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
End Class
