Imports SmartAccLibrary


Public Class cli90450SyncXilnexSalesSubmit
    Inherits SmartSyncControlBaseUploadXilnexSalesSubmit

    ''' <summary>
    ''' The sync ID is set after InitializeComponent and is the enum member's name as text, not its
    ''' numeric value.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.XilnexSalesSubmit.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        Dim syncMaster As New SyncXilnexSalesSubmit(ProcessIsDownloadAll)
        ' Both IDs are copied onto the worker before SynchronizeData, which is given only the
        ' progress bar, status label and current log.
        syncMaster.SyncProcessBatchID = SyncProcessBatchID
        syncMaster.AcClientSocketSyncID = AcClientSocketSyncID
        syncMaster.SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
        ' After the run, the panel's log is replaced with the worker's, so the panel keeps
        ' whatever log the worker ends with.
        ProcessLog = syncMaster.ProcessLog

    End Sub

    Private Sub btnUpload_Click(sender As Object, e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
