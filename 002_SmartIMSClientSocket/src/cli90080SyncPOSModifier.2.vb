''' <summary>
''' Synchronizes POS modifier data. The constructor tags the form with the POSModifier sync ID.
''' StartProcess builds a SyncPOSModifier with the download-all flag, batch ID and sync ID, then
''' runs it against the progress bar and process log. The two buttons start the base class's update
''' or full-download runs.
''' </summary>
Public Class cli90080SyncPOSModifier
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSModifier.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim lSyncPOSModifier As New SyncPOSModifier(Me.ProcessIsDownloadAll)

        lSyncPOSModifier.SyncProcessBatchID = Me.SyncProcessBatchID
        lSyncPOSModifier.AcClientSocketSyncID = Me.AcClientSocketSyncID
        lSyncPOSModifier.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Call Me.DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Call Me.DoUpdateNow()
    End Sub

End Class
