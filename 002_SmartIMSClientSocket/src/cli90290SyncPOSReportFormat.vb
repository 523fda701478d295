Imports SmartAccLibrary.SmartEnumType
''' <summary>
''' Runs the POS report format sync: each StartProcess creates a SyncPOSReportFormat job with the
''' download-all flag, batch ID and sync ID, then SynchronizeData drives the progress bar and log.
''' </summary>
Public Class cli90290SyncPOSReportFormat

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSReportFormat.ToString
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' The mode is read here, when the run starts, and picks a full download or an update of
        ' changed records.
        With New SyncPOSReportFormat(ProcessIsDownloadAll)
            .SyncProcessBatchID = SyncProcessBatchID
            .AcClientSocketSyncID = AcClientSocketSyncID
            .SynchronizeData(pbarMaster, ProcessLog)
        End With
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs)
        DoUpdateNow()
    End Sub
End Class
