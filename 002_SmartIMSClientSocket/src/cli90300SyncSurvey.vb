Imports SmartAccLibrary.SmartEnumType
''' <summary>
''' Runs the survey sync: each StartProcess creates a SyncSurvey job from the download-all flag, and
''' the two buttons start a full download or an update through the base control.
''' </summary>
Public Class cli90300SyncSurvey

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Survey.ToString
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        With New SyncSurvey(ProcessIsDownloadAll)
            ' Both IDs are set before SynchronizeData, so the job already has this panel's batch
            ' and sync ID when it runs.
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
