''' <summary>
''' Designer class for the POS update sync: the constructor tags it with the POSUpdate sync ID, and
''' StartProcess builds a SyncPOSUpdate that receives this instance's IDs and progress controls.
''' </summary>
Public Class cli90270SyncPOSUpdate
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSUpdate.ToString
    End Sub
    Protected Overrides Sub StartProcess()

        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim oSyncProcess As New SyncPOSUpdate(ProcessIsDownloadAll)
        ' Both IDs are set before SynchronizeData so that the run carries this instance's batch
        ' and sync IDs.
        oSyncProcess.SyncProcessBatchID = Me.SyncProcessBatchID
        oSyncProcess.AcClientSocketSyncID = AcClientSocketSyncID
        oSyncProcess.SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog, pbarFileDownloadProgress,
                                     lblFileSizeValue, lblFileReceivedValue, lblFileRemainingValue, lblFileDownloadSpeedValue, lblFileEstimatedTimeValue)
    End Sub


    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        ' The handler only forwards the click to DoDownloadAllNow.
        DoDownloadAllNow()
    End Sub
End Class
