<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli40080UploadSalesOnly
    Inherits SmartIMSClientSocket.smartScreenBase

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli40080UploadSalesOnly))
        Me.xtabMain = New DevExpress.XtraTab.XtraTabControl()
        Me.xtpSyncProcess = New DevExpress.XtraTab.XtraTabPage()
        Me.myCli90140SyncCashSales = New SmartIMSClientSocket.cli90140SyncCashSales()
        Me.xtpCommandCenter = New DevExpress.XtraTab.XtraTabPage()
        Me.btnProcessAllUpdates = New DevExpress.XtraEditors.SimpleButton()
        Me.btnProcessAllUpload = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.xtabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.xtabMain.SuspendLayout()
        Me.xtpSyncProcess.SuspendLayout()
        Me.xtpCommandCenter.SuspendLayout()
        Me.SuspendLayout()
        '
        'xtabMain
        '
        Me.xtabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xtabMain.HeaderLocation = DevExpress.XtraTab.TabHeaderLocation.Bottom
        Me.xtabMain.Location = New System.Drawing.Point(0, 0)
        Me.xtabMain.Name = "xtabMain"
        Me.xtabMain.SelectedTabPage = Me.xtpSyncProcess
        Me.xtabMain.Size = New System.Drawing.Size(1016, 749)
        Me.xtabMain.TabIndex = 0
        Me.xtabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.xtpSyncProcess, Me.xtpCommandCenter})
        '
        'xtpSyncProcess
        '
        Me.xtpSyncProcess.AutoScroll = True
        Me.xtpSyncProcess.Controls.Add(Me.myCli90140SyncCashSales)
        Me.xtpSyncProcess.Name = "xtpSyncProcess"
        Me.xtpSyncProcess.Size = New System.Drawing.Size(1014, 724)
        Me.xtpSyncProcess.Text = "Synchronize Process"
        '
        'myCli90140SyncCashSales
        '
        Me.myCli90140SyncCashSales.AcClientSocketSyncID = "CashSales"
        Me.myCli90140SyncCashSales.Location = New System.Drawing.Point(10, 10)
        Me.myCli90140SyncCashSales.Name = "myCli90140SyncCashSales"
        Me.myCli90140SyncCashSales.ProcessAutoRunEnabled = False
        Me.myCli90140SyncCashSales.ProcessAutoRunInMinute = 1
        Me.myCli90140SyncCashSales.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90140SyncCashSales.ProcessIsDownloadAll = False
        Me.myCli90140SyncCashSales.ProcessIsRunning = False
        Me.myCli90140SyncCashSales.ProcessLog = Nothing
        Me.myCli90140SyncCashSales.ProcessLogDetail = Nothing
        Me.myCli90140SyncCashSales.ProcessNextRunTime = New Date(2022, 5, 15, 9, 25, 22, 64)
        Me.myCli90140SyncCashSales.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90140SyncCashSales.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90140SyncCashSales.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90140SyncCashSales.Size = New System.Drawing.Size(180, 150)
        Me.myCli90140SyncCashSales.TabIndex = 0
        '
        'xtpCommandCenter
        '
        Me.xtpCommandCenter.Controls.Add(Me.btnProcessAllUpdates)
        Me.xtpCommandCenter.Controls.Add(Me.btnProcessAllUpload)
        Me.xtpCommandCenter.Name = "xtpCommandCenter"
        Me.xtpCommandCenter.Size = New System.Drawing.Size(1014, 724)
        Me.xtpCommandCenter.Text = "Command Center"
        '
        'btnProcessAllUpdates
        '
        Me.btnProcessAllUpdates.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.btnProcessAllUpdates.Appearance.Options.UseFont = True
        Me.btnProcessAllUpdates.ImageOptions.Image = My.Resources.Resources.data_down
        Me.btnProcessAllUpdates.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.btnProcessAllUpdates.Location = New System.Drawing.Point(345, 37)
        Me.btnProcessAllUpdates.Name = "btnProcessAllUpdates"
        Me.btnProcessAllUpdates.Size = New System.Drawing.Size(272, 60)
        Me.btnProcessAllUpdates.TabIndex = 8
        Me.btnProcessAllUpdates.Text = "Process All Downloads Now"
        Me.btnProcessAllUpdates.Visible = False
        '
        'btnProcessAllUpload
        '
        Me.btnProcessAllUpload.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.btnProcessAllUpload.Appearance.Options.UseFont = True
        Me.btnProcessAllUpload.ImageOptions.Image = My.Resources.Resources.data_up
        Me.btnProcessAllUpload.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.btnProcessAllUpload.Location = New System.Drawing.Point(25, 37)
        Me.btnProcessAllUpload.Name = "btnProcessAllUpload"
        Me.btnProcessAllUpload.Size = New System.Drawing.Size(272, 60)
        Me.btnProcessAllUpload.TabIndex = 7
        Me.btnProcessAllUpload.Text = "Process All Uploads Now"
        '
        'cli40080UploadSalesOnly
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(1016, 749)
        Me.Controls.Add(Me.xtabMain)
        Me.IconOptions.Icon = CType(resources.GetObject("cli40080UploadSalesOnly.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "cli40080UploadSalesOnly"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Upload Sales Process"
        CType(Me.xtabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.xtabMain.ResumeLayout(False)
        Me.xtpSyncProcess.ResumeLayout(False)
        Me.xtpCommandCenter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents xtabMain As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents xtpSyncProcess As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents myCli90140SyncCashSales As cli90140SyncCashSales
    Friend WithEvents xtpCommandCenter As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents btnProcessAllUpdates As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnProcessAllUpload As DevExpress.XtraEditors.SimpleButton
End Class
