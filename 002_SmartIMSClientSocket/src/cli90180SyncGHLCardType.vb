Imports SyncBase
Imports SmartAccLibrary
Imports DevExpress.XtraEditors
Imports SmartSync

''' <summary>
''' Payment-terminal card type download panel. StartProcess, called by the base control, builds a
''' new SyncGHLCardType job from the download-all flag, batch ID and sync ID and runs it with the
''' progress bar and log. Its two buttons start a run by hand, as Download All or as Update.
''' </summary>
Public Class cli90180SyncGHLCardType
    Inherits SmartSyncControlBase
    ''' <summary>
    ''' The sync ID is the POSGHLCardType enum name, which is copied onto each job.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSGHLCardType.ToString
    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        Dim lProcess As SyncGHLCardType
        lProcess = New SyncGHLCardType(ProcessIsDownloadAll)
        lProcess.SyncProcessBatchID = SyncProcessBatchID
        lProcess.AcClientSocketSyncID = AcClientSocketSyncID
        lProcess.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
