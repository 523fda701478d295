Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils


Public Class cli90240SyncINCardSetting

    Public Sub New()
        InitializeComponent()
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.INCardSetting.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim objSync As New SyncINCardSetting(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = Me.AcClientSocketSyncID

        objSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    ''' <summary>
    ''' This form's button calls DoUpdateNow rather than DoUploadNow.
    ''' </summary>
    Private Sub btnSynchronize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSynchronize.Click
        Me.DoUpdateNow()
    End Sub
End Class
