''' <summary>
''' Drives Survey syncing. The constructor sets AcClientSocketSyncID, and each StartProcess builds a
''' new SyncSurvey from ProcessIsDownloadAll and copies both IDs onto it before calling
''' SynchronizeData with the progress bar and log. Buttons just call DoDownloadAllNow and
''' DoUpdateNow.
''' </summary>
Public Class cli90300SyncSurvey
    Inherits SmartSyncControlBase


    Public Sub New()
        InitializeComponent()
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Survey.ToString
    End Sub

    Protected Overrides Sub StartProcess()

        DoSyncJob()

    End Sub
    Private Sub DoSyncJob()
        Dim lSyncSurvey As New SyncSurvey(ProcessIsDownloadAll)
        lSyncSurvey.SyncProcessBatchID = SyncProcessBatchID
        lSyncSurvey.AcClientSocketSyncID = AcClientSocketSyncID
        lSyncSurvey.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
