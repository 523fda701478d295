''' <summary>
''' Runs the tax sync job. The constructor stores the AcTax enum name as the sync ID. StartProcess
''' builds a SyncAcTax with the download-all flag, copies in the batch ID and that sync ID, then
''' runs SynchronizeData with the progress bar, status label and log. The buttons call the inherited
''' DoDownloadAllNow and DoUpdateNow.
''' </summary>
Public Class cli90410SyncAcTax
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.AcTax.ToString

    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSyncAcTax As New SyncAcTax(Me.ProcessIsDownloadAll)
        aSyncAcTax.SyncProcessBatchID = Me.SyncProcessBatchID
        aSyncAcTax.AcClientSocketSyncID = Me.AcClientSocketSyncID
        aSyncAcTax.SynchronizeData(pbarMaster, lblProgressStatus, Me.ProcessLog)
    End Sub


    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Me.DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Me.DoUpdateNow()
    End Sub
End Class
