Imports SmartAccLibrary

Public Class cli90240SyncINCardSetting
    Inherits SmartIMSClientSocket.SmartSyncControlBase

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The enum member's name, "INCardSetting", becomes this panel's ID string. It is set after
        ' InitializeComponent, and DoSyncJob passes it on to the worker.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.INCardSetting.ToString

    End Sub

    ''' <summary>
    ''' This overrides the base class hook, and all of its work happens in DoSyncJob.
    ''' </summary>
    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub

    ''' <summary>
    ''' A new SyncINCardSetting is built on every run, with ProcessIsDownloadAll fixed at
    ''' construction. Both IDs are set before SynchronizeData, which reports into pbarMaster and
    ''' ProcessLog.
    ''' </summary>
    Private Sub DoSyncJob()
        Dim oSyncINCardSetting As New SyncINCardSetting(Me.ProcessIsDownloadAll)
        oSyncINCardSetting.SyncProcessBatchID = Me.SyncProcessBatchID
        oSyncINCardSetting.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oSyncINCardSetting.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        Call DoUpdateNow()
    End Sub
End Class
