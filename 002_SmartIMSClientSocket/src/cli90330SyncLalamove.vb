Imports System.Data.SqlClient
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraWizard.Controls
Imports Newtonsoft.Json
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.DataFilters
Imports RemObjects.SDK
Imports SmartAccLibrary.SmartAccConnection
Imports SmartIMSClientSocket.SmartSyncControl
Imports SmartUtil
Public Class cli90330SyncLalamove
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = AcClientSocketSyncIDEnum.Lalamove.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        ' The job object is created per run; the base control's current flag, batch ID and sync ID
        ' are copied into it just before SynchronizeData runs.
        Dim mySyncLalamove As New SyncLalamove(ProcessIsDownloadAll) With {
            .SyncProcessBatchID = SyncProcessBatchID,
            .AcClientSocketSyncID = AcClientSocketSyncID
        }

        mySyncLalamove.SynchronizeData(pbarMaster, ProcessLog)

    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        ' Both buttons only hand off to the base control, which decides how the run starts.
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
