Imports SyncBase
Imports SmartAccLibrary
Imports DevExpress.XtraEditors
Imports SmartSync

''' <summary>
''' Staff meal sync panel. Each time the base control calls StartProcess, a new SyncStaffMeal job is
''' built with the panel's download-all flag, batch ID and sync ID, then run against the progress
''' bar and log.
''' </summary>
Public Class cli90170SyncStaffMeal
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.StaffMeal.ToString
    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub
    Private Sub DoSyncJob()
        Dim lProcess As SyncStaffMeal
        lProcess = New SyncStaffMeal(ProcessIsDownloadAll)
        lProcess.SyncProcessBatchID = SyncProcessBatchID
        lProcess.AcClientSocketSyncID = AcClientSocketSyncID
        lProcess.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    ''' <summary>
    ''' Manual upload, which the base DoUploadNow takes from here.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
