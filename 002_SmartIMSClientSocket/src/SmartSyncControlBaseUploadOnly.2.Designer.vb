<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SmartSyncControlBaseUploadOnly
    Inherits SmartSyncControl
    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmartSyncControlBaseUploadOnly))
        Me.gcMain = New DevExpress.XtraEditors.GroupControl()
        Me.lblSemaphoreSlimCurrentCount = New DevExpress.XtraEditors.LabelControl()
        Me.lblProgressStatus = New DevExpress.XtraEditors.LabelControl()
        Me.lblCountDownToRun = New DevExpress.XtraEditors.LabelControl()
        Me.btnProcessState = New DevExpress.XtraEditors.SimpleButton()
        Me.imgListProcessState = New System.Windows.Forms.ImageList(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSyncAutoRunInMinute = New DevExpress.XtraEditors.SpinEdit()
        Me.chkSyncAutoRunEnabled = New DevExpress.XtraEditors.CheckEdit()
        Me.lblNextProcessTime = New DevExpress.XtraEditors.LabelControl()
        Me.pbarMaster = New DevExpress.XtraEditors.ProgressBarControl()
        Me.fsWatcherBatchCommand = New System.IO.FileSystemWatcher()
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcMain.SuspendLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fsWatcherBatchCommand, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gcMain
        '
        Me.gcMain.Controls.Add(Me.lblSemaphoreSlimCurrentCount)
        Me.gcMain.Controls.Add(Me.lblProgressStatus)
        Me.gcMain.Controls.Add(Me.lblCountDownToRun)
        Me.gcMain.Controls.Add(Me.btnProcessState)
        Me.gcMain.Controls.Add(Me.Label2)
        Me.gcMain.Controls.Add(Me.Label1)
        Me.gcMain.Controls.Add(Me.txtSyncAutoRunInMinute)
        Me.gcMain.Controls.Add(Me.chkSyncAutoRunEnabled)
        Me.gcMain.Controls.Add(Me.lblNextProcessTime)
        Me.gcMain.Controls.Add(Me.pbarMaster)
        Me.gcMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcMain.Location = New System.Drawing.Point(0, 0)
        Me.gcMain.Name = "gcMain"
        Me.gcMain.Size = New System.Drawing.Size(180, 180)
        Me.gcMain.TabIndex = 1
        Me.gcMain.Text = "<Place your title here>"
        '
        'lblSemaphoreSlimCurrentCount
        '
        Me.lblSemaphoreSlimCurrentCount.Location = New System.Drawing.Point(125, 30)
        Me.lblSemaphoreSlimCurrentCount.Name = "lblSemaphoreSlimCurrentCount"
        Me.lblSemaphoreSlimCurrentCount.Size = New System.Drawing.Size(4, 13)
        Me.lblSemaphoreSlimCurrentCount.TabIndex = 12
        Me.lblSemaphoreSlimCurrentCount.Text = "-"
        '
        'lblProgressStatus
        '
        Me.lblProgressStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblProgressStatus.Location = New System.Drawing.Point(2, 121)
        Me.lblProgressStatus.Name = "lblProgressStatus"
        Me.lblProgressStatus.Size = New System.Drawing.Size(35, 13)
        Me.lblProgressStatus.TabIndex = 9
        Me.lblProgressStatus.Text = "Status:"
        Me.lblProgressStatus.Visible = False
        '
        'lblCountDownToRun
        '
        Me.lblCountDownToRun.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblCountDownToRun.Location = New System.Drawing.Point(2, 134)
        Me.lblCountDownToRun.Name = "lblCountDownToRun"
        Me.lblCountDownToRun.Size = New System.Drawing.Size(56, 13)
        Me.lblCountDownToRun.TabIndex = 10
        Me.lblCountDownToRun.Text = "Running In:"
        '
        'btnProcessState
        '
        Me.btnProcessState.ImageOptions.ImageIndex = 2
        Me.btnProcessState.ImageOptions.ImageList = Me.imgListProcessState
        Me.btnProcessState.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnProcessState.Location = New System.Drawing.Point(150, 25)
        Me.btnProcessState.Name = "btnProcessState"
        Me.btnProcessState.Size = New System.Drawing.Size(27, 23)
        Me.btnProcessState.TabIndex = 8
        Me.btnProcessState.ToolTipTitle = "Click to check process status"
        '
        'imgListProcessState
        '
        Me.imgListProcessState.ImageStream = CType(resources.GetObject("imgListProcessState.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgListProcessState.TransparentColor = System.Drawing.Color.Transparent
        Me.imgListProcessState.Images.SetKeyName(0, "pawn_glass_green.png")
        Me.imgListProcessState.Images.SetKeyName(1, "pawn_glass_red.png")
        Me.imgListProcessState.Images.SetKeyName(2, "stopwatch_run.png")
        Me.imgListProcessState.Images.SetKeyName(3, "step.png")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Every"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(123, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Minutes"
        '
        'txtSyncAutoRunInMinute
        '
        Me.txtSyncAutoRunInMinute.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtSyncAutoRunInMinute.Location = New System.Drawing.Point(55, 49)
        Me.txtSyncAutoRunInMinute.Name = "txtSyncAutoRunInMinute"
        Me.txtSyncAutoRunInMinute.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txtSyncAutoRunInMinute.Properties.IsFloatValue = False
        Me.txtSyncAutoRunInMinute.Properties.Mask.EditMask = "N00"
        Me.txtSyncAutoRunInMinute.Size = New System.Drawing.Size(62, 20)
        Me.txtSyncAutoRunInMinute.TabIndex = 5
        '
        'chkSyncAutoRunEnabled
        '
        Me.chkSyncAutoRunEnabled.Location = New System.Drawing.Point(5, 31)
        Me.chkSyncAutoRunEnabled.Name = "chkSyncAutoRunEnabled"
        Me.chkSyncAutoRunEnabled.Properties.Caption = "Auto run enabled"
        Me.chkSyncAutoRunEnabled.Properties.ValueChecked = "Y"
        Me.chkSyncAutoRunEnabled.Properties.ValueUnchecked = "N"
        Me.chkSyncAutoRunEnabled.Size = New System.Drawing.Size(112, 19)
        Me.chkSyncAutoRunEnabled.TabIndex = 4
        '
        'lblNextProcessTime
        '
        Me.lblNextProcessTime.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblNextProcessTime.Location = New System.Drawing.Point(2, 147)
        Me.lblNextProcessTime.Name = "lblNextProcessTime"
        Me.lblNextProcessTime.Size = New System.Drawing.Size(102, 13)
        Me.lblNextProcessTime.TabIndex = 3
        Me.lblNextProcessTime.Text = "<Next process time>"
        '
        'pbarMaster
        '
        Me.pbarMaster.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbarMaster.Location = New System.Drawing.Point(2, 160)
        Me.pbarMaster.Name = "pbarMaster"
        Me.pbarMaster.Properties.ShowTitle = True
        Me.pbarMaster.Size = New System.Drawing.Size(176, 18)
        Me.pbarMaster.TabIndex = 1
        '
        'fsWatcherBatchCommand
        '
        Me.fsWatcherBatchCommand.EnableRaisingEvents = True
        Me.fsWatcherBatchCommand.SynchronizingObject = Me
        '
        'SmartSyncControlBaseUploadOnly
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.gcMain)
        Me.Name = "SmartSyncControlBaseUploadOnly"
        Me.Size = New System.Drawing.Size(180, 180)
        CType(Me.gcMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcMain.ResumeLayout(False)
        Me.gcMain.PerformLayout()
        CType(Me.txtSyncAutoRunInMinute.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSyncAutoRunEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fsWatcherBatchCommand, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
