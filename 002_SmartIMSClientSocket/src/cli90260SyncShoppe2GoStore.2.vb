' Form that runs the Shoppe2Go store sync. The constructor sets its sync ID from the enum value's
' name, and StartProcess builds a SyncShoppe2GoStore worker with the download-all flag, then
' copies the batch ID and that sync ID into it.
Imports SmartAccBusinessLibrary
Imports DevExpress.XtraEditors

Public Class cli90260SyncShoppe2GoStore

    Public Sub New()
        InitializeComponent()
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Shoppe2GoStore.ToString()
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        Dim oSyncShoppe2GoStore As New SyncShoppe2GoStore(Me.ProcessIsDownloadAll)
        oSyncShoppe2GoStore.SyncProcessBatchID = Me.SyncProcessBatchID
        oSyncShoppe2GoStore.AcClientSocketSyncID = Me.AcClientSocketSyncID
        ' The master progress bar and the process log of this form are handed to the worker for
        ' the run.
        oSyncShoppe2GoStore.SynchronizeData(Me.pbarMaster, Me.ProcessLog)

    End Sub

    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        DoUpdateNow()
    End Sub
End Class
