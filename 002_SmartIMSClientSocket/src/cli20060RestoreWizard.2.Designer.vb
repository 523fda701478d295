<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli20060RestoreWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli20060RestoreWizard))
        Dim GridFormatRule1 As DevExpress.XtraGrid.GridFormatRule = New DevExpress.XtraGrid.GridFormatRule()
        Dim FormatConditionRuleValue1 As DevExpress.XtraEditors.FormatConditionRuleValue = New DevExpress.XtraEditors.FormatConditionRuleValue()
        Dim GridFormatRule2 As DevExpress.XtraGrid.GridFormatRule = New DevExpress.XtraGrid.GridFormatRule()
        Dim FormatConditionRuleValue2 As DevExpress.XtraEditors.FormatConditionRuleValue = New DevExpress.XtraEditors.FormatConditionRuleValue()
        Dim GridFormatRule3 As DevExpress.XtraGrid.GridFormatRule = New DevExpress.XtraGrid.GridFormatRule()
        Dim FormatConditionRuleValue3 As DevExpress.XtraEditors.FormatConditionRuleValue = New DevExpress.XtraEditors.FormatConditionRuleValue()
        Me.colProcessStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.wzMain = New DevExpress.XtraWizard.WizardControl()
        Me.WelcomeWizardPage1 = New DevExpress.XtraWizard.WelcomeWizardPage()
        Me.wpStep01 = New DevExpress.XtraWizard.WizardPage()
        Me.txtAcTerminalID = New DevExpress.XtraEditors.TextEdit()
        Me.txtAcLocationID = New DevExpress.XtraEditors.TextEdit()
        Me.txtAcClientSocketID = New DevExpress.XtraEditors.TextEdit()
        Me.txtPOSDatabaseName = New DevExpress.XtraEditors.TextEdit()
        Me.txtPOSSQLServerInstanceName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.txtServerDatabase = New DevExpress.XtraEditors.TextEdit()
        Me.txtAcServerPort = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.txtAcServerIPHost = New DevExpress.XtraEditors.TextEdit()
        Me.CompletionWizardPage1 = New DevExpress.XtraWizard.CompletionWizardPage()
        Me.wzStep02 = New DevExpress.XtraWizard.WizardPage()
        Me.pnlStep2Main = New DevExpress.XtraEditors.PanelControl()
        Me.grdAcRestoreRuleD = New DevExpress.XtraGrid.GridControl()
        Me.bsAcRestoreRuleD = New System.Windows.Forms.BindingSource(Me.components)
        Me.dsMaster = New System.Data.DataSet()
        Me.dtAcRestoreRuleD = New System.Data.DataTable()
        Me.DataColumn1 = New System.Data.DataColumn()
        Me.DataColumn2 = New System.Data.DataColumn()
        Me.DataColumn3 = New System.Data.DataColumn()
        Me.DataColumn4 = New System.Data.DataColumn()
        Me.DataColumn5 = New System.Data.DataColumn()
        Me.DataColumn6 = New System.Data.DataColumn()
        Me.DataColumn7 = New System.Data.DataColumn()
        Me.DataColumn8 = New System.Data.DataColumn()
        Me.dtAcRestoreProcessM = New System.Data.DataTable()
        Me.DataColumn9 = New System.Data.DataColumn()
        Me.DataColumn10 = New System.Data.DataColumn()
        Me.DataColumn11 = New System.Data.DataColumn()
        Me.DataColumn12 = New System.Data.DataColumn()
        Me.DataColumn13 = New System.Data.DataColumn()
        Me.DataColumn14 = New System.Data.DataColumn()
        Me.DataColumn15 = New System.Data.DataColumn()
        Me.DataColumn16 = New System.Data.DataColumn()
        Me.dtAcRestoreProcessD = New System.Data.DataTable()
        Me.DataColumn17 = New System.Data.DataColumn()
        Me.DataColumn18 = New System.Data.DataColumn()
        Me.DataColumn19 = New System.Data.DataColumn()
        Me.DataColumn20 = New System.Data.DataColumn()
        Me.DataColumn21 = New System.Data.DataColumn()
        Me.DataColumn22 = New System.Data.DataColumn()
        Me.DataColumn23 = New System.Data.DataColumn()
        Me.DataColumn24 = New System.Data.DataColumn()
        Me.DataColumn25 = New System.Data.DataColumn()
        Me.DataColumn26 = New System.Data.DataColumn()
        Me.DataColumn27 = New System.Data.DataColumn()
        Me.DataColumn28 = New System.Data.DataColumn()
        Me.DataColumn29 = New System.Data.DataColumn()
        Me.DataColumn30 = New System.Data.DataColumn()
        Me.DataColumn31 = New System.Data.DataColumn()
        Me.gvAcRestoreRuleD = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colAcRestoreRuleDID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAcRestoreRuleMID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemDisplaySeq = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRestoreDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRestoreGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTargetTableName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colIsActive = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.chkIsActive = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.panelStep2Bottom = New DevExpress.XtraEditors.PanelControl()
        Me.txtProcessEndTime = New DevExpress.XtraEditors.DateEdit()
        Me.bsAcRestoreProcessM = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtProcessStartTime = New DevExpress.XtraEditors.DateEdit()
        Me.txtProcessStatus = New DevExpress.XtraEditors.TextEdit()
        Me.pnlStep2Top = New DevExpress.XtraEditors.PanelControl()
        Me.btnCreateNewRestoreTask = New DevExpress.XtraEditors.SimpleButton()
        Me.wzStep03 = New DevExpress.XtraWizard.WizardPage()
        Me.pnlStep3Main = New DevExpress.XtraEditors.PanelControl()
        Me.grdAcRestoreProcessD = New DevExpress.XtraGrid.GridControl()
        Me.bsAcRestoreProcessD = New System.Windows.Forms.BindingSource(Me.components)
        Me.gvAcRestoreProcessD = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colAcRestoreProcessDID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAcRestoreProcessMID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNo1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemDisplaySeq1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRecordPresented = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRecordProcessed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRestoreDescription1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRestoreGroup1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTargetTableName1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProcessDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProcessStartTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProcessEndTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRecordRejected = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRecordLog = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ubcolElapsedSeconds = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.pnlStep3Bottom = New DevExpress.XtraEditors.PanelControl()
        Me.lblStatus = New DevExpress.XtraEditors.LabelControl()
        Me.pbarMaster = New DevExpress.XtraEditors.ProgressBarControl()
        Me.pnlStep3Top = New DevExpress.XtraEditors.PanelControl()
        Me.btnRestorePOSDataSelected = New DevExpress.XtraEditors.SimpleButton()
        Me.btnRestorePOSDataAll = New DevExpress.XtraEditors.SimpleButton()
        Me.btnAnalyseRestorableData = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.wzMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wzMain.SuspendLayout()
        Me.wpStep01.SuspendLayout()
        CType(Me.txtAcTerminalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcLocationID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcClientSocketID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOSDatabaseName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOSSQLServerInstanceName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtServerDatabase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcServerIPHost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wzStep02.SuspendLayout()
        CType(Me.pnlStep2Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStep2Main.SuspendLayout()
        CType(Me.grdAcRestoreRuleD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsAcRestoreRuleD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtAcRestoreRuleD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtAcRestoreProcessM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtAcRestoreProcessD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvAcRestoreRuleD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIsActive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.panelStep2Bottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelStep2Bottom.SuspendLayout()
        CType(Me.txtProcessEndTime.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProcessEndTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsAcRestoreProcessM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProcessStartTime.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProcessStartTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProcessStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlStep2Top, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStep2Top.SuspendLayout()
        Me.wzStep03.SuspendLayout()
        CType(Me.pnlStep3Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStep3Main.SuspendLayout()
        CType(Me.grdAcRestoreProcessD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsAcRestoreProcessD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvAcRestoreProcessD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlStep3Bottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStep3Bottom.SuspendLayout()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlStep3Top, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStep3Top.SuspendLayout()
        Me.SuspendLayout()
        '
        'colProcessStatus
        '
        Me.colProcessStatus.FieldName = "ProcessStatus"
        Me.colProcessStatus.Name = "colProcessStatus"
        Me.colProcessStatus.Visible = True
        Me.colProcessStatus.VisibleIndex = 3
        Me.colProcessStatus.Width = 119
        '
        'wzMain
        '
        Me.wzMain.Controls.Add(Me.WelcomeWizardPage1)
        Me.wzMain.Controls.Add(Me.wpStep01)
        Me.wzMain.Controls.Add(Me.CompletionWizardPage1)
        Me.wzMain.Controls.Add(Me.wzStep02)
        Me.wzMain.Controls.Add(Me.wzStep03)
        Me.wzMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wzMain.ImageOptions.ImageWidth = 159
        Me.wzMain.Name = "wzMain"
        Me.wzMain.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {Me.WelcomeWizardPage1, Me.wpStep01, Me.wzStep02, Me.wzStep03, Me.CompletionWizardPage1})
        Me.wzMain.Size = New System.Drawing.Size(777, 573)
        Me.wzMain.Text = "POS Data Restore Wizard"
        '
        'WelcomeWizardPage1
        '
        Me.WelcomeWizardPage1.IntroductionText = "This screen enabled you to peform restore process of POS settings and transactions." &
    ""
        Me.WelcomeWizardPage1.Name = "WelcomeWizardPage1"
        Me.WelcomeWizardPage1.Size = New System.Drawing.Size(586, 441)
        '
        'wpStep01
        '
        Me.wpStep01.Controls.Add(Me.txtAcTerminalID)
        Me.wpStep01.Controls.Add(Me.txtAcLocationID)
        Me.wpStep01.Controls.Add(Me.txtAcClientSocketID)
        Me.wpStep01.Controls.Add(Me.txtPOSDatabaseName)
        Me.wpStep01.Controls.Add(Me.txtPOSSQLServerInstanceName)
        Me.wpStep01.Controls.Add(Me.LabelControl2)
        Me.wpStep01.Controls.Add(Me.txtServerDatabase)
        Me.wpStep01.Controls.Add(Me.txtAcServerPort)
        Me.wpStep01.Controls.Add(Me.LabelControl1)
        Me.wpStep01.Controls.Add(Me.txtAcServerIPHost)
        Me.wpStep01.DescriptionText = "Please check the below information for restore process."
        Me.wpStep01.Name = "wpStep01"
        Me.wpStep01.Size = New System.Drawing.Size(745, 430)
        Me.wpStep01.Text = "Step 1 of 3: Confirmation of restore process."
        '
        'txtAcTerminalID
        '
        Me.txtAcTerminalID.Location = New System.Drawing.Point(401, 130)
        Me.txtAcTerminalID.Name = "txtAcTerminalID"
        Me.txtAcTerminalID.Properties.AdvancedModeOptions.Label = "Terminal ID"
        Me.txtAcTerminalID.Properties.ReadOnly = True
        Me.txtAcTerminalID.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtAcTerminalID.Size = New System.Drawing.Size(333, 34)
        Me.txtAcTerminalID.TabIndex = 5
        '
        'txtAcLocationID
        '
        Me.txtAcLocationID.Location = New System.Drawing.Point(401, 90)
        Me.txtAcLocationID.Name = "txtAcLocationID"
        Me.txtAcLocationID.Properties.AdvancedModeOptions.Label = "Location ID"
        Me.txtAcLocationID.Properties.ReadOnly = True
        Me.txtAcLocationID.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtAcLocationID.Size = New System.Drawing.Size(333, 34)
        Me.txtAcLocationID.TabIndex = 4
        '
        'txtAcClientSocketID
        '
        Me.txtAcClientSocketID.Location = New System.Drawing.Point(401, 50)
        Me.txtAcClientSocketID.Name = "txtAcClientSocketID"
        Me.txtAcClientSocketID.Properties.AdvancedModeOptions.Label = "Client Socket ID"
        Me.txtAcClientSocketID.Properties.ReadOnly = True
        Me.txtAcClientSocketID.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtAcClientSocketID.Size = New System.Drawing.Size(333, 34)
        Me.txtAcClientSocketID.TabIndex = 3
        '
        'txtPOSDatabaseName
        '
        Me.txtPOSDatabaseName.Location = New System.Drawing.Point(62, 262)
        Me.txtPOSDatabaseName.Name = "txtPOSDatabaseName"
        Me.txtPOSDatabaseName.Properties.AdvancedModeOptions.Label = "Database Name"
        Me.txtPOSDatabaseName.Properties.ReadOnly = True
        Me.txtPOSDatabaseName.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtPOSDatabaseName.Size = New System.Drawing.Size(333, 34)
        Me.txtPOSDatabaseName.TabIndex = 7
        '
        'txtPOSSQLServerInstanceName
        '
        Me.txtPOSSQLServerInstanceName.Location = New System.Drawing.Point(62, 222)
        Me.txtPOSSQLServerInstanceName.Name = "txtPOSSQLServerInstanceName"
        Me.txtPOSSQLServerInstanceName.Properties.AdvancedModeOptions.Label = "SQL Server Instance Name"
        Me.txtPOSSQLServerInstanceName.Properties.ReadOnly = True
        Me.txtPOSSQLServerInstanceName.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtPOSSQLServerInstanceName.Size = New System.Drawing.Size(333, 34)
        Me.txtPOSSQLServerInstanceName.TabIndex = 6
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(62, 197)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(139, 19)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "Restore To CPOS"
        '
        'txtServerDatabase
        '
        Me.txtServerDatabase.Location = New System.Drawing.Point(62, 130)
        Me.txtServerDatabase.Name = "txtServerDatabase"
        Me.txtServerDatabase.Properties.AdvancedModeOptions.Label = "Database"
        Me.txtServerDatabase.Properties.ReadOnly = True
        Me.txtServerDatabase.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtServerDatabase.Size = New System.Drawing.Size(333, 34)
        Me.txtServerDatabase.TabIndex = 2
        '
        'txtAcServerPort
        '
        Me.txtAcServerPort.Location = New System.Drawing.Point(62, 90)
        Me.txtAcServerPort.Name = "txtAcServerPort"
        Me.txtAcServerPort.Properties.AdvancedModeOptions.Label = "Port"
        Me.txtAcServerPort.Properties.ReadOnly = True
        Me.txtAcServerPort.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtAcServerPort.Size = New System.Drawing.Size(333, 34)
        Me.txtAcServerPort.TabIndex = 1
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(62, 25)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(190, 19)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "Restore From GalsaRo"
        '
        'txtAcServerIPHost
        '
        Me.txtAcServerIPHost.Location = New System.Drawing.Point(62, 50)
        Me.txtAcServerIPHost.Name = "txtAcServerIPHost"
        Me.txtAcServerIPHost.Properties.AdvancedModeOptions.Label = "IP Address / Hostname"
        Me.txtAcServerIPHost.Properties.ReadOnly = True
        Me.txtAcServerIPHost.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtAcServerIPHost.Size = New System.Drawing.Size(333, 34)
        Me.txtAcServerIPHost.TabIndex = 0
        '
        'CompletionWizardPage1
        '
        Me.CompletionWizardPage1.FinishText = "You have successfully completed the wizard. Please restart POS ensure the restore" &
    "d data (if performed) get refreshed. You may proceed with master data sync such " &
    "as stock, member payment method etc."
        Me.CompletionWizardPage1.Name = "CompletionWizardPage1"
        Me.CompletionWizardPage1.Size = New System.Drawing.Size(586, 441)
        '
        'wzStep02
        '
        Me.wzStep02.Controls.Add(Me.pnlStep2Main)
        Me.wzStep02.Controls.Add(Me.panelStep2Bottom)
        Me.wzStep02.Controls.Add(Me.pnlStep2Top)
        Me.wzStep02.DescriptionText = "Analyse data to be restored to POS database."
        Me.wzStep02.Name = "wzStep02"
        Me.wzStep02.Size = New System.Drawing.Size(745, 430)
        Me.wzStep02.Text = "Step 2 of 3: Analyse Restore Process"
        '
        'pnlStep2Main
        '
        Me.pnlStep2Main.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlStep2Main.Controls.Add(Me.grdAcRestoreRuleD)
        Me.pnlStep2Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStep2Main.Location = New System.Drawing.Point(0, 62)
        Me.pnlStep2Main.Name = "pnlStep2Main"
        Me.pnlStep2Main.Size = New System.Drawing.Size(745, 306)
        Me.pnlStep2Main.TabIndex = 2
        '
        'grdAcRestoreRuleD
        '
        Me.grdAcRestoreRuleD.DataSource = Me.bsAcRestoreRuleD
        Me.grdAcRestoreRuleD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdAcRestoreRuleD.EmbeddedNavigator.Buttons.Append.Visible = False
        Me.grdAcRestoreRuleD.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        Me.grdAcRestoreRuleD.EmbeddedNavigator.Buttons.Edit.Visible = False
        Me.grdAcRestoreRuleD.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        Me.grdAcRestoreRuleD.EmbeddedNavigator.Buttons.NextPage.Visible = False
        Me.grdAcRestoreRuleD.EmbeddedNavigator.Buttons.PrevPage.Visible = False
        Me.grdAcRestoreRuleD.EmbeddedNavigator.Buttons.Remove.Visible = False
        Me.grdAcRestoreRuleD.Location = New System.Drawing.Point(0, 0)
        Me.grdAcRestoreRuleD.MainView = Me.gvAcRestoreRuleD
        Me.grdAcRestoreRuleD.Name = "grdAcRestoreRuleD"
        Me.grdAcRestoreRuleD.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.chkIsActive})
        Me.grdAcRestoreRuleD.Size = New System.Drawing.Size(745, 306)
        Me.grdAcRestoreRuleD.TabIndex = 0
        Me.grdAcRestoreRuleD.UseEmbeddedNavigator = True
        Me.grdAcRestoreRuleD.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAcRestoreRuleD})
        '
        'bsAcRestoreRuleD
        '
        Me.bsAcRestoreRuleD.DataMember = "AcRestoreRuleD"
        Me.bsAcRestoreRuleD.DataSource = Me.dsMaster
        '
        'dsMaster
        '
        Me.dsMaster.DataSetName = "NewDataSet"
        Me.dsMaster.Tables.AddRange(New System.Data.DataTable() {Me.dtAcRestoreRuleD, Me.dtAcRestoreProcessM, Me.dtAcRestoreProcessD})
        '
        'dtAcRestoreRuleD
        '
        Me.dtAcRestoreRuleD.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn1, Me.DataColumn2, Me.DataColumn3, Me.DataColumn4, Me.DataColumn5, Me.DataColumn6, Me.DataColumn7, Me.DataColumn8})
        Me.dtAcRestoreRuleD.TableName = "AcRestoreRuleD"
        '
        'DataColumn1
        '
        Me.DataColumn1.Caption = "Record ID"
        Me.DataColumn1.ColumnName = "AcRestoreRuleDID"
        '
        'DataColumn2
        '
        Me.DataColumn2.Caption = "Restore Rule ID"
        Me.DataColumn2.ColumnName = "AcRestoreRuleMID"
        '
        'DataColumn3
        '
        Me.DataColumn3.Caption = "Item Number"
        Me.DataColumn3.ColumnName = "ItemNo"
        Me.DataColumn3.DataType = GetType(Integer)
        '
        'DataColumn4
        '
        Me.DataColumn4.Caption = "Seq"
        Me.DataColumn4.ColumnName = "ItemDisplaySeq"
        Me.DataColumn4.DataType = GetType(Decimal)
        '
        'DataColumn5
        '
        Me.DataColumn5.Caption = "Description"
        Me.DataColumn5.ColumnName = "RestoreDescription"
        '
        'DataColumn6
        '
        Me.DataColumn6.Caption = "Restore Group"
        Me.DataColumn6.ColumnName = "RestoreGroup"
        '
        'DataColumn7
        '
        Me.DataColumn7.Caption = "Target Table Name"
        Me.DataColumn7.ColumnName = "TargetTableName"
        '
        'DataColumn8
        '
        Me.DataColumn8.Caption = "Is Active"
        Me.DataColumn8.ColumnName = "IsActive"
        '
        'dtAcRestoreProcessM
        '
        Me.dtAcRestoreProcessM.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn9, Me.DataColumn10, Me.DataColumn11, Me.DataColumn12, Me.DataColumn13, Me.DataColumn14, Me.DataColumn15, Me.DataColumn16})
        Me.dtAcRestoreProcessM.TableName = "AcRestoreProcessM"
        '
        'DataColumn9
        '
        Me.DataColumn9.Caption = "Process Header ID"
        Me.DataColumn9.ColumnName = "AcRestoreProcessMID"
        Me.DataColumn9.MaxLength = 40
        '
        'DataColumn10
        '
        Me.DataColumn10.Caption = "Description"
        Me.DataColumn10.ColumnName = "AcRestoreProcessMDesc"
        Me.DataColumn10.MaxLength = 100
        '
        'DataColumn11
        '
        Me.DataColumn11.Caption = "Process Message"
        Me.DataColumn11.ColumnName = "ProcessMessage"
        '
        'DataColumn12
        '
        Me.DataColumn12.Caption = "Process Status"
        Me.DataColumn12.ColumnName = "ProcessStatus"
        Me.DataColumn12.MaxLength = 100
        '
        'DataColumn13
        '
        Me.DataColumn13.Caption = "Process Date"
        Me.DataColumn13.ColumnName = "ProcessDate"
        Me.DataColumn13.DataType = GetType(Date)
        '
        'DataColumn14
        '
        Me.DataColumn14.Caption = "Start Time"
        Me.DataColumn14.ColumnName = "ProcessStartTime"
        Me.DataColumn14.DataType = GetType(Date)
        '
        'DataColumn15
        '
        Me.DataColumn15.Caption = "End Time"
        Me.DataColumn15.ColumnName = "ProcessEndTime"
        Me.DataColumn15.DataType = GetType(Date)
        '
        'DataColumn16
        '
        Me.DataColumn16.Caption = "Process Log"
        Me.DataColumn16.ColumnName = "ProcessLog"
        '
        'dtAcRestoreProcessD
        '
        Me.dtAcRestoreProcessD.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn17, Me.DataColumn18, Me.DataColumn19, Me.DataColumn20, Me.DataColumn21, Me.DataColumn22, Me.DataColumn23, Me.DataColumn24, Me.DataColumn25, Me.DataColumn26, Me.DataColumn27, Me.DataColumn28, Me.DataColumn29, Me.DataColumn30, Me.DataColumn31})
        Me.dtAcRestoreProcessD.TableName = "AcRestoreProcessD"
        '
        'DataColumn17
        '
        Me.DataColumn17.Caption = "Record ID"
        Me.DataColumn17.ColumnName = "AcRestoreProcessDID"
        Me.DataColumn17.MaxLength = 40
        '
        'DataColumn18
        '
        Me.DataColumn18.Caption = "Process Header ID"
        Me.DataColumn18.ColumnName = "AcRestoreProcessMID"
        Me.DataColumn18.MaxLength = 40
        '
        'DataColumn19
        '
        Me.DataColumn19.Caption = "Item Number"
        Me.DataColumn19.ColumnName = "ItemNo"
        Me.DataColumn19.DataType = GetType(Integer)
        '
        'DataColumn20
        '
        Me.DataColumn20.Caption = "Seq"
        Me.DataColumn20.ColumnName = "ItemDisplaySeq"
        Me.DataColumn20.DataType = GetType(Decimal)
        '
        'DataColumn21
        '
        Me.DataColumn21.Caption = "Description"
        Me.DataColumn21.ColumnName = "RestoreDescription"
        '
        'DataColumn22
        '
        Me.DataColumn22.Caption = "Restore Group"
        Me.DataColumn22.ColumnName = "RestoreGroup"
        Me.DataColumn22.MaxLength = 100
        '
        'DataColumn23
        '
        Me.DataColumn23.Caption = "Target Table Name"
        Me.DataColumn23.ColumnName = "TargetTableName"
        Me.DataColumn23.MaxLength = 100
        '
        'DataColumn24
        '
        Me.DataColumn24.Caption = "Process Date"
        Me.DataColumn24.ColumnName = "ProcessDate"
        Me.DataColumn24.DataType = GetType(Date)
        '
        'DataColumn25
        '
        Me.DataColumn25.Caption = "Start Time"
        Me.DataColumn25.ColumnName = "ProcessStartTime"
        Me.DataColumn25.DataType = GetType(Date)
        '
        'DataColumn26
        '
        Me.DataColumn26.Caption = "End Time"
        Me.DataColumn26.ColumnName = "ProcessEndTime"
        Me.DataColumn26.DataType = GetType(Date)
        '
        'DataColumn27
        '
        Me.DataColumn27.Caption = "Record Presented"
        Me.DataColumn27.ColumnName = "RecordPresented"
        Me.DataColumn27.DataType = GetType(Integer)
        '
        'DataColumn28
        '
        Me.DataColumn28.Caption = "Record Processed"
        Me.DataColumn28.ColumnName = "RecordProcessed"
        Me.DataColumn28.DataType = GetType(Integer)
        '
        'DataColumn29
        '
        Me.DataColumn29.Caption = "Record Rejected"
        Me.DataColumn29.ColumnName = "RecordRejected"
        Me.DataColumn29.DataType = GetType(Integer)
        '
        'DataColumn30
        '
        Me.DataColumn30.Caption = "Record Log"
        Me.DataColumn30.ColumnName = "RecordLog"
        '
        'DataColumn31
        '
        Me.DataColumn31.Caption = "Status"
        Me.DataColumn31.ColumnName = "ProcessStatus"
        Me.DataColumn31.MaxLength = 100
        '
        'gvAcRestoreRuleD
        '
        Me.gvAcRestoreRuleD.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colAcRestoreRuleDID, Me.colAcRestoreRuleMID, Me.colItemNo, Me.colItemDisplaySeq, Me.colRestoreDescription, Me.colRestoreGroup, Me.colTargetTableName, Me.colIsActive})
        Me.gvAcRestoreRuleD.GridControl = Me.grdAcRestoreRuleD
        Me.gvAcRestoreRuleD.Name = "gvAcRestoreRuleD"
        Me.gvAcRestoreRuleD.OptionsBehavior.Editable = False
        Me.gvAcRestoreRuleD.OptionsBehavior.ReadOnly = True
        Me.gvAcRestoreRuleD.OptionsView.ColumnAutoWidth = False
        Me.gvAcRestoreRuleD.OptionsView.ShowGroupPanel = False
        '
        'colAcRestoreRuleDID
        '
        Me.colAcRestoreRuleDID.FieldName = "AcRestoreRuleDID"
        Me.colAcRestoreRuleDID.Name = "colAcRestoreRuleDID"
        '
        'colAcRestoreRuleMID
        '
        Me.colAcRestoreRuleMID.FieldName = "AcRestoreRuleMID"
        Me.colAcRestoreRuleMID.Name = "colAcRestoreRuleMID"
        '
        'colItemNo
        '
        Me.colItemNo.FieldName = "ItemNo"
        Me.colItemNo.Name = "colItemNo"
        '
        'colItemDisplaySeq
        '
        Me.colItemDisplaySeq.FieldName = "ItemDisplaySeq"
        Me.colItemDisplaySeq.Name = "colItemDisplaySeq"
        Me.colItemDisplaySeq.Visible = True
        Me.colItemDisplaySeq.VisibleIndex = 0
        Me.colItemDisplaySeq.Width = 50
        '
        'colRestoreDescription
        '
        Me.colRestoreDescription.FieldName = "RestoreDescription"
        Me.colRestoreDescription.Name = "colRestoreDescription"
        Me.colRestoreDescription.Visible = True
        Me.colRestoreDescription.VisibleIndex = 3
        Me.colRestoreDescription.Width = 300
        '
        'colRestoreGroup
        '
        Me.colRestoreGroup.FieldName = "RestoreGroup"
        Me.colRestoreGroup.Name = "colRestoreGroup"
        Me.colRestoreGroup.Visible = True
        Me.colRestoreGroup.VisibleIndex = 1
        Me.colRestoreGroup.Width = 150
        '
        'colTargetTableName
        '
        Me.colTargetTableName.FieldName = "TargetTableName"
        Me.colTargetTableName.Name = "colTargetTableName"
        Me.colTargetTableName.Visible = True
        Me.colTargetTableName.VisibleIndex = 2
        Me.colTargetTableName.Width = 200
        '
        'colIsActive
        '
        Me.colIsActive.ColumnEdit = Me.chkIsActive
        Me.colIsActive.FieldName = "IsActive"
        Me.colIsActive.Name = "colIsActive"
        '
        'chkIsActive
        '
        Me.chkIsActive.AutoHeight = False
        Me.chkIsActive.Name = "chkIsActive"
        Me.chkIsActive.ValueChecked = "Y"
        Me.chkIsActive.ValueUnchecked = "N"
        '
        'panelStep2Bottom
        '
        Me.panelStep2Bottom.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.panelStep2Bottom.Controls.Add(Me.txtProcessEndTime)
        Me.panelStep2Bottom.Controls.Add(Me.txtProcessStartTime)
        Me.panelStep2Bottom.Controls.Add(Me.txtProcessStatus)
        Me.panelStep2Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelStep2Bottom.Location = New System.Drawing.Point(0, 368)
        Me.panelStep2Bottom.Name = "panelStep2Bottom"
        Me.panelStep2Bottom.Size = New System.Drawing.Size(745, 62)
        Me.panelStep2Bottom.TabIndex = 1
        '
        'txtProcessEndTime
        '
        Me.txtProcessEndTime.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsAcRestoreProcessM, "ProcessEndTime", True))
        Me.txtProcessEndTime.EditValue = Nothing
        Me.txtProcessEndTime.Location = New System.Drawing.Point(359, 12)
        Me.txtProcessEndTime.Name = "txtProcessEndTime"
        Me.txtProcessEndTime.Properties.AdvancedModeOptions.Label = "Process End Time"
        Me.txtProcessEndTime.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtProcessEndTime.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtProcessEndTime.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtProcessEndTime.Size = New System.Drawing.Size(182, 34)
        Me.txtProcessEndTime.TabIndex = 3
        Me.txtProcessEndTime.Visible = False
        '
        'bsAcRestoreProcessM
        '
        Me.bsAcRestoreProcessM.DataMember = "AcRestoreProcessM"
        Me.bsAcRestoreProcessM.DataSource = Me.dsMaster
        '
        'txtProcessStartTime
        '
        Me.txtProcessStartTime.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsAcRestoreProcessM, "ProcessStartTime", True))
        Me.txtProcessStartTime.EditValue = Nothing
        Me.txtProcessStartTime.Location = New System.Drawing.Point(194, 12)
        Me.txtProcessStartTime.Name = "txtProcessStartTime"
        Me.txtProcessStartTime.Properties.AdvancedModeOptions.Label = "Process Start Time"
        Me.txtProcessStartTime.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtProcessStartTime.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtProcessStartTime.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtProcessStartTime.Size = New System.Drawing.Size(159, 34)
        Me.txtProcessStartTime.TabIndex = 2
        Me.txtProcessStartTime.Visible = False
        '
        'txtProcessStatus
        '
        Me.txtProcessStatus.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsAcRestoreProcessM, "ProcessStatus", True))
        Me.txtProcessStatus.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.bsAcRestoreProcessM, "ProcessStatus", True))
        Me.txtProcessStatus.Location = New System.Drawing.Point(9, 12)
        Me.txtProcessStatus.Name = "txtProcessStatus"
        Me.txtProcessStatus.Properties.AdvancedModeOptions.Label = "Process Status"
        Me.txtProcessStatus.Properties.ReadOnly = True
        Me.txtProcessStatus.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtProcessStatus.Size = New System.Drawing.Size(179, 34)
        Me.txtProcessStatus.TabIndex = 1
        Me.txtProcessStatus.Visible = False
        '
        'pnlStep2Top
        '
        Me.pnlStep2Top.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlStep2Top.Controls.Add(Me.btnCreateNewRestoreTask)
        Me.pnlStep2Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStep2Top.Location = New System.Drawing.Point(0, 0)
        Me.pnlStep2Top.Name = "pnlStep2Top"
        Me.pnlStep2Top.Size = New System.Drawing.Size(745, 62)
        Me.pnlStep2Top.TabIndex = 0
        '
        'btnCreateNewRestoreTask
        '
        Me.btnCreateNewRestoreTask.ImageOptions.Image = CType(resources.GetObject("btnCreateNewRestoreTask.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCreateNewRestoreTask.Location = New System.Drawing.Point(26, 6)
        Me.btnCreateNewRestoreTask.Name = "btnCreateNewRestoreTask"
        Me.btnCreateNewRestoreTask.Size = New System.Drawing.Size(209, 46)
        Me.btnCreateNewRestoreTask.TabIndex = 1
        Me.btnCreateNewRestoreTask.Text = "Create New Restore Task"
        Me.btnCreateNewRestoreTask.ToolTip = "Press to get restorable data from GalsaRo for this POS terminal."
        Me.btnCreateNewRestoreTask.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnCreateNewRestoreTask.ToolTipTitle = "Analyse Restorable Data"
        '
        'wzStep03
        '
        Me.wzStep03.Controls.Add(Me.pnlStep3Main)
        Me.wzStep03.Controls.Add(Me.pnlStep3Bottom)
        Me.wzStep03.Controls.Add(Me.pnlStep3Top)
        Me.wzStep03.DescriptionText = "Please double check the data to be restored before proceed."
        Me.wzStep03.Name = "wzStep03"
        Me.wzStep03.Size = New System.Drawing.Size(745, 430)
        Me.wzStep03.Text = "Step 3 of 3: Perform Restore Process Now"
        '
        'pnlStep3Main
        '
        Me.pnlStep3Main.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlStep3Main.Controls.Add(Me.grdAcRestoreProcessD)
        Me.pnlStep3Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStep3Main.Location = New System.Drawing.Point(0, 62)
        Me.pnlStep3Main.Name = "pnlStep3Main"
        Me.pnlStep3Main.Size = New System.Drawing.Size(745, 306)
        Me.pnlStep3Main.TabIndex = 5
        '
        'grdAcRestoreProcessD
        '
        Me.grdAcRestoreProcessD.DataSource = Me.bsAcRestoreProcessD
        Me.grdAcRestoreProcessD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdAcRestoreProcessD.EmbeddedNavigator.Buttons.Append.Visible = False
        Me.grdAcRestoreProcessD.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        Me.grdAcRestoreProcessD.EmbeddedNavigator.Buttons.Edit.Visible = False
        Me.grdAcRestoreProcessD.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        Me.grdAcRestoreProcessD.EmbeddedNavigator.Buttons.NextPage.Visible = False
        Me.grdAcRestoreProcessD.EmbeddedNavigator.Buttons.PrevPage.Visible = False
        Me.grdAcRestoreProcessD.EmbeddedNavigator.Buttons.Remove.Visible = False
        Me.grdAcRestoreProcessD.Location = New System.Drawing.Point(0, 0)
        Me.grdAcRestoreProcessD.MainView = Me.gvAcRestoreProcessD
        Me.grdAcRestoreProcessD.Name = "grdAcRestoreProcessD"
        Me.grdAcRestoreProcessD.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit1})
        Me.grdAcRestoreProcessD.Size = New System.Drawing.Size(745, 306)
        Me.grdAcRestoreProcessD.TabIndex = 1
        Me.grdAcRestoreProcessD.UseEmbeddedNavigator = True
        Me.grdAcRestoreProcessD.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAcRestoreProcessD})
        '
        'bsAcRestoreProcessD
        '
        Me.bsAcRestoreProcessD.DataMember = "AcRestoreProcessD"
        Me.bsAcRestoreProcessD.DataSource = Me.dsMaster
        '
        'gvAcRestoreProcessD
        '
        Me.gvAcRestoreProcessD.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colAcRestoreProcessDID, Me.colAcRestoreProcessMID, Me.colItemNo1, Me.colItemDisplaySeq1, Me.colRecordPresented, Me.colRecordProcessed, Me.colRestoreDescription1, Me.colRestoreGroup1, Me.colTargetTableName1, Me.colProcessDate, Me.colProcessStartTime, Me.colProcessEndTime, Me.colRecordRejected, Me.colRecordLog, Me.colProcessStatus, Me.ubcolElapsedSeconds})
        GridFormatRule1.Column = Me.colProcessStatus
        GridFormatRule1.ColumnApplyTo = Me.colProcessStatus
        GridFormatRule1.Name = "FormatProcessStatusCompleted"
        FormatConditionRuleValue1.Condition = DevExpress.XtraEditors.FormatCondition.Equal
        FormatConditionRuleValue1.PredefinedName = "Green Fill, Green Text"
        FormatConditionRuleValue1.Value1 = "Completed"
        GridFormatRule1.Rule = FormatConditionRuleValue1
        GridFormatRule2.Column = Me.colProcessStatus
        GridFormatRule2.ColumnApplyTo = Me.colProcessStatus
        GridFormatRule2.Name = "FormatProcessStatusCompletedWithErrors"
        FormatConditionRuleValue2.Condition = DevExpress.XtraEditors.FormatCondition.Equal
        FormatConditionRuleValue2.PredefinedName = "Red Fill, Red Text"
        FormatConditionRuleValue2.Value1 = "Completed with Errors"
        GridFormatRule2.Rule = FormatConditionRuleValue2
        GridFormatRule3.Column = Me.colProcessStatus
        GridFormatRule3.ColumnApplyTo = Me.colProcessStatus
        GridFormatRule3.Name = "FormatProcessStatusProcessing"
        FormatConditionRuleValue3.Condition = DevExpress.XtraEditors.FormatCondition.Equal
        FormatConditionRuleValue3.PredefinedName = "Italic Text"
        FormatConditionRuleValue3.Value1 = "Processing"
        GridFormatRule3.Rule = FormatConditionRuleValue3
        Me.gvAcRestoreProcessD.FormatRules.Add(GridFormatRule1)
        Me.gvAcRestoreProcessD.FormatRules.Add(GridFormatRule2)
        Me.gvAcRestoreProcessD.FormatRules.Add(GridFormatRule3)
        Me.gvAcRestoreProcessD.GridControl = Me.grdAcRestoreProcessD
        Me.gvAcRestoreProcessD.Name = "gvAcRestoreProcessD"
        Me.gvAcRestoreProcessD.OptionsBehavior.Editable = False
        Me.gvAcRestoreProcessD.OptionsBehavior.ReadOnly = True
        Me.gvAcRestoreProcessD.OptionsView.ColumnAutoWidth = False
        Me.gvAcRestoreProcessD.OptionsView.ShowFooter = True
        Me.gvAcRestoreProcessD.OptionsView.ShowGroupPanel = False
        '
        'colAcRestoreProcessDID
        '
        Me.colAcRestoreProcessDID.FieldName = "AcRestoreProcessDID"
        Me.colAcRestoreProcessDID.Name = "colAcRestoreProcessDID"
        '
        'colAcRestoreProcessMID
        '
        Me.colAcRestoreProcessMID.FieldName = "AcRestoreProcessMID"
        Me.colAcRestoreProcessMID.Name = "colAcRestoreProcessMID"
        Me.colAcRestoreProcessMID.Width = 109
        '
        'colItemNo1
        '
        Me.colItemNo1.FieldName = "ItemNo"
        Me.colItemNo1.Name = "colItemNo1"
        Me.colItemNo1.Width = 82
        '
        'colItemDisplaySeq1
        '
        Me.colItemDisplaySeq1.FieldName = "ItemDisplaySeq"
        Me.colItemDisplaySeq1.Name = "colItemDisplaySeq1"
        Me.colItemDisplaySeq1.Visible = True
        Me.colItemDisplaySeq1.VisibleIndex = 0
        Me.colItemDisplaySeq1.Width = 54
        '
        'colRecordPresented
        '
        Me.colRecordPresented.DisplayFormat.FormatString = "n0"
        Me.colRecordPresented.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colRecordPresented.FieldName = "RecordPresented"
        Me.colRecordPresented.Name = "colRecordPresented"
        Me.colRecordPresented.Visible = True
        Me.colRecordPresented.VisibleIndex = 4
        Me.colRecordPresented.Width = 106
        '
        'colRecordProcessed
        '
        Me.colRecordProcessed.DisplayFormat.FormatString = "n0"
        Me.colRecordProcessed.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colRecordProcessed.FieldName = "RecordProcessed"
        Me.colRecordProcessed.Name = "colRecordProcessed"
        Me.colRecordProcessed.Visible = True
        Me.colRecordProcessed.VisibleIndex = 5
        Me.colRecordProcessed.Width = 106
        '
        'colRestoreDescription1
        '
        Me.colRestoreDescription1.FieldName = "RestoreDescription"
        Me.colRestoreDescription1.Name = "colRestoreDescription1"
        Me.colRestoreDescription1.Visible = True
        Me.colRestoreDescription1.VisibleIndex = 11
        Me.colRestoreDescription1.Width = 300
        '
        'colRestoreGroup1
        '
        Me.colRestoreGroup1.FieldName = "RestoreGroup"
        Me.colRestoreGroup1.Name = "colRestoreGroup1"
        Me.colRestoreGroup1.Visible = True
        Me.colRestoreGroup1.VisibleIndex = 1
        Me.colRestoreGroup1.Width = 150
        '
        'colTargetTableName1
        '
        Me.colTargetTableName1.FieldName = "TargetTableName"
        Me.colTargetTableName1.Name = "colTargetTableName1"
        Me.colTargetTableName1.Visible = True
        Me.colTargetTableName1.VisibleIndex = 2
        Me.colTargetTableName1.Width = 200
        '
        'colProcessDate
        '
        Me.colProcessDate.FieldName = "ProcessDate"
        Me.colProcessDate.Name = "colProcessDate"
        Me.colProcessDate.Visible = True
        Me.colProcessDate.VisibleIndex = 12
        Me.colProcessDate.Width = 120
        '
        'colProcessStartTime
        '
        Me.colProcessStartTime.DisplayFormat.FormatString = "g"
        Me.colProcessStartTime.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colProcessStartTime.FieldName = "ProcessStartTime"
        Me.colProcessStartTime.Name = "colProcessStartTime"
        Me.colProcessStartTime.Visible = True
        Me.colProcessStartTime.VisibleIndex = 7
        Me.colProcessStartTime.Width = 120
        '
        'colProcessEndTime
        '
        Me.colProcessEndTime.DisplayFormat.FormatString = "g"
        Me.colProcessEndTime.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colProcessEndTime.FieldName = "ProcessEndTime"
        Me.colProcessEndTime.Name = "colProcessEndTime"
        Me.colProcessEndTime.Visible = True
        Me.colProcessEndTime.VisibleIndex = 8
        Me.colProcessEndTime.Width = 120
        '
        'colRecordRejected
        '
        Me.colRecordRejected.DisplayFormat.FormatString = "n0"
        Me.colRecordRejected.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colRecordRejected.FieldName = "RecordRejected"
        Me.colRecordRejected.Name = "colRecordRejected"
        Me.colRecordRejected.Visible = True
        Me.colRecordRejected.VisibleIndex = 6
        Me.colRecordRejected.Width = 100
        '
        'colRecordLog
        '
        Me.colRecordLog.FieldName = "RecordLog"
        Me.colRecordLog.Name = "colRecordLog"
        Me.colRecordLog.Visible = True
        Me.colRecordLog.VisibleIndex = 10
        Me.colRecordLog.Width = 300
        '
        'ubcolElapsedSeconds
        '
        Me.ubcolElapsedSeconds.Caption = "Elapsed Secs"
        Me.ubcolElapsedSeconds.FieldName = "GridColumn1"
        Me.ubcolElapsedSeconds.Name = "ubcolElapsedSeconds"
        Me.ubcolElapsedSeconds.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "GridColumn1", "{0:0.##}")})
        Me.ubcolElapsedSeconds.UnboundDataType = GetType(Long)
        Me.ubcolElapsedSeconds.UnboundExpression = "DateDiffSecond([ProcessStartTime], [ProcessEndTime])"
        Me.ubcolElapsedSeconds.Visible = True
        Me.ubcolElapsedSeconds.VisibleIndex = 9
        Me.ubcolElapsedSeconds.Width = 82
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        Me.RepositoryItemCheckEdit1.ValueChecked = "Y"
        Me.RepositoryItemCheckEdit1.ValueUnchecked = "N"
        '
        'pnlStep3Bottom
        '
        Me.pnlStep3Bottom.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlStep3Bottom.Controls.Add(Me.lblStatus)
        Me.pnlStep3Bottom.Controls.Add(Me.pbarMaster)
        Me.pnlStep3Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlStep3Bottom.Location = New System.Drawing.Point(0, 368)
        Me.pnlStep3Bottom.Name = "pnlStep3Bottom"
        Me.pnlStep3Bottom.Size = New System.Drawing.Size(745, 62)
        Me.pnlStep3Bottom.TabIndex = 4
        '
        'lblStatus
        '
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblStatus.Location = New System.Drawing.Point(0, 31)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(35, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Status:"
        '
        'pbarMaster
        '
        Me.pbarMaster.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbarMaster.Location = New System.Drawing.Point(0, 44)
        Me.pbarMaster.Name = "pbarMaster"
        Me.pbarMaster.Properties.ShowTitle = True
        Me.pbarMaster.Size = New System.Drawing.Size(745, 18)
        Me.pbarMaster.TabIndex = 0
        '
        'pnlStep3Top
        '
        Me.pnlStep3Top.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlStep3Top.Controls.Add(Me.btnRestorePOSDataSelected)
        Me.pnlStep3Top.Controls.Add(Me.btnRestorePOSDataAll)
        Me.pnlStep3Top.Controls.Add(Me.btnAnalyseRestorableData)
        Me.pnlStep3Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStep3Top.Location = New System.Drawing.Point(0, 0)
        Me.pnlStep3Top.Name = "pnlStep3Top"
        Me.pnlStep3Top.Size = New System.Drawing.Size(745, 62)
        Me.pnlStep3Top.TabIndex = 3
        '
        'btnRestorePOSDataSelected
        '
        Me.btnRestorePOSDataSelected.ImageOptions.Image = CType(resources.GetObject("btnRestorePOSDataSelected.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRestorePOSDataSelected.Location = New System.Drawing.Point(252, 7)
        Me.btnRestorePOSDataSelected.Name = "btnRestorePOSDataSelected"
        Me.btnRestorePOSDataSelected.Size = New System.Drawing.Size(209, 46)
        Me.btnRestorePOSDataSelected.TabIndex = 2
        Me.btnRestorePOSDataSelected.Text = "2. Restore with Selected"
        Me.btnRestorePOSDataSelected.ToolTip = "Press to perform restoration of POS Data"
        Me.btnRestorePOSDataSelected.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnRestorePOSDataSelected.ToolTipTitle = "Restore POS Data"
        '
        'btnRestorePOSDataAll
        '
        Me.btnRestorePOSDataAll.ImageOptions.Image = CType(resources.GetObject("btnRestorePOSDataAll.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRestorePOSDataAll.Location = New System.Drawing.Point(479, 7)
        Me.btnRestorePOSDataAll.Name = "btnRestorePOSDataAll"
        Me.btnRestorePOSDataAll.Size = New System.Drawing.Size(209, 46)
        Me.btnRestorePOSDataAll.TabIndex = 1
        Me.btnRestorePOSDataAll.Text = "3. Restore POS Data Now"
        Me.btnRestorePOSDataAll.ToolTip = "Press to perform restoration of POS Data"
        Me.btnRestorePOSDataAll.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnRestorePOSDataAll.ToolTipTitle = "Restore POS Data"
        '
        'btnAnalyseRestorableData
        '
        Me.btnAnalyseRestorableData.ImageOptions.Image = CType(resources.GetObject("btnAnalyseRestorableData.ImageOptions.Image"), System.Drawing.Image)
        Me.btnAnalyseRestorableData.Location = New System.Drawing.Point(25, 7)
        Me.btnAnalyseRestorableData.Name = "btnAnalyseRestorableData"
        Me.btnAnalyseRestorableData.Size = New System.Drawing.Size(209, 46)
        Me.btnAnalyseRestorableData.TabIndex = 0
        Me.btnAnalyseRestorableData.Text = "1. Analyse Restorable Data"
        Me.btnAnalyseRestorableData.ToolTip = "Press to get restorable data from GalsaRo for this POS terminal."
        Me.btnAnalyseRestorableData.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        Me.btnAnalyseRestorableData.ToolTipTitle = "Analyse Restorable Data"
        '
        'cli20060RestoreWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(777, 573)
        Me.Controls.Add(Me.wzMain)
        Me.IconOptions.Icon = CType(resources.GetObject("cli20060RestoreWizard.IconOptions.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "cli20060RestoreWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "POS Data Restore Wizard"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.wzMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wzMain.ResumeLayout(False)
        Me.wpStep01.ResumeLayout(False)
        Me.wpStep01.PerformLayout()
        CType(Me.txtAcTerminalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcLocationID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcClientSocketID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOSDatabaseName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOSSQLServerInstanceName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtServerDatabase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcServerIPHost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wzStep02.ResumeLayout(False)
        CType(Me.pnlStep2Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStep2Main.ResumeLayout(False)
        CType(Me.grdAcRestoreRuleD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsAcRestoreRuleD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtAcRestoreRuleD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtAcRestoreProcessM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtAcRestoreProcessD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvAcRestoreRuleD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIsActive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.panelStep2Bottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelStep2Bottom.ResumeLayout(False)
        CType(Me.txtProcessEndTime.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProcessEndTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsAcRestoreProcessM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProcessStartTime.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProcessStartTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProcessStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlStep2Top, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStep2Top.ResumeLayout(False)
        Me.wzStep03.ResumeLayout(False)
        CType(Me.pnlStep3Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStep3Main.ResumeLayout(False)
        CType(Me.grdAcRestoreProcessD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsAcRestoreProcessD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvAcRestoreProcessD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlStep3Bottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStep3Bottom.ResumeLayout(False)
        Me.pnlStep3Bottom.PerformLayout()
        CType(Me.pbarMaster.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlStep3Top, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStep3Top.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
