<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli40050UploadOnly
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.myCli90220SyncPOSConfiguration = New SmartIMSClientSocket.cli90220SyncPOSConfiguration()
        Me.myCli90190SyncConfirmSales = New SmartIMSClientSocket.cli90190SyncConfirmSales()
        Me.myCli90160SyncCashInOut = New SmartIMSClientSocket.cli90160SyncCashInOut()
        Me.myCli90170SyncStaffMeal = New SmartIMSClientSocket.cli90170SyncStaffMeal()
        Me.myCli90130SyncTimeAttendance = New SmartIMSClientSocket.cli90130SyncTimeAttendance()
        Me.myCli90230SyncSalesman = New SmartIMSClientSocket.cli90230SyncSalesman()
        Me.myCli90200SyncVoucher = New SmartIMSClientSocket.cli90200SyncVoucher()
        Me.myCli90110SyncMember = New SmartIMSClientSocket.cli90110SyncMember()
        Me.myCli90100SyncPOSUser = New SmartIMSClientSocket.cli90100SyncPOSUser()
        Me.myCli90141SyncCashSalesProgressOnly = New SmartIMSClientSocket.cli90141SyncCashSalesProgressOnly()
        Me.lblUploadSales = New DevExpress.XtraEditors.LabelControl()
        Me.myCli90151SyncCashCountProgressOnly = New SmartIMSClientSocket.cli90151SyncCashCountProgressOnly()
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton()
        Me.lblStatus = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        '
        'myCli90220SyncPOSConfiguration
        '
        Me.myCli90220SyncPOSConfiguration.AcClientSocketSyncID = "POSConfiguration"
        Me.myCli90220SyncPOSConfiguration.Location = New System.Drawing.Point(608, 32)
        Me.myCli90220SyncPOSConfiguration.Name = "myCli90220SyncPOSConfiguration"
        Me.myCli90220SyncPOSConfiguration.ProcessAutoRunEnabled = False
        Me.myCli90220SyncPOSConfiguration.ProcessAutoRunInMinute = 60
        Me.myCli90220SyncPOSConfiguration.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90220SyncPOSConfiguration.ProcessIsDownloadAll = False
        Me.myCli90220SyncPOSConfiguration.ProcessLog = Nothing
        Me.myCli90220SyncPOSConfiguration.ProcessLogDetail = Nothing
        Me.myCli90220SyncPOSConfiguration.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 56)
        Me.myCli90220SyncPOSConfiguration.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90220SyncPOSConfiguration.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90220SyncPOSConfiguration.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90220SyncPOSConfiguration.Size = New System.Drawing.Size(180, 150)
        Me.myCli90220SyncPOSConfiguration.TabIndex = 28
        Me.myCli90220SyncPOSConfiguration.Visible = False
        '
        'myCli90190SyncConfirmSales
        '
        Me.myCli90190SyncConfirmSales.AcClientSocketSyncID = "ConfirmSales"
        Me.myCli90190SyncConfirmSales.Location = New System.Drawing.Point(570, 32)
        Me.myCli90190SyncConfirmSales.Name = "myCli90190SyncConfirmSales"
        Me.myCli90190SyncConfirmSales.ProcessAutoRunEnabled = False
        Me.myCli90190SyncConfirmSales.ProcessAutoRunInMinute = 60
        Me.myCli90190SyncConfirmSales.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90190SyncConfirmSales.ProcessIsDownloadAll = False
        Me.myCli90190SyncConfirmSales.ProcessLog = Nothing
        Me.myCli90190SyncConfirmSales.ProcessLogDetail = Nothing
        Me.myCli90190SyncConfirmSales.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 137)
        Me.myCli90190SyncConfirmSales.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90190SyncConfirmSales.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90190SyncConfirmSales.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90190SyncConfirmSales.Size = New System.Drawing.Size(180, 150)
        Me.myCli90190SyncConfirmSales.TabIndex = 27
        Me.myCli90190SyncConfirmSales.Visible = False
        '
        'myCli90160SyncCashInOut
        '
        Me.myCli90160SyncCashInOut.AcClientSocketSyncID = "CashInOut"
        Me.myCli90160SyncCashInOut.Location = New System.Drawing.Point(570, 192)
        Me.myCli90160SyncCashInOut.Name = "myCli90160SyncCashInOut"
        Me.myCli90160SyncCashInOut.ProcessAutoRunEnabled = False
        Me.myCli90160SyncCashInOut.ProcessAutoRunInMinute = 1
        Me.myCli90160SyncCashInOut.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90160SyncCashInOut.ProcessIsDownloadAll = False
        Me.myCli90160SyncCashInOut.ProcessLog = Nothing
        Me.myCli90160SyncCashInOut.ProcessLogDetail = Nothing
        Me.myCli90160SyncCashInOut.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 138)
        Me.myCli90160SyncCashInOut.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90160SyncCashInOut.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90160SyncCashInOut.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90160SyncCashInOut.Size = New System.Drawing.Size(180, 150)
        Me.myCli90160SyncCashInOut.TabIndex = 24
        Me.myCli90160SyncCashInOut.Visible = False
        '
        'myCli90170SyncStaffMeal
        '
        Me.myCli90170SyncStaffMeal.AcClientSocketSyncID = "StaffMeal"
        Me.myCli90170SyncStaffMeal.Location = New System.Drawing.Point(534, 32)
        Me.myCli90170SyncStaffMeal.Name = "myCli90170SyncStaffMeal"
        Me.myCli90170SyncStaffMeal.ProcessAutoRunEnabled = False
        Me.myCli90170SyncStaffMeal.ProcessAutoRunInMinute = 1
        Me.myCli90170SyncStaffMeal.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90170SyncStaffMeal.ProcessIsDownloadAll = False
        Me.myCli90170SyncStaffMeal.ProcessLog = Nothing
        Me.myCli90170SyncStaffMeal.ProcessLogDetail = Nothing
        Me.myCli90170SyncStaffMeal.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 155)
        Me.myCli90170SyncStaffMeal.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90170SyncStaffMeal.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90170SyncStaffMeal.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90170SyncStaffMeal.Size = New System.Drawing.Size(180, 150)
        Me.myCli90170SyncStaffMeal.TabIndex = 26
        Me.myCli90170SyncStaffMeal.Visible = False
        '
        'myCli90130SyncTimeAttendance
        '
        Me.myCli90130SyncTimeAttendance.AcClientSocketSyncID = "TimeAttendance"
        Me.myCli90130SyncTimeAttendance.Location = New System.Drawing.Point(534, 188)
        Me.myCli90130SyncTimeAttendance.Name = "myCli90130SyncTimeAttendance"
        Me.myCli90130SyncTimeAttendance.ProcessAutoRunEnabled = False
        Me.myCli90130SyncTimeAttendance.ProcessAutoRunInMinute = 1
        Me.myCli90130SyncTimeAttendance.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90130SyncTimeAttendance.ProcessIsDownloadAll = False
        Me.myCli90130SyncTimeAttendance.ProcessLog = Nothing
        Me.myCli90130SyncTimeAttendance.ProcessLogDetail = Nothing
        Me.myCli90130SyncTimeAttendance.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 171)
        Me.myCli90130SyncTimeAttendance.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90130SyncTimeAttendance.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90130SyncTimeAttendance.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90130SyncTimeAttendance.Size = New System.Drawing.Size(180, 150)
        Me.myCli90130SyncTimeAttendance.TabIndex = 25
        Me.myCli90130SyncTimeAttendance.Visible = False
        '
        'myCli90230SyncSalesman
        '
        Me.myCli90230SyncSalesman.AcClientSocketSyncID = "Salesman"
        Me.myCli90230SyncSalesman.Location = New System.Drawing.Point(608, 192)
        Me.myCli90230SyncSalesman.Name = "myCli90230SyncSalesman"
        Me.myCli90230SyncSalesman.ProcessAutoRunEnabled = False
        Me.myCli90230SyncSalesman.ProcessAutoRunInMinute = 60
        Me.myCli90230SyncSalesman.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90230SyncSalesman.ProcessIsDownloadAll = False
        Me.myCli90230SyncSalesman.ProcessLog = Nothing
        Me.myCli90230SyncSalesman.ProcessLogDetail = Nothing
        Me.myCli90230SyncSalesman.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 172)
        Me.myCli90230SyncSalesman.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90230SyncSalesman.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90230SyncSalesman.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90230SyncSalesman.Size = New System.Drawing.Size(180, 150)
        Me.myCli90230SyncSalesman.TabIndex = 32
        Me.myCli90230SyncSalesman.Visible = False
        '
        'myCli90200SyncVoucher
        '
        Me.myCli90200SyncVoucher.AcClientSocketSyncID = "Voucher"
        Me.myCli90200SyncVoucher.Location = New System.Drawing.Point(534, 348)
        Me.myCli90200SyncVoucher.Name = "myCli90200SyncVoucher"
        Me.myCli90200SyncVoucher.ProcessAutoRunEnabled = False
        Me.myCli90200SyncVoucher.ProcessAutoRunInMinute = 60
        Me.myCli90200SyncVoucher.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90200SyncVoucher.ProcessIsDownloadAll = False
        Me.myCli90200SyncVoucher.ProcessLog = Nothing
        Me.myCli90200SyncVoucher.ProcessLogDetail = Nothing
        Me.myCli90200SyncVoucher.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 253)
        Me.myCli90200SyncVoucher.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90200SyncVoucher.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90200SyncVoucher.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90200SyncVoucher.Size = New System.Drawing.Size(180, 150)
        Me.myCli90200SyncVoucher.TabIndex = 31
        Me.myCli90200SyncVoucher.Visible = False
        '
        'myCli90110SyncMember
        '
        Me.myCli90110SyncMember.AcClientSocketSyncID = "Member"
        Me.myCli90110SyncMember.Location = New System.Drawing.Point(570, 348)
        Me.myCli90110SyncMember.Name = "myCli90110SyncMember"
        Me.myCli90110SyncMember.ProcessAutoRunEnabled = False
        Me.myCli90110SyncMember.ProcessAutoRunInMinute = 60
        Me.myCli90110SyncMember.ProcessEndTime = New Date(2011, 11, 2, 14, 43, 14, 869)
        Me.myCli90110SyncMember.ProcessIsDownloadAll = False
        Me.myCli90110SyncMember.ProcessLog = Nothing
        Me.myCli90110SyncMember.ProcessLogDetail = "Success. Time Elapsed : 0.0000 secs"
        Me.myCli90110SyncMember.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 253)
        Me.myCli90110SyncMember.ProcessStartTime = New Date(2011, 11, 2, 14, 43, 14, 869)
        Me.myCli90110SyncMember.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90110SyncMember.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90110SyncMember.Size = New System.Drawing.Size(180, 150)
        Me.myCli90110SyncMember.TabIndex = 30
        Me.myCli90110SyncMember.Visible = False
        '
        'myCli90100SyncPOSUser
        '
        Me.myCli90100SyncPOSUser.AcClientSocketSyncID = "POSUser"
        Me.myCli90100SyncPOSUser.Location = New System.Drawing.Point(608, 348)
        Me.myCli90100SyncPOSUser.Name = "myCli90100SyncPOSUser"
        Me.myCli90100SyncPOSUser.ProcessAutoRunEnabled = False
        Me.myCli90100SyncPOSUser.ProcessAutoRunInMinute = 1
        Me.myCli90100SyncPOSUser.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90100SyncPOSUser.ProcessIsDownloadAll = False
        Me.myCli90100SyncPOSUser.ProcessLog = Nothing
        Me.myCli90100SyncPOSUser.ProcessLogDetail = Nothing
        Me.myCli90100SyncPOSUser.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 282)
        Me.myCli90100SyncPOSUser.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90100SyncPOSUser.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90100SyncPOSUser.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90100SyncPOSUser.Size = New System.Drawing.Size(180, 150)
        Me.myCli90100SyncPOSUser.TabIndex = 29
        Me.myCli90100SyncPOSUser.Visible = False
        '
        'myCli90141SyncCashSalesProgressOnly
        '
        Me.myCli90141SyncCashSalesProgressOnly.AcClientSocketSyncID = "CashSales"
        Me.myCli90141SyncCashSalesProgressOnly.Location = New System.Drawing.Point(46, 66)
        Me.myCli90141SyncCashSalesProgressOnly.Name = "myCli90141SyncCashSalesProgressOnly"
        Me.myCli90141SyncCashSalesProgressOnly.ProcessAutoRunEnabled = False
        Me.myCli90141SyncCashSalesProgressOnly.ProcessAutoRunInMinute = 60
        Me.myCli90141SyncCashSalesProgressOnly.ProcessEndTime = New Date(2011, 11, 2, 15, 26, 44, 300)
        Me.myCli90141SyncCashSalesProgressOnly.ProcessIsDownloadAll = False
        Me.myCli90141SyncCashSalesProgressOnly.ProcessLog = Nothing
        Me.myCli90141SyncCashSalesProgressOnly.ProcessLogDetail = "Success. Time Elapsed : 0.0000 secs"
        Me.myCli90141SyncCashSalesProgressOnly.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 283)
        Me.myCli90141SyncCashSalesProgressOnly.ProcessStartTime = New Date(2011, 11, 2, 15, 26, 44, 300)
        Me.myCli90141SyncCashSalesProgressOnly.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90141SyncCashSalesProgressOnly.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90141SyncCashSalesProgressOnly.Size = New System.Drawing.Size(450, 57)
        Me.myCli90141SyncCashSalesProgressOnly.TabIndex = 33
        '
        'lblUploadSales
        '
        Me.lblUploadSales.Appearance.Font = New System.Drawing.Font("Tahoma", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUploadSales.Location = New System.Drawing.Point(46, 21)
        Me.lblUploadSales.Name = "lblUploadSales"
        Me.lblUploadSales.Size = New System.Drawing.Size(254, 39)
        Me.lblUploadSales.TabIndex = 34
        Me.lblUploadSales.Text = "Uploading Sales..."
        '
        'myCli90151SyncCashCountProgressOnly
        '
        Me.myCli90151SyncCashCountProgressOnly.AcClientSocketSyncID = "CashCount"
        Me.myCli90151SyncCashCountProgressOnly.Location = New System.Drawing.Point(401, 129)
        Me.myCli90151SyncCashCountProgressOnly.Name = "myCli90151SyncCashCountProgressOnly"
        Me.myCli90151SyncCashCountProgressOnly.ProcessAutoRunEnabled = False
        Me.myCli90151SyncCashCountProgressOnly.ProcessAutoRunInMinute = 60
        Me.myCli90151SyncCashCountProgressOnly.ProcessEndTime = New Date(CType(0, Long))
        Me.myCli90151SyncCashCountProgressOnly.ProcessIsDownloadAll = False
        Me.myCli90151SyncCashCountProgressOnly.ProcessLog = Nothing
        Me.myCli90151SyncCashCountProgressOnly.ProcessLogDetail = Nothing
        Me.myCli90151SyncCashCountProgressOnly.ProcessNextRunTime = New Date(2016, 4, 7, 15, 19, 5, 293)
        Me.myCli90151SyncCashCountProgressOnly.ProcessStartTime = New Date(CType(0, Long))
        Me.myCli90151SyncCashCountProgressOnly.ProcessStatus = SmartSyncControl.ProcessStatusEnum.Success
        Me.myCli90151SyncCashCountProgressOnly.ProcessTriggerMethod = SmartSyncControl.ProcessTriggerMethodEnum.Auto
        Me.myCli90151SyncCashCountProgressOnly.Size = New System.Drawing.Size(128, 57)
        Me.myCli90151SyncCashCountProgressOnly.TabIndex = 35
        Me.myCli90151SyncCashCountProgressOnly.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Appearance.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Appearance.Options.UseFont = True
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(174, 129)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(165, 57)
        Me.btnOK.TabIndex = 36
        Me.btnOK.Text = "OK"
        '
        'lblStatus
        '
        Me.lblStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.lblStatus.Location = New System.Drawing.Point(46, 192)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(432, 23)
        Me.lblStatus.TabIndex = 37
        Me.lblStatus.Text = "Failed to upload sales. Unable to connect to Server."
        Me.lblStatus.Visible = False
        '
        'cli40050UploadOnly
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(525, 227)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.myCli90100SyncPOSUser)
        Me.Controls.Add(Me.myCli90110SyncMember)
        Me.Controls.Add(Me.myCli90151SyncCashCountProgressOnly)
        Me.Controls.Add(Me.lblUploadSales)
        Me.Controls.Add(Me.myCli90141SyncCashSalesProgressOnly)
        Me.Controls.Add(Me.myCli90230SyncSalesman)
        Me.Controls.Add(Me.myCli90200SyncVoucher)
        Me.Controls.Add(Me.myCli90220SyncPOSConfiguration)
        Me.Controls.Add(Me.myCli90190SyncConfirmSales)
        Me.Controls.Add(Me.myCli90160SyncCashInOut)
        Me.Controls.Add(Me.myCli90170SyncStaffMeal)
        Me.Controls.Add(Me.myCli90130SyncTimeAttendance)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "cli40050UploadOnly"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Uploading Data to Server"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
