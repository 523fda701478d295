Imports Microsoft.SqlServer.Management.Smo
Imports System.Data.SqlClient
Imports UltimateFileSystem

Partial Public Class cli20040SetupWizard
    Inherits smartScreenBase

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A DataTable declared WithEvents, so methods of this class can handle its row and column
    ''' events with Handles clauses.
    ''' </summary>
    Friend WithEvents dtConnectionDetail As System.Data.DataTable
    ''' <summary>
    ''' These five columns are declared here, but nothing shown adds them to a table or sets their
    ''' names or types.
    ''' </summary>
    Friend WithEvents DataColumn6 As System.Data.DataColumn
    Friend WithEvents DataColumn7 As System.Data.DataColumn
    Friend WithEvents DataColumn8 As System.Data.DataColumn
    Friend WithEvents DataColumn9 As System.Data.DataColumn
    Friend WithEvents DataColumn10 As System.Data.DataColumn
    ''' <summary>
    ''' Both binding sources are declared WithEvents, so this class can react to their events, such
    ''' as a change of current item, through Handles clauses.
    ''' </summary>
    Friend WithEvents bsMaster As System.Windows.Forms.BindingSource
    Friend WithEvents bsDetail As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' Despite its prefix, this is a check box, so its value is a Boolean state rather than text,
    ''' unlike the TextEdit declared below it.
    ''' </summary>
    Friend WithEvents txtPoolingEnabled As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents txtPoolingBehavior As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' The three SpinEdit fields hold numbers rather than text and return their value as a Decimal.
    ''' </summary>
    Friend WithEvents txtWaitIntervalSeconds As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtMaxPoolSize As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtPoolTimeoutSeconds As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents grdMaster As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvMaster As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colConnectionString As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' Repository items are editor templates that grid columns use for in-place editing, not
    ''' controls placed on the form by themselves.
    ''' </summary>
    Friend WithEvents btnConnString As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents colDefault As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents colDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colConnectionType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btnedtConnectionString As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents btnSaveSettingClientAsServer As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnSaveStep3Retrieve As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Despite its prefix, this is a RadioGroup, so its value is the value of the selected item and
    ''' not typed text.
    ''' </summary>
    Friend WithEvents txtSyncManagerName As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents btnRestorePOSData As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' SqlDataSourceEnumerator finds instances by network broadcast. Its result depends on the
    ''' network and the SQL Browser service, so it can miss instances or come back empty.
    ''' </summary>
    Private servers As System.Data.Sql.SqlDataSourceEnumerator
    Private tableServers As DataTable
    ''' <summary>
    ''' These fields start as Nothing, and FIntegratedSecurity starts as False, until some code
    ''' assigns them.
    ''' </summary>
    Private FDatabaseInstanceName As String
    Private FDatabaseName As String
    Private FUserName As String
    Private FPassword As String
    Private FIntegratedSecurity As Boolean
    ''' <summary>
    ''' These are compile-time constants, so every use compiles in the literal text. Changing a
    ''' value changes every place that uses the name at the same time.
    ''' </summary>
    Private Const STR_SmartIMSService As String = "SmartIMSService"
    ''' <summary>
    ''' Comparisons with this constant must match its text exactly, including the hyphen and letter
    ''' case.
    ''' </summary>
    Private Const STR_AcServerConnectionName As String = "i-Center"

End Class
