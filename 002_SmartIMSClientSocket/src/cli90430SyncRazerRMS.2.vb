''' <summary>
''' Runs the RazerRMS sync with two triggers, a download-all button and an update button, each
''' handled by a base-class method, while StartProcess builds a SyncRazerRMS from the control's
''' download-all flag, batch ID and sync ID.
''' </summary>
Public Class cli90430SyncRazerRMS
    Inherits SmartSyncControlBase

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.RazerRMS.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim objSync As New SyncRazerRMS(Me.ProcessIsDownloadAll)
        objSync.SyncProcessBatchID = Me.SyncProcessBatchID
        objSync.AcClientSocketSyncID = AcClientSocketSyncID
        objSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    ''' <summary>
    ''' This is the full-download path; btnUpdate below takes the update path.
    ''' </summary>
    Private Sub btnDownloadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
