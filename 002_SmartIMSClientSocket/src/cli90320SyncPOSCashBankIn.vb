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
Public Class cli90320SyncPOSCashBankIn
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = AcClientSocketSyncIDEnum.POSCashBankIn.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()

        ' ProcessIsDownloadAll is passed here too, even though this panel has only an Upload
        ' button; the job is rebuilt on each run with the current batch and sync IDs.
        Dim mySyncPOSCashBankIn As New SyncPOSCashBankIn(ProcessIsDownloadAll) With {
            .SyncProcessBatchID = SyncProcessBatchID,
            .AcClientSocketSyncID = AcClientSocketSyncID
        }

        ' Results show in this panel's progress bar and process log.
        mySyncPOSCashBankIn.SynchronizeData(pbarMaster, ProcessLog)

    End Sub


    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click

        ' Starting the run is left to the base control's DoUploadNow.
        DoUploadNow()

    End Sub


End Class
