<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cli40070ProcessManagerVisual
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cli40070ProcessManagerVisual))
        Me.xtabMain = New DevExpress.XtraTab.XtraTabControl()
        Me.xtpSyncProcess = New DevExpress.XtraTab.XtraTabPage()
        Me.grdMaster = New DevExpress.XtraGrid.GridControl()
        Me.bsMaster = New System.Windows.Forms.BindingSource(Me.components)
        Me.dsMaster = New System.Data.DataSet()
        Me.dtTaskManager = New System.Data.DataTable()
        Me.DataColumn1 = New System.Data.DataColumn()
        Me.DataColumn2 = New System.Data.DataColumn()
        Me.DataColumn3 = New System.Data.DataColumn()
        Me.DataColumn4 = New System.Data.DataColumn()
        Me.DataColumn5 = New System.Data.DataColumn()
        Me.DataColumn7 = New System.Data.DataColumn()
        Me.DataColumn8 = New System.Data.DataColumn()
        Me.DataColumn9 = New System.Data.DataColumn()
        Me.DataColumn10 = New System.Data.DataColumn()
        Me.DataColumn11 = New System.Data.DataColumn()
        Me.DataColumn12 = New System.Data.DataColumn()
        Me.DataColumn13 = New System.Data.DataColumn()
        Me.DataColumn14 = New System.Data.DataColumn()
        Me.DataColumn15 = New System.Data.DataColumn()
        Me.DataColumn6 = New System.Data.DataColumn()
        Me.gvMaster = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colTaskID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskNextRunDateTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskLog = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskStartTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskEndTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskIsEnabled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.chkTaskIsEnabled = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.colTaskAutoRunInMinute = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskExecutedCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskTriggerMethod = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskClassName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTaskIsRunning = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.chkTaskIsRunning = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.colTaskIsExecuted = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.chkTaskIsExecuted = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.chkIsTaskExecuted = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.gcRunningTask = New DevExpress.XtraEditors.GroupControl()
        Me.gcAction = New DevExpress.XtraEditors.GroupControl()
        Me.btnExecuteTaskManual = New DevExpress.XtraEditors.SimpleButton()
        Me.xtpCommandCenter = New DevExpress.XtraTab.XtraTabPage()
        Me.btnProcessAllUpdates = New DevExpress.XtraEditors.SimpleButton()
        Me.btnProcessAllUpload = New DevExpress.XtraEditors.SimpleButton()
        Me.tmrTaskExecutor = New System.Windows.Forms.Timer(Me.components)
        Me.lblPreviousTask = New DevExpress.XtraEditors.LabelControl()
        Me.lblElapsedTime = New DevExpress.XtraEditors.LabelControl()
        Me.lblCurrentTask = New DevExpress.XtraEditors.LabelControl()
        CType(Me.xtabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.xtabMain.SuspendLayout()
        Me.xtpSyncProcess.SuspendLayout()
        CType(Me.grdMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtTaskManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTaskIsEnabled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTaskIsRunning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTaskIsExecuted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIsTaskExecuted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gcRunningTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gcAction, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gcAction.SuspendLayout()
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
        Me.xtpSyncProcess.Controls.Add(Me.grdMaster)
        Me.xtpSyncProcess.Controls.Add(Me.gcRunningTask)
        Me.xtpSyncProcess.Controls.Add(Me.gcAction)
        Me.xtpSyncProcess.Name = "xtpSyncProcess"
        Me.xtpSyncProcess.Size = New System.Drawing.Size(1014, 724)
        Me.xtpSyncProcess.Text = "Synchronize Process"
        '
        'grdMaster
        '
        Me.grdMaster.DataSource = Me.bsMaster
        Me.grdMaster.Dock = System.Windows.Forms.DockStyle.Fill
        '
        '
        '
        Me.grdMaster.EmbeddedNavigator.Buttons.Append.Visible = False
        Me.grdMaster.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        Me.grdMaster.EmbeddedNavigator.Buttons.Edit.Visible = False
        Me.grdMaster.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        Me.grdMaster.EmbeddedNavigator.Buttons.NextPage.Visible = False
        Me.grdMaster.EmbeddedNavigator.Buttons.PrevPage.Visible = False
        Me.grdMaster.EmbeddedNavigator.Buttons.Remove.Visible = False
        Me.grdMaster.Location = New System.Drawing.Point(0, 0)
        Me.grdMaster.MainView = Me.gvMaster
        Me.grdMaster.Name = "grdMaster"
        Me.grdMaster.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.chkIsTaskExecuted, Me.chkTaskIsEnabled, Me.chkTaskIsRunning, Me.chkTaskIsExecuted})
        Me.grdMaster.Size = New System.Drawing.Size(1014, 418)
        Me.grdMaster.TabIndex = 0
        Me.grdMaster.UseEmbeddedNavigator = True
        Me.grdMaster.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvMaster})
        '
        'bsMaster
        '
        Me.bsMaster.DataMember = "TaskManager"
        Me.bsMaster.DataSource = Me.dsMaster
        '
        'dsMaster
        '
        Me.dsMaster.DataSetName = "NewDataSet"
        Me.dsMaster.Tables.AddRange(New System.Data.DataTable() {Me.dtTaskManager})
        '
        'dtTaskManager
        '
        Me.dtTaskManager.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn1, Me.DataColumn2, Me.DataColumn3, Me.DataColumn4, Me.DataColumn5, Me.DataColumn7, Me.DataColumn8, Me.DataColumn9, Me.DataColumn10, Me.DataColumn11, Me.DataColumn12, Me.DataColumn13, Me.DataColumn14, Me.DataColumn15, Me.DataColumn6})
        Me.dtTaskManager.Constraints.AddRange(New System.Data.Constraint() {New System.Data.UniqueConstraint("Constraint1", New String() {"TaskID"}, True)})
        Me.dtTaskManager.PrimaryKey = New System.Data.DataColumn() {Me.DataColumn1}
        Me.dtTaskManager.TableName = "TaskManager"
        '
        'DataColumn1
        '
        Me.DataColumn1.AllowDBNull = False
        Me.DataColumn1.Caption = "Task ID"
        Me.DataColumn1.ColumnName = "TaskID"
        '
        'DataColumn2
        '
        Me.DataColumn2.Caption = "Task Name"
        Me.DataColumn2.ColumnName = "TaskName"
        '
        'DataColumn3
        '
        Me.DataColumn3.Caption = "Task Description"
        Me.DataColumn3.ColumnName = "TaskDescription"
        '
        'DataColumn4
        '
        Me.DataColumn4.Caption = "Task Next Run"
        Me.DataColumn4.ColumnName = "TaskNextRunDateTime"
        Me.DataColumn4.DataType = GetType(Date)
        '
        'DataColumn5
        '
        Me.DataColumn5.Caption = "Task Status"
        Me.DataColumn5.ColumnName = "TaskStatus"
        '
        'DataColumn7
        '
        Me.DataColumn7.Caption = "Task Log"
        Me.DataColumn7.ColumnName = "TaskLog"
        '
        'DataColumn8
        '
        Me.DataColumn8.ColumnName = "TaskStartTime"
        Me.DataColumn8.DataType = GetType(Date)
        '
        'DataColumn9
        '
        Me.DataColumn9.Caption = "Task End Time"
        Me.DataColumn9.ColumnName = "TaskEndTime"
        Me.DataColumn9.DataType = GetType(Date)
        '
        'DataColumn10
        '
        Me.DataColumn10.Caption = "Task Is Enabled"
        Me.DataColumn10.ColumnName = "TaskIsEnabled"
        Me.DataColumn10.DefaultValue = "N"
        Me.DataColumn10.MaxLength = 1
        '
        'DataColumn11
        '
        Me.DataColumn11.Caption = "Auto Run in Every Minute"
        Me.DataColumn11.ColumnName = "TaskAutoRunInMinute"
        Me.DataColumn11.DataType = GetType(Integer)
        Me.DataColumn11.DefaultValue = 60
        '
        'DataColumn12
        '
        Me.DataColumn12.Caption = "Task Executed Count"
        Me.DataColumn12.ColumnName = "TaskExecutedCount"
        Me.DataColumn12.DataType = GetType(Integer)
        Me.DataColumn12.DefaultValue = 0
        '
        'DataColumn13
        '
        Me.DataColumn13.Caption = "Task Trigger Method"
        Me.DataColumn13.ColumnName = "TaskTriggerMethod"
        '
        'DataColumn14
        '
        Me.DataColumn14.Caption = "Task Class Name"
        Me.DataColumn14.ColumnName = "TaskClassName"
        '
        'DataColumn15
        '
        Me.DataColumn15.Caption = "Task Is Running"
        Me.DataColumn15.ColumnName = "TaskIsRunning"
        Me.DataColumn15.DefaultValue = "N"
        Me.DataColumn15.MaxLength = 1
        '
        'DataColumn6
        '
        Me.DataColumn6.Caption = "Task Is Executed"
        Me.DataColumn6.ColumnName = "TaskIsExecuted"
        Me.DataColumn6.DefaultValue = "N"
        Me.DataColumn6.MaxLength = 1
        '
        'gvMaster
        '
        Me.gvMaster.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colTaskID, Me.colTaskName, Me.colTaskDescription, Me.colTaskNextRunDateTime, Me.colTaskStatus, Me.colTaskLog, Me.colTaskStartTime, Me.colTaskEndTime, Me.colTaskIsEnabled, Me.colTaskAutoRunInMinute, Me.colTaskExecutedCount, Me.colTaskTriggerMethod, Me.colTaskClassName, Me.colTaskIsRunning, Me.colTaskIsExecuted})
        Me.gvMaster.GridControl = Me.grdMaster
        Me.gvMaster.Name = "gvMaster"
        Me.gvMaster.OptionsBehavior.ReadOnly = True
        Me.gvMaster.OptionsView.ColumnAutoWidth = False
        Me.gvMaster.OptionsView.ShowGroupPanel = False
        '
        'colTaskID
        '
        Me.colTaskID.FieldName = "TaskID"
        Me.colTaskID.Name = "colTaskID"
        Me.colTaskID.OptionsColumn.AllowEdit = False
        Me.colTaskID.OptionsColumn.ReadOnly = True
        Me.colTaskID.Visible = True
        Me.colTaskID.VisibleIndex = 0
        Me.colTaskID.Width = 150
        '
        'colTaskName
        '
        Me.colTaskName.FieldName = "TaskName"
        Me.colTaskName.Name = "colTaskName"
        Me.colTaskName.OptionsColumn.ReadOnly = True
        Me.colTaskName.Width = 150
        '
        'colTaskDescription
        '
        Me.colTaskDescription.FieldName = "TaskDescription"
        Me.colTaskDescription.Name = "colTaskDescription"
        Me.colTaskDescription.OptionsColumn.AllowEdit = False
        Me.colTaskDescription.OptionsColumn.ReadOnly = True
        Me.colTaskDescription.Visible = True
        Me.colTaskDescription.VisibleIndex = 1
        Me.colTaskDescription.Width = 300
        '
        'colTaskNextRunDateTime
        '
        Me.colTaskNextRunDateTime.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm:ss"
        Me.colTaskNextRunDateTime.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.colTaskNextRunDateTime.FieldName = "TaskNextRunDateTime"
        Me.colTaskNextRunDateTime.Name = "colTaskNextRunDateTime"
        Me.colTaskNextRunDateTime.OptionsColumn.AllowEdit = False
        Me.colTaskNextRunDateTime.OptionsColumn.ReadOnly = True
        Me.colTaskNextRunDateTime.Visible = True
        Me.colTaskNextRunDateTime.VisibleIndex = 2
        Me.colTaskNextRunDateTime.Width = 130
        '
        'colTaskStatus
        '
        Me.colTaskStatus.FieldName = "TaskStatus"
        Me.colTaskStatus.Name = "colTaskStatus"
        Me.colTaskStatus.OptionsColumn.AllowEdit = False
        Me.colTaskStatus.OptionsColumn.ReadOnly = True
        Me.colTaskStatus.Visible = True
        Me.colTaskStatus.VisibleIndex = 6
        Me.colTaskStatus.Width = 100
        '
        'colTaskLog
        '
        Me.colTaskLog.FieldName = "TaskLog"
        Me.colTaskLog.Name = "colTaskLog"
        Me.colTaskLog.OptionsColumn.ReadOnly = True
        Me.colTaskLog.Visible = True
        Me.colTaskLog.VisibleIndex = 7
        Me.colTaskLog.Width = 300
        '
        'colTaskStartTime
        '
        Me.colTaskStartTime.DisplayFormat.FormatString = "g"
        Me.colTaskStartTime.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colTaskStartTime.FieldName = "TaskStartTime"
        Me.colTaskStartTime.Name = "colTaskStartTime"
        Me.colTaskStartTime.OptionsColumn.AllowEdit = False
        Me.colTaskStartTime.OptionsColumn.ReadOnly = True
        Me.colTaskStartTime.Visible = True
        Me.colTaskStartTime.VisibleIndex = 8
        Me.colTaskStartTime.Width = 125
        '
        'colTaskEndTime
        '
        Me.colTaskEndTime.DisplayFormat.FormatString = "g"
        Me.colTaskEndTime.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colTaskEndTime.FieldName = "TaskEndTime"
        Me.colTaskEndTime.Name = "colTaskEndTime"
        Me.colTaskEndTime.OptionsColumn.AllowEdit = False
        Me.colTaskEndTime.OptionsColumn.ReadOnly = True
        Me.colTaskEndTime.Visible = True
        Me.colTaskEndTime.VisibleIndex = 9
        Me.colTaskEndTime.Width = 125
        '
        'colTaskIsEnabled
        '
        Me.colTaskIsEnabled.ColumnEdit = Me.chkTaskIsEnabled
        Me.colTaskIsEnabled.FieldName = "TaskIsEnabled"
        Me.colTaskIsEnabled.Name = "colTaskIsEnabled"
        Me.colTaskIsEnabled.OptionsColumn.AllowEdit = False
        Me.colTaskIsEnabled.OptionsColumn.ReadOnly = True
        Me.colTaskIsEnabled.Visible = True
        Me.colTaskIsEnabled.VisibleIndex = 10
        Me.colTaskIsEnabled.Width = 95
        '
        'chkTaskIsEnabled
        '
        Me.chkTaskIsEnabled.AutoHeight = False
        Me.chkTaskIsEnabled.Name = "chkTaskIsEnabled"
        Me.chkTaskIsEnabled.ValueChecked = "Y"
        Me.chkTaskIsEnabled.ValueUnchecked = "N"
        '
        'colTaskAutoRunInMinute
        '
        Me.colTaskAutoRunInMinute.FieldName = "TaskAutoRunInMinute"
        Me.colTaskAutoRunInMinute.Name = "colTaskAutoRunInMinute"
        Me.colTaskAutoRunInMinute.OptionsColumn.AllowEdit = False
        Me.colTaskAutoRunInMinute.OptionsColumn.ReadOnly = True
        Me.colTaskAutoRunInMinute.Visible = True
        Me.colTaskAutoRunInMinute.VisibleIndex = 11
        Me.colTaskAutoRunInMinute.Width = 142
        '
        'colTaskExecutedCount
        '
        Me.colTaskExecutedCount.DisplayFormat.FormatString = "n0"
        Me.colTaskExecutedCount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colTaskExecutedCount.FieldName = "TaskExecutedCount"
        Me.colTaskExecutedCount.Name = "colTaskExecutedCount"
        Me.colTaskExecutedCount.OptionsColumn.AllowEdit = False
        Me.colTaskExecutedCount.OptionsColumn.ReadOnly = True
        Me.colTaskExecutedCount.Visible = True
        Me.colTaskExecutedCount.VisibleIndex = 5
        Me.colTaskExecutedCount.Width = 122
        '
        'colTaskTriggerMethod
        '
        Me.colTaskTriggerMethod.FieldName = "TaskTriggerMethod"
        Me.colTaskTriggerMethod.Name = "colTaskTriggerMethod"
        Me.colTaskTriggerMethod.OptionsColumn.AllowEdit = False
        Me.colTaskTriggerMethod.OptionsColumn.ReadOnly = True
        Me.colTaskTriggerMethod.Visible = True
        Me.colTaskTriggerMethod.VisibleIndex = 12
        Me.colTaskTriggerMethod.Width = 118
        '
        'colTaskClassName
        '
        Me.colTaskClassName.FieldName = "TaskClassName"
        Me.colTaskClassName.Name = "colTaskClassName"
        Me.colTaskClassName.OptionsColumn.AllowEdit = False
        Me.colTaskClassName.OptionsColumn.ReadOnly = True
        Me.colTaskClassName.Width = 150
        '
        'colTaskIsRunning
        '
        Me.colTaskIsRunning.ColumnEdit = Me.chkTaskIsRunning
        Me.colTaskIsRunning.FieldName = "TaskIsRunning"
        Me.colTaskIsRunning.Name = "colTaskIsRunning"
        Me.colTaskIsRunning.Visible = True
        Me.colTaskIsRunning.VisibleIndex = 3
        Me.colTaskIsRunning.Width = 96
        '
        'chkTaskIsRunning
        '
        Me.chkTaskIsRunning.AutoHeight = False
        Me.chkTaskIsRunning.Name = "chkTaskIsRunning"
        Me.chkTaskIsRunning.ValueChecked = "Y"
        Me.chkTaskIsRunning.ValueUnchecked = "N"
        '
        'colTaskIsExecuted
        '
        Me.colTaskIsExecuted.ColumnEdit = Me.chkTaskIsExecuted
        Me.colTaskIsExecuted.FieldName = "TaskIsExecuted"
        Me.colTaskIsExecuted.Name = "colTaskIsExecuted"
        Me.colTaskIsExecuted.Visible = True
        Me.colTaskIsExecuted.VisibleIndex = 4
        Me.colTaskIsExecuted.Width = 102
        '
        'chkTaskIsExecuted
        '
        Me.chkTaskIsExecuted.AutoHeight = False
        Me.chkTaskIsExecuted.Name = "chkTaskIsExecuted"
        Me.chkTaskIsExecuted.ValueChecked = "Y"
        Me.chkTaskIsExecuted.ValueUnchecked = "N"
        '
        'chkIsTaskExecuted
        '
        Me.chkIsTaskExecuted.AutoHeight = False
        Me.chkIsTaskExecuted.Name = "chkIsTaskExecuted"
        Me.chkIsTaskExecuted.ValueChecked = "Y"
        Me.chkIsTaskExecuted.ValueUnchecked = "N"
        '
        'gcRunningTask
        '
        Me.gcRunningTask.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.gcRunningTask.Location = New System.Drawing.Point(0, 418)
        Me.gcRunningTask.Name = "gcRunningTask"
        Me.gcRunningTask.Size = New System.Drawing.Size(1014, 206)
        Me.gcRunningTask.TabIndex = 2
        Me.gcRunningTask.Text = "Running Task"
        '
        'gcAction
        '
        Me.gcAction.Controls.Add(Me.lblCurrentTask)
        Me.gcAction.Controls.Add(Me.lblElapsedTime)
        Me.gcAction.Controls.Add(Me.lblPreviousTask)
        Me.gcAction.Controls.Add(Me.btnExecuteTaskManual)
        Me.gcAction.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.gcAction.Location = New System.Drawing.Point(0, 624)
        Me.gcAction.Name = "gcAction"
        Me.gcAction.Size = New System.Drawing.Size(1014, 100)
        Me.gcAction.TabIndex = 1
        Me.gcAction.Text = "Action"
        '
        'btnExecuteTaskManual
        '
        Me.btnExecuteTaskManual.ImageOptions.Image = CType(resources.GetObject("btnExecuteTaskManual.ImageOptions.Image"), System.Drawing.Image)
        Me.btnExecuteTaskManual.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnExecuteTaskManual.Location = New System.Drawing.Point(11, 25)
        Me.btnExecuteTaskManual.Name = "btnExecuteTaskManual"
        Me.btnExecuteTaskManual.Size = New System.Drawing.Size(130, 61)
        Me.btnExecuteTaskManual.TabIndex = 2
        Me.btnExecuteTaskManual.Text = "Execute Selected Task"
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
        Me.btnProcessAllUpdates.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnProcessAllUpdates.Location = New System.Drawing.Point(345, 37)
        Me.btnProcessAllUpdates.Name = "btnProcessAllUpdates"
        Me.btnProcessAllUpdates.Size = New System.Drawing.Size(272, 60)
        Me.btnProcessAllUpdates.TabIndex = 8
        Me.btnProcessAllUpdates.Text = "Process All Downloads Now"
        '
        'btnProcessAllUpload
        '
        Me.btnProcessAllUpload.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.btnProcessAllUpload.Appearance.Options.UseFont = True
        Me.btnProcessAllUpload.ImageOptions.Image = My.Resources.Resources.data_up
        Me.btnProcessAllUpload.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnProcessAllUpload.Location = New System.Drawing.Point(25, 37)
        Me.btnProcessAllUpload.Name = "btnProcessAllUpload"
        Me.btnProcessAllUpload.Size = New System.Drawing.Size(272, 60)
        Me.btnProcessAllUpload.TabIndex = 7
        Me.btnProcessAllUpload.Text = "Process All Uploads Now"
        '
        'tmrTaskExecutor
        '
        Me.tmrTaskExecutor.Interval = 1000
        '
        'lblPreviousTask
        '
        Me.lblPreviousTask.Location = New System.Drawing.Point(600, 73)
        Me.lblPreviousTask.Name = "lblPreviousTask"
        Me.lblPreviousTask.Size = New System.Drawing.Size(70, 13)
        Me.lblPreviousTask.TabIndex = 3
        Me.lblPreviousTask.Text = "Previous Task:"
        '
        'lblElapsedTime
        '
        Me.lblElapsedTime.Location = New System.Drawing.Point(156, 73)
        Me.lblElapsedTime.Name = "lblElapsedTime"
        Me.lblElapsedTime.Size = New System.Drawing.Size(68, 13)
        Me.lblElapsedTime.TabIndex = 4
        Me.lblElapsedTime.Text = "Total Elapsed:"
        '
        'lblCurrentTask
        '
        Me.lblCurrentTask.Location = New System.Drawing.Point(368, 73)
        Me.lblCurrentTask.Name = "lblCurrentTask"
        Me.lblCurrentTask.Size = New System.Drawing.Size(66, 13)
        Me.lblCurrentTask.TabIndex = 5
        Me.lblCurrentTask.Text = "Current Task:"
        '
        'cli40070ProcessManagerVisual
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(1016, 749)
        Me.Controls.Add(Me.xtabMain)
        Me.IconOptions.Icon = CType(resources.GetObject("cli40070ProcessManagerVisual.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "cli40070ProcessManagerVisual"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Download/Upload Process"
        CType(Me.xtabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.xtabMain.ResumeLayout(False)
        Me.xtpSyncProcess.ResumeLayout(False)
        CType(Me.grdMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtTaskManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTaskIsEnabled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTaskIsRunning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTaskIsExecuted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIsTaskExecuted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gcRunningTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gcAction, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gcAction.ResumeLayout(False)
        Me.gcAction.PerformLayout()
        Me.xtpCommandCenter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents xtabMain As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents xtpSyncProcess As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents xtpCommandCenter As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents btnProcessAllUpdates As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnProcessAllUpload As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents grdMaster As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvMaster As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents gcRunningTask As DevExpress.XtraEditors.GroupControl
    Friend WithEvents gcAction As DevExpress.XtraEditors.GroupControl
    Friend WithEvents dsMaster As System.Data.DataSet
    Friend WithEvents dtTaskManager As System.Data.DataTable
    Friend WithEvents DataColumn1 As System.Data.DataColumn
    Friend WithEvents DataColumn2 As System.Data.DataColumn
    Friend WithEvents DataColumn3 As System.Data.DataColumn
    Friend WithEvents DataColumn4 As System.Data.DataColumn
    Friend WithEvents DataColumn5 As System.Data.DataColumn
    Friend WithEvents DataColumn7 As System.Data.DataColumn
    Friend WithEvents DataColumn8 As System.Data.DataColumn
    Friend WithEvents DataColumn9 As System.Data.DataColumn
    Friend WithEvents bsMaster As System.Windows.Forms.BindingSource
    Friend WithEvents DataColumn10 As System.Data.DataColumn
    Friend WithEvents DataColumn11 As System.Data.DataColumn
    Friend WithEvents DataColumn12 As System.Data.DataColumn
    Friend WithEvents DataColumn13 As System.Data.DataColumn
    Friend WithEvents colTaskID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskNextRunDateTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents chkIsTaskExecuted As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents colTaskLog As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskStartTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskEndTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskIsEnabled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents chkTaskIsEnabled As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents colTaskAutoRunInMinute As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskExecutedCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTaskTriggerMethod As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DataColumn14 As System.Data.DataColumn
    Friend WithEvents colTaskClassName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btnExecuteTaskManual As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents tmrTaskExecutor As System.Windows.Forms.Timer
    Friend WithEvents DataColumn15 As System.Data.DataColumn
    Friend WithEvents colTaskIsRunning As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents chkTaskIsRunning As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents DataColumn6 As System.Data.DataColumn
    Friend WithEvents colTaskIsExecuted As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents chkTaskIsExecuted As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents lblElapsedTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblPreviousTask As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCurrentTask As DevExpress.XtraEditors.LabelControl
End Class
