' Form that runs the POS update sync. The constructor names its sync ID after the POSUpdate enum
' value. StartProcess creates a SyncPOSUpdate worker from the download-all flag, gives it the
' batch and sync IDs, and starts the synchronisation.
Imports SmartAccBusinessLibrary
Imports DevExpress.XtraEditors

Public Class cli90270SyncPOSUpdate

    Public Sub New()
        InitializeComponent()
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSUpdate.ToString()
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        Dim oSyncProcess As New SyncPOSUpdate(Me.ProcessIsDownloadAll)
        oSyncProcess.SyncProcessBatchID = Me.SyncProcessBatchID
        oSyncProcess.AcClientSocketSyncID = Me.AcClientSocketSyncID
        ' Besides the master bar, status label and log, this call also passes the file-download
        ' bar and the labels for size, received, remaining, speed and estimated time.
        oSyncProcess.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog, Me.pbarFileDownloadProgress, Me.lblFileSizeValue, Me.lblFileReceivedValue, Me.lblFileRemainingValue, Me.lblFileDownloadSpeedValue, Me.lblFileEstimatedTimeValue)

    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

End Class
