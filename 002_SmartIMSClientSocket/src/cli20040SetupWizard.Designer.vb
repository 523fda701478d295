Partial Class cli20040SetupWizard
    Inherits SmartIMSClientSocket.smartScreenBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli20040SetupWizard))
        Dim EditorButtonImageOptions1 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject4 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim EditorButtonImageOptions2 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject5 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject6 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject7 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject8 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.wzMain = New DevExpress.XtraWizard.WizardControl()
        Me.WelcomeWizardPage1 = New DevExpress.XtraWizard.WelcomeWizardPage()
        Me.wpStep01 = New DevExpress.XtraWizard.WizardPage()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.txtSyncManagerName = New DevExpress.XtraEditors.RadioGroup()
        Me.lblConnectStatus = New DevExpress.XtraEditors.LabelControl()
        Me.txtEnableLogActivity = New DevExpress.XtraEditors.CheckEdit()
        Me.cbDatabase = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.btnTestLogin = New DevExpress.XtraEditors.SimpleButton()
        Me.btnRetrieveDatabaseListing = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.tbUserName = New DevExpress.XtraEditors.TextEdit()
        Me.tbPassword = New DevExpress.XtraEditors.TextEdit()
        Me.btnSaveStep01 = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.txtAcServerPort = New DevExpress.XtraEditors.SpinEdit()
        Me.txtAcServerIPHost = New DevExpress.XtraEditors.TextEdit()
        Me.txtAcServerProtocol = New DevExpress.XtraEditors.RadioGroup()
        Me.CompletionWizardPage1 = New DevExpress.XtraWizard.CompletionWizardPage()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.lblConnectStatus4 = New DevExpress.XtraEditors.LabelControl()
        Me.btnVerify = New DevExpress.XtraEditors.SimpleButton()
        Me.txtStep3Result = New DevExpress.XtraEditors.RadioGroup()
        Me.txtStep2Result = New DevExpress.XtraEditors.RadioGroup()
        Me.txtStep1Result = New DevExpress.XtraEditors.RadioGroup()
        Me.wzStep02 = New DevExpress.XtraWizard.WizardPage()
        Me.cboDatabaseName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboSQLServerInstanceName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblConnectStatus2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.btnSaveStep2Setting = New DevExpress.XtraEditors.SimpleButton()
        Me.btnTestPOSConnection = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.chkIntegratedSecurity = New DevExpress.XtraEditors.CheckEdit()
        Me.txtConnectionString = New DevExpress.XtraEditors.TextEdit()
        Me.txtPassword = New DevExpress.XtraEditors.TextEdit()
        Me.txtUserName = New DevExpress.XtraEditors.TextEdit()
        Me.wzStep03 = New DevExpress.XtraWizard.WizardPage()
        Me.btnRestorePOSData = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSaveStep3Retrieve = New DevExpress.XtraEditors.SimpleButton()
        Me.lblConnectStatus3 = New DevExpress.XtraEditors.LabelControl()
        Me.btnRetrieveLocationFromICenter = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSaveStep3Setting = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.txtTerminalID = New DevExpress.XtraEditors.TextEdit()
        Me.cboAcLocation = New DevExpress.XtraEditors.LookUpEdit()
        Me.txtAcClientSocketID = New DevExpress.XtraEditors.TextEdit()
        Me.wzStep03EnabledDynaModConnection = New DevExpress.XtraWizard.WizardPage()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.btnSaveSettingClientAsServer = New DevExpress.XtraEditors.SimpleButton()
        Me.grdMaster = New DevExpress.XtraGrid.GridControl()
        Me.bsDetail = New System.Windows.Forms.BindingSource(Me.components)
        Me.dsMaster = New System.Data.DataSet()
        Me.dtConnectionMaster = New System.Data.DataTable()
        Me.DataColumn1 = New System.Data.DataColumn()
        Me.DataColumn2 = New System.Data.DataColumn()
        Me.DataColumn3 = New System.Data.DataColumn()
        Me.DataColumn4 = New System.Data.DataColumn()
        Me.DataColumn5 = New System.Data.DataColumn()
        Me.dtConnectionDetail = New System.Data.DataTable()
        Me.DataColumn6 = New System.Data.DataColumn()
        Me.DataColumn7 = New System.Data.DataColumn()
        Me.DataColumn8 = New System.Data.DataColumn()
        Me.DataColumn9 = New System.Data.DataColumn()
        Me.DataColumn10 = New System.Data.DataColumn()
        Me.gvMaster = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colConnectionString = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.btnConnString = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colDefault = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.colDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colConnectionType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.btnedtConnectionString = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.txtPoolTimeoutSeconds = New DevExpress.XtraEditors.SpinEdit()
        Me.bsMaster = New System.Windows.Forms.BindingSource(Me.components)
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.txtMaxPoolSize = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.txtWaitIntervalSeconds = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.txtPoolingBehavior = New DevExpress.XtraEditors.TextEdit()
        Me.txtPoolingEnabled = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.txtClientSocketPort = New DevExpress.XtraEditors.SpinEdit()
        CType(Me.wzMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wzMain.SuspendLayout()
        Me.wpStep01.SuspendLayout()
        CType(Me.txtSyncManagerName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEnableLogActivity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbDatabase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbUserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerIPHost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerProtocol.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CompletionWizardPage1.SuspendLayout()
        CType(Me.txtStep3Result.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStep2Result.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStep1Result.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wzStep02.SuspendLayout()
        CType(Me.cboDatabaseName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboSQLServerInstanceName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIntegratedSecurity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConnectionString.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wzStep03.SuspendLayout()
        CType(Me.txtTerminalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboAcLocation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcClientSocketID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wzStep03EnabledDynaModConnection.SuspendLayout()
        CType(Me.grdMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtConnectionMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtConnectionDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnConnString, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnedtConnectionString, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPoolTimeoutSeconds.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxPoolSize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWaitIntervalSeconds.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPoolingBehavior.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPoolingEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientSocketPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'wzMain
        '
        Me.wzMain.Controls.Add(Me.WelcomeWizardPage1)
        Me.wzMain.Controls.Add(Me.wpStep01)
        Me.wzMain.Controls.Add(Me.CompletionWizardPage1)
        Me.wzMain.Controls.Add(Me.wzStep02)
        Me.wzMain.Controls.Add(Me.wzStep03)
        Me.wzMain.Controls.Add(Me.wzStep03EnabledDynaModConnection)
        Me.wzMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wzMain.ImageOptions.ImageWidth = 159
        Me.wzMain.Name = "wzMain"
        Me.wzMain.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {Me.WelcomeWizardPage1, Me.wpStep01, Me.wzStep02, Me.wzStep03, Me.wzStep03EnabledDynaModConnection, Me.CompletionWizardPage1})
        Me.wzMain.Size = New System.Drawing.Size(777, 573)
        '
        'WelcomeWizardPage1
        '
        Me.WelcomeWizardPage1.IntroductionText = "This screen enabled you to configure connectivity to DynaMod Server Socket, POS D" &
    "atabase, and also Registration of Client Socket for data synchronization process" &
    "."
        Me.WelcomeWizardPage1.Name = "WelcomeWizardPage1"
        Me.WelcomeWizardPage1.Size = New System.Drawing.Size(586, 441)
        '
        'wpStep01
        '
        Me.wpStep01.Controls.Add(Me.LabelControl13)
        Me.wpStep01.Controls.Add(Me.txtSyncManagerName)
        Me.wpStep01.Controls.Add(Me.lblConnectStatus)
        Me.wpStep01.Controls.Add(Me.txtEnableLogActivity)
        Me.wpStep01.Controls.Add(Me.cbDatabase)
        Me.wpStep01.Controls.Add(Me.btnTestLogin)
        Me.wpStep01.Controls.Add(Me.btnRetrieveDatabaseListing)
        Me.wpStep01.Controls.Add(Me.LabelControl11)
        Me.wpStep01.Controls.Add(Me.LabelControl10)
        Me.wpStep01.Controls.Add(Me.LabelControl9)
        Me.wpStep01.Controls.Add(Me.tbUserName)
        Me.wpStep01.Controls.Add(Me.tbPassword)
        Me.wpStep01.Controls.Add(Me.btnSaveStep01)
        Me.wpStep01.Controls.Add(Me.LabelControl5)
        Me.wpStep01.Controls.Add(Me.LabelControl4)
        Me.wpStep01.Controls.Add(Me.txtAcServerPort)
        Me.wpStep01.Controls.Add(Me.txtAcServerIPHost)
        Me.wpStep01.Controls.Add(Me.txtAcServerProtocol)
        Me.wpStep01.DescriptionText = "Please fill in the below information in order to connect to your DynaMod Server " &
    "Socket."
        Me.wpStep01.Name = "wpStep01"
        Me.wpStep01.Size = New System.Drawing.Size(745, 430)
        Me.wpStep01.Text = "Step 1 of 3: Connect to Your DynaMod Server Socket"
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(490, 156)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl13.TabIndex = 113
        Me.LabelControl13.Text = "Sync Method"
        '
        'txtSyncManagerName
        '
        Me.txtSyncManagerName.Location = New System.Drawing.Point(490, 180)
        Me.txtSyncManagerName.Name = "txtSyncManagerName"
        Me.txtSyncManagerName.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("cli40040DownloadUpload", "Method 1: Run without wait (Default)"), New DevExpress.XtraEditors.Controls.RadioGroupItem("cli40060ProcessManager", "Method 2: Run by queue up process")})
        Me.txtSyncManagerName.Size = New System.Drawing.Size(237, 61)
        Me.txtSyncManagerName.TabIndex = 10
        '
        'lblConnectStatus
        '
        Me.lblConnectStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblConnectStatus.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.lblConnectStatus.Appearance.Options.UseFont = True
        Me.lblConnectStatus.Appearance.Options.UseForeColor = True
        Me.lblConnectStatus.Location = New System.Drawing.Point(26, 400)
        Me.lblConnectStatus.Name = "lblConnectStatus"
        Me.lblConnectStatus.Size = New System.Drawing.Size(53, 13)
        Me.lblConnectStatus.TabIndex = 111
        Me.lblConnectStatus.Text = "Message:"
        '
        'txtEnableLogActivity
        '
        Me.txtEnableLogActivity.Location = New System.Drawing.Point(490, 122)
        Me.txtEnableLogActivity.Name = "txtEnableLogActivity"
        Me.txtEnableLogActivity.Properties.Caption = "Enable Log"
        Me.txtEnableLogActivity.Properties.ValueChecked = "Y"
        Me.txtEnableLogActivity.Properties.ValueUnchecked = "N"
        Me.txtEnableLogActivity.Size = New System.Drawing.Size(75, 19)
        Me.txtEnableLogActivity.TabIndex = 9
        Me.txtEnableLogActivity.TabStop = False
        Me.txtEnableLogActivity.ToolTip = "Log file for your process will be created if this option checked."
        Me.txtEnableLogActivity.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtEnableLogActivity.ToolTipTitle = "Enable Log"
        '
        'cbDatabase
        '
        Me.cbDatabase.Location = New System.Drawing.Point(264, 153)
        Me.cbDatabase.Name = "cbDatabase"
        Me.cbDatabase.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbDatabase.Size = New System.Drawing.Size(183, 20)
        Me.cbDatabase.TabIndex = 3
        Me.cbDatabase.ToolTip = "Choose your desired database for data scynchronization with your POS."
        Me.cbDatabase.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.cbDatabase.ToolTipTitle = "List of DynaMod Databases"
        '
        'btnTestLogin
        '
        Me.btnTestLogin.ImageOptions.Image = My.Resources.Resources.data_connection_32
        Me.btnTestLogin.Location = New System.Drawing.Point(264, 249)
        Me.btnTestLogin.Name = "btnTestLogin"
        Me.btnTestLogin.Size = New System.Drawing.Size(183, 44)
        Me.btnTestLogin.TabIndex = 6
        Me.btnTestLogin.Text = "Test Login"
        Me.btnTestLogin.ToolTip = "Press to test whether your input of User Name and Password are able to login to Dy" &
    "naMod"
        Me.btnTestLogin.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnTestLogin.ToolTipTitle = "Test Login"
        '
        'btnRetrieveDatabaseListing
        '
        Me.btnRetrieveDatabaseListing.ImageOptions.Image = My.Resources.Resources.data_find_32
        Me.btnRetrieveDatabaseListing.Location = New System.Drawing.Point(264, 100)
        Me.btnRetrieveDatabaseListing.Name = "btnRetrieveDatabaseListing"
        Me.btnRetrieveDatabaseListing.Size = New System.Drawing.Size(183, 41)
        Me.btnRetrieveDatabaseListing.TabIndex = 2
        Me.btnRetrieveDatabaseListing.Text = "Retrieve Database"
        Me.btnRetrieveDatabaseListing.ToolTip = "Press to retrieve DynaMod database for synchronize with this POS."
        Me.btnRetrieveDatabaseListing.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnRetrieveDatabaseListing.ToolTipTitle = "Retrieve Database"
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(122, 150)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl11.TabIndex = 104
        Me.LabelControl11.Text = "Database"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(123, 221)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl10.TabIndex = 103
        Me.LabelControl10.Text = "Password"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(122, 191)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(52, 13)
        Me.LabelControl9.TabIndex = 102
        Me.LabelControl9.Text = "User Name"
        '
        'tbUserName
        '
        Me.tbUserName.Location = New System.Drawing.Point(264, 188)
        Me.tbUserName.Name = "tbUserName"
        Me.tbUserName.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tbUserName.Size = New System.Drawing.Size(183, 20)
        Me.tbUserName.TabIndex = 4
        Me.tbUserName.ToolTip = "Enter user name to login to i-Center"
        Me.tbUserName.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.tbUserName.ToolTipTitle = "DynaMod User Name"
        '
        'tbPassword
        '
        Me.tbPassword.Location = New System.Drawing.Point(264, 218)
        Me.tbPassword.Name = "tbPassword"
        Me.tbPassword.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbPassword.Size = New System.Drawing.Size(183, 20)
        Me.tbPassword.TabIndex = 5
        Me.tbPassword.ToolTip = "Enter password to login to i-Center"
        Me.tbPassword.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.tbPassword.ToolTipTitle = "DynaMod Password"
        '
        'btnSaveStep01
        '
        Me.btnSaveStep01.ImageOptions.Image = CType(resources.GetObject("btnSaveStep01.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSaveStep01.Location = New System.Drawing.Point(264, 308)
        Me.btnSaveStep01.Name = "btnSaveStep01"
        Me.btnSaveStep01.Size = New System.Drawing.Size(183, 47)
        Me.btnSaveStep01.TabIndex = 7
        Me.btnSaveStep01.Text = "Save Setting"
        Me.btnSaveStep01.ToolTip = "Save your current page setting."
        Me.btnSaveStep01.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnSaveStep01.ToolTipTitle = "Save Setting"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(123, 73)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl5.TabIndex = 99
        Me.LabelControl5.Text = "Port Number"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(122, 40)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(114, 13)
        Me.LabelControl4.TabIndex = 98
        Me.LabelControl4.Text = "IP Address / Host Name"
        '
        'txtAcServerPort
        '
        Me.txtAcServerPort.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtAcServerPort.Location = New System.Drawing.Point(264, 70)
        Me.txtAcServerPort.Name = "txtAcServerPort"
        Me.txtAcServerPort.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close, "", -1, True, False, False, EditorButtonImageOptions1, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "", Nothing, Nothing, DevExpress.Utils.ToolTipAnchor.Default)})
        Me.txtAcServerPort.Size = New System.Drawing.Size(91, 20)
        Me.txtAcServerPort.TabIndex = 1
        Me.txtAcServerPort.ToolTip = "DynaMod Server Socket port number. Default is 8000."
        Me.txtAcServerPort.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtAcServerPort.ToolTipTitle = "Port Number"
        '
        'txtAcServerIPHost
        '
        Me.txtAcServerIPHost.Location = New System.Drawing.Point(264, 37)
        Me.txtAcServerIPHost.Name = "txtAcServerIPHost"
        Me.txtAcServerIPHost.Size = New System.Drawing.Size(183, 20)
        Me.txtAcServerIPHost.TabIndex = 0
        Me.txtAcServerIPHost.ToolTip = "Eg: 127.0.0.1/localhost/abc.dyndns.org etc"
        Me.txtAcServerIPHost.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtAcServerIPHost.ToolTipTitle = "i-Center Server Socket IP Adress/Host Name"
        '
        'txtAcServerProtocol
        '
        Me.txtAcServerProtocol.Location = New System.Drawing.Point(499, 40)
        Me.txtAcServerProtocol.Name = "txtAcServerProtocol"
        Me.txtAcServerProtocol.Properties.Columns = 2
        Me.txtAcServerProtocol.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("http", "http"), New DevExpress.XtraEditors.Controls.RadioGroupItem("https", "https")})
        Me.txtAcServerProtocol.Size = New System.Drawing.Size(119, 25)
        Me.txtAcServerProtocol.TabIndex = 8
        Me.txtAcServerProtocol.Visible = False
        '
        'CompletionWizardPage1
        '
        Me.CompletionWizardPage1.Controls.Add(Me.LabelControl26)
        Me.CompletionWizardPage1.Controls.Add(Me.LabelControl25)
        Me.CompletionWizardPage1.Controls.Add(Me.LabelControl24)
        Me.CompletionWizardPage1.Controls.Add(Me.lblConnectStatus4)
        Me.CompletionWizardPage1.Controls.Add(Me.btnVerify)
        Me.CompletionWizardPage1.Controls.Add(Me.txtStep3Result)
        Me.CompletionWizardPage1.Controls.Add(Me.txtStep2Result)
        Me.CompletionWizardPage1.Controls.Add(Me.txtStep1Result)
        Me.CompletionWizardPage1.FinishText = "You have successfully completed the wizard. Please ensure verify your settings is " &
    "correct by pressing ""Verify Now"" button."
        Me.CompletionWizardPage1.Name = "CompletionWizardPage1"
        Me.CompletionWizardPage1.Size = New System.Drawing.Size(586, 441)
        '
        'LabelControl26
        '
        Me.LabelControl26.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl26.Appearance.Options.UseFont = True
        Me.LabelControl26.Location = New System.Drawing.Point(14, 177)
        Me.LabelControl26.Name = "LabelControl26"
        Me.LabelControl26.Size = New System.Drawing.Size(189, 13)
        Me.LabelControl26.TabIndex = 115
        Me.LabelControl26.Text = "Step 3: Client Socket Registration"
        '
        'LabelControl25
        '
        Me.LabelControl25.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl25.Appearance.Options.UseFont = True
        Me.LabelControl25.Location = New System.Drawing.Point(14, 139)
        Me.LabelControl25.Name = "LabelControl25"
        Me.LabelControl25.Size = New System.Drawing.Size(187, 13)
        Me.LabelControl25.TabIndex = 114
        Me.LabelControl25.Text = "Step 2: POS Database Connection"
        '
        'LabelControl24
        '
        Me.LabelControl24.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl24.Appearance.Options.UseFont = True
        Me.LabelControl24.Location = New System.Drawing.Point(14, 101)
        Me.LabelControl24.Name = "LabelControl24"
        Me.LabelControl24.Size = New System.Drawing.Size(244, 13)
        Me.LabelControl24.TabIndex = 113
        Me.LabelControl24.Text = "Step 1: DynaMod Server Socket Connection"
        '
        'lblConnectStatus4
        '
        Me.lblConnectStatus4.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblConnectStatus4.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.lblConnectStatus4.Appearance.Options.UseFont = True
        Me.lblConnectStatus4.Appearance.Options.UseForeColor = True
        Me.lblConnectStatus4.Location = New System.Drawing.Point(3, 400)
        Me.lblConnectStatus4.Name = "lblConnectStatus4"
        Me.lblConnectStatus4.Size = New System.Drawing.Size(53, 13)
        Me.lblConnectStatus4.TabIndex = 112
        Me.lblConnectStatus4.Text = "Message:"
        '
        'btnVerify
        '
        Me.btnVerify.ImageOptions.Image = My.Resources.Resources.checks_32
        Me.btnVerify.Location = New System.Drawing.Point(268, 219)
        Me.btnVerify.Name = "btnVerify"
        Me.btnVerify.Size = New System.Drawing.Size(172, 56)
        Me.btnVerify.TabIndex = 46
        Me.btnVerify.Text = "Verify Now"
        Me.btnVerify.ToolTip = "Press to verify all input steps."
        Me.btnVerify.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnVerify.ToolTipTitle = "Verify Now"
        '
        'txtStep3Result
        '
        Me.txtStep3Result.Location = New System.Drawing.Point(268, 169)
        Me.txtStep3Result.Name = "txtStep3Result"
        Me.txtStep3Result.Properties.Columns = 2
        Me.txtStep3Result.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "OK"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Incomplete")})
        Me.txtStep3Result.Size = New System.Drawing.Size(172, 31)
        Me.txtStep3Result.TabIndex = 45
        '
        'txtStep2Result
        '
        Me.txtStep2Result.Location = New System.Drawing.Point(268, 132)
        Me.txtStep2Result.Name = "txtStep2Result"
        Me.txtStep2Result.Properties.Columns = 2
        Me.txtStep2Result.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "OK"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Incomplete")})
        Me.txtStep2Result.Size = New System.Drawing.Size(172, 31)
        Me.txtStep2Result.TabIndex = 44
        '
        'txtStep1Result
        '
        Me.txtStep1Result.Location = New System.Drawing.Point(268, 95)
        Me.txtStep1Result.Name = "txtStep1Result"
        Me.txtStep1Result.Properties.Columns = 2
        Me.txtStep1Result.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "OK"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Incomplete")})
        Me.txtStep1Result.Size = New System.Drawing.Size(172, 31)
        Me.txtStep1Result.TabIndex = 43
        '
        'wzStep02
        '
        Me.wzStep02.Controls.Add(Me.cboDatabaseName)
        Me.wzStep02.Controls.Add(Me.cboSQLServerInstanceName)
        Me.wzStep02.Controls.Add(Me.lblConnectStatus2)
        Me.wzStep02.Controls.Add(Me.LabelControl12)
        Me.wzStep02.Controls.Add(Me.btnSaveStep2Setting)
        Me.wzStep02.Controls.Add(Me.btnTestPOSConnection)
        Me.wzStep02.Controls.Add(Me.LabelControl16)
        Me.wzStep02.Controls.Add(Me.LabelControl15)
        Me.wzStep02.Controls.Add(Me.LabelControl14)
        Me.wzStep02.Controls.Add(Me.chkIntegratedSecurity)
        Me.wzStep02.Controls.Add(Me.txtConnectionString)
        Me.wzStep02.Controls.Add(Me.txtPassword)
        Me.wzStep02.Controls.Add(Me.txtUserName)
        Me.wzStep02.DescriptionText = "Please fill in the below information in order to connect to your POS Database"
        Me.wzStep02.Name = "wzStep02"
        Me.wzStep02.Size = New System.Drawing.Size(745, 430)
        Me.wzStep02.Text = "Step 2 of 3: Connect to Your POS Database"
        '
        'cboDatabaseName
        '
        Me.cboDatabaseName.Location = New System.Drawing.Point(263, 87)
        Me.cboDatabaseName.Name = "cboDatabaseName"
        Me.cboDatabaseName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboDatabaseName.Size = New System.Drawing.Size(189, 20)
        Me.cboDatabaseName.TabIndex = 1
        Me.cboDatabaseName.ToolTip = "POS database name for Touch series product. Eg: TouchPOS or TouchFNB"
        Me.cboDatabaseName.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.cboDatabaseName.ToolTipTitle = "Database Name"
        '
        'cboSQLServerInstanceName
        '
        Me.cboSQLServerInstanceName.Location = New System.Drawing.Point(263, 53)
        Me.cboSQLServerInstanceName.Name = "cboSQLServerInstanceName"
        Me.cboSQLServerInstanceName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboSQLServerInstanceName.Size = New System.Drawing.Size(188, 20)
        Me.cboSQLServerInstanceName.TabIndex = 0
        Me.cboSQLServerInstanceName.ToolTip = "The installed instance name. Usually will be .\Smart or localhost\sqlexpress."
        Me.cboSQLServerInstanceName.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.cboSQLServerInstanceName.ToolTipTitle = "SQL Server Engine Instance Name"
        '
        'lblConnectStatus2
        '
        Me.lblConnectStatus2.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblConnectStatus2.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.lblConnectStatus2.Appearance.Options.UseFont = True
        Me.lblConnectStatus2.Appearance.Options.UseForeColor = True
        Me.lblConnectStatus2.Location = New System.Drawing.Point(26, 400)
        Me.lblConnectStatus2.Name = "lblConnectStatus2"
        Me.lblConnectStatus2.Size = New System.Drawing.Size(53, 13)
        Me.lblConnectStatus2.TabIndex = 112
        Me.lblConnectStatus2.Text = "Message:"
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(82, 55)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(164, 13)
        Me.LabelControl12.TabIndex = 50
        Me.LabelControl12.Text = "SQL Server Engine Instance Name"
        '
        'btnSaveStep2Setting
        '
        Me.btnSaveStep2Setting.ImageOptions.Image = My.Resources.Resources.disk_blue_32
        Me.btnSaveStep2Setting.Location = New System.Drawing.Point(263, 285)
        Me.btnSaveStep2Setting.Name = "btnSaveStep2Setting"
        Me.btnSaveStep2Setting.Size = New System.Drawing.Size(188, 46)
        Me.btnSaveStep2Setting.TabIndex = 6
        Me.btnSaveStep2Setting.Text = "Save Setting"
        Me.btnSaveStep2Setting.ToolTip = "Save your current page setting."
        Me.btnSaveStep2Setting.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnSaveStep2Setting.ToolTipTitle = "Save Setting"
        '
        'btnTestPOSConnection
        '
        Me.btnTestPOSConnection.ImageOptions.Image = My.Resources.Resources.data_connection_32
        Me.btnTestPOSConnection.Location = New System.Drawing.Point(263, 220)
        Me.btnTestPOSConnection.Name = "btnTestPOSConnection"
        Me.btnTestPOSConnection.Size = New System.Drawing.Size(188, 46)
        Me.btnTestPOSConnection.TabIndex = 5
        Me.btnTestPOSConnection.Text = "Test Connection"
        Me.btnTestPOSConnection.ToolTip = "Press to test whether is able to connect to POS Database"
        Me.btnTestPOSConnection.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnTestPOSConnection.ToolTipTitle = "Test Connection"
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(82, 160)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl16.TabIndex = 46
        Me.LabelControl16.Text = "Password"
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(82, 124)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(52, 13)
        Me.LabelControl15.TabIndex = 44
        Me.LabelControl15.Text = "User Name"
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(82, 90)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl14.TabIndex = 41
        Me.LabelControl14.Text = "Database Name"
        '
        'chkIntegratedSecurity
        '
        Me.chkIntegratedSecurity.EditValue = "Y"
        Me.chkIntegratedSecurity.Location = New System.Drawing.Point(261, 190)
        Me.chkIntegratedSecurity.Name = "chkIntegratedSecurity"
        Me.chkIntegratedSecurity.Properties.Caption = "Integrated Security"
        Me.chkIntegratedSecurity.Properties.ValueChecked = "Y"
        Me.chkIntegratedSecurity.Properties.ValueUnchecked = "N"
        Me.chkIntegratedSecurity.Size = New System.Drawing.Size(276, 19)
        Me.chkIntegratedSecurity.TabIndex = 4
        Me.chkIntegratedSecurity.ToolTip = "Checked to login SQL Server instance with integrated security. If checked, no use" &
    "r name and password needed."
        Me.chkIntegratedSecurity.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.chkIntegratedSecurity.ToolTipTitle = "Integrated Security"
        '
        'txtConnectionString
        '
        Me.txtConnectionString.Location = New System.Drawing.Point(152, 353)
        Me.txtConnectionString.Name = "txtConnectionString"
        Me.txtConnectionString.Properties.ReadOnly = True
        Me.txtConnectionString.Size = New System.Drawing.Size(423, 20)
        Me.txtConnectionString.TabIndex = 45
        Me.txtConnectionString.Visible = False
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(264, 157)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(188, 20)
        Me.txtPassword.TabIndex = 3
        Me.txtPassword.ToolTip = "Password to login the SQL Server engine instance when configured as Mixed Mode."
        Me.txtPassword.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtPassword.ToolTipTitle = "Password"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(263, 120)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(188, 20)
        Me.txtUserName.TabIndex = 2
        Me.txtUserName.ToolTip = "Database user name. Eg: sa"
        Me.txtUserName.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtUserName.ToolTipTitle = "User Name"
        '
        'wzStep03
        '
        Me.wzStep03.Controls.Add(Me.btnRestorePOSData)
        Me.wzStep03.Controls.Add(Me.btnSaveStep3Retrieve)
        Me.wzStep03.Controls.Add(Me.lblConnectStatus3)
        Me.wzStep03.Controls.Add(Me.btnRetrieveLocationFromICenter)
        Me.wzStep03.Controls.Add(Me.btnSaveStep3Setting)
        Me.wzStep03.Controls.Add(Me.LabelControl22)
        Me.wzStep03.Controls.Add(Me.LabelControl21)
        Me.wzStep03.Controls.Add(Me.LabelControl19)
        Me.wzStep03.Controls.Add(Me.txtTerminalID)
        Me.wzStep03.Controls.Add(Me.cboAcLocation)
        Me.wzStep03.Controls.Add(Me.txtAcClientSocketID)
        Me.wzStep03.DescriptionText = "You will need to complete Step 1 and 2 then only able to continue with this step." &
    ""
        Me.wzStep03.Name = "wzStep03"
        Me.wzStep03.Size = New System.Drawing.Size(745, 430)
        Me.wzStep03.Text = "Step 3 of 4: Register Client Socket"
        '
        'btnRestorePOSData
        '
        Me.btnRestorePOSData.ImageOptions.Image = CType(resources.GetObject("btnRestorePOSData.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRestorePOSData.Location = New System.Drawing.Point(440, 287)
        Me.btnRestorePOSData.Name = "btnRestorePOSData"
        Me.btnRestorePOSData.Size = New System.Drawing.Size(221, 46)
        Me.btnRestorePOSData.TabIndex = 6
        Me.btnRestorePOSData.Text = "Restore POS Data"
        Me.btnRestorePOSData.ToolTip = "Restore POS Data from Registered Client Socket"
        Me.btnRestorePOSData.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnRestorePOSData.ToolTipTitle = "Restore POS Data"
        Me.btnRestorePOSData.Visible = False
        '
        'btnSaveStep3Retrieve
        '
        Me.btnSaveStep3Retrieve.ImageOptions.Image = CType(resources.GetObject("btnSaveStep3Retrieve.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSaveStep3Retrieve.Location = New System.Drawing.Point(440, 226)
        Me.btnSaveStep3Retrieve.Name = "btnSaveStep3Retrieve"
        Me.btnSaveStep3Retrieve.Size = New System.Drawing.Size(221, 46)
        Me.btnSaveStep3Retrieve.TabIndex = 5
        Me.btnSaveStep3Retrieve.Text = "Retrieve Registered Client Socket"
        Me.btnSaveStep3Retrieve.ToolTip = "Retrieve registered client socket in DynaMod"
        Me.btnSaveStep3Retrieve.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnSaveStep3Retrieve.ToolTipTitle = "Retrieve Client Socket"
        Me.btnSaveStep3Retrieve.Visible = False
        '
        'lblConnectStatus3
        '
        Me.lblConnectStatus3.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblConnectStatus3.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.lblConnectStatus3.Appearance.Options.UseFont = True
        Me.lblConnectStatus3.Appearance.Options.UseForeColor = True
        Me.lblConnectStatus3.Location = New System.Drawing.Point(26, 400)
        Me.lblConnectStatus3.Name = "lblConnectStatus3"
        Me.lblConnectStatus3.Size = New System.Drawing.Size(53, 13)
        Me.lblConnectStatus3.TabIndex = 112
        Me.lblConnectStatus3.Text = "Message:"
        '
        'btnRetrieveLocationFromICenter
        '
        Me.btnRetrieveLocationFromICenter.ImageOptions.Image = My.Resources.Resources.data_find_32
        Me.btnRetrieveLocationFromICenter.Location = New System.Drawing.Point(173, 123)
        Me.btnRetrieveLocationFromICenter.Name = "btnRetrieveLocationFromICenter"
        Me.btnRetrieveLocationFromICenter.Size = New System.Drawing.Size(221, 46)
        Me.btnRetrieveLocationFromICenter.TabIndex = 2
        Me.btnRetrieveLocationFromICenter.Text = "Retrieve Location from DynaMod"
        Me.btnRetrieveLocationFromICenter.ToolTip = "Press to retrieve the list of location from connected DynaMod"
        Me.btnRetrieveLocationFromICenter.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnRetrieveLocationFromICenter.ToolTipTitle = "Retrieve Location from DynaMod"
        '
        'btnSaveStep3Setting
        '
        Me.btnSaveStep3Setting.ImageOptions.Image = My.Resources.Resources.disk_blue_32
        Me.btnSaveStep3Setting.Location = New System.Drawing.Point(173, 226)
        Me.btnSaveStep3Setting.Name = "btnSaveStep3Setting"
        Me.btnSaveStep3Setting.Size = New System.Drawing.Size(221, 46)
        Me.btnSaveStep3Setting.TabIndex = 4
        Me.btnSaveStep3Setting.Text = "Register Client Socket to DynaMod"
        Me.btnSaveStep3Setting.ToolTip = "Register client socket to DynaMod to synchronize data between POS and DynaMod"
        Me.btnSaveStep3Setting.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnSaveStep3Setting.ToolTipTitle = "Register Client Socket"
        '
        'LabelControl22
        '
        Me.LabelControl22.Location = New System.Drawing.Point(75, 192)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl22.TabIndex = 40
        Me.LabelControl22.Text = "Location ID"
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(75, 86)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(83, 13)
        Me.LabelControl21.TabIndex = 37
        Me.LabelControl21.Text = "POS Terminal No."
        '
        'LabelControl19
        '
        Me.LabelControl19.Location = New System.Drawing.Point(75, 46)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl19.TabIndex = 35
        Me.LabelControl19.Text = "Client Socket ID"
        '
        'txtTerminalID
        '
        Me.txtTerminalID.EditValue = "01"
        Me.txtTerminalID.Location = New System.Drawing.Point(173, 83)
        Me.txtTerminalID.Name = "txtTerminalID"
        Me.txtTerminalID.Size = New System.Drawing.Size(221, 20)
        Me.txtTerminalID.TabIndex = 1
        Me.txtTerminalID.ToolTip = "Please input your POS terminal number here."
        Me.txtTerminalID.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtTerminalID.ToolTipTitle = "POS Terminal Number"
        '
        'cboAcLocation
        '
        Me.cboAcLocation.Location = New System.Drawing.Point(173, 187)
        Me.cboAcLocation.Name = "cboAcLocation"
        Me.cboAcLocation.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboAcLocation.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AcLocationID", "Location ID", 17, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Default, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.[Default]), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AcLocationDesc", "Location Name", 17, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Default, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.[Default]), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AcCompanyID", "Company ID", 17, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Default, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.[Default]), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AcCompanyName", "Company Name", 17, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Default, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.[Default]), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("LocationAtCompany", "Location @ Company", 17, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Default, DevExpress.Data.ColumnSortOrder.None, DevExpress.Utils.DefaultBoolean.[Default])})
        Me.cboAcLocation.Properties.NullText = "[Please choose a client socket location]"
        Me.cboAcLocation.Size = New System.Drawing.Size(538, 20)
        Me.cboAcLocation.TabIndex = 3
        Me.cboAcLocation.ToolTip = "Your data will syhcronize with the selected location."
        Me.cboAcLocation.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.cboAcLocation.ToolTipTitle = "Location ID (in i-Center)"
        '
        'txtAcClientSocketID
        '
        Me.txtAcClientSocketID.Location = New System.Drawing.Point(173, 43)
        Me.txtAcClientSocketID.Name = "txtAcClientSocketID"
        Me.txtAcClientSocketID.Properties.MaxLength = 20
        Me.txtAcClientSocketID.Size = New System.Drawing.Size(221, 20)
        Me.txtAcClientSocketID.TabIndex = 0
        Me.txtAcClientSocketID.ToolTip = "Used to identify your POS connection in DynaMod. Eg: Your outlet location name."
        Me.txtAcClientSocketID.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtAcClientSocketID.ToolTipTitle = "Client Socket ID"
        '
        'wzStep03EnabledDynaModConnection
        '
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.LabelControl8)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.btnSaveSettingClientAsServer)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.grdMaster)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.LabelControl7)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.txtPoolTimeoutSeconds)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.LabelControl6)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.txtMaxPoolSize)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.LabelControl3)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.txtWaitIntervalSeconds)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.LabelControl2)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.txtPoolingBehavior)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.txtPoolingEnabled)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.LabelControl1)
        Me.wzStep03EnabledDynaModConnection.Controls.Add(Me.txtClientSocketPort)
        Me.wzStep03EnabledDynaModConnection.DescriptionText = "You will need to complete Step 3 then only able to continue with this step. Confi" &
    "gure the below information in order to allow DynaMod to perform adhoc enquiries " &
    "and PUSH of data."
        Me.wzStep03EnabledDynaModConnection.Name = "wzStep03EnabledDynaModConnection"
        Me.wzStep03EnabledDynaModConnection.Size = New System.Drawing.Size(745, 430)
        Me.wzStep03EnabledDynaModConnection.Text = "Step 4 of 4: Enabled Connection from DynaMod"
        '
        'LabelControl8
        '
        Me.LabelControl8.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LabelControl8.Appearance.Options.UseFont = True
        Me.LabelControl8.Location = New System.Drawing.Point(179, 368)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(547, 32)
        Me.LabelControl8.TabIndex = 59
        Me.LabelControl8.Text = "Please ensure [Connection String (POS Database)] able to connect to POS Database " &
    vbCrLf & "in order to auto synchronize sales when perform close counter at POS."
        '
        'btnSaveSettingClientAsServer
        '
        Me.btnSaveSettingClientAsServer.ImageOptions.Image = CType(resources.GetObject("btnSaveSettingClientAsServer.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSaveSettingClientAsServer.Location = New System.Drawing.Point(40, 368)
        Me.btnSaveSettingClientAsServer.Name = "btnSaveSettingClientAsServer"
        Me.btnSaveSettingClientAsServer.Size = New System.Drawing.Size(133, 47)
        Me.btnSaveSettingClientAsServer.TabIndex = 58
        Me.btnSaveSettingClientAsServer.Text = "Save Setting"
        Me.btnSaveSettingClientAsServer.ToolTip = "Save your current page setting."
        Me.btnSaveSettingClientAsServer.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnSaveSettingClientAsServer.ToolTipTitle = "Save Setting"
        '
        'grdMaster
        '
        Me.grdMaster.DataSource = Me.bsDetail
        Me.grdMaster.EmbeddedNavigator.AllowHtmlTextInToolTip = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdMaster.EmbeddedNavigator.TextLocation = DevExpress.XtraEditors.NavigatorButtonsTextLocation.None
        Me.grdMaster.EmbeddedNavigator.ToolTipIconType = DevExpress.Utils.ToolTipIconType.None
        Me.grdMaster.Location = New System.Drawing.Point(42, 124)
        Me.grdMaster.MainView = Me.gvMaster
        Me.grdMaster.Name = "grdMaster"
        Me.grdMaster.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit1, Me.btnedtConnectionString, Me.btnConnString})
        Me.grdMaster.Size = New System.Drawing.Size(691, 226)
        Me.grdMaster.TabIndex = 57
        Me.grdMaster.UseEmbeddedNavigator = True
        Me.grdMaster.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvMaster})
        '
        'bsDetail
        '
        Me.bsDetail.DataMember = "ConnectionDetail"
        Me.bsDetail.DataSource = Me.dsMaster
        '
        'dsMaster
        '
        Me.dsMaster.DataSetName = "ConnectionMaster"
        Me.dsMaster.Tables.AddRange(New System.Data.DataTable() {Me.dtConnectionMaster, Me.dtConnectionDetail})
        '
        'dtConnectionMaster
        '
        Me.dtConnectionMaster.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn1, Me.DataColumn2, Me.DataColumn3, Me.DataColumn4, Me.DataColumn5})
        Me.dtConnectionMaster.TableName = "ConnectionMaster"
        '
        'DataColumn1
        '
        Me.DataColumn1.Caption = "Pooling Enabled"
        Me.DataColumn1.ColumnName = "PoolingEnabled"
        '
        'DataColumn2
        '
        Me.DataColumn2.Caption = "Pooling Behavior"
        Me.DataColumn2.ColumnName = "PoolingBehavior"
        '
        'DataColumn3
        '
        Me.DataColumn3.Caption = "Max Pool Size"
        Me.DataColumn3.ColumnName = "MaxPoolSize"
        '
        'DataColumn4
        '
        Me.DataColumn4.Caption = "Wait Interval Seconds"
        Me.DataColumn4.ColumnName = "WaitIntervalSeconds"
        '
        'DataColumn5
        '
        Me.DataColumn5.Caption = "Pool Timeout Seconds"
        Me.DataColumn5.ColumnName = "PoolTimeoutSeconds"
        '
        'dtConnectionDetail
        '
        Me.dtConnectionDetail.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn6, Me.DataColumn7, Me.DataColumn8, Me.DataColumn9, Me.DataColumn10})
        Me.dtConnectionDetail.Constraints.AddRange(New System.Data.Constraint() {New System.Data.UniqueConstraint("Constraint1", New String() {"Name"}, False)})
        Me.dtConnectionDetail.TableName = "ConnectionDetail"
        '
        'DataColumn6
        '
        Me.DataColumn6.AllowDBNull = False
        Me.DataColumn6.ColumnName = "Name"
        '
        'DataColumn7
        '
        Me.DataColumn7.AllowDBNull = False
        Me.DataColumn7.Caption = "Connection String"
        Me.DataColumn7.ColumnName = "ConnectionString"
        '
        'DataColumn8
        '
        Me.DataColumn8.AllowDBNull = False
        Me.DataColumn8.ColumnName = "Default"
        Me.DataColumn8.DefaultValue = "False"
        '
        'DataColumn9
        '
        Me.DataColumn9.ColumnName = "Description"
        '
        'DataColumn10
        '
        Me.DataColumn10.AllowDBNull = False
        Me.DataColumn10.Caption = "Connection Type"
        Me.DataColumn10.ColumnName = "ConnectionType"
        Me.DataColumn10.DefaultValue = "MSSQL"
        '
        'gvMaster
        '
        Me.gvMaster.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colName, Me.colConnectionString, Me.colDefault, Me.colDescription, Me.colConnectionType})
        Me.gvMaster.DetailHeight = 284
        Me.gvMaster.GridControl = Me.grdMaster
        Me.gvMaster.Name = "gvMaster"
        Me.gvMaster.OptionsBehavior.AllowIncrementalSearch = True
        Me.gvMaster.OptionsLayout.Columns.StoreAllOptions = True
        Me.gvMaster.OptionsLayout.StoreAllOptions = True
        Me.gvMaster.OptionsView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.gvMaster.OptionsView.ShowGroupPanel = False
        '
        'colName
        '
        Me.colName.Caption = "Name"
        Me.colName.FieldName = "Name"
        Me.colName.MinWidth = 17
        Me.colName.Name = "colName"
        Me.colName.OptionsColumn.AllowEdit = False
        Me.colName.OptionsColumn.ReadOnly = True
        Me.colName.Visible = True
        Me.colName.VisibleIndex = 0
        Me.colName.Width = 354
        '
        'colConnectionString
        '
        Me.colConnectionString.Caption = "Connection String ( POS Database )"
        Me.colConnectionString.ColumnEdit = Me.btnConnString
        Me.colConnectionString.FieldName = "ConnectionString"
        Me.colConnectionString.MinWidth = 17
        Me.colConnectionString.Name = "colConnectionString"
        Me.colConnectionString.Visible = True
        Me.colConnectionString.VisibleIndex = 2
        Me.colConnectionString.Width = 609
        '
        'btnConnString
        '
        Me.btnConnString.AutoHeight = False
        Me.btnConnString.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.btnConnString.Name = "btnConnString"
        '
        'colDefault
        '
        Me.colDefault.Caption = "Default"
        Me.colDefault.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.colDefault.FieldName = "Default"
        Me.colDefault.MinWidth = 17
        Me.colDefault.Name = "colDefault"
        Me.colDefault.Width = 47
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Caption = "Check"
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        Me.RepositoryItemCheckEdit1.ValueChecked = "True"
        Me.RepositoryItemCheckEdit1.ValueUnchecked = "False"
        '
        'colDescription
        '
        Me.colDescription.Caption = "Description"
        Me.colDescription.FieldName = "Description"
        Me.colDescription.MinWidth = 17
        Me.colDescription.Name = "colDescription"
        Me.colDescription.Visible = True
        Me.colDescription.VisibleIndex = 1
        Me.colDescription.Width = 413
        '
        'colConnectionType
        '
        Me.colConnectionType.Caption = "Connection Type"
        Me.colConnectionType.FieldName = "ConnectionType"
        Me.colConnectionType.MinWidth = 17
        Me.colConnectionType.Name = "colConnectionType"
        Me.colConnectionType.Width = 68
        '
        'btnedtConnectionString
        '
        Me.btnedtConnectionString.AutoHeight = False
        Me.btnedtConnectionString.Name = "btnedtConnectionString"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(369, 82)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(115, 13)
        Me.LabelControl7.TabIndex = 56
        Me.LabelControl7.Text = "Pool Timeout in Seconds"
        '
        'txtPoolTimeoutSeconds
        '
        Me.txtPoolTimeoutSeconds.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "PoolTimeoutSeconds", True))
        Me.txtPoolTimeoutSeconds.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtPoolTimeoutSeconds.Location = New System.Drawing.Point(490, 79)
        Me.txtPoolTimeoutSeconds.Name = "txtPoolTimeoutSeconds"
        Me.txtPoolTimeoutSeconds.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.txtPoolTimeoutSeconds.Size = New System.Drawing.Size(79, 20)
        Me.txtPoolTimeoutSeconds.TabIndex = 5
        Me.txtPoolTimeoutSeconds.ToolTip = "After this number seconds of inactivity old connections will be removed from the " &
    "pool and closed. Default is 0 seconds. (Unlimited)"
        Me.txtPoolTimeoutSeconds.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtPoolTimeoutSeconds.ToolTipTitle = "Pool Timeout Seconds"
        '
        'bsMaster
        '
        Me.bsMaster.DataMember = "ConnectionMaster"
        Me.bsMaster.DataSource = Me.dsMaster
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(369, 56)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(89, 13)
        Me.LabelControl6.TabIndex = 54
        Me.LabelControl6.Text = "Maximum Pool Size"
        '
        'txtMaxPoolSize
        '
        Me.txtMaxPoolSize.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "MaxPoolSize", True))
        Me.txtMaxPoolSize.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtMaxPoolSize.Location = New System.Drawing.Point(490, 53)
        Me.txtMaxPoolSize.Name = "txtMaxPoolSize"
        Me.txtMaxPoolSize.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.txtMaxPoolSize.Size = New System.Drawing.Size(79, 20)
        Me.txtMaxPoolSize.TabIndex = 4
        Me.txtMaxPoolSize.ToolTip = "Set the current size of the connection pool."
        Me.txtMaxPoolSize.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtMaxPoolSize.ToolTipTitle = "Max Pool Size"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(40, 82)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl3.TabIndex = 52
        Me.LabelControl3.Text = "Wait Interval"
        '
        'txtWaitIntervalSeconds
        '
        Me.txtWaitIntervalSeconds.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "WaitIntervalSeconds", True))
        Me.txtWaitIntervalSeconds.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtWaitIntervalSeconds.Location = New System.Drawing.Point(161, 79)
        Me.txtWaitIntervalSeconds.Name = "txtWaitIntervalSeconds"
        Me.txtWaitIntervalSeconds.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.txtWaitIntervalSeconds.Size = New System.Drawing.Size(79, 20)
        Me.txtWaitIntervalSeconds.TabIndex = 3
        Me.txtWaitIntervalSeconds.ToolTip = "Sets the number of seconds that NewConnection will wait between attempts to acqui" &
    "re a new connection, if the pool ix maximized out and PoolBehaviour is set to Wa" &
    "it"
        Me.txtWaitIntervalSeconds.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtWaitIntervalSeconds.ToolTipTitle = "Wait Interval Seconds"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(40, 56)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(85, 13)
        Me.LabelControl2.TabIndex = 50
        Me.LabelControl2.Text = "Pooling Behaviour"
        '
        'txtPoolingBehavior
        '
        Me.txtPoolingBehavior.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "PoolingBehavior", True))
        Me.txtPoolingBehavior.Location = New System.Drawing.Point(161, 53)
        Me.txtPoolingBehavior.Name = "txtPoolingBehavior"
        Me.txtPoolingBehavior.Size = New System.Drawing.Size(79, 20)
        Me.txtPoolingBehavior.TabIndex = 1
        Me.txtPoolingBehavior.ToolTip = "Decides how the pool handles connections that are returned to the pool with an ac" &
    "tive transaction."
        Me.txtPoolingBehavior.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtPoolingBehavior.ToolTipTitle = "Pooling Behavior"
        '
        'txtPoolingEnabled
        '
        Me.txtPoolingEnabled.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "PoolingEnabled", True))
        Me.txtPoolingEnabled.Location = New System.Drawing.Point(251, 54)
        Me.txtPoolingEnabled.Name = "txtPoolingEnabled"
        Me.txtPoolingEnabled.Properties.Caption = "Pooling Enabled"
        Me.txtPoolingEnabled.Properties.DisplayValueChecked = "True"
        Me.txtPoolingEnabled.Properties.DisplayValueUnchecked = "False"
        Me.txtPoolingEnabled.Properties.ValueChecked = "True"
        Me.txtPoolingEnabled.Properties.ValueUnchecked = "False"
        Me.txtPoolingEnabled.Size = New System.Drawing.Size(125, 19)
        Me.txtPoolingEnabled.TabIndex = 2
        Me.txtPoolingEnabled.ToolTip = resources.GetString("txtPoolingEnabled.ToolTip")
        Me.txtPoolingEnabled.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtPoolingEnabled.ToolTipTitle = "Pooling Enabled"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(42, 30)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(354, 13)
        Me.LabelControl1.TabIndex = 47
        Me.LabelControl1.Text = "Port Number ( Remember to set port forwarding on POS Network Router )"
        '
        'txtClientSocketPort
        '
        Me.txtClientSocketPort.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtClientSocketPort.Location = New System.Drawing.Point(490, 27)
        Me.txtClientSocketPort.Name = "txtClientSocketPort"
        Me.txtClientSocketPort.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close, "", -1, True, False, False, EditorButtonImageOptions2, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject5, SerializableAppearanceObject6, SerializableAppearanceObject7, SerializableAppearanceObject8, "", Nothing, Nothing, DevExpress.Utils.ToolTipAnchor.Default)})
        Me.txtClientSocketPort.Size = New System.Drawing.Size(79, 20)
        Me.txtClientSocketPort.TabIndex = 0
        Me.txtClientSocketPort.ToolTip = "Port Number that allowed DynaMod to connect. Default is 18099."
        Me.txtClientSocketPort.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.txtClientSocketPort.ToolTipTitle = "Port Number"
        '
        'cli20040SetupWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(777, 573)
        Me.Controls.Add(Me.wzMain)
        Me.IconOptions.Icon = CType(resources.GetObject("cli20040SetupWizard.IconOptions.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "cli20040SetupWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup Connection Wizard"
        CType(Me.wzMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wzMain.ResumeLayout(False)
        Me.wpStep01.ResumeLayout(False)
        Me.wpStep01.PerformLayout()
        CType(Me.txtSyncManagerName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEnableLogActivity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbDatabase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbUserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerIPHost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerProtocol.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CompletionWizardPage1.ResumeLayout(False)
        Me.CompletionWizardPage1.PerformLayout()
        CType(Me.txtStep3Result.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStep2Result.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStep1Result.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wzStep02.ResumeLayout(False)
        Me.wzStep02.PerformLayout()
        CType(Me.cboDatabaseName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboSQLServerInstanceName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIntegratedSecurity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConnectionString.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wzStep03.ResumeLayout(False)
        Me.wzStep03.PerformLayout()
        CType(Me.txtTerminalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboAcLocation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcClientSocketID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wzStep03EnabledDynaModConnection.ResumeLayout(False)
        Me.wzStep03EnabledDynaModConnection.PerformLayout()
        CType(Me.grdMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtConnectionMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtConnectionDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnConnString, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnedtConnectionString, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPoolTimeoutSeconds.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxPoolSize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWaitIntervalSeconds.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPoolingBehavior.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPoolingEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientSocketPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
