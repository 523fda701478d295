Public Class cli90060SyncPOSMenu
    ''' <summary>
    ''' Takes the sync ID from the POSMenu enum member's name, so every job built here carries it.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSMenu.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    ''' <summary>
    ''' Builds a fresh SyncPOSMenu for each run with the panel's download-all flag, and sets the
    ''' batch and sync IDs before SynchronizeData, which reports into the progress bar and log.
    ''' </summary>
    Private Sub DoSyncJob()
        Dim oDoProcess As New SyncPOSMenu(Me.ProcessIsDownloadAll)
        oDoProcess.SyncProcessBatchID = Me.SyncProcessBatchID
        oDoProcess.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oDoProcess.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadAll.Click
        Me.DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Me.DoUpdateNow()
    End Sub
End Class
