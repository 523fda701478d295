' Runs the confirm-sales sync from a sync control that has only an upload button. Each run builds
' a SyncConfirmSales from the control's download-all flag and copies over its batch and sync IDs.
Imports RemObjects.SDK
Imports RemObjects.SDK.CodeGen4
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports RemObjects.DataAbstract.Store
Imports RemObjects.DataAbstract.Schema


Public Class cli90190SyncConfirmSales
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.ConfirmSales.ToString
    End Sub


    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim mSyncLogic As SyncConfirmSales

        mSyncLogic = New SyncConfirmSales(ProcessIsDownloadAll)
        mSyncLogic.SyncProcessBatchID = Me.SyncProcessBatchID
        mSyncLogic.AcClientSocketSyncID = Me.AcClientSocketSyncID

        ' Unlike the other sync controls here, this one also passes the progress status label to
        ' SynchronizeData.
        mSyncLogic.SynchronizeData(pbarMaster, lblProgressStatus, ProcessLog)
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        DoUploadNow()
    End Sub
End Class
