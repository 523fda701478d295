' Runs a Xilnex sales-submit sync from a control whose base class calls StartProcess. The job is
' built with the download-all flag and this control's batch and sync IDs, and reports progress
' through its bar, label and log.
Imports SmartAccLibrary
Imports DevExpress.XtraEditors

Public Class cli90450SyncXilnexSalesSubmit
    Inherits SmartSyncControlBaseUploadXilnexSalesSubmit

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.XilnexSalesSubmit.ToString
    End Sub


    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim syncHq As New SyncXilnexSalesSubmit(ProcessIsDownloadAll)
        ' Both IDs are assigned before SynchronizeData so the job runs with them.
        syncHq.SyncProcessBatchID = SyncProcessBatchID
        syncHq.AcClientSocketSyncID = AcClientSocketSyncID

        syncHq.SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub


End Class
