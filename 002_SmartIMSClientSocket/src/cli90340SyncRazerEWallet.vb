Public Class cli90340SyncRazerEWallet
    ''' <summary>
    ''' The designer call comes before the sync ID is set, and the ID is the RazerEWallet enum name
    ''' turned into a string.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.RazerEWallet.ToString
    End Sub



    Protected Overrides Sub StartProcess()


        DoSyncJob()

    End Sub

#Region "Do Sync Job"
    Private Sub DoSyncJob()

        ' Each run gets its own SyncRazerEWallet object, so nothing carries over between runs
        ' except what the base class keeps.
        Dim obj As New SyncRazerEWallet(ProcessIsDownloadAll) With {.SyncProcessBatchID = SyncProcessBatchID, .AcClientSocketSyncID = AcClientSocketSyncID}
        obj.SynchronizeData(pbarMaster, ProcessLog)
    End Sub
#End Region

#Region "Events"

    ''' <summary>
    ''' Download All and Update both start a run through the base class rather than calling
    ''' DoSyncJob directly.
    ''' </summary>
    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub

#End Region

End Class
