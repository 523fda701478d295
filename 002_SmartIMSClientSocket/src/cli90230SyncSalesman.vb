Imports SmartAccLibrary

Public Class cli90230SyncSalesman
    Inherits SmartIMSClientSocket.SmartSyncControlBase

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The enum member's name, "Salesman", becomes this panel's ID string. It is set after
        ' InitializeComponent, and DoSyncJob passes it on to the worker.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Salesman.ToString

    End Sub

    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub

    ''' <summary>
    ''' A new SyncSalesman is built on every run, so no worker state outlives a run. Both IDs are
    ''' set before SynchronizeData, which reports into pbarMaster and ProcessLog.
    ''' </summary>
    Private Sub DoSyncJob()
        Dim oSyncSalesman As New SyncSalesman(Me.ProcessIsDownloadAll)
        oSyncSalesman.SyncProcessBatchID = Me.SyncProcessBatchID
        oSyncSalesman.AcClientSocketSyncID = Me.AcClientSocketSyncID
        oSyncSalesman.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

    ''' <summary>
    ''' This button calls the inherited DoUploadNow, while the other panels' buttons call
    ''' DoUpdateNow.
    ''' </summary>
    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Call DoUploadNow()
    End Sub
End Class
