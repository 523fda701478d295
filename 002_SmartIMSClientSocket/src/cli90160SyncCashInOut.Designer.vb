Imports SmartSync

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli90160SyncCashInOut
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
        Me.components = New System.ComponentModel.Container
        Me.btnUpload = New DevExpress.XtraEditors.SimpleButton
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcMain.SuspendLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gcMain
        '
        Me.gcMain.CaptionImageOptions.Image = Global.SmartIMSClientSocket.My.Resources.Resources.data_up
        Me.gcMain.Controls.Add(Me.btnUpload)
        Me.gcMain.Text = "Cash In/Out"
        Me.gcMain.Controls.SetChildIndex(Me.chkSyncAutoRunEnabled, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnProcessState, 0)
        Me.gcMain.Controls.SetChildIndex(Me.pbarMaster, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblNextProcessTime, 0)
        Me.gcMain.Controls.SetChildIndex(Me.txtSyncAutoRunInMinute, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label1, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label2, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnUpload, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblCountDownToRun, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblProgressStatus, 0)
        '
        'lblNextProcessTime
        '
        Me.lblNextProcessTime.Size = New System.Drawing.Size(170, 13)
        Me.lblNextProcessTime.Text = "Next run: 06-09-2013 11:52:32 AM"
        '
        'txtSyncAutoRunInMinute
        '
        Me.txtSyncAutoRunInMinute.Properties.Mask.EditMask = "N00"
        '
        'btnProcessState
        '
        Me.btnProcessState.ImageOptions.ImageIndex = 2
        Me.btnProcessState.ImageOptions.Location = CType(2, DevExpress.XtraEditors.ImageLocation)
        '
        'btnUpload
        '
        Me.btnUpload.Location = New System.Drawing.Point(55, 75)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(75, 36)
        Me.btnUpload.TabIndex = 16
        Me.btnUpload.Text = "Upload"
        '
        'cli90160SyncCashInOut
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "cli90160SyncCashInOut"
        Me.ProcessNextRunTime = New Date(2013, 9, 6, 11, 52, 32, 86)
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcMain.ResumeLayout(False)
        Me.gcMain.PerformLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents btnUpload As DevExpress.XtraEditors.SimpleButton
End Class
