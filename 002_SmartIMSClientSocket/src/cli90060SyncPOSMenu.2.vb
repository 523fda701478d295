''' <summary>
''' Synchronizes POS menus in the same way: each StartProcess call creates a new SyncPOSMenu, gives
''' it the form's batch and sync IDs, and runs SynchronizeData with the form's progress bar and log.
''' </summary>
Public Class cli90060SyncPOSMenu

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSMenu.ToString
    End Sub

    Protected Overrides Sub StartProcess()

        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        ' Download-all is passed to the constructor, so it is read once per run, while the IDs are
        ' assigned afterwards as properties.
        Dim oSync As New SyncPOSMenu(Me.ProcessIsDownloadAll)
        oSync.SyncProcessBatchID = Me.SyncProcessBatchID
        oSync.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Me.DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Me.DoUpdateNow()
    End Sub
End Class
