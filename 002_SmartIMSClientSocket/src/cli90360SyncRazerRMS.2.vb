' Runs the RazerRMS synchronisation. The constructor stores the RazerRMS sync ID. The base class's
' StartProcess hook then builds a SyncRazerRMS worker and runs it. Both button handlers only call
' inherited methods.
Imports SmartAccLibrary.UICommonFunc
Imports SmartAccLibrary.SmartAccClassEnumLib

Public Class cli90360SyncRazerRMS
    Inherits SmartSyncControlBase

    Sub New()
        InitializeComponent()
        ' The enum member's name is kept as text, and each worker receives it in DoSyncJob.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.RazerRMS.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' Each run builds its own worker from the current download-all flag and batch ID. Progress
        ' and log output go to this control's bar and log.
        With New SyncRazerRMS(ProcessIsDownloadAll)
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
