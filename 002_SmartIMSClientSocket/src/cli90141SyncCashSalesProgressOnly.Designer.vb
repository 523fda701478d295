<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli90141SyncCashSalesProgressOnly
    Inherits SmartIMSClientSocket.cli90140SyncCashSales

    'Form overrides dispose to clean up the component list.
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
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcMain.SuspendLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnUpload
        '
        Me.btnUpload.Location = New System.Drawing.Point(280, 3)
        Me.btnUpload.Visible = False
        '
        'gcMain
        '
        Me.gcMain.Size = New System.Drawing.Size(550, 70)
        '
        'lblNextProcessTime
        '
        Me.lblNextProcessTime.Dock = System.Windows.Forms.DockStyle.None
        Me.lblNextProcessTime.Location = New System.Drawing.Point(36, 37)
        Me.lblNextProcessTime.Size = New System.Drawing.Size(170, 13)
        Me.lblNextProcessTime.Text = "Next run: 09-10-2014 11:42:46 AM"
        Me.lblNextProcessTime.Visible = False
        '
        'txtSyncAutoRunInMinute
        '
        Me.txtSyncAutoRunInMinute.Location = New System.Drawing.Point(137, 5)
        CType(Me.txtSyncAutoRunInMinute.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).Mask.EditMask = "N00"
        Me.txtSyncAutoRunInMinute.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(361, 11)
        Me.Label1.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(410, 11)
        Me.Label2.Visible = False
        '
        'btnProcessState
        '
        Me.btnProcessState.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnProcessState.Location = New System.Drawing.Point(507, 32)
        Me.btnProcessState.Size = New System.Drawing.Size(41, 36)
        '
        'pbarMaster
        '
        Me.pbarMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbarMaster.Location = New System.Drawing.Point(2, 32)
        Me.pbarMaster.Size = New System.Drawing.Size(505, 36)
        '
        'chkSyncAutoRunEnabled
        '
        Me.chkSyncAutoRunEnabled.Location = New System.Drawing.Point(205, 5)
        Me.chkSyncAutoRunEnabled.Visible = False
        '
        'cli90141SyncCashSalesProgressOnly
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "cli90141SyncCashSalesProgressOnly"
        Me.ProcessNextRunTime = New Date(2014, 10, 9, 11, 42, 46, 225)
        Me.Size = New System.Drawing.Size(550, 70)
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcMain.ResumeLayout(False)
        Me.gcMain.PerformLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
