Public Class cli90350SyncRazerInvoice
    ''' <summary>
    ''' After the designer builds the controls, the panel tags itself with the RazerInvoice enum
    ''' name, which later travels with every sync object.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.RazerInvoice.ToString
    End Sub



    Protected Overrides Sub StartProcess()


        DoSyncJob()

    End Sub

#Region "Do Sync Job"
    Private Sub DoSyncJob()

        ' A fresh SyncRazerInvoice per run copies the current flag and IDs, so a change made
        ' between runs takes effect on the next one.
        Dim obj As New SyncRazerInvoice(ProcessIsDownloadAll) With {.SyncProcessBatchID = SyncProcessBatchID, .AcClientSocketSyncID = AcClientSocketSyncID}
        obj.SynchronizeData(pbarMaster, ProcessLog)
    End Sub
#End Region

#Region "Events"

    ''' <summary>
    ''' The base class decides how a manual run proceeds; these handlers only pick which kind to
    ''' request.
    ''' </summary>
    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub

#End Region

End Class
