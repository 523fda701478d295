Imports SmartAccLibrary.SmartEnumType
''' <summary>
''' Runs the POS setting sync: StartProcess builds a new SyncPOSSetting job from the panel's
''' download-all flag, copies in the batch and sync IDs, then has it report into the progress bar
''' and process log.
''' </summary>
Public Class cli90280SyncPOSSetting


    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' The sync ID is the enum member's name as text, and every job DoSyncJob builds carries
        ' it.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSSetting.ToString
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        With New SyncPOSSetting(ProcessIsDownloadAll)
            .SyncProcessBatchID = SyncProcessBatchID
            .AcClientSocketSyncID = AcClientSocketSyncID
            .SynchronizeData(pbarMaster, ProcessLog)
        End With
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
