''' <summary>
''' Runs the confirmed-sales sync from a scheduled panel: StartProcess builds a SyncConfirmSales
''' object and copies the panel's batch ID and sync ID into it before synchronizing.
''' </summary>
Public Class cli90190SyncConfirmSales

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.ConfirmSales.ToString
    End Sub


    Private Sub DoSyncJob()
        Dim objSync As New SyncConfirmSales(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = Me.AcClientSocketSyncID
        ' Only this panel also passes lblProgressStatus, so the job can write status text under
        ' the progress bar.
        objSync.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog)
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
End Class
