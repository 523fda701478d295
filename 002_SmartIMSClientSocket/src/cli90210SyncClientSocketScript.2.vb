' Runs the client socket script sync from a sync control that offers only a download-all button.
' Each run builds a SyncClientSocketScript from the control's download-all flag, batch ID and sync
' ID.
Imports RemObjects.SDK
Imports RemObjects.SDK.CodeGen4
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports RemObjects.DataAbstract.Store
Imports RemObjects.DataAbstract.Schema


Public Class cli90210SyncClientSocketScript
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.ClientSocketScript.ToString
    End Sub


    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim mSyncLogic As SyncClientSocketScript

        mSyncLogic = New SyncClientSocketScript(Me.ProcessIsDownloadAll)
        mSyncLogic.SyncProcessBatchID = Me.SyncProcessBatchID
        mSyncLogic.AcClientSocketSyncID = Me.AcClientSocketSyncID

        mSyncLogic.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnDownloadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadAll.Click
        ' Hands off to the base control's download-all routine; this control has no update or
        ' upload button.
        DoDownloadAllNow()
    End Sub
End Class
