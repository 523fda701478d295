' Runs the POS terminal shift sync. The constructor sets the sync ID, StartProcess passes the work
' to a SyncPOSTerminalShift object, and the upload button calls the base class's DoUploadNow.
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports UltimateZip
Imports DevExpress.XtraGrid.Columns
Public Class cli90420SyncPOSTerminalShift
    Inherits SmartIMSClientSocket.SmartSyncControlBaseUploadPOSTerminalShift

    Public Sub New()
        Me.InitializeComponent()
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSTerminalShift.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        Me.DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSync As New SyncPOSTerminalShift(Me.ProcessIsDownloadAll)
        ' Both IDs are set on the sync object before SynchronizeData runs, and that call receives
        ' the progress bar and process log.
        aSync.SyncProcessBatchID = Me.SyncProcessBatchID
        aSync.AcClientSocketSyncID = Me.AcClientSocketSyncID

        aSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)

    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub
End Class
