<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli00000
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal isDisposing As Boolean)
        If isDisposing Then
            nfiMain.Dispose()
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(isDisposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli00000))
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.biClose = New DevExpress.XtraBars.BarButtonItem()
        Me.biDownloadUpload = New DevExpress.XtraBars.BarButtonItem()
        Me.biSetupConnectivity = New DevExpress.XtraBars.BarButtonItem()
        Me.biCheckUpdates = New DevExpress.XtraBars.BarButtonItem()
        Me.chkMinimize = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.biSwitch = New DevExpress.XtraBars.BarButtonItem()
        Me.chkSetting = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemCheckEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.lblBlank = New DevExpress.XtraBars.BarStaticItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgFile = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgPerforme = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPage2 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgHelp = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.remoteDataAdapter = New RemObjects.DataAbstract.RemoteDataAdapter(Me.components)
        Me.binDataStreamer = New RemObjects.DataAbstract.Bin2DataStreamer(Me.components)
        Me.remoteService = New RemObjects.SDK.RemoteService(Me.components)
        Me.clientChannel = New RemObjects.SDK.IpHttpClientChannel()
        Me.message = New RemObjects.SDK.BinMessage()
        Me.gcConnectionDashBoard = New DevExpress.XtraEditors.GroupControl()
        Me.lblRetryLogin = New DevExpress.XtraEditors.LabelControl()
        Me.txtClientSocketPort = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.txtTest03_ClientSocketConnection = New DevExpress.XtraEditors.RadioGroup()
        Me.txtTest02_POSDatabaseConnection = New DevExpress.XtraEditors.RadioGroup()
        Me.txtTest01_iCenterConnection = New DevExpress.XtraEditors.RadioGroup()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.txtICenterDatabase = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.txtTerminalID = New DevExpress.XtraEditors.TextEdit()
        Me.lblConnectDatabase = New DevExpress.XtraEditors.LabelControl()
        Me.txtPOSDatabaseName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.txtAcClientSocketID = New DevExpress.XtraEditors.TextEdit()
        Me.pnlConnectionAction = New DevExpress.XtraEditors.PanelControl()
        Me.lblConnectStatus = New DevExpress.XtraEditors.LabelControl()
        Me.mdiManager = New DevExpress.XtraTabbedMdi.XtraTabbedMdiManager(Me.components)
        Me.mnuSystemTray = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MinimizeToTrayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.nfiMain = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.StyleController1 = New DevExpress.XtraEditors.StyleController(Me.components)
        Me.DefaultBarAndDockingController1 = New DevExpress.XtraBars.DefaultBarAndDockingController(Me.components)
        Me.serverChannel = New RemObjects.SDK.Server.IpHttpServerChannel(Me.components)
        Me.serverMessage = New RemObjects.SDK.BinMessage()
        Me.sessionManager = New RemObjects.SDK.Server.MemorySessionManager(Me.components)
        Me.connectionManager = New RemObjects.DataAbstract.Server.ConnectionManager(Me.components)
        Me.memoryMessageQueueManager = New RemObjects.SDK.Server.MemoryMessageQueueManager()
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.DefaultLookAndFeel2 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.fsWatcherBatchCommand = New System.IO.FileSystemWatcher()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.remoteDataAdapter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gcConnectionDashBoard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcConnectionDashBoard.SuspendLayout()
        CType(Me.txtClientSocketPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTest03_ClientSocketConnection.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTest02_POSDatabaseConnection.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTest01_iCenterConnection.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtICenterDatabase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTerminalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOSDatabaseName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcClientSocketID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlConnectionAction, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlConnectionAction.SuspendLayout()
        CType(Me.mdiManager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuSystemTray.SuspendLayout()
        CType(Me.StyleController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefaultBarAndDockingController1.Controller, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.serverChannel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fsWatcherBatchCommand, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonText = Nothing
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem, Me.RibbonControl.SearchEditItem, Me.biClose, Me.biDownloadUpload, Me.biSetupConnectivity, Me.biCheckUpdates, Me.chkMinimize, Me.biSwitch, Me.chkSetting, Me.lblBlank})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 26
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.OptionsMenuMinWidth = 283
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1, Me.RibbonPage2})
        Me.RibbonControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1, Me.RepositoryItemCheckEdit1, Me.RepositoryItemCheckEdit2, Me.RepositoryItemCheckEdit3})
        Me.RibbonControl.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2010
        Me.RibbonControl.Size = New System.Drawing.Size(1265, 158)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'biClose
        '
        Me.biClose.Caption = "Minimize"
        Me.biClose.Id = 1
        Me.biClose.ImageOptions.LargeImage = My.Resources.Resources.Close
        Me.biClose.Name = "biClose"
        '
        'biDownloadUpload
        '
        Me.biDownloadUpload.Caption = "Download && Upload"
        Me.biDownloadUpload.Id = 5
        Me.biDownloadUpload.ImageOptions.Image = My.Resources.Resources.data_refresh
        Me.biDownloadUpload.ImageOptions.LargeImage = My.Resources.Resources.data_refresh
        Me.biDownloadUpload.Name = "biDownloadUpload"
        '
        'biSetupConnectivity
        '
        Me.biSetupConnectivity.Caption = "Setup Connection"
        Me.biSetupConnectivity.Id = 8
        Me.biSetupConnectivity.ImageOptions.LargeImage = My.Resources.Resources.iCclientsocket_641
        Me.biSetupConnectivity.Name = "biSetupConnectivity"
        '
        'biCheckUpdates
        '
        Me.biCheckUpdates.Caption = "Check Updates"
        Me.biCheckUpdates.Id = 13
        Me.biCheckUpdates.ImageOptions.LargeImage = My.Resources.Resources.server_to_client
        Me.biCheckUpdates.Name = "biCheckUpdates"
        '
        'chkMinimize
        '
        Me.chkMinimize.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.chkMinimize.Caption = "Auto Minimize to Tray"
        Me.chkMinimize.Edit = Me.RepositoryItemCheckEdit1
        Me.chkMinimize.EditValue = True
        Me.chkMinimize.Id = 19
        Me.chkMinimize.ItemAppearance.Disabled.BackColor = System.Drawing.Color.Transparent
        Me.chkMinimize.ItemAppearance.Disabled.Options.UseBackColor = True
        Me.chkMinimize.ItemAppearance.Normal.BackColor = System.Drawing.Color.Transparent
        Me.chkMinimize.ItemAppearance.Normal.Options.UseBackColor = True
        Me.chkMinimize.Name = "chkMinimize"
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.RepositoryItemCheckEdit1.Appearance.Options.UseBackColor = True
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Caption = "Check"
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'biSwitch
        '
        Me.biSwitch.Caption = "x86 <=> x64"
        Me.biSwitch.Id = 23
        Me.biSwitch.ImageOptions.Image = CType(resources.GetObject("biSwitch.ImageOptions.Image"), System.Drawing.Image)
        Me.biSwitch.ImageOptions.LargeImage = CType(resources.GetObject("biSwitch.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.biSwitch.Name = "biSwitch"
        '
        'chkSetting
        '
        Me.chkSetting.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.chkSetting.Caption = "Lock Setting"
        Me.chkSetting.Edit = Me.RepositoryItemCheckEdit3
        Me.chkSetting.EditValue = True
        Me.chkSetting.Id = 24
        Me.chkSetting.Name = "chkSetting"
        '
        'RepositoryItemCheckEdit3
        '
        Me.RepositoryItemCheckEdit3.AutoHeight = False
        Me.RepositoryItemCheckEdit3.Name = "RepositoryItemCheckEdit3"
        '
        'lblBlank
        '
        Me.lblBlank.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.lblBlank.Id = 25
        Me.lblBlank.Name = "lblBlank"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgFile, Me.RibbonPageGroup1, Me.rpgPerforme})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Main"
        '
        'rpgFile
        '
        Me.rpgFile.ItemLinks.Add(Me.biClose)
        Me.rpgFile.Name = "rpgFile"
        Me.rpgFile.Text = "File"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.biSetupConnectivity)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Connectivity"
        '
        'rpgPerforme
        '
        Me.rpgPerforme.ItemLinks.Add(Me.biDownloadUpload)
        Me.rpgPerforme.Name = "rpgPerforme"
        Me.rpgPerforme.Text = "Perform"
        '
        'RibbonPage2
        '
        Me.RibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgHelp})
        Me.RibbonPage2.Name = "RibbonPage2"
        Me.RibbonPage2.Text = "Help"
        '
        'rpgHelp
        '
        Me.rpgHelp.ItemLinks.Add(Me.biCheckUpdates)
        Me.rpgHelp.ItemLinks.Add(Me.biSwitch)
        Me.rpgHelp.Name = "rpgHelp"
        Me.rpgHelp.Text = "Check Updates"
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'RepositoryItemCheckEdit2
        '
        Me.RepositoryItemCheckEdit2.AutoHeight = False
        Me.RepositoryItemCheckEdit2.Caption = "Check"
        Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.ItemLinks.Add(Me.lblBlank, True)
        Me.RibbonStatusBar.ItemLinks.Add(Me.chkSetting, True)
        Me.RibbonStatusBar.ItemLinks.Add(Me.chkMinimize, True)
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 739)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(1265, 24)
        '
        'remoteDataAdapter
        '
        Me.remoteDataAdapter.DataRequestCall.MethodName = "GetData"
        Me.remoteDataAdapter.DataRequestCall.Parameters.Clear()
        Me.remoteDataAdapter.DataRequestCall.Parameters.Add("aTableNameArray", "StringArray", RemObjects.SDK.ParameterDirection.[In])
        Me.remoteDataAdapter.DataRequestCall.Parameters.Add("aTableRequestInfoArray", "TableRequestInfoArray", RemObjects.SDK.ParameterDirection.[In])
        Me.remoteDataAdapter.DataRequestCall.Parameters.Add("Result", "Binary", RemObjects.SDK.ParameterDirection.Result)
        Me.remoteDataAdapter.DataRequestCall.OutgoingTableNamesParameter = "aTableNameArray"
        Me.remoteDataAdapter.DataRequestCall.IncomingDataParameter = "Result"
        Me.remoteDataAdapter.DataStreamer = Me.binDataStreamer
        Me.remoteDataAdapter.DataUpdateCall.MethodName = "UpdateData"
        Me.remoteDataAdapter.DataUpdateCall.Parameters.Clear()
        Me.remoteDataAdapter.DataUpdateCall.Parameters.Add("aDelta", "Binary", RemObjects.SDK.ParameterDirection.[In])
        Me.remoteDataAdapter.DataUpdateCall.Parameters.Add("Result", "Binary", RemObjects.SDK.ParameterDirection.Result)
        Me.remoteDataAdapter.DataUpdateCall.OutgoingDeltaParameter = "aDelta"
        Me.remoteDataAdapter.DataUpdateCall.IncomingDeltaParameter = "Result"
        Me.remoteDataAdapter.DynamicSelect = True
        Me.remoteDataAdapter.LoginString = Nothing
        Me.remoteDataAdapter.Password = Nothing
        Me.remoteDataAdapter.RemoteService = Me.remoteService
        Me.remoteDataAdapter.SchemaCall.MethodName = "GetSchema"
        Me.remoteDataAdapter.SchemaCall.Parameters.Clear()
        Me.remoteDataAdapter.SchemaCall.Parameters.Add("aFilter", "String", RemObjects.SDK.ParameterDirection.[In])
        Me.remoteDataAdapter.SchemaCall.Parameters.Add("Result", "String", RemObjects.SDK.ParameterDirection.Result)
        Me.remoteDataAdapter.SchemaCall.IncomingSchemaParameter = "Result"
        Me.remoteDataAdapter.ScriptProvider = Nothing
        Me.remoteDataAdapter.TargetUrl = Nothing
        Me.remoteDataAdapter.UserName = Nothing
        '
        'binDataStreamer
        '
        Me.binDataStreamer.SendReducedDelta = False
        '
        'remoteService
        '
        Me.remoteService.Channel = Me.clientChannel
        Me.remoteService.Message = Me.message
        Me.remoteService.ServiceName = STR_SmartIMSService
        '
        'clientChannel
        '
        Me.clientChannel.Password = ""
        Me.clientChannel.SslOptions.Certificate = Nothing
        DirectCast(Me.clientChannel, RemObjects.SDK.ClientChannel).TargetUrl = "http://localhost:8000/bin"
        Me.clientChannel.UseConnectionPooling = True
        Me.clientChannel.UserName = ""
        '
        'message
        '
        DirectCast(Me.message, RemObjects.SDK.Message).ContentType = "application/octet-stream"
        DirectCast(Me.message, RemObjects.SDK.Message).InterfaceName = STR_SmartIMSService
        Me.message.MaxDecompressedMessageSize = 524288000
        Me.message.MaxMessageSize = 524288000
        DirectCast(Me.message, RemObjects.SDK.Message).MessageName = "GetSchema"
        DirectCast(Me.message, RemObjects.SDK.Message).SerializerInstance = Nothing
        '
        'gcConnectionDashBoard
        '
        Me.gcConnectionDashBoard.Controls.Add(Me.lblRetryLogin)
        Me.gcConnectionDashBoard.Controls.Add(Me.txtClientSocketPort)
        Me.gcConnectionDashBoard.Controls.Add(Me.LabelControl2)
        Me.gcConnectionDashBoard.Controls.Add(Me.txtTest03_ClientSocketConnection)
        Me.gcConnectionDashBoard.Controls.Add(Me.txtTest02_POSDatabaseConnection)
        Me.gcConnectionDashBoard.Controls.Add(Me.txtTest01_iCenterConnection)
        Me.gcConnectionDashBoard.Controls.Add(Me.LabelControl26)
        Me.gcConnectionDashBoard.Controls.Add(Me.LabelControl25)
        Me.gcConnectionDashBoard.Controls.Add(Me.LabelControl24)
        Me.gcConnectionDashBoard.Controls.Add(Me.LabelControl1)
        Me.gcConnectionDashBoard.Controls.Add(Me.txtICenterDatabase)
        Me.gcConnectionDashBoard.Controls.Add(Me.LabelControl8)
        Me.gcConnectionDashBoard.Controls.Add(Me.txtTerminalID)
        Me.gcConnectionDashBoard.Controls.Add(Me.lblConnectDatabase)
        Me.gcConnectionDashBoard.Controls.Add(Me.txtPOSDatabaseName)
        Me.gcConnectionDashBoard.Controls.Add(Me.LabelControl5)
        Me.gcConnectionDashBoard.Controls.Add(Me.LabelControl4)
        Me.gcConnectionDashBoard.Controls.Add(Me.txtAcClientSocketID)
        Me.gcConnectionDashBoard.Controls.Add(Me.pnlConnectionAction)
        Me.gcConnectionDashBoard.Dock = System.Windows.Forms.DockStyle.Left
        Me.gcConnectionDashBoard.Location = New System.Drawing.Point(0, 158)
        Me.gcConnectionDashBoard.Name = "gcConnectionDashBoard"
        Me.gcConnectionDashBoard.Size = New System.Drawing.Size(298, 581)
        Me.gcConnectionDashBoard.TabIndex = 6
        Me.gcConnectionDashBoard.Text = "Connection Dash Board"
        '
        'lblRetryLogin
        '
        Me.lblRetryLogin.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblRetryLogin.Appearance.Options.UseFont = True
        Me.lblRetryLogin.Location = New System.Drawing.Point(30, 553)
        Me.lblRetryLogin.Name = "lblRetryLogin"
        Me.lblRetryLogin.Size = New System.Drawing.Size(164, 13)
        Me.lblRetryLogin.TabIndex = 65
        Me.lblRetryLogin.Text = "Test connection in {0} secs..."
        '
        'txtClientSocketPort
        '
        Me.txtClientSocketPort.Location = New System.Drawing.Point(30, 520)
        Me.txtClientSocketPort.Name = "txtClientSocketPort"
        Me.txtClientSocketPort.Properties.ReadOnly = True
        Me.txtClientSocketPort.Size = New System.Drawing.Size(250, 20)
        Me.txtClientSocketPort.TabIndex = 4
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(30, 502)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(109, 13)
        Me.LabelControl2.TabIndex = 5
        Me.LabelControl2.Text = "Port Number as Server"
        '
        'txtTest03_ClientSocketConnection
        '
        Me.txtTest03_ClientSocketConnection.Location = New System.Drawing.Point(30, 441)
        Me.txtTest03_ClientSocketConnection.Name = "txtTest03_ClientSocketConnection"
        Me.txtTest03_ClientSocketConnection.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.txtTest03_ClientSocketConnection.Properties.Appearance.Options.UseBackColor = True
        Me.txtTest03_ClientSocketConnection.Properties.Columns = 2
        Me.txtTest03_ClientSocketConnection.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "Passed"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Failed")})
        Me.txtTest03_ClientSocketConnection.Size = New System.Drawing.Size(136, 31)
        Me.txtTest03_ClientSocketConnection.TabIndex = 64
        '
        'txtTest02_POSDatabaseConnection
        '
        Me.txtTest02_POSDatabaseConnection.Location = New System.Drawing.Point(30, 404)
        Me.txtTest02_POSDatabaseConnection.Name = "txtTest02_POSDatabaseConnection"
        Me.txtTest02_POSDatabaseConnection.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.txtTest02_POSDatabaseConnection.Properties.Appearance.Options.UseBackColor = True
        Me.txtTest02_POSDatabaseConnection.Properties.Columns = 2
        Me.txtTest02_POSDatabaseConnection.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "Passed"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Failed")})
        Me.txtTest02_POSDatabaseConnection.Size = New System.Drawing.Size(136, 31)
        Me.txtTest02_POSDatabaseConnection.TabIndex = 63
        '
        'txtTest01_iCenterConnection
        '
        Me.txtTest01_iCenterConnection.Location = New System.Drawing.Point(30, 367)
        Me.txtTest01_iCenterConnection.Name = "txtTest01_iCenterConnection"
        Me.txtTest01_iCenterConnection.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.txtTest01_iCenterConnection.Properties.Appearance.Options.UseBackColor = True
        Me.txtTest01_iCenterConnection.Properties.Columns = 2
        Me.txtTest01_iCenterConnection.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "Passed"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Failed")})
        Me.txtTest01_iCenterConnection.Size = New System.Drawing.Size(136, 31)
        Me.txtTest01_iCenterConnection.TabIndex = 62
        '
        'LabelControl26
        '
        Me.LabelControl26.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl26.Appearance.Options.UseFont = True
        Me.LabelControl26.Location = New System.Drawing.Point(172, 442)
        Me.LabelControl26.Name = "LabelControl26"
        Me.LabelControl26.Size = New System.Drawing.Size(74, 26)
        Me.LabelControl26.TabIndex = 61
        Me.LabelControl26.Text = "Client Socket " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Registration"
        '
        'LabelControl25
        '
        Me.LabelControl25.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl25.Appearance.Options.UseFont = True
        Me.LabelControl25.Location = New System.Drawing.Point(172, 414)
        Me.LabelControl25.Name = "LabelControl25"
        Me.LabelControl25.Size = New System.Drawing.Size(79, 13)
        Me.LabelControl25.TabIndex = 60
        Me.LabelControl25.Text = "POS Database"
        '
        'LabelControl24
        '
        Me.LabelControl24.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl24.Appearance.Options.UseFont = True
        Me.LabelControl24.Location = New System.Drawing.Point(172, 377)
        Me.LabelControl24.Name = "LabelControl24"
        Me.LabelControl24.Size = New System.Drawing.Size(119, 13)
        Me.LabelControl24.TabIndex = 59
        Me.LabelControl24.Text = "DynaMod Connection"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(27, 132)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(94, 13)
        Me.LabelControl1.TabIndex = 57
        Me.LabelControl1.Text = "DynaMod Database"
        '
        'txtICenterDatabase
        '
        Me.txtICenterDatabase.Location = New System.Drawing.Point(27, 150)
        Me.txtICenterDatabase.MenuManager = Me.RibbonControl
        Me.txtICenterDatabase.Name = "txtICenterDatabase"
        Me.txtICenterDatabase.Properties.ReadOnly = True
        Me.txtICenterDatabase.Size = New System.Drawing.Size(250, 20)
        Me.txtICenterDatabase.TabIndex = 0
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(27, 243)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl8.TabIndex = 55
        Me.LabelControl8.Text = "Terminal ID"
        '
        'txtTerminalID
        '
        Me.txtTerminalID.Location = New System.Drawing.Point(27, 261)
        Me.txtTerminalID.Name = "txtTerminalID"
        Me.txtTerminalID.Properties.ReadOnly = True
        Me.txtTerminalID.Size = New System.Drawing.Size(250, 20)
        Me.txtTerminalID.TabIndex = 2
        '
        'lblConnectDatabase
        '
        Me.lblConnectDatabase.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblConnectDatabase.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.lblConnectDatabase.Appearance.Options.UseFont = True
        Me.lblConnectDatabase.Appearance.Options.UseForeColor = True
        Me.lblConnectDatabase.Location = New System.Drawing.Point(30, 333)
        Me.lblConnectDatabase.Name = "lblConnectDatabase"
        Me.lblConnectDatabase.Size = New System.Drawing.Size(245, 13)
        Me.lblConnectDatabase.TabIndex = 47
        Me.lblConnectDatabase.Text = "Failed to connect to database. Please retry."
        Me.lblConnectDatabase.Visible = False
        '
        'txtPOSDatabaseName
        '
        Me.txtPOSDatabaseName.Location = New System.Drawing.Point(27, 306)
        Me.txtPOSDatabaseName.MenuManager = Me.RibbonControl
        Me.txtPOSDatabaseName.Name = "txtPOSDatabaseName"
        Me.txtPOSDatabaseName.Properties.ReadOnly = True
        Me.txtPOSDatabaseName.Size = New System.Drawing.Size(250, 20)
        Me.txtPOSDatabaseName.TabIndex = 3
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(27, 287)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(139, 13)
        Me.LabelControl5.TabIndex = 51
        Me.LabelControl5.Text = "Connection to POS Database"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(27, 177)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl4.TabIndex = 50
        Me.LabelControl4.Text = "Client Socket ID"
        '
        'txtAcClientSocketID
        '
        Me.txtAcClientSocketID.Location = New System.Drawing.Point(27, 196)
        Me.txtAcClientSocketID.MenuManager = Me.RibbonControl
        Me.txtAcClientSocketID.Name = "txtAcClientSocketID"
        Me.txtAcClientSocketID.Properties.ReadOnly = True
        Me.txtAcClientSocketID.Size = New System.Drawing.Size(250, 20)
        Me.txtAcClientSocketID.TabIndex = 1
        '
        'pnlConnectionAction
        '
        Me.pnlConnectionAction.Controls.Add(Me.lblConnectStatus)
        Me.pnlConnectionAction.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlConnectionAction.Location = New System.Drawing.Point(2, 23)
        Me.pnlConnectionAction.Name = "pnlConnectionAction"
        Me.pnlConnectionAction.Size = New System.Drawing.Size(294, 66)
        Me.pnlConnectionAction.TabIndex = 48
        '
        'lblConnectStatus
        '
        Me.lblConnectStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblConnectStatus.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.lblConnectStatus.Appearance.Options.UseFont = True
        Me.lblConnectStatus.Appearance.Options.UseForeColor = True
        Me.lblConnectStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblConnectStatus.Location = New System.Drawing.Point(33, 15)
        Me.lblConnectStatus.Name = "lblConnectStatus"
        Me.lblConnectStatus.Size = New System.Drawing.Size(229, 13)
        Me.lblConnectStatus.TabIndex = 47
        Me.lblConnectStatus.Text = "Failed to connect to server. Please retry."
        Me.lblConnectStatus.Visible = False
        '
        'mdiManager
        '
        Me.mdiManager.MdiParent = Me
        '
        'mnuSystemTray
        '
        Me.mnuSystemTray.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.mnuSystemTray.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MinimizeToTrayToolStripMenuItem, Me.ShowToolStripMenuItem, Me.ToolStripSeparator1, Me.CloseToolStripMenuItem})
        Me.mnuSystemTray.Name = "mnuSystemTray"
        Me.mnuSystemTray.Size = New System.Drawing.Size(163, 76)
        '
        'MinimizeToTrayToolStripMenuItem
        '
        Me.MinimizeToTrayToolStripMenuItem.Name = "MinimizeToTrayToolStripMenuItem"
        Me.MinimizeToTrayToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.MinimizeToTrayToolStripMenuItem.Text = "Minimize To Tray"
        '
        'ShowToolStripMenuItem
        '
        Me.ShowToolStripMenuItem.Name = "ShowToolStripMenuItem"
        Me.ShowToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.ShowToolStripMenuItem.Text = "Show"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(159, 6)
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'nfiMain
        '
        Me.nfiMain.ContextMenuStrip = Me.mnuSystemTray
        Me.nfiMain.Icon = CType(resources.GetObject("nfiMain.Icon"), System.Drawing.Icon)
        Me.nfiMain.Text = "Client Socket for DynaMod"
        '
        'DefaultBarAndDockingController1.Controller
        '
        Me.DefaultBarAndDockingController1.Controller.PropertiesDocking.ViewStyle = DevExpress.XtraBars.Docking2010.Views.DockingViewStyle.Light
        '
        'serverChannel
        '
        Me.serverChannel.Dispatchers.Add(New RemObjects.SDK.Server.MessageDispatcher("bin", Me.serverMessage))
        Me.serverChannel.HttpServer.Port = 18099
        Me.serverChannel.HttpServer.ServerName = "RemObjects SDK for .NET HTTP Server"
        Me.serverChannel.Port = 18099
        Me.serverChannel.SecurityOptions.MaxRequestSize = 524288000
        Me.serverChannel.SecurityOptions.MaxRequestTime = 900
        Me.serverChannel.SendClientAccessPolicyXml = RemObjects.SDK.Server.ClientAccessPolicyType.None
        Me.serverChannel.SendCrossOriginHeader = False
        Me.serverChannel.SslOptions.Certificate = Nothing
        '
        'serverMessage
        '
        DirectCast(Me.serverMessage, RemObjects.SDK.Message).ContentType = "application/octet-stream"
        Me.serverMessage.MaxDecompressedMessageSize = 524288000
        Me.serverMessage.MaxMessageSize = 524288000
        DirectCast(Me.serverMessage, RemObjects.SDK.Message).SerializerInstance = Nothing
        '
        'fsWatcherBatchCommand
        '
        Me.fsWatcherBatchCommand.EnableRaisingEvents = True
        Me.fsWatcherBatchCommand.SynchronizingObject = Me
        '
        'cli00000
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1265, 763)
        Me.ControlBox = False
        Me.Controls.Add(Me.gcConnectionDashBoard)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.RibbonControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.IconOptions.Icon = CType(resources.GetObject("cli00000.IconOptions.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "cli00000"
        Me.Ribbon = Me.RibbonControl
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.StatusBar = Me.RibbonStatusBar
        Me.Text = "Client Socket for DynaMod"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.remoteDataAdapter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gcConnectionDashBoard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcConnectionDashBoard.ResumeLayout(False)
        Me.gcConnectionDashBoard.PerformLayout()
        CType(Me.txtClientSocketPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTest03_ClientSocketConnection.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTest02_POSDatabaseConnection.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTest01_iCenterConnection.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtICenterDatabase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTerminalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOSDatabaseName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcClientSocketID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlConnectionAction, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlConnectionAction.ResumeLayout(False)
        CType(Me.mdiManager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuSystemTray.ResumeLayout(False)
        CType(Me.StyleController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefaultBarAndDockingController1.Controller, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.serverChannel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fsWatcherBatchCommand, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents rpgFile As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents biClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage2 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents biDownloadUpload As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents rpgPerforme As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents biSetupConnectivity As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents remoteDataAdapter As RemObjects.DataAbstract.RemoteDataAdapter
    Friend WithEvents remoteService As RemObjects.SDK.RemoteService
    Friend WithEvents clientChannel As RemObjects.SDK.IpHttpClientChannel
    Friend WithEvents message As RemObjects.SDK.BinMessage
    Friend WithEvents binDataStreamer As RemObjects.DataAbstract.Bin2DataStreamer
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents gcConnectionDashBoard As DevExpress.XtraEditors.GroupControl
    Friend WithEvents pnlConnectionAction As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblConnectStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents mdiManager As DevExpress.XtraTabbedMdi.XtraTabbedMdiManager
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtAcClientSocketID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtPOSDatabaseName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents mnuSystemTray As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MinimizeToTrayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nfiMain As System.Windows.Forms.NotifyIcon
    Friend WithEvents StyleController1 As DevExpress.XtraEditors.StyleController
    Friend WithEvents DefaultBarAndDockingController1 As DevExpress.XtraBars.DefaultBarAndDockingController
    Friend WithEvents biCheckUpdates As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents rpgHelp As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtTerminalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents lblConnectDatabase As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtICenterDatabase As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtTest03_ClientSocketConnection As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents txtTest02_POSDatabaseConnection As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents txtTest01_iCenterConnection As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LabelControl26 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl25 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl24 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents sessionManager As RemObjects.SDK.Server.MemorySessionManager
    Friend WithEvents serverMessage As RemObjects.SDK.BinMessage
    Public WithEvents serverChannel As RemObjects.SDK.Server.IpHttpServerChannel
    Public WithEvents chkMinimize As DevExpress.XtraBars.BarEditItem
    Friend WithEvents txtClientSocketPort As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Private WithEvents connectionManager As RemObjects.DataAbstract.Server.ConnectionManager
    Private WithEvents memoryMessageQueueManager As RemObjects.SDK.Server.MemoryMessageQueueManager
    Friend WithEvents biSwitch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents chkSetting As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemCheckEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents lblBlank As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents DefaultLookAndFeel1 As DevExpress.LookAndFeel.DefaultLookAndFeel
    Friend WithEvents DefaultLookAndFeel2 As DevExpress.LookAndFeel.DefaultLookAndFeel
    Friend WithEvents fsWatcherBatchCommand As System.IO.FileSystemWatcher
    Friend WithEvents lblRetryLogin As DevExpress.XtraEditors.LabelControl
End Class
