''' <summary>
''' Runs time attendance synchronization. The constructor sets the TimeAttendance sync ID, and
''' StartProcess runs a SyncTimeAttendance job with the batch and sync IDs that reports to the
''' progress bar and log. The upload button starts an upload run.
''' </summary>
Public Class cli90130SyncTimeAttendance
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.TimeAttendance.ToString

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        With New SyncTimeAttendance(Me.ProcessIsDownloadAll)
            .SyncProcessBatchID = Me.SyncProcessBatchID
            .AcClientSocketSyncID = Me.AcClientSocketSyncID
            .SynchronizeData(pbarMaster, ProcessLog)
        End With
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
