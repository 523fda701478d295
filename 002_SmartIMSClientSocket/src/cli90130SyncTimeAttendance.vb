Imports SmartAccLibrary

''' <summary>
''' Time attendance panel that runs a SyncTimeAttendance job on each StartProcess. The job is built
''' from the panel's flag, batch ID and sync ID. Progress is shown only through the bar and log.
''' </summary>
Public Class cli90130SyncTimeAttendance
    Public Sub New()

        ' This call is required by the Windows Form Designer.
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

    ''' <summary>
    ''' Upload is this panel's only manual trigger; it has no download-all or update button.
    ''' </summary>
    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
