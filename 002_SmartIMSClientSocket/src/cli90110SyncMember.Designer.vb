<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli90110SyncMember
    Inherits SmartIMSClientSocket.SmartSyncControlBaseMemberOnly

    'UserControl 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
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
        Me.gcMain.CaptionImageOptions.Image = My.Resources.Resources.data_replace
        Me.gcMain.Controls.Add(Me.btnUpdate)
        Me.gcMain.Controls.Add(Me.btnDownloadAll)
        Me.gcMain.Text = "Member"
        Me.gcMain.Controls.SetChildIndex(Me.pbarMaster, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblNextProcessTime, 0)
        Me.gcMain.Controls.SetChildIndex(Me.chkSyncAutoRunEnabled, 0)
        Me.gcMain.Controls.SetChildIndex(Me.txtSyncAutoRunInMinute, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label1, 0)
        Me.gcMain.Controls.SetChildIndex(Me.Label2, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnProcessState, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnDownloadAll, 0)
        Me.gcMain.Controls.SetChildIndex(Me.btnUpdate, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblCountDownToRun, 0)
        Me.gcMain.Controls.SetChildIndex(Me.lblProgressStatus, 0)
        '
        'lblNextProcessTime
        '
        Me.lblNextProcessTime.Size = New System.Drawing.Size(164, 13)
        Me.lblNextProcessTime.Text = "Next run: 25/5/2022 11:40:12 AM"
        '
        'txtSyncAutoRunInMinute
        '
        Me.txtSyncAutoRunInMinute.Properties.Mask.EditMask = "N00"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(123, 53)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(14, 53)
        '
        'btnProcessState
        '
        Me.btnProcessState.ImageOptions.ImageIndex = 2
        Me.btnProcessState.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'lblProgressStatus
        '
        Me.lblProgressStatus.Visible = True
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(96, 75)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(75, 36)
        Me.btnUpdate.TabIndex = 13
        Me.btnUpdate.Text = "Update"
        '
        'btnDownloadAll
        '
        Me.btnDownloadAll.Location = New System.Drawing.Point(7, 75)
        Me.btnDownloadAll.Name = "btnDownloadAll"
        Me.btnDownloadAll.Size = New System.Drawing.Size(75, 36)
        Me.btnDownloadAll.TabIndex = 12
        Me.btnDownloadAll.Text = "Download All"
        '
        'cli90110SyncMember
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "cli90110SyncMember"
        Me.ProcessEndTime = New Date(2011, 11, 2, 14, 43, 14, 869)
        Me.ProcessLogDetail = "Success. Time Elapsed : 0.0000 secs"
        Me.ProcessNextRunTime = New Date(2022, 5, 25, 11, 40, 12, 58)
        Me.ProcessStartTime = New Date(2011, 11, 2, 14, 43, 14, 869)
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcMain.ResumeLayout(False)
        Me.gcMain.PerformLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnDownloadAll As DevExpress.XtraEditors.SimpleButton
    Public WithEvents btnUpdate As DevExpress.XtraEditors.SimpleButton
End Class
