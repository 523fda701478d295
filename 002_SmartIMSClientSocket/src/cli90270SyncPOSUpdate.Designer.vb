<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli90270SyncPOSUpdate
    Inherits SmartSyncControlBasePOSUpdate

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnDownloadAll = New DevExpress.XtraEditors.SimpleButton()
        Me.lblFileSize = New DevExpress.XtraEditors.LabelControl()
        Me.lblFileReceived = New DevExpress.XtraEditors.LabelControl()
        Me.lblFileRemaining = New DevExpress.XtraEditors.LabelControl()
        Me.lblFileDownloadSpeed = New DevExpress.XtraEditors.LabelControl()
        Me.lblFileEstimatedTime = New DevExpress.XtraEditors.LabelControl()
        Me.pbarFileDownloadProgress = New DevExpress.XtraEditors.ProgressBarControl()
        Me.lblFileSizeValue = New DevExpress.XtraEditors.LabelControl()
        Me.lblFileReceivedValue = New DevExpress.XtraEditors.LabelControl()
        Me.lblFileRemainingValue = New DevExpress.XtraEditors.LabelControl()
        Me.lblFileDownloadSpeedValue = New DevExpress.XtraEditors.LabelControl()
        Me.lblFileEstimatedTimeValue = New DevExpress.XtraEditors.LabelControl()
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcMain.SuspendLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbarFileDownloadProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gcMain
        '
        Me.gcMain.CaptionImageOptions.Image = Global.SmartIMSClientSocket.My.Resources.Resources.data_down
        Me.gcMain.Controls.Add(Me.lblFileEstimatedTimeValue)
        Me.gcMain.Controls.Add(Me.lblFileDownloadSpeedValue)
        Me.gcMain.Controls.Add(Me.lblFileRemainingValue)
        Me.gcMain.Controls.Add(Me.lblFileReceivedValue)
        Me.gcMain.Controls.Add(Me.lblFileSizeValue)
        Me.gcMain.Controls.Add(Me.pbarFileDownloadProgress)
        Me.gcMain.Controls.Add(Me.lblFileEstimatedTime)
        Me.gcMain.Controls.Add(Me.lblFileDownloadSpeed)
        Me.gcMain.Controls.Add(Me.lblFileRemaining)
        Me.gcMain.Controls.Add(Me.lblFileReceived)
        Me.gcMain.Controls.Add(Me.lblFileSize)
        Me.gcMain.Controls.Add(Me.btnDownloadAll)
        Me.gcMain.Size = New System.Drawing.Size(200, 300)
        Me.gcMain.Text = "POS Update"
        Me.gcMain.Controls.SetChildIndex(Me.btnDownloadAll, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileSize, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileReceived, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileRemaining, 0)
        Me.gcMain.Controls.SetChildIndex(Me.chkSyncAutoRunEnabled, 0)
        Me.gcMain.Controls.SetChildIndex(Me.pbarMaster, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblNextProcessTime, 0)
        Me.gcMain.Controls.SetChildIndex(Me.txtSyncAutoRunInMinute, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label1, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label2, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnProcessState, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblCountDownToRun, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblProgressStatus, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileDownloadSpeed, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileEstimatedTime, 0)
        Me.gcMain.Controls.SetChildIndex(Me.pbarFileDownloadProgress, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileSizeValue, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileReceivedValue, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileRemainingValue, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileDownloadSpeedValue, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblFileEstimatedTimeValue, 0)
        '
        'lblNextProcessTime
        '
        Me.lblNextProcessTime.Location = New System.Drawing.Point(2, 267)
        Me.lblNextProcessTime.Size = New System.Drawing.Size(170, 13)
        Me.lblNextProcessTime.Text = "Next run: 20/10/2020 10:09:00 AM"
        '
        'txtSyncAutoRunInMinute
        '
        Me.txtSyncAutoRunInMinute.Location = New System.Drawing.Point(55, 55)
        Me.txtSyncAutoRunInMinute.Properties.Mask.EditMask = "N00"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(123, 62)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(14, 62)
        '
        'btnProcessState
        '
        Me.btnProcessState.ImageOptions.ImageIndex = 2
        Me.btnProcessState.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        '
        'pbarMaster
        '
        Me.pbarMaster.Location = New System.Drawing.Point(2, 280)
        Me.pbarMaster.Size = New System.Drawing.Size(196, 18)
        '
        'lblProgressStatus
        '
        Me.lblProgressStatus.Location = New System.Drawing.Point(2, 241)
        Me.lblProgressStatus.Visible = True
        '
        'lblCountDownToRun
        '
        Me.lblCountDownToRun.Location = New System.Drawing.Point(2, 254)
        '
        'btnDownloadAll
        '
        Me.btnDownloadAll.Location = New System.Drawing.Point(53, 81)
        Me.btnDownloadAll.Name = "btnDownloadAll"
        Me.btnDownloadAll.Size = New System.Drawing.Size(75, 22)
        Me.btnDownloadAll.TabIndex = 11
        Me.btnDownloadAll.Text = "Download"
        '
        'lblFileSize
        '
        Me.lblFileSize.Location = New System.Drawing.Point(6, 120)
        Me.lblFileSize.Name = "lblFileSize"
        Me.lblFileSize.Size = New System.Drawing.Size(42, 13)
        Me.lblFileSize.TabIndex = 12
        Me.lblFileSize.Text = "File Size:"
        '
        'lblFileReceived
        '
        Me.lblFileReceived.Location = New System.Drawing.Point(5, 140)
        Me.lblFileReceived.Name = "lblFileReceived"
        Me.lblFileReceived.Size = New System.Drawing.Size(48, 13)
        Me.lblFileReceived.TabIndex = 13
        Me.lblFileReceived.Text = "Received:"
        '
        'lblFileRemaining
        '
        Me.lblFileRemaining.Location = New System.Drawing.Point(5, 160)
        Me.lblFileRemaining.Name = "lblFileRemaining"
        Me.lblFileRemaining.Size = New System.Drawing.Size(53, 13)
        Me.lblFileRemaining.TabIndex = 14
        Me.lblFileRemaining.Text = "Remaining:"
        '
        'lblFileDownloadSpeed
        '
        Me.lblFileDownloadSpeed.Location = New System.Drawing.Point(5, 181)
        Me.lblFileDownloadSpeed.Name = "lblFileDownloadSpeed"
        Me.lblFileDownloadSpeed.Size = New System.Drawing.Size(84, 13)
        Me.lblFileDownloadSpeed.TabIndex = 15
        Me.lblFileDownloadSpeed.Text = "Download Speed:"
        '
        'lblFileEstimatedTime
        '
        Me.lblFileEstimatedTime.Location = New System.Drawing.Point(6, 200)
        Me.lblFileEstimatedTime.Name = "lblFileEstimatedTime"
        Me.lblFileEstimatedTime.Size = New System.Drawing.Size(76, 13)
        Me.lblFileEstimatedTime.TabIndex = 16
        Me.lblFileEstimatedTime.Text = "Estimated Time:"
        '
        'pbarFileDownloadProgress
        '
        Me.pbarFileDownloadProgress.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbarFileDownloadProgress.Location = New System.Drawing.Point(2, 223)
        Me.pbarFileDownloadProgress.Name = "pbarFileDownloadProgress"
        Me.pbarFileDownloadProgress.Properties.ShowTitle = True
        Me.pbarFileDownloadProgress.Size = New System.Drawing.Size(196, 18)
        Me.pbarFileDownloadProgress.TabIndex = 17
        '
        'lblFileSizeValue
        '
        Me.lblFileSizeValue.Location = New System.Drawing.Point(64, 120)
        Me.lblFileSizeValue.Name = "lblFileSizeValue"
        Me.lblFileSizeValue.Size = New System.Drawing.Size(4, 13)
        Me.lblFileSizeValue.TabIndex = 18
        Me.lblFileSizeValue.Text = "-"
        '
        'lblFileReceivedValue
        '
        Me.lblFileReceivedValue.Location = New System.Drawing.Point(64, 140)
        Me.lblFileReceivedValue.Name = "lblFileReceivedValue"
        Me.lblFileReceivedValue.Size = New System.Drawing.Size(4, 13)
        Me.lblFileReceivedValue.TabIndex = 19
        Me.lblFileReceivedValue.Text = "-"
        '
        'lblFileRemainingValue
        '
        Me.lblFileRemainingValue.Location = New System.Drawing.Point(64, 160)
        Me.lblFileRemainingValue.Name = "lblFileRemainingValue"
        Me.lblFileRemainingValue.Size = New System.Drawing.Size(4, 13)
        Me.lblFileRemainingValue.TabIndex = 20
        Me.lblFileRemainingValue.Text = "-"
        '
        'lblFileDownloadSpeedValue
        '
        Me.lblFileDownloadSpeedValue.Location = New System.Drawing.Point(93, 181)
        Me.lblFileDownloadSpeedValue.Name = "lblFileDownloadSpeedValue"
        Me.lblFileDownloadSpeedValue.Size = New System.Drawing.Size(4, 13)
        Me.lblFileDownloadSpeedValue.TabIndex = 21
        Me.lblFileDownloadSpeedValue.Text = "-"
        '
        'lblFileEstimatedTimeValue
        '
        Me.lblFileEstimatedTimeValue.Location = New System.Drawing.Point(93, 200)
        Me.lblFileEstimatedTimeValue.Name = "lblFileEstimatedTimeValue"
        Me.lblFileEstimatedTimeValue.Size = New System.Drawing.Size(4, 13)
        Me.lblFileEstimatedTimeValue.TabIndex = 22
        Me.lblFileEstimatedTimeValue.Text = "-"
        '
        'cli90270SyncPOSUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "cli90270SyncPOSUpdate"
        Me.ProcessNextRunTime = New Date(2020, 10, 20, 10, 8, 55, 297)
        Me.Size = New System.Drawing.Size(200, 300)
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcMain.ResumeLayout(False)
        Me.gcMain.PerformLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbarFileDownloadProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnDownloadAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pbarFileDownloadProgress As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents lblFileEstimatedTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileDownloadSpeed As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileRemaining As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileReceived As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileSize As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileEstimatedTimeValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileDownloadSpeedValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileRemainingValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileReceivedValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFileSizeValue As DevExpress.XtraEditors.LabelControl

End Class
