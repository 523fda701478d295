''' <summary>
''' Runs the cash sales sync when the base form starts its process. It builds a SyncCashSales job,
''' copies the form's batch and sync IDs into it, and passes the progress bar, status label and log.
''' </summary>
Public Class cli90140SyncCashSales

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.CashSales.ToString

    End Sub

#Region "Methods"

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' The ID properties are set before SynchronizeData so the job has them when it runs.
        Dim aSyncJob As New SyncCashSales(Me.ProcessIsDownloadAll)
        aSyncJob.SyncProcessBatchID = Me.SyncProcessBatchID
        aSyncJob.AcClientSocketSyncID = Me.AcClientSocketSyncID
        aSyncJob.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog)
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub

#End Region

End Class
