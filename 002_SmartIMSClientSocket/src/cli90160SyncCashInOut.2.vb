''' <summary>
''' Runs the cash in/out sync when the base form starts its process. It builds a SyncCashInOut job
''' from the download-all flag, copies the batch and sync IDs, and reports to the progress bar and
''' log.
''' </summary>
Public Class cli90160SyncCashInOut

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.CashInOut.ToString

    End Sub
#Region "Methods"

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSyncJob As New SyncCashInOut(Me.ProcessIsDownloadAll)
        aSyncJob.SyncProcessBatchID = Me.SyncProcessBatchID
        aSyncJob.AcClientSocketSyncID = Me.AcClientSocketSyncID
        aSyncJob.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Uploading goes through the base form's DoUploadNow rather than calling DoSyncJob directly.
    ''' </summary>
    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub

#End Region

End Class
