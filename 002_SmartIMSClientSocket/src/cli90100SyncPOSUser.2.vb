''' <summary>
''' Runs a POS user sync: the constructor sets the POSUser sync ID, and StartProcess builds a
''' SyncPOSUser job that carries the batch and sync IDs and reports to the form's progress bar,
''' status label and log.
''' </summary>
Public Class cli90100SyncPOSUser
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSUser.ToString

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' The download-all flag is fixed when the job is created.
        With New SyncPOSUser(Me.ProcessIsDownloadAll)
            .SyncProcessBatchID = Me.SyncProcessBatchID
            .AcClientSocketSyncID = Me.AcClientSocketSyncID
            .SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
        End With
    End Sub

    Private Sub btnSynchronize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSynchronize.Click
        DoProcessNow()
    End Sub
End Class
