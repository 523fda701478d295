''' <summary>
''' Runs the POS terminal shift upload job. The constructor sets the POSTerminalShift sync ID.
''' StartProcess creates a SyncPOSTerminalShift with the download-all flag, passes it the batch and
''' sync IDs, and calls SynchronizeData with only the progress bar and log. The Upload button calls
''' DoUploadNow.
''' </summary>
Public Class cli90420SyncPOSTerminalShift
    Inherits SmartSyncControlBaseUploadPOSTerminalShift


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSTerminalShift.ToString

    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSyncPOSTerminalShift As New SyncPOSTerminalShift(Me.ProcessIsDownloadAll)
        aSyncPOSTerminalShift.SyncProcessBatchID = Me.SyncProcessBatchID
        aSyncPOSTerminalShift.AcClientSocketSyncID = Me.AcClientSocketSyncID
        aSyncPOSTerminalShift.SynchronizeData(pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub
End Class
