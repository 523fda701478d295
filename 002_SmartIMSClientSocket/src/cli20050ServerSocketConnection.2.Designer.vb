<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class cli20050ServerSocketConnection
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli20050ServerSocketConnection))
        Me.lyctrlMaster = New DevExpress.XtraLayout.LayoutControl()
        Me.txtPort = New DevExpress.XtraEditors.TextEdit()
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.btnUndoSettings = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSaveSetting = New DevExpress.XtraEditors.SimpleButton()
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
        Me.txtPoolTimeoutSeconds = New DevExpress.XtraEditors.SpinEdit()
        Me.bsMaster = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtMaxPoolSize = New DevExpress.XtraEditors.SpinEdit()
        Me.txtPoolingBehavior = New DevExpress.XtraEditors.TextEdit()
        Me.txtWaitIntervalSeconds = New DevExpress.XtraEditors.SpinEdit()
        Me.txtPoolingEnabled = New DevExpress.XtraEditors.CheckEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem9 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem8 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.lyctrlMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.lyctrlMaster.SuspendLayout()
        CType(Me.txtPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.txtPoolingBehavior.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWaitIntervalSeconds.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPoolingEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lyctrlMaster
        '
        Me.lyctrlMaster.Controls.Add(Me.txtPort)
        Me.lyctrlMaster.Controls.Add(Me.btnUndoSettings)
        Me.lyctrlMaster.Controls.Add(Me.btnSaveSetting)
        Me.lyctrlMaster.Controls.Add(Me.grdMaster)
        Me.lyctrlMaster.Controls.Add(Me.txtPoolTimeoutSeconds)
        Me.lyctrlMaster.Controls.Add(Me.txtMaxPoolSize)
        Me.lyctrlMaster.Controls.Add(Me.txtPoolingBehavior)
        Me.lyctrlMaster.Controls.Add(Me.txtWaitIntervalSeconds)
        Me.lyctrlMaster.Controls.Add(Me.txtPoolingEnabled)
        resources.ApplyResources(Me.lyctrlMaster, "lyctrlMaster")
        Me.lyctrlMaster.Name = "lyctrlMaster"
        Me.lyctrlMaster.Root = Me.LayoutControlGroup1
        '
        'txtPort
        '
        resources.ApplyResources(Me.txtPort, "txtPort")
        Me.txtPort.Name = "txtPort"
        Me.txtPort.StyleController = Me.lyctrlMaster
        Me.txtPort.ToolTipController = Me.ToolTipController1
        '
        'ToolTipController1
        '
        Me.ToolTipController1.Rounded = True
        '
        'btnUndoSettings
        '
        resources.ApplyResources(Me.btnUndoSettings, "btnUndoSettings")
        Me.btnUndoSettings.Name = "btnUndoSettings"
        Me.btnUndoSettings.StyleController = Me.lyctrlMaster
        '
        'btnSaveSetting
        '
        resources.ApplyResources(Me.btnSaveSetting, "btnSaveSetting")
        Me.btnSaveSetting.Name = "btnSaveSetting"
        Me.btnSaveSetting.StyleController = Me.lyctrlMaster
        '
        'grdMaster
        '
        Me.grdMaster.DataSource = Me.bsDetail
        Me.grdMaster.EmbeddedNavigator.AllowHtmlTextInToolTip = CType(resources.GetObject("grdMaster.EmbeddedNavigator.AllowHtmlTextInToolTip"), DevExpress.Utils.DefaultBoolean)
        Me.grdMaster.EmbeddedNavigator.TextLocation = CType(resources.GetObject("grdMaster.EmbeddedNavigator.TextLocation"), DevExpress.XtraEditors.NavigatorButtonsTextLocation)
        Me.grdMaster.EmbeddedNavigator.ToolTipIconType = CType(resources.GetObject("grdMaster.EmbeddedNavigator.ToolTipIconType"), DevExpress.Utils.ToolTipIconType)
        resources.ApplyResources(Me.grdMaster, "grdMaster")
        Me.grdMaster.MainView = Me.gvMaster
        Me.grdMaster.Name = "grdMaster"
        Me.grdMaster.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit1, Me.btnedtConnectionString, Me.btnConnString})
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
        Me.gvMaster.GridControl = Me.grdMaster
        Me.gvMaster.Name = "gvMaster"
        Me.gvMaster.OptionsBehavior.AllowIncrementalSearch = True
        Me.gvMaster.OptionsLayout.Columns.StoreAllOptions = True
        Me.gvMaster.OptionsLayout.StoreAllOptions = True
        Me.gvMaster.OptionsView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedCell
        Me.gvMaster.OptionsView.ShowGroupPanel = False
        '
        'colName
        '
        resources.ApplyResources(Me.colName, "colName")
        Me.colName.FieldName = "Name"
        Me.colName.Name = "colName"
        '
        'colConnectionString
        '
        resources.ApplyResources(Me.colConnectionString, "colConnectionString")
        Me.colConnectionString.ColumnEdit = Me.btnConnString
        Me.colConnectionString.FieldName = "ConnectionString"
        Me.colConnectionString.Name = "colConnectionString"
        '
        'btnConnString
        '
        resources.ApplyResources(Me.btnConnString, "btnConnString")
        Me.btnConnString.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.btnConnString.Name = "btnConnString"
        '
        'colDefault
        '
        resources.ApplyResources(Me.colDefault, "colDefault")
        Me.colDefault.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.colDefault.FieldName = "Default"
        Me.colDefault.Name = "colDefault"
        '
        'RepositoryItemCheckEdit1
        '
        resources.ApplyResources(Me.RepositoryItemCheckEdit1, "RepositoryItemCheckEdit1")
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        Me.RepositoryItemCheckEdit1.ValueChecked = "True"
        Me.RepositoryItemCheckEdit1.ValueUnchecked = "False"
        '
        'colDescription
        '
        resources.ApplyResources(Me.colDescription, "colDescription")
        Me.colDescription.FieldName = "Description"
        Me.colDescription.Name = "colDescription"
        '
        'colConnectionType
        '
        resources.ApplyResources(Me.colConnectionType, "colConnectionType")
        Me.colConnectionType.FieldName = "ConnectionType"
        Me.colConnectionType.Name = "colConnectionType"
        '
        'btnedtConnectionString
        '
        resources.ApplyResources(Me.btnedtConnectionString, "btnedtConnectionString")
        Me.btnedtConnectionString.Name = "btnedtConnectionString"
        '
        'txtPoolTimeoutSeconds
        '
        Me.txtPoolTimeoutSeconds.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "PoolTimeoutSeconds", True))
        resources.ApplyResources(Me.txtPoolTimeoutSeconds, "txtPoolTimeoutSeconds")
        Me.txtPoolTimeoutSeconds.Name = "txtPoolTimeoutSeconds"
        Me.txtPoolTimeoutSeconds.Properties.Mask.MaskType = CType(resources.GetObject("txtPoolTimeoutSeconds.Properties.Mask.MaskType"), DevExpress.XtraEditors.Mask.MaskType)
        Me.txtPoolTimeoutSeconds.StyleController = Me.lyctrlMaster
        Me.txtPoolTimeoutSeconds.ToolTipController = Me.ToolTipController1
        '
        'bsMaster
        '
        Me.bsMaster.DataMember = "ConnectionMaster"
        Me.bsMaster.DataSource = Me.dsMaster
        '
        'txtMaxPoolSize
        '
        Me.txtMaxPoolSize.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "MaxPoolSize", True))
        resources.ApplyResources(Me.txtMaxPoolSize, "txtMaxPoolSize")
        Me.txtMaxPoolSize.Name = "txtMaxPoolSize"
        Me.txtMaxPoolSize.Properties.Mask.MaskType = CType(resources.GetObject("txtMaxPoolSize.Properties.Mask.MaskType"), DevExpress.XtraEditors.Mask.MaskType)
        Me.txtMaxPoolSize.StyleController = Me.lyctrlMaster
        Me.txtMaxPoolSize.ToolTipController = Me.ToolTipController1
        '
        'txtPoolingBehavior
        '
        Me.txtPoolingBehavior.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "PoolingBehavior", True))
        resources.ApplyResources(Me.txtPoolingBehavior, "txtPoolingBehavior")
        Me.txtPoolingBehavior.Name = "txtPoolingBehavior"
        Me.txtPoolingBehavior.StyleController = Me.lyctrlMaster
        Me.txtPoolingBehavior.ToolTipController = Me.ToolTipController1
        '
        'txtWaitIntervalSeconds
        '
        Me.txtWaitIntervalSeconds.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "WaitIntervalSeconds", True))
        resources.ApplyResources(Me.txtWaitIntervalSeconds, "txtWaitIntervalSeconds")
        Me.txtWaitIntervalSeconds.Name = "txtWaitIntervalSeconds"
        Me.txtWaitIntervalSeconds.Properties.Mask.MaskType = CType(resources.GetObject("txtWaitIntervalSeconds.Properties.Mask.MaskType"), DevExpress.XtraEditors.Mask.MaskType)
        Me.txtWaitIntervalSeconds.StyleController = Me.lyctrlMaster
        Me.txtWaitIntervalSeconds.ToolTipController = Me.ToolTipController1
        '
        'txtPoolingEnabled
        '
        Me.txtPoolingEnabled.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bsMaster, "PoolingEnabled", True))
        resources.ApplyResources(Me.txtPoolingEnabled, "txtPoolingEnabled")
        Me.txtPoolingEnabled.Name = "txtPoolingEnabled"
        Me.txtPoolingEnabled.Properties.Caption = resources.GetString("txtPoolingEnabled.Properties.Caption")
        Me.txtPoolingEnabled.Properties.DisplayValueChecked = resources.GetString("txtPoolingEnabled.Properties.DisplayValueChecked")
        Me.txtPoolingEnabled.Properties.DisplayValueUnchecked = resources.GetString("txtPoolingEnabled.Properties.DisplayValueUnchecked")
        Me.txtPoolingEnabled.Properties.ValueChecked = "True"
        Me.txtPoolingEnabled.Properties.ValueUnchecked = "False"
        Me.txtPoolingEnabled.StyleController = Me.lyctrlMaster
        '
        'LayoutControlGroup1
        '
        resources.ApplyResources(Me.LayoutControlGroup1, "LayoutControlGroup1")
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.LayoutControlItem6, Me.LayoutControlItem7, Me.LayoutControlItem2, Me.LayoutControlItem9, Me.LayoutControlItem8, Me.LayoutControlItem1})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType9"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(739, 330)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.txtMaxPoolSize
        resources.ApplyResources(Me.LayoutControlItem3, "LayoutControlItem3")
        Me.LayoutControlItem3.Location = New System.Drawing.Point(348, 47)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem3.Size = New System.Drawing.Size(173, 24)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(106, 13)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.txtWaitIntervalSeconds
        resources.ApplyResources(Me.LayoutControlItem4, "LayoutControlItem4")
        Me.LayoutControlItem4.Location = New System.Drawing.Point(174, 47)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType1"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem4.Size = New System.Drawing.Size(174, 24)
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(106, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.txtPoolTimeoutSeconds
        resources.ApplyResources(Me.LayoutControlItem5, "LayoutControlItem5")
        Me.LayoutControlItem5.Location = New System.Drawing.Point(521, 47)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType2"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem5.Size = New System.Drawing.Size(198, 24)
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(106, 13)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.grdMaster
        resources.ApplyResources(Me.LayoutControlItem6, "LayoutControlItem6")
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 71)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType3"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem6.Size = New System.Drawing.Size(719, 213)
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem6.TextToControlDistance = 0
        Me.LayoutControlItem6.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.btnSaveSetting
        resources.ApplyResources(Me.LayoutControlItem7, "LayoutControlItem7")
        Me.LayoutControlItem7.Location = New System.Drawing.Point(179, 284)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType4"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem7.Size = New System.Drawing.Size(540, 26)
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem7.TextToControlDistance = 0
        Me.LayoutControlItem7.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.txtPoolingBehavior
        resources.ApplyResources(Me.LayoutControlItem2, "LayoutControlItem2")
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 47)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType5"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem2.Size = New System.Drawing.Size(174, 24)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(106, 13)
        '
        'LayoutControlItem9
        '
        Me.LayoutControlItem9.Control = Me.btnUndoSettings
        resources.ApplyResources(Me.LayoutControlItem9, "LayoutControlItem9")
        Me.LayoutControlItem9.Location = New System.Drawing.Point(0, 284)
        Me.LayoutControlItem9.Name = "LayoutControlItem9"
        Me.LayoutControlItem9.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType6"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem9.Size = New System.Drawing.Size(179, 26)
        Me.LayoutControlItem9.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem9.TextToControlDistance = 0
        Me.LayoutControlItem9.TextVisible = False
        '
        'LayoutControlItem8
        '
        Me.LayoutControlItem8.Control = Me.txtPort
        resources.ApplyResources(Me.LayoutControlItem8, "LayoutControlItem8")
        Me.LayoutControlItem8.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem8.Name = "LayoutControlItem8"
        Me.LayoutControlItem8.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType7"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem8.Size = New System.Drawing.Size(719, 24)
        Me.LayoutControlItem8.TextSize = New System.Drawing.Size(106, 13)
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.txtPoolingEnabled
        resources.ApplyResources(Me.LayoutControlItem1, "LayoutControlItem1")
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.OptionsToolTip.ToolTipIconType = CType(resources.GetObject("resource.ToolTipIconType8"), DevExpress.Utils.ToolTipIconType)
        Me.LayoutControlItem1.Size = New System.Drawing.Size(719, 23)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextToControlDistance = 0
        Me.LayoutControlItem1.TextVisible = False
        '
        'cli20050ServerSocketConnection
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lyctrlMaster)
        Me.Name = "cli20050ServerSocketConnection"
        Me.ToolTipController1.SetToolTipIconType(Me, CType(resources.GetObject("$this.ToolTipIconType"), DevExpress.Utils.ToolTipIconType))
        CType(Me.lyctrlMaster, System.ComponentModel.ISupportInitialize).EndInit()
        Me.lyctrlMaster.ResumeLayout(False)
        CType(Me.txtPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.txtPoolingBehavior.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWaitIntervalSeconds.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPoolingEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
