Imports SyncBase
Imports SmartAccLibrary
Imports DevExpress.XtraEditors
Imports SmartSync

''' <summary>
''' Cash count sync panel. The base control calls StartProcess, which builds a new SyncCashCount job
''' from the panel's download-all flag, batch ID and sync ID, then runs it against the progress bar
''' and log; Upload goes through the base DoUploadNow.
''' </summary>
Public Class cli90150SyncCashCount
    Inherits SmartSyncControlBase

    ''' <summary>
    ''' Tags the panel with the CashCount enum name, which DoSyncJob copies onto every job.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.CashCount.ToString

    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim lProcess As SyncCashCount
        lProcess = New SyncCashCount(ProcessIsDownloadAll)
        lProcess.SyncProcessBatchID = SyncProcessBatchID
        lProcess.AcClientSocketSyncID = AcClientSocketSyncID
        lProcess.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
