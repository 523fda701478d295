''' <summary>
''' Runs the settings sync job. The constructor sets the XilnexSetting enum name as the sync ID
''' before StartProcess can copy it. StartProcess copies that ID and the batch ID into a new
''' SyncXilnexSetting built with the download-all flag. SynchronizeData then reports through the
''' progress bar, status label and log. The buttons call the inherited DoDownloadAllNow and
''' DoUpdateNow.
''' </summary>
Public Class cli90430SyncXilnexSetting
    Inherits SmartSyncControlBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.XilnexSetting.ToString

    End Sub
    Protected Overrides Sub StartProcess()
        DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim aSyncXilnexSetting As New SyncXilnexSetting(Me.ProcessIsDownloadAll)

        aSyncXilnexSetting.SyncProcessBatchID = Me.SyncProcessBatchID
        aSyncXilnexSetting.AcClientSocketSyncID = Me.AcClientSocketSyncID
        aSyncXilnexSetting.SynchronizeData(pbarMaster, lblProgressStatus, Me.ProcessLog)

    End Sub


    Private Sub btnDownloadAll_Click(sender As Object, e As EventArgs) Handles btnDownloadAll.Click
        Me.DoDownloadAllNow()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Me.DoUpdateNow()
    End Sub
End Class
