' Runs the POS data backup sync. The constructor sets the sync ID, and StartProcess passes the
' work to a SyncPOSDataBackup object along with the progress bar, status label and log.
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports UltimateZip
Imports DevExpress.XtraGrid.Columns
Public Class cli90440SyncPOSDataBackup
    Inherits SmartIMSClientSocket.SmartSyncControlBaseUploadPOSDataBackup

    Public Sub New()
        Me.InitializeComponent()
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSDataBackup.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        Me.DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSync As New SyncPOSDataBackup(Me.ProcessIsDownloadAll)
        ' Batch and sync IDs are copied onto the sync object before SynchronizeData is called.
        aSync.SyncProcessBatchID = Me.SyncProcessBatchID
        aSync.AcClientSocketSyncID = Me.AcClientSocketSyncID

        aSync.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog)

    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub
End Class
