Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Public Class cli90360SyncRazerRMS

    ''' <summary>
    ''' InitializeComponent has to run first so the designer's buttons exist; the sync ID is then
    ''' stored as the enum member's name, as a string.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.RazerRMS.ToString
    End Sub



    Protected Overrides Sub StartProcess()


        DoSyncJob()

    End Sub

#Region "Do Sync Job"
    Private Sub DoSyncJob()

        ' A new SyncRazerRMS is built on every run and is given the download-all flag, the batch
        ' ID and the sync ID as they stand at that moment.
        Dim obj As New SyncRazerRMS(ProcessIsDownloadAll) With {.SyncProcessBatchID = SyncProcessBatchID, .AcClientSocketSyncID = AcClientSocketSyncID}
        obj.SynchronizeData(pbarMaster, ProcessLog)
    End Sub
#End Region

#Region "Events"

    ''' <summary>
    ''' Both handlers defer to base-class methods, so this panel supplies only the job that
    ''' StartProcess runs.
    ''' </summary>
    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub

#End Region

End Class
