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
Public Class cli90310SyncReferral
    Inherits SmartSyncControlBase

    ''' <summary>
    ''' The sync ID is the enum member's name as text; it is set after InitializeComponent so that
    ''' it is in place once the designer setup has run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = AcClientSocketSyncIDEnum.Referral.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        ' A new SyncReferral is built on every run, so the download-all flag, batch ID and sync ID
        ' it carries are read from the panel when the job starts.
        Dim mySyncReferral As New SyncReferral(ProcessIsDownloadAll) With {
            .SyncProcessBatchID = SyncProcessBatchID,
            .AcClientSocketSyncID = AcClientSocketSyncID
        }
        ' Progress and messages are reported into this panel's own bar and log.
        mySyncReferral.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
