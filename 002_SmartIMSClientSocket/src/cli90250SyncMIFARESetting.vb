Imports SmartAccLibrary

Public Class cli90250SyncMIFARESetting
    Inherits SmartIMSClientSocket.SmartSyncControlBase

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The enum member's name, "MIFARESetting", becomes this panel's ID string. It is set after
        ' InitializeComponent, and DoSyncJob passes it on to the worker.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.MIFARESetting.ToString

    End Sub

    ''' <summary>
    ''' This overrides the base class hook, and all of its work happens in DoSyncJob.
    ''' </summary>
    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub

    ''' <summary>
    ''' A new SyncMIFARESetting is built on every run, with ProcessIsDownloadAll fixed at
    ''' construction. Both IDs are set before SynchronizeData, which reports into pbarMaster and
    ''' ProcessLog.
    ''' </summary>
    Private Sub DoSyncJob()
        Dim oSyncMIFARESetting As New SyncMIFARESetting(Me.ProcessIsDownloadAll)
        oSyncMIFARESetting.SyncProcessBatchID = Me.SyncProcessBatchID
        oSyncMIFARESetting.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oSyncMIFARESetting.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        Call DoUpdateNow()
    End Sub
End Class
