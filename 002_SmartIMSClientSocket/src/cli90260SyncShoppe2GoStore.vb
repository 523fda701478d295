Imports SmartAccLibrary

Public Class cli90260SyncShoppe2GoStore
    Inherits SmartIMSClientSocket.SmartSyncControlBase

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The enum member's name, "Shoppe2GoStore", becomes this panel's ID string. It is set
        ' after InitializeComponent, and DoSyncJob passes it on to the worker.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Shoppe2GoStore.ToString

    End Sub

    ''' <summary>
    ''' This overrides the base class hook, and all of its work happens in DoSyncJob.
    ''' </summary>
    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub

    ''' <summary>
    ''' A new SyncShoppe2GoStore is built on every run, with ProcessIsDownloadAll fixed at
    ''' construction. Both IDs are set before SynchronizeData, which reports into pbarMaster and
    ''' ProcessLog.
    ''' </summary>
    Private Sub DoSyncJob()
        Dim oSyncShoppe2GoStore As New SyncShoppe2GoStore(Me.ProcessIsDownloadAll)
        oSyncShoppe2GoStore.SyncProcessBatchID = Me.SyncProcessBatchID
        oSyncShoppe2GoStore.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oSyncShoppe2GoStore.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        Call DoUpdateNow()
    End Sub
End Class
