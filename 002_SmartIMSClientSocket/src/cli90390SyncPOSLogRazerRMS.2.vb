' Runs the POS log sync for this control. The constructor tags the control with its sync ID, and
' StartProcess builds a SyncPOSLogRazerRMS object from the control's settings and lets that object
' synchronize.
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports UltimateZip
Imports DevExpress.XtraGrid.Columns
Public Class cli90390SyncPOSLogRazerRMS
    Inherits SmartIMSClientSocket.SmartSyncControlBase

    Public Sub New()
        Me.InitializeComponent()
        ' The ID is the enum member's name as text, and DoSyncJob later copies it onto the sync
        ' object.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSLogRazerRMS.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        Me.DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSync As New SyncPOSLogRazerRMS(Me.ProcessIsDownloadAll)
        aSync.SyncProcessBatchID = Me.SyncProcessBatchID
        aSync.AcClientSocketSyncID = Me.AcClientSocketSyncID

        aSync.SynchronizeData(Me.pbarMaster, Me.ProcessLog)

    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Me.DoUploadNow()
    End Sub
End Class
