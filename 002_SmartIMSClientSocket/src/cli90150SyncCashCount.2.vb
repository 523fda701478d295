''' <summary>
''' Runs the cash count sync when the base form starts its process. It builds a SyncCashCount job,
''' copies the batch and sync IDs, and passes the progress bar and log but no status label.
''' </summary>
Public Class cli90150SyncCashCount

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.CashCount.ToString
    End Sub

#Region "Methods"

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSyncJob As New SyncCashCount(Me.ProcessIsDownloadAll)
        aSyncJob.SyncProcessBatchID = Me.SyncProcessBatchID
        aSyncJob.AcClientSocketSyncID = Me.AcClientSocketSyncID
        aSyncJob.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub
#End Region

End Class
