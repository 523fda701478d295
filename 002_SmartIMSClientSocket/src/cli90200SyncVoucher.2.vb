' Runs the voucher sync from a sync control. The constructor fixes the Voucher sync ID. Each run
' builds a SyncVoucher from the control's download-all flag, then copies the batch and sync IDs
' onto it.
Imports RemObjects.SDK
Imports RemObjects.SDK.CodeGen4
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports RemObjects.DataAbstract.Store
Imports RemObjects.DataAbstract.Schema


Public Class cli90200SyncVoucher
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.Voucher.ToString
    End Sub


    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim mSyncLogic As SyncVoucher

        mSyncLogic = New SyncVoucher(ProcessIsDownloadAll)
        ' Both IDs are set on the new logic object before SynchronizeData, which reports through
        ' the master progress bar and process log.
        mSyncLogic.SyncProcessBatchID = Me.SyncProcessBatchID
        mSyncLogic.AcClientSocketSyncID = Me.AcClientSocketSyncID

        mSyncLogic.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadAll.Click
        DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        DoUpdateNow()
    End Sub
End Class
