''' <summary>
''' Runs the staff meal sync when the base form starts its process. It builds a SyncStaffMeal job,
''' gives it the form's batch and sync IDs, and reports progress through the progress bar and
''' process log.
''' </summary>
Public Class cli90170SyncStaffMeal

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.StaffMeal.ToString

    End Sub

#Region "Methods"

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' ProcessIsDownloadAll is fixed at construction, so the job keeps the value the form had
        ' when this call was made.
        Dim aSyncJob As New SyncStaffMeal(Me.ProcessIsDownloadAll)
        aSyncJob.SyncProcessBatchID = Me.SyncProcessBatchID
        aSyncJob.AcClientSocketSyncID = Me.AcClientSocketSyncID
        aSyncJob.SynchronizeData(Me.pbarMaster, Me.ProcessLog)
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub

#End Region

End Class
