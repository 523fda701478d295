Imports DevExpress.XtraEditors
Imports SmartAccLibrary
''' <summary>
''' Member panel that runs a SyncMember job whenever StartProcess is invoked. The constructor tags
''' the panel with the Member sync ID. Each run builds a fresh job from the panel's download-all
''' flag, batch ID and sync ID, then hands it the progress bar, status label and log to report into.
''' </summary>
Public Class cli90110SyncMember

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Member.ToString

    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' The download-all flag is read only here, when the job is created, so it must hold its
        ' final value before StartProcess runs.
        With New SyncMember(Me.ProcessIsDownloadAll)
            .SyncProcessBatchID = Me.SyncProcessBatchID
            .AcClientSocketSyncID = Me.AcClientSocketSyncID
            .SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
        End With

    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
