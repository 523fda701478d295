Imports SmartAccLibrary

''' <summary>
''' Cash sales panel whose StartProcess builds a new SyncCashSales job from the panel's flag, batch
''' ID and sync ID. Progress is reported through the bar, the status label made visible in the
''' designer, and the log.
''' </summary>
Public Class cli90140SyncCashSales

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.CashSales.ToString

    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        With New SyncCashSales(Me.ProcessIsDownloadAll)
            .SyncProcessBatchID = Me.SyncProcessBatchID
            .AcClientSocketSyncID = Me.AcClientSocketSyncID
            .SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
        End With

    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
