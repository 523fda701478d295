Imports SmartAccClient

''' <summary>
''' Keeps payment types in step for this panel: StartProcess builds a SyncPaymentType job from the
''' download-all flag, copies in the batch and sync IDs, then runs it against the progress bar and
''' log.
''' </summary>
Public Class cli90020SyncPaymentType : Inherits SmartSyncControlBase

    ''' <summary>
    ''' The sync ID is the enum member's name as a string, set after InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSPaymentType.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        With New SyncPaymentType(Me.ProcessIsDownloadAll)
            ' Both IDs are set before SynchronizeData so the job runs under this panel's batch.
            .SyncProcessBatchID = Me.SyncProcessBatchID
            .AcClientSocketSyncID = Me.AcClientSocketSyncID
            .SynchronizeData(Me.pbarMaster, Me.ProcessLog)
        End With
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Me.DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Me.DoUpdateNow()
    End Sub
End Class
