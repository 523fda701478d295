''' <summary>
''' Drives POSCashBankIn syncing. The constructor sets AcClientSocketSyncID, and StartProcess builds
''' a new SyncPOSCashBankIn from ProcessIsDownloadAll, copies the batch and sync IDs onto it, then
''' calls SynchronizeData. The one button here calls DoUploadNow.
''' </summary>
Public Class cli90320SyncPOSCashBankIn
    Inherits SmartSyncControlBase


    Public Sub New()
        InitializeComponent()
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSCashBankIn.ToString
    End Sub

    Protected Overrides Sub StartProcess()

        DoSyncJob()

    End Sub

    Private Sub DoSyncJob()
        Dim lSyncPOSCashBankIn As New SyncPOSCashBankIn(ProcessIsDownloadAll)
        lSyncPOSCashBankIn.SyncProcessBatchID = SyncProcessBatchID
        lSyncPOSCashBankIn.AcClientSocketSyncID = AcClientSocketSyncID
        lSyncPOSCashBankIn.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
