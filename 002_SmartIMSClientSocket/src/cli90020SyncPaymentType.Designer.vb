<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli90020SyncPaymentType
    Inherits SmartSyncControlBase

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the control designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the control designer
    'It can be modified using the control designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnUpdate = New DevExpress.XtraEditors.SimpleButton()
        Me.btnDownloadAll = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcMain.SuspendLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gcMain
        '
        Me.gcMain.CaptionImageOptions.Image = My.Resources.Resources.data_down
        Me.gcMain.Controls.Add(Me.btnUpdate)
        Me.gcMain.Controls.Add(Me.btnDownloadAll)
        Me.gcMain.Text = "Payment Type"
        Me.gcMain.Controls.SetChildIndex(Me.chkSyncAutoRunEnabled, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnProcessState, 0)
        Me.gcMain.Controls.SetChildIndex(Me.pbarMaster, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblNextProcessTime, 0)
        Me.gcMain.Controls.SetChildIndex(Me.txtSyncAutoRunInMinute, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label1, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label2, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnDownloadAll, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnUpdate, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblCountDownToRun, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblProgressStatus, 0)
        '
        'lblNextProcessTime
        '
        Me.lblNextProcessTime.Size = New System.Drawing.Size(163, 13)
        Me.lblNextProcessTime.Text = "Next run: 24/03/2016 5:38:20 PM"
        '
        'txtSyncAutoRunInMinute
        '
        CType(Me.txtSyncAutoRunInMinute.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "N00"
        '
        'btnProcessState
        '
        Me.btnProcessState.ImageOptions.ImageIndex = 2
        Me.btnProcessState.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(94, 75)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(75, 36)
        Me.btnUpdate.TabIndex = 13
        Me.btnUpdate.Text = "Update"
        '
        'btnDownloadAll
        '
        Me.btnDownloadAll.Location = New System.Drawing.Point(5, 75)
        Me.btnDownloadAll.Name = "btnDownloadAll"
        Me.btnDownloadAll.Size = New System.Drawing.Size(75, 36)
        Me.btnDownloadAll.TabIndex = 12
        Me.btnDownloadAll.Text = "Download All"
        '
        'cli90020SyncPaymentType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "cli90020SyncPaymentType"
        Me.ProcessEndTime = New Date(2011, 11, 2, 15, 17, 33, 630)
        Me.ProcessLogDetail = "Success. Time Elapsed : 0.0000 secs"
        Me.ProcessNextRunTime = New Date(2016, 3, 24, 17, 38, 20, 132)
        Me.ProcessStartTime = New Date(2011, 11, 2, 15, 17, 33, 630)
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcMain.ResumeLayout(False)
        Me.gcMain.PerformLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnUpdate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnDownloadAll As DevExpress.XtraEditors.SimpleButton

End Class
