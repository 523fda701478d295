''' <summary>
''' Drives the terminal history sync. The constructor sets the sync ID from the enum name, and
''' StartProcess passes the download-all flag, the batch ID and that sync ID to a
''' SyncSysTerminalHist before SynchronizeData, while the upload button calls DoUploadNow.
''' </summary>
Public Class cli90480SyncSysTerminalHist

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.SysTerminalHist.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim s As New SyncSysTerminalHist(Me.ProcessIsDownloadAll)
        s.SyncProcessBatchID = Me.SyncProcessBatchID
        s.AcClientSocketSyncID = Me.AcClientSocketSyncID
        s.SynchronizeData(pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnUpload_Click(sender As System.Object, e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
