' Runs the Xilnex setting sync. The constructor sets the sync ID, StartProcess hands the work to a
' SyncXilnexSetting object, and two buttons call the base class's download-all and update
' routines.
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports UltimateZip
Imports DevExpress.XtraGrid.Columns
Public Class cli90430SyncXilnexSetting
    Inherits SmartSyncControlBase

    Public Sub New()
        Me.InitializeComponent()
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.XilnexSetting.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        Me.DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' ProcessIsDownloadAll is read only here, so the sync object gets the flag's value at the
        ' moment the job starts.
        Dim aSync As New SyncXilnexSetting(Me.ProcessIsDownloadAll)
        aSync.SyncProcessBatchID = Me.SyncProcessBatchID
        aSync.AcClientSocketSyncID = Me.AcClientSocketSyncID

        aSync.SynchronizeData(Me.pbarMaster, Me.lblProgressStatus, Me.ProcessLog)

    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Me.DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Me.DoUpdateNow()
    End Sub
End Class
