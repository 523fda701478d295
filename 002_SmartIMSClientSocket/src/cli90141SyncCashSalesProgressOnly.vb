Imports SmartAccLibrary

Public Class cli90141SyncCashSalesProgressOnly
    Inherits cli90140SyncCashSales

    Public Sub New()
        ' This call initializes the components in the Windows Form.
        InitializeComponent()
    End Sub

    Protected Overrides Sub StartProcess()
        ' Pending window messages are processed first, so the panel can repaint before the sync
        ' begins.
        Application.DoEvents()

        ' The worker takes this panel's batch and sync IDs. Its log replaces ProcessLog once the
        ' run returns.
        Dim sync As New SyncCashSales(ProcessIsDownloadAll)
        sync.SyncProcessBatchID = SyncProcessBatchID
        sync.AcClientSocketSyncID = AcClientSocketSyncID
        sync.SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
        ProcessLog = sync.ProcessLog
    End Sub

End Class
