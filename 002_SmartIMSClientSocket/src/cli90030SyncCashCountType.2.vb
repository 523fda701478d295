' A sync page for POS cash count types, built like the discount and payment pages but driving a
' SyncCashCountType object.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

Public Class cli90030SyncCashCountType
    Inherits SmartIMSClientSocket.SmartSyncControlBase

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSCashCountType.ToString()

    End Sub

    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub


    Private Sub DoSyncJob()

        ' A fresh job object is made for each run and takes the download-all flag when it is
        ' constructed.
        Dim myCheck As New SyncCashCountType(Me.ProcessIsDownloadAll)
        myCheck.SyncProcessBatchID = Me.SyncProcessBatchID
        myCheck.AcClientSocketSyncID = Me.AcClientSocketSyncID

        myCheck.SynchronizeData(Me.pbarMaster, ProcessLog)

    End Sub

    Private Sub btnDownloadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadAll.Click
        ' Both buttons just hand off to base-class routines, and this page adds no logic of its
        ' own to them.
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
