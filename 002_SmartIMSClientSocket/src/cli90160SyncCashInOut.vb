Imports SyncBase
Imports SmartAccLibrary
Imports DevExpress.XtraEditors
Imports SmartSync

''' <summary>
''' Cash in/out sync panel. StartProcess, called by the base control, creates a fresh SyncCashInOut
''' job for each run, copies the download-all flag, batch ID and sync ID into it, and runs it with
''' the progress bar and log.
''' </summary>
Public Class cli90160SyncCashInOut
    Inherits SmartSyncControlBase

    ''' <summary>
    ''' The CashInOut enum name set here is the sync ID that every job receives.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.CashInOut.ToString

    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        Dim lProcess As SyncCashInOut
        lProcess = New SyncCashInOut(ProcessIsDownloadAll)
        lProcess.SyncProcessBatchID = SyncProcessBatchID
        lProcess.AcClientSocketSyncID = AcClientSocketSyncID
        lProcess.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
