<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli90420SyncPosEReceipt
    Inherits SmartSyncControlBase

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
        Me.btnSynchronize = New DevExpress.XtraEditors.SimpleButton()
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
        Me.gcMain.Controls.Add(Me.btnSynchronize)
        Me.gcMain.Text = "POS E-Receipt"
        Me.gcMain.Controls.SetChildIndex(Me.lblSemaphoreSlimCurrentCount, 0)
        Me.gcMain.Controls.SetChildIndex(Me.chkSyncAutoRunEnabled, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnProcessState, 0)
        Me.gcMain.Controls.SetChildIndex(Me.pbarMaster, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblNextProcessTime, 0)
        Me.gcMain.Controls.SetChildIndex(Me.txtSyncAutoRunInMinute, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label1, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label2, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnSynchronize, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblCountDownToRun, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblProgressStatus, 0)
        '
        'lblNextProcessTime
        '
        Me.lblNextProcessTime.Size = New System.Drawing.Size(163, 13)
        Me.lblNextProcessTime.Text = "Next run: 06-10-2017 3:19:03 PM"
        '
        'txtSyncAutoRunInMinute
        '
        DirectCast(Me.txtSyncAutoRunInMinute.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "N00"
        '
        'btnProcessState
        '
        Me.btnProcessState.ImageOptions.ImageIndex = 2
        Me.btnProcessState.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'chkSyncAutoRunEnabled
        '
        Me.chkSyncAutoRunEnabled.Size = New System.Drawing.Size(112, 20)
        '
        'btnSynchronize
        '
        Me.btnSynchronize.Location = New System.Drawing.Point(53, 75)
        Me.btnSynchronize.Name = "btnSynchronize"
        Me.btnSynchronize.Size = New System.Drawing.Size(75, 36)
        Me.btnSynchronize.TabIndex = 13
        Me.btnSynchronize.Text = "Synchronize"
        '
        'cli90420SyncPosEReceipt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "cli90420SyncPosEReceipt"
        Me.ProcessNextRunTime = New Date(2017, 10, 6, 15, 19, 3, 224)
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcMain.ResumeLayout(False)
        Me.gcMain.PerformLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnSynchronize As DevExpress.XtraEditors.SimpleButton

End Class
