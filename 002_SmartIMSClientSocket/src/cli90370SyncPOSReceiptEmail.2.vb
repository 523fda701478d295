' Runs the POS receipt email synchronisation. The control sets the POSReceiptEmail sync ID when it
' is constructed. Through the StartProcess override it builds and runs a SyncPOSReceiptEmail
' worker. Both buttons only call inherited methods.
Imports SmartAccLibrary.UICommonFunc
Imports SmartAccLibrary.SmartAccClassEnumLib

Public Class cli90370SyncPOSReceiptEmail
    Inherits SmartSyncControlBase

    Sub New()
        InitializeComponent()
        ' The enum member's name is stored as a string and passed on to the worker in DoSyncJob.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSReceiptEmail.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' The worker is recreated on each run, so the download-all flag, batch ID and sync ID
        ' reflect the current state. It writes to this control's progress bar and log.
        With New SyncPOSReceiptEmail(ProcessIsDownloadAll)
            .SyncProcessBatchID = SyncProcessBatchID
            .AcClientSocketSyncID = AcClientSocketSyncID
            .SynchronizeData(pbarMaster, ProcessLog)
        End With
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
