''' <summary>
''' Runs the Notice2GoStore sync: the constructor stores that enum name as the sync ID, and each
''' StartProcess hands it, with the batch ID, to a new SyncNotice2GoStore.
''' </summary>
Public Class cli90410SyncNotice2GoStore
    Inherits SmartSyncControlBase

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Notice2GoStore.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' A new sync object is built on every run, and the download-all flag is fixed at
        ' construction.
        Dim objSync As New SyncNotice2GoStore(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = AcClientSocketSyncID
        objSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnSynchronize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSynchronize.Click
        DoUpdateNow()
    End Sub
End Class
