<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli20030SetupConnection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli20030SetupConnection))
        Me.gcTop = New DevExpress.XtraEditors.GroupControl()
        Me.lblConnectStatus = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.xtabMaster = New DevExpress.XtraTab.XtraTabControl()
        Me.tpStep1 = New DevExpress.XtraTab.XtraTabPage()
        Me.gcStep01_iCenter = New DevExpress.XtraEditors.GroupControl()
        Me.txtEnableLogActivity = New DevExpress.XtraEditors.CheckEdit()
        Me.btnTestLogin = New DevExpress.XtraEditors.SimpleButton()
        Me.btnRetrieveDatabaseListing = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.tbUserName = New DevExpress.XtraEditors.TextEdit()
        Me.tbPassword = New DevExpress.XtraEditors.TextEdit()
        Me.cbDatabase = New System.Windows.Forms.ComboBox()
        Me.btnSaveStep01 = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.txtAcServerPort = New DevExpress.XtraEditors.SpinEdit()
        Me.txtAcServerIPHost = New DevExpress.XtraEditors.TextEdit()
        Me.txtAcServerProtocol = New DevExpress.XtraEditors.RadioGroup()
        Me.txtAcServerConnectionName = New DevExpress.XtraEditors.TextEdit()
        Me.tpStep2 = New DevExpress.XtraTab.XtraTabPage()
        Me.gcStep01_POSDatabase = New DevExpress.XtraEditors.GroupControl()
        Me.btnSaveStep2Setting = New DevExpress.XtraEditors.SimpleButton()
        Me.btnTestPOSConnection = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.chkIntegratedSecurity = New DevExpress.XtraEditors.CheckEdit()
        Me.txtConnectionString = New DevExpress.XtraEditors.TextEdit()
        Me.txtPassword = New DevExpress.XtraEditors.TextEdit()
        Me.txtUserName = New DevExpress.XtraEditors.TextEdit()
        Me.txtDatabaseName = New DevExpress.XtraEditors.ButtonEdit()
        Me.txtSQLServerInstanceName = New DevExpress.XtraEditors.ButtonEdit()
        Me.tpStep3 = New DevExpress.XtraTab.XtraTabPage()
        Me.gcStep03_RegisterClientSocket = New DevExpress.XtraEditors.GroupControl()
        Me.btnRetrieveLocationFromICenter = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSaveStep3Setting = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl23 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.txtTerminalID = New DevExpress.XtraEditors.TextEdit()
        Me.cboAcLocation = New DevExpress.XtraEditors.LookUpEdit()
        Me.txtAcClientSocketDesc = New DevExpress.XtraEditors.TextEdit()
        Me.txtAcClientSocketID = New DevExpress.XtraEditors.TextEdit()
        Me.tpStepFinalize = New DevExpress.XtraTab.XtraTabPage()
        Me.btnVerify = New DevExpress.XtraEditors.SimpleButton()
        Me.txtStep3Result = New DevExpress.XtraEditors.RadioGroup()
        Me.txtStep2Result = New DevExpress.XtraEditors.RadioGroup()
        Me.txtStep1Result = New DevExpress.XtraEditors.RadioGroup()
        Me.lblVerificationStatus = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.txtSyncManagerName = New DevExpress.XtraEditors.RadioGroup()
        CType(Me.gcTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcTop.SuspendLayout()
        CType(Me.xtabMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.xtabMaster.SuspendLayout()
        Me.tpStep1.SuspendLayout()
        CType(Me.gcStep01_iCenter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcStep01_iCenter.SuspendLayout()
        CType(Me.txtEnableLogActivity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbUserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerIPHost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerProtocol.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerConnectionName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpStep2.SuspendLayout()
        CType(Me.gcStep01_POSDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcStep01_POSDatabase.SuspendLayout()
        CType(Me.chkIntegratedSecurity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConnectionString.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatabaseName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLServerInstanceName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpStep3.SuspendLayout()
        CType(Me.gcStep03_RegisterClientSocket, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcStep03_RegisterClientSocket.SuspendLayout()
        CType(Me.txtTerminalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboAcLocation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcClientSocketDesc.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcClientSocketID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpStepFinalize.SuspendLayout()
        CType(Me.txtStep3Result.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStep2Result.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStep1Result.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSyncManagerName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gcTop
        '
        Me.gcTop.Controls.Add(Me.lblConnectStatus)
        Me.gcTop.Controls.Add(Me.LabelControl1)
        Me.gcTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.gcTop.Location = New System.Drawing.Point(0, 0)
        Me.gcTop.Name = "gcTop"
        Me.gcTop.Size = New System.Drawing.Size(556, 106)
        Me.gcTop.TabIndex = 0
        Me.gcTop.Text = "Information"
        '
        'lblConnectStatus
        '
        Me.lblConnectStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblConnectStatus.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.lblConnectStatus.Appearance.Options.UseFont = True
        Me.lblConnectStatus.Appearance.Options.UseForeColor = True
        Me.lblConnectStatus.Location = New System.Drawing.Point(12, 75)
        Me.lblConnectStatus.Name = "lblConnectStatus"
        Me.lblConnectStatus.Size = New System.Drawing.Size(53, 13)
        Me.lblConnectStatus.TabIndex = 60
        Me.lblConnectStatus.Text = "Message:"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(12, 25)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(489, 26)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "This screen enabled you to configure connectivity to i-Center Database, POS Datab" & _
    "ase, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and also Registration of Client Socket for data synchronization process."
        '
        'xtabMaster
        '
        Me.xtabMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xtabMaster.Location = New System.Drawing.Point(0, 106)
        Me.xtabMaster.Name = "xtabMaster"
        Me.xtabMaster.SelectedTabPage = Me.tpStep1
        Me.xtabMaster.Size = New System.Drawing.Size(556, 306)
        Me.xtabMaster.TabIndex = 4
        Me.xtabMaster.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tpStep1, Me.tpStep2, Me.tpStep3, Me.tpStepFinalize})
        '
        'tpStep1
        '
        Me.tpStep1.Controls.Add(Me.gcStep01_iCenter)
        Me.tpStep1.Name = "tpStep1"
        Me.tpStep1.Size = New System.Drawing.Size(554, 281)
        Me.tpStep1.Text = "Step 1"
        '
        'gcStep01_iCenter
        '
        Me.gcStep01_iCenter.Controls.Add(Me.txtSyncManagerName)
        Me.gcStep01_iCenter.Controls.Add(Me.txtEnableLogActivity)
        Me.gcStep01_iCenter.Controls.Add(Me.btnTestLogin)
        Me.gcStep01_iCenter.Controls.Add(Me.btnRetrieveDatabaseListing)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl11)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl10)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl9)
        Me.gcStep01_iCenter.Controls.Add(Me.tbUserName)
        Me.gcStep01_iCenter.Controls.Add(Me.tbPassword)
        Me.gcStep01_iCenter.Controls.Add(Me.cbDatabase)
        Me.gcStep01_iCenter.Controls.Add(Me.btnSaveStep01)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl8)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl7)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl5)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl4)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl6)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl3)
        Me.gcStep01_iCenter.Controls.Add(Me.LabelControl2)
        Me.gcStep01_iCenter.Controls.Add(Me.txtAcServerPort)
        Me.gcStep01_iCenter.Controls.Add(Me.txtAcServerIPHost)
        Me.gcStep01_iCenter.Controls.Add(Me.txtAcServerProtocol)
        Me.gcStep01_iCenter.Controls.Add(Me.txtAcServerConnectionName)
        Me.gcStep01_iCenter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcStep01_iCenter.Location = New System.Drawing.Point(0, 0)
        Me.gcStep01_iCenter.Name = "gcStep01_iCenter"
        Me.gcStep01_iCenter.Size = New System.Drawing.Size(554, 281)
        Me.gcStep01_iCenter.TabIndex = 2
        Me.gcStep01_iCenter.Text = "i-Center Database Connection"
        '
        'txtEnableLogActivity
        '
        Me.txtEnableLogActivity.Location = New System.Drawing.Point(11, 241)
        Me.txtEnableLogActivity.Name = "txtEnableLogActivity"
        Me.txtEnableLogActivity.Properties.Caption = "Enable Log"
        Me.txtEnableLogActivity.Properties.ValueChecked = "Y"
        Me.txtEnableLogActivity.Properties.ValueUnchecked = "N"
        Me.txtEnableLogActivity.Size = New System.Drawing.Size(75, 19)
        Me.txtEnableLogActivity.TabIndex = 62
        '
        'btnTestLogin
        '
        Me.btnTestLogin.Location = New System.Drawing.Point(367, 178)
        Me.btnTestLogin.Name = "btnTestLogin"
        Me.btnTestLogin.Size = New System.Drawing.Size(145, 23)
        Me.btnTestLogin.TabIndex = 9
        Me.btnTestLogin.Text = "Test Login"
        '
        'btnRetrieveDatabaseListing
        '
        Me.btnRetrieveDatabaseListing.Location = New System.Drawing.Point(367, 125)
        Me.btnRetrieveDatabaseListing.Name = "btnRetrieveDatabaseListing"
        Me.btnRetrieveDatabaseListing.Size = New System.Drawing.Size(145, 23)
        Me.btnRetrieveDatabaseListing.TabIndex = 6
        Me.btnRetrieveDatabaseListing.Text = "Retrieve Database Listing"
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(12, 131)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl11.TabIndex = 56
        Me.LabelControl11.Text = "Database"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(13, 184)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl10.TabIndex = 55
        Me.LabelControl10.Text = "Password"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(12, 158)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(52, 13)
        Me.LabelControl9.TabIndex = 54
        Me.LabelControl9.Text = "User Name"
        '
        'tbUserName
        '
        Me.tbUserName.Location = New System.Drawing.Point(178, 155)
        Me.tbUserName.Name = "tbUserName"
        Me.tbUserName.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tbUserName.Size = New System.Drawing.Size(183, 20)
        Me.tbUserName.TabIndex = 7
        '
        'tbPassword
        '
        Me.tbPassword.Location = New System.Drawing.Point(178, 181)
        Me.tbPassword.Name = "tbPassword"
        Me.tbPassword.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.tbPassword.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbPassword.Size = New System.Drawing.Size(183, 20)
        Me.tbPassword.TabIndex = 8
        '
        'cbDatabase
        '
        Me.cbDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDatabase.FormattingEnabled = True
        Me.cbDatabase.Location = New System.Drawing.Point(178, 128)
        Me.cbDatabase.Name = "cbDatabase"
        Me.cbDatabase.Size = New System.Drawing.Size(188, 21)
        Me.cbDatabase.TabIndex = 5
        '
        'btnSaveStep01
        '
        Me.btnSaveStep01.Location = New System.Drawing.Point(367, 224)
        Me.btnSaveStep01.Name = "btnSaveStep01"
        Me.btnSaveStep01.Size = New System.Drawing.Size(145, 47)
        Me.btnSaveStep01.TabIndex = 10
        Me.btnSaveStep01.Text = "Save Setting"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(367, 105)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(43, 13)
        Me.LabelControl8.TabIndex = 17
        Me.LabelControl8.Text = "Eg: 8000"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(367, 81)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(125, 13)
        Me.LabelControl7.TabIndex = 16
        Me.LabelControl7.Text = "Eg: 127.0.0.1 or localhost"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(13, 105)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl5.TabIndex = 15
        Me.LabelControl5.Text = "Port Number"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(13, 81)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(114, 13)
        Me.LabelControl4.TabIndex = 14
        Me.LabelControl4.Text = "IP Address / Host Name"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(12, 49)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(105, 13)
        Me.LabelControl6.TabIndex = 13
        Me.LabelControl6.Text = "Protocol (http / https)"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(13, 49)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(105, 13)
        Me.LabelControl3.TabIndex = 13
        Me.LabelControl3.Text = "Protocol (http / https)"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(13, 28)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(159, 13)
        Me.LabelControl2.TabIndex = 12
        Me.LabelControl2.Text = "i-Center Connection Name (Alias)"
        '
        'txtAcServerPort
        '
        Me.txtAcServerPort.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtAcServerPort.Location = New System.Drawing.Point(178, 102)
        Me.txtAcServerPort.Name = "txtAcServerPort"
        Me.txtAcServerPort.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txtAcServerPort.Size = New System.Drawing.Size(183, 20)
        Me.txtAcServerPort.TabIndex = 4
        '
        'txtAcServerIPHost
        '
        Me.txtAcServerIPHost.Location = New System.Drawing.Point(178, 78)
        Me.txtAcServerIPHost.Name = "txtAcServerIPHost"
        Me.txtAcServerIPHost.Size = New System.Drawing.Size(183, 20)
        Me.txtAcServerIPHost.TabIndex = 3
        '
        'txtAcServerProtocol
        '
        Me.txtAcServerProtocol.Location = New System.Drawing.Point(178, 49)
        Me.txtAcServerProtocol.Name = "txtAcServerProtocol"
        Me.txtAcServerProtocol.Properties.Columns = 2
        Me.txtAcServerProtocol.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("http", "http"), New DevExpress.XtraEditors.Controls.RadioGroupItem("https", "https")})
        Me.txtAcServerProtocol.Size = New System.Drawing.Size(183, 25)
        Me.txtAcServerProtocol.TabIndex = 2
        '
        'txtAcServerConnectionName
        '
        Me.txtAcServerConnectionName.Location = New System.Drawing.Point(178, 25)
        Me.txtAcServerConnectionName.Name = "txtAcServerConnectionName"
        Me.txtAcServerConnectionName.Size = New System.Drawing.Size(183, 20)
        Me.txtAcServerConnectionName.TabIndex = 1
        '
        'tpStep2
        '
        Me.tpStep2.Controls.Add(Me.gcStep01_POSDatabase)
        Me.tpStep2.Name = "tpStep2"
        Me.tpStep2.Size = New System.Drawing.Size(554, 281)
        Me.tpStep2.Text = "Step 2"
        '
        'gcStep01_POSDatabase
        '
        Me.gcStep01_POSDatabase.Controls.Add(Me.btnSaveStep2Setting)
        Me.gcStep01_POSDatabase.Controls.Add(Me.btnTestPOSConnection)
        Me.gcStep01_POSDatabase.Controls.Add(Me.LabelControl18)
        Me.gcStep01_POSDatabase.Controls.Add(Me.LabelControl17)
        Me.gcStep01_POSDatabase.Controls.Add(Me.LabelControl16)
        Me.gcStep01_POSDatabase.Controls.Add(Me.LabelControl15)
        Me.gcStep01_POSDatabase.Controls.Add(Me.LabelControl14)
        Me.gcStep01_POSDatabase.Controls.Add(Me.LabelControl13)
        Me.gcStep01_POSDatabase.Controls.Add(Me.LabelControl12)
        Me.gcStep01_POSDatabase.Controls.Add(Me.chkIntegratedSecurity)
        Me.gcStep01_POSDatabase.Controls.Add(Me.txtConnectionString)
        Me.gcStep01_POSDatabase.Controls.Add(Me.txtPassword)
        Me.gcStep01_POSDatabase.Controls.Add(Me.txtUserName)
        Me.gcStep01_POSDatabase.Controls.Add(Me.txtDatabaseName)
        Me.gcStep01_POSDatabase.Controls.Add(Me.txtSQLServerInstanceName)
        Me.gcStep01_POSDatabase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcStep01_POSDatabase.Location = New System.Drawing.Point(0, 0)
        Me.gcStep01_POSDatabase.Name = "gcStep01_POSDatabase"
        Me.gcStep01_POSDatabase.Size = New System.Drawing.Size(554, 281)
        Me.gcStep01_POSDatabase.TabIndex = 3
        Me.gcStep01_POSDatabase.Text = "POS Database Connection"
        '
        'btnSaveStep2Setting
        '
        Me.btnSaveStep2Setting.Location = New System.Drawing.Point(386, 225)
        Me.btnSaveStep2Setting.Name = "btnSaveStep2Setting"
        Me.btnSaveStep2Setting.Size = New System.Drawing.Size(136, 46)
        Me.btnSaveStep2Setting.TabIndex = 17
        Me.btnSaveStep2Setting.Text = "Save Setting"
        '
        'btnTestPOSConnection
        '
        Me.btnTestPOSConnection.Location = New System.Drawing.Point(161, 225)
        Me.btnTestPOSConnection.Name = "btnTestPOSConnection"
        Me.btnTestPOSConnection.Size = New System.Drawing.Size(188, 46)
        Me.btnTestPOSConnection.TabIndex = 16
        Me.btnTestPOSConnection.Text = "Test POS Database Connection"
        '
        'LabelControl18
        '
        Me.LabelControl18.Location = New System.Drawing.Point(355, 76)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl18.TabIndex = 20
        Me.LabelControl18.Text = "Eg: sa"
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(355, 52)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(132, 13)
        Me.LabelControl17.TabIndex = 19
        Me.LabelControl17.Text = "Eg: TouchPOS or TouchFNB"
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(11, 102)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl16.TabIndex = 18
        Me.LabelControl16.Text = "Password"
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(10, 76)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(52, 13)
        Me.LabelControl15.TabIndex = 17
        Me.LabelControl15.Text = "User Name"
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(11, 52)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl14.TabIndex = 16
        Me.LabelControl14.Text = "Database Name"
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(355, 28)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(167, 13)
        Me.LabelControl13.TabIndex = 15
        Me.LabelControl13.Text = "Eg: .\smart or localhost\sqlexpress"
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(11, 28)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(144, 13)
        Me.LabelControl12.TabIndex = 14
        Me.LabelControl12.Text = "POS Database Instance Name"
        '
        'chkIntegratedSecurity
        '
        Me.chkIntegratedSecurity.EditValue = "Y"
        Me.chkIntegratedSecurity.Location = New System.Drawing.Point(159, 122)
        Me.chkIntegratedSecurity.Name = "chkIntegratedSecurity"
        Me.chkIntegratedSecurity.Properties.Caption = "Integrated Security"
        Me.chkIntegratedSecurity.Properties.ValueChecked = "Y"
        Me.chkIntegratedSecurity.Properties.ValueUnchecked = "N"
        Me.chkIntegratedSecurity.Size = New System.Drawing.Size(276, 19)
        Me.chkIntegratedSecurity.TabIndex = 15
        '
        'txtConnectionString
        '
        Me.txtConnectionString.Location = New System.Drawing.Point(11, 146)
        Me.txtConnectionString.Name = "txtConnectionString"
        Me.txtConnectionString.Properties.ReadOnly = True
        Me.txtConnectionString.Size = New System.Drawing.Size(531, 20)
        Me.txtConnectionString.TabIndex = 18
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(161, 99)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(188, 20)
        Me.txtPassword.TabIndex = 14
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(161, 73)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(188, 20)
        Me.txtUserName.TabIndex = 13
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Location = New System.Drawing.Point(161, 49)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete, "", -1, True, False, False, EditorButtonImageOptions1, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "", Nothing, Nothing, DevExpress.Utils.ToolTipAnchor.Default)})
        Me.txtDatabaseName.Size = New System.Drawing.Size(188, 20)
        Me.txtDatabaseName.TabIndex = 12
        '
        'txtSQLServerInstanceName
        '
        Me.txtSQLServerInstanceName.Location = New System.Drawing.Point(161, 25)
        Me.txtSQLServerInstanceName.Name = "txtSQLServerInstanceName"
        Me.txtSQLServerInstanceName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete, "", -1, True, False, False, EditorButtonImageOptions2, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject5, SerializableAppearanceObject6, SerializableAppearanceObject7, SerializableAppearanceObject8, "", Nothing, Nothing, DevExpress.Utils.ToolTipAnchor.Default)})
        Me.txtSQLServerInstanceName.Size = New System.Drawing.Size(188, 20)
        Me.txtSQLServerInstanceName.TabIndex = 11
        '
        'tpStep3
        '
        Me.tpStep3.Controls.Add(Me.gcStep03_RegisterClientSocket)
        Me.tpStep3.Name = "tpStep3"
        Me.tpStep3.Size = New System.Drawing.Size(554, 281)
        Me.tpStep3.Text = "Step 3"
        '
        'gcStep03_RegisterClientSocket
        '
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.btnRetrieveLocationFromICenter)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.btnSaveStep3Setting)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.LabelControl23)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.LabelControl22)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.LabelControl21)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.LabelControl20)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.LabelControl19)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.txtTerminalID)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.cboAcLocation)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.txtAcClientSocketDesc)
        Me.gcStep03_RegisterClientSocket.Controls.Add(Me.txtAcClientSocketID)
        Me.gcStep03_RegisterClientSocket.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcStep03_RegisterClientSocket.Location = New System.Drawing.Point(0, 0)
        Me.gcStep03_RegisterClientSocket.Name = "gcStep03_RegisterClientSocket"
        Me.gcStep03_RegisterClientSocket.Size = New System.Drawing.Size(554, 281)
        Me.gcStep03_RegisterClientSocket.TabIndex = 4
        Me.gcStep03_RegisterClientSocket.Text = "Register Client Socket (You will need to complete Step 1 and 2 only able to conti" & _
    "nue.)"
        '
        'btnRetrieveLocationFromICenter
        '
        Me.btnRetrieveLocationFromICenter.Location = New System.Drawing.Point(107, 225)
        Me.btnRetrieveLocationFromICenter.Name = "btnRetrieveLocationFromICenter"
        Me.btnRetrieveLocationFromICenter.Size = New System.Drawing.Size(208, 46)
        Me.btnRetrieveLocationFromICenter.TabIndex = 21
        Me.btnRetrieveLocationFromICenter.Text = "Retrieve Location from i-Center"
        '
        'btnSaveStep3Setting
        '
        Me.btnSaveStep3Setting.Location = New System.Drawing.Point(321, 225)
        Me.btnSaveStep3Setting.Name = "btnSaveStep3Setting"
        Me.btnSaveStep3Setting.Size = New System.Drawing.Size(221, 46)
        Me.btnSaveStep3Setting.TabIndex = 23
        Me.btnSaveStep3Setting.Text = "Register Client Socket to i-Center"
        '
        'LabelControl23
        '
        Me.LabelControl23.Location = New System.Drawing.Point(321, 45)
        Me.LabelControl23.Name = "LabelControl23"
        Me.LabelControl23.Size = New System.Drawing.Size(89, 13)
        Me.LabelControl23.TabIndex = 20
        Me.LabelControl23.Text = "Eg: Location Name"
        '
        'LabelControl22
        '
        Me.LabelControl22.Location = New System.Drawing.Point(11, 119)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl22.TabIndex = 19
        Me.LabelControl22.Text = "Location ID"
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(11, 95)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl21.TabIndex = 18
        Me.LabelControl21.Text = "Terminal No."
        '
        'LabelControl20
        '
        Me.LabelControl20.Location = New System.Drawing.Point(10, 71)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl20.TabIndex = 17
        Me.LabelControl20.Text = "Description"
        '
        'LabelControl19
        '
        Me.LabelControl19.Location = New System.Drawing.Point(11, 45)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl19.TabIndex = 16
        Me.LabelControl19.Text = "Client Socket ID"
        '
        'txtTerminalID
        '
        Me.txtTerminalID.EditValue = "01"
        Me.txtTerminalID.Location = New System.Drawing.Point(107, 92)
        Me.txtTerminalID.Name = "txtTerminalID"
        Me.txtTerminalID.Size = New System.Drawing.Size(208, 20)
        Me.txtTerminalID.TabIndex = 20
        '
        'cboAcLocation
        '
        Me.cboAcLocation.Location = New System.Drawing.Point(107, 116)
        Me.cboAcLocation.Name = "cboAcLocation"
        Me.cboAcLocation.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboAcLocation.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AcLocationID", "Location ID"), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AcLocationDesc", "Location Name"), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AcCompanyID", "Company ID"), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("AcCompanyName", "Company Name"), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("LocationAtCompany", "Location @ Company")})
        Me.cboAcLocation.Properties.NullText = "[Please choose a client socket location]"
        Me.cboAcLocation.Size = New System.Drawing.Size(435, 20)
        Me.cboAcLocation.TabIndex = 22
        '
        'txtAcClientSocketDesc
        '
        Me.txtAcClientSocketDesc.Location = New System.Drawing.Point(107, 68)
        Me.txtAcClientSocketDesc.Name = "txtAcClientSocketDesc"
        Me.txtAcClientSocketDesc.Size = New System.Drawing.Size(208, 20)
        Me.txtAcClientSocketDesc.TabIndex = 19
        '
        'txtAcClientSocketID
        '
        Me.txtAcClientSocketID.Location = New System.Drawing.Point(107, 42)
        Me.txtAcClientSocketID.Name = "txtAcClientSocketID"
        Me.txtAcClientSocketID.Size = New System.Drawing.Size(208, 20)
        Me.txtAcClientSocketID.TabIndex = 18
        '
        'tpStepFinalize
        '
        Me.tpStepFinalize.Controls.Add(Me.btnVerify)
        Me.tpStepFinalize.Controls.Add(Me.txtStep3Result)
        Me.tpStepFinalize.Controls.Add(Me.txtStep2Result)
        Me.tpStepFinalize.Controls.Add(Me.txtStep1Result)
        Me.tpStepFinalize.Controls.Add(Me.lblVerificationStatus)
        Me.tpStepFinalize.Controls.Add(Me.LabelControl26)
        Me.tpStepFinalize.Controls.Add(Me.LabelControl25)
        Me.tpStepFinalize.Controls.Add(Me.LabelControl24)
        Me.tpStepFinalize.Name = "tpStepFinalize"
        Me.tpStepFinalize.Size = New System.Drawing.Size(554, 281)
        Me.tpStepFinalize.Text = "Connectivity Verification"
        '
        'btnVerify
        '
        Me.btnVerify.Location = New System.Drawing.Point(357, 215)
        Me.btnVerify.Name = "btnVerify"
        Me.btnVerify.Size = New System.Drawing.Size(172, 56)
        Me.btnVerify.TabIndex = 24
        Me.btnVerify.Text = "Verify Now"
        '
        'txtStep3Result
        '
        Me.txtStep3Result.Location = New System.Drawing.Point(39, 107)
        Me.txtStep3Result.Name = "txtStep3Result"
        Me.txtStep3Result.Properties.Columns = 2
        Me.txtStep3Result.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "OK"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Incomplete")})
        Me.txtStep3Result.Size = New System.Drawing.Size(172, 31)
        Me.txtStep3Result.TabIndex = 6
        '
        'txtStep2Result
        '
        Me.txtStep2Result.Location = New System.Drawing.Point(39, 70)
        Me.txtStep2Result.Name = "txtStep2Result"
        Me.txtStep2Result.Properties.Columns = 2
        Me.txtStep2Result.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "OK"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Incomplete")})
        Me.txtStep2Result.Size = New System.Drawing.Size(172, 31)
        Me.txtStep2Result.TabIndex = 5
        '
        'txtStep1Result
        '
        Me.txtStep1Result.Location = New System.Drawing.Point(39, 33)
        Me.txtStep1Result.Name = "txtStep1Result"
        Me.txtStep1Result.Properties.Columns = 2
        Me.txtStep1Result.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Y", "OK"), New DevExpress.XtraEditors.Controls.RadioGroupItem("N", "Incomplete")})
        Me.txtStep1Result.Size = New System.Drawing.Size(172, 31)
        Me.txtStep1Result.TabIndex = 4
        '
        'lblVerificationStatus
        '
        Me.lblVerificationStatus.Location = New System.Drawing.Point(39, 14)
        Me.lblVerificationStatus.Name = "lblVerificationStatus"
        Me.lblVerificationStatus.Size = New System.Drawing.Size(376, 13)
        Me.lblVerificationStatus.TabIndex = 3
        Me.lblVerificationStatus.Text = "Verify Result (The  data synchronization only work if all steps verified passed.)"
        '
        'LabelControl26
        '
        Me.LabelControl26.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl26.Appearance.Options.UseFont = True
        Me.LabelControl26.Location = New System.Drawing.Point(217, 116)
        Me.LabelControl26.Name = "LabelControl26"
        Me.LabelControl26.Size = New System.Drawing.Size(189, 13)
        Me.LabelControl26.TabIndex = 2
        Me.LabelControl26.Text = "Step 3: Client Socket Registration"
        '
        'LabelControl25
        '
        Me.LabelControl25.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl25.Appearance.Options.UseFont = True
        Me.LabelControl25.Location = New System.Drawing.Point(217, 75)
        Me.LabelControl25.Name = "LabelControl25"
        Me.LabelControl25.Size = New System.Drawing.Size(187, 13)
        Me.LabelControl25.TabIndex = 1
        Me.LabelControl25.Text = "Step 2: POS Database Connection"
        '
        'LabelControl24
        '
        Me.LabelControl24.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl24.Appearance.Options.UseFont = True
        Me.LabelControl24.Location = New System.Drawing.Point(217, 40)
        Me.LabelControl24.Name = "LabelControl24"
        Me.LabelControl24.Size = New System.Drawing.Size(211, 13)
        Me.LabelControl24.TabIndex = 0
        Me.LabelControl24.Text = "Step 1: i-Center Database Connection"
        '
        'txtSyncManagerName
        '
        Me.txtSyncManagerName.Location = New System.Drawing.Point(124, 215)
        Me.txtSyncManagerName.Name = "txtSyncManagerName"
        Me.txtSyncManagerName.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("cli40040DownloadUpload", "Method 1: Run without wait (Default)"), New DevExpress.XtraEditors.Controls.RadioGroupItem("cli40060ProcessManager", "Method 2: Run by queue up process")})
        Me.txtSyncManagerName.Size = New System.Drawing.Size(237, 61)
        Me.txtSyncManagerName.TabIndex = 63
        '
        'cli20030SetupConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(556, 412)
        Me.Controls.Add(Me.xtabMaster)
        Me.Controls.Add(Me.gcTop)
        Me.IconOptions.Icon = CType(resources.GetObject("cli20030SetupConnection.IconOptions.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "cli20030SetupConnection"
        Me.SmartObjectID = "cli20030SetupConnection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup Connection"
        CType(Me.gcTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcTop.ResumeLayout(False)
        Me.gcTop.PerformLayout()
        CType(Me.xtabMaster, System.ComponentModel.ISupportInitialize).EndInit()
        Me.xtabMaster.ResumeLayout(False)
        Me.tpStep1.ResumeLayout(False)
        CType(Me.gcStep01_iCenter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcStep01_iCenter.ResumeLayout(False)
        Me.gcStep01_iCenter.PerformLayout()
        CType(Me.txtEnableLogActivity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbUserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerIPHost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerProtocol.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerConnectionName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpStep2.ResumeLayout(False)
        CType(Me.gcStep01_POSDatabase, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcStep01_POSDatabase.ResumeLayout(False)
        Me.gcStep01_POSDatabase.PerformLayout()
        CType(Me.chkIntegratedSecurity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConnectionString.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatabaseName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLServerInstanceName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpStep3.ResumeLayout(False)
        CType(Me.gcStep03_RegisterClientSocket, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcStep03_RegisterClientSocket.ResumeLayout(False)
        Me.gcStep03_RegisterClientSocket.PerformLayout()
        CType(Me.txtTerminalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboAcLocation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcClientSocketDesc.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcClientSocketID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpStepFinalize.ResumeLayout(False)
        Me.tpStepFinalize.PerformLayout()
        CType(Me.txtStep3Result.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStep2Result.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStep1Result.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSyncManagerName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
