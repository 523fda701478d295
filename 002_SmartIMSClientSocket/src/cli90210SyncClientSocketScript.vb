''' <summary>
''' Runs the client script sync, which this panel offers only as Download All besides the schedule;
''' StartProcess builds a SyncClientSocketScript and hands it the progress bar and process log.
''' </summary>
Public Class cli90210SyncClientSocketScript

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.ClientSocketScript.ToString
    End Sub

   
    Private Sub DoSyncJob()
        Dim objSync As New SyncClientSocketScript(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        ' The sync ID set in the constructor travels with the job alongside the batch ID.
        objSync.AcClientSocketSyncID = Me.AcClientSocketSyncID
        objSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
End Class
