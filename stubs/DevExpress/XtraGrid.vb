' Stands in for DevExpress.XtraGrid here: GridControl is a WinForms DataGridView that shows its DataSource's
' rows through the columns of its main GridView (caption, width, format, check / button editors, read-only),
' raises an editor button's ButtonClick when a button cell is clicked, and paints the view's format rules; the
' embedded navigator's Append/Remove allow adding/deleting rows. Entering the new row adds an item through the
' BindingSource; the view's InitNewRow is raised when the user starts editing it, and the row is committed when
' the user leaves it (an error asks to correct the value or drop the row), or dropped when left untouched.
' Where Mono's BindingSource drops a DataMember set during designer initialisation, the grid sets it again to
' the DataSet table that holds the view's fields.
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    Public Class NavigatorButton
        Public Property Visible As Boolean = True
    End Class

    Public Class NavigatorButtons
        Public ReadOnly Property Append As New NavigatorButton
        Public ReadOnly Property CancelEdit As New NavigatorButton
        Public ReadOnly Property Edit As New NavigatorButton
        Public ReadOnly Property EndEdit As New NavigatorButton
        Public ReadOnly Property NextPage As New NavigatorButton
        Public ReadOnly Property PrevPage As New NavigatorButton
        Public ReadOnly Property Remove As New NavigatorButton
    End Class

    Public Class GridEmbeddedNavigator
        Public Property AllowHtmlTextInToolTip As DefaultBoolean = DefaultBoolean.Default
        Public Property TextLocation As NavigatorButtonsTextLocation
        Public Property ToolTipIconType As ToolTipIconType
        Public ReadOnly Property Buttons As New NavigatorButtons
    End Class

    Public Class GridFormatRule
        Public Property Name As String
        Public Property Column As GridColumn
        Public Property ColumnApplyTo As GridColumn
        Public Property Rule As FormatConditionRuleValue

        Private FItalicFont As Font

        ''' <summary>
        ''' Only the Equal condition is honoured, comparing both values by their string form, and
        ''' only predefined names starting with Green, Red or Italic change the cell style.
        ''' DevExpress supports many more conditions and appearances; here those leave the cell
        ''' untouched.
        ''' </summary>
        Friend Sub Apply(ByVal value As Object, ByVal style As DataGridViewCellStyle)
            If Rule Is Nothing OrElse Rule.Condition <> FormatCondition.Equal OrElse Not Object.Equals(Convert.ToString(value), Convert.ToString(Rule.Value1)) Then Return
            If Rule.PredefinedName.StartsWith("Green") Then
                style.BackColor = Color.FromArgb(198, 239, 206)
                style.ForeColor = Color.FromArgb(0, 97, 0)
            ElseIf Rule.PredefinedName.StartsWith("Red") Then
                style.BackColor = Color.FromArgb(255, 199, 206)
                style.ForeColor = Color.FromArgb(156, 0, 6)
            ElseIf Rule.PredefinedName.StartsWith("Italic") Then
                If FItalicFont Is Nothing Then FItalicFont = New Font(If(style.Font, Control.DefaultFont), FontStyle.Italic)
                style.Font = FItalicFont
            End If
        End Sub
    End Class

    Public Class GridSummaryItem
        Public Property SummaryType As DevExpress.Data.SummaryItemType
        Public Property FieldName As String
        Public Property DisplayFormat As String
    End Class

    Public Class GridColumnSummaryItem
        Inherits GridSummaryItem

        Public Sub New(ByVal summaryType As DevExpress.Data.SummaryItemType, ByVal fieldName As String, ByVal displayFormat As String)
            Me.SummaryType = summaryType
            Me.FieldName = fieldName
            Me.DisplayFormat = displayFormat
        End Sub
    End Class

    Public Class GridControl
        Inherits DataGridView
        Implements ISupportInitialize

        Public Const InvalidRowHandle As Integer = Integer.MinValue
        Public Const NewItemRowHandle As Integer = Integer.MinValue + 1

#Region "Fields"
        Private FMainView As BaseView
        Private FInitializing As Boolean
        Private FSyncingChecks As Boolean
        Private FEndingRow As Boolean
        Private FNewRow As DataGridViewRow
        Private FNewRowInit As Boolean
#End Region

        Public Sub New()
            AutoGenerateColumns = False
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            MultiSelect = False
            BackgroundColor = SystemColors.Window
        End Sub

        Public Property UseEmbeddedNavigator As Boolean
        Public ReadOnly Property EmbeddedNavigator As New GridEmbeddedNavigator
        Public ReadOnly Property ViewCollection As New List(Of BaseView)
        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItem)

        Public Property MainView As BaseView
            Get
                Return FMainView
            End Get
            Set(value As BaseView)
                FMainView = value
                If value IsNot Nothing Then value.GridControl = Me
                BuildColumns()
            End Set
        End Property

        Public ReadOnly Property FocusedView As BaseView
            Get
                Return FMainView
            End Get
        End Property

        Friend Sub BuildColumns()
            Dim view As GridView = TryCast(FMainView, GridView)
            If FInitializing OrElse view Is Nothing Then Return
            Columns.Clear()
            AutoGenerateColumns = view.Columns.Count = 0
            For Each col As GridColumn In view.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex)
                Columns.Add(col.CreateGridViewColumn())
            Next
            Me.ReadOnly = view.OptionsBehavior.ReadOnly OrElse Not view.OptionsBehavior.Editable
            AllowUserToAddRows = Not Me.ReadOnly AndAlso UseEmbeddedNavigator AndAlso EmbeddedNavigator.Buttons.Append.Visible
            AllowUserToDeleteRows = Not Me.ReadOnly AndAlso UseEmbeddedNavigator AndAlso EmbeddedNavigator.Buttons.Remove.Visible
            AllowUserToOrderColumns = view.OptionsCustomization.AllowColumnMoving
            AutoSizeColumnsMode = If(view.OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            SelectionMode = If(Me.ReadOnly, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            SyncChecks(0, Rows.Count)
        End Sub

        Friend Function GetRowValue(ByVal row As DataGridViewRow, ByVal fieldName As String) As Object
            If row Is Nothing OrElse row.DataBoundItem Is Nothing Then Return Nothing
            Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(row.DataBoundItem).Find(fieldName, True)
            Return If(pd Is Nothing, Nothing, pd.GetValue(row.DataBoundItem))
        End Function

        Friend Sub SetRowValue(ByVal row As DataGridViewRow, ByVal fieldName As String, ByVal value As Object)
            If row Is Nothing Then Return
            For Each col As DataGridViewColumn In Columns
                If col.DataPropertyName = fieldName AndAlso fieldName <> "" Then
                    row.Cells(col.Index).Value = value
                    Return
                End If
            Next
            SetItemValue(row, fieldName, value)
            SyncChecks(row.Index, 1)
        End Sub

        Private Sub SetItemValue(ByVal row As DataGridViewRow, ByVal fieldName As String, ByVal value As Object)
            If row.DataBoundItem Is Nothing Then Return
            Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(row.DataBoundItem).Find(fieldName, True)
            If pd IsNot Nothing Then pd.SetValue(row.DataBoundItem, value)
        End Sub

        Private Sub ResolveDataMember()
            Dim bs As BindingSource = TryCast(DataSource, BindingSource)
            Dim view As GridView = TryCast(FMainView, GridView)
            If bs Is Nothing OrElse view Is Nothing OrElse Not TypeOf bs.DataSource Is DataSet OrElse TypeOf bs.List Is DataView Then Return
            For Each table As DataTable In CType(bs.DataSource, DataSet).Tables
                If view.Columns.All(Function(c) c.UnboundExpression <> "" OrElse table.Columns.Contains(c.FieldName)) Then
                    bs.DataMember = table.TableName
                    Return
                End If
            Next
        End Sub

        Protected Overrides Sub OnUserAddedRow(e As DataGridViewRowEventArgs)
            Dim bs As BindingSource = TryCast(DataSource, BindingSource)
            If FEndingRow OrElse FNewRow IsNot Nothing OrElse bs Is Nothing OrElse Not (ContainsFocus OrElse FindForm()?.ActiveControl Is Me) Then Return
            bs.AddNew()
            FNewRow = Rows(bs.Count - 1)
            FNewRowInit = False
            CurrentCell = FNewRow.Cells(CurrentCell.ColumnIndex)
        End Sub

        Private Sub InitNewRow()
            If FNewRow Is Nothing OrElse FNewRowInit OrElse CurrentRow IsNot FNewRow Then Return
            FNewRowInit = True
            Dim view As GridView = TryCast(FMainView, GridView)
            If view IsNot Nothing Then view.RaiseInitNewRow(FNewRow.Index)
        End Sub

        Private Function EndRowEdit(ByVal canCancel As Boolean) As Boolean
            Dim bs As BindingSource = TryCast(DataSource, BindingSource)
            Dim row As DataGridViewRow = FNewRow
            If bs Is Nothing Then Return True
            If Not EndEdit() Then Return False
            FEndingRow = True
            FNewRow = Nothing
            Try
                If row IsNot Nothing AndAlso Not FNewRowInit Then
                    bs.CancelEdit()
                Else
                    bs.EndEdit()
                    If row IsNot Nothing Then bs.ResetBindings(False)
                End If
            Catch ex As Exception
                If MessageBox.Show(ex.Message & If(canCancel, Environment.NewLine & "Do you want to correct the value?", ""), FindForm()?.Text, If(canCancel, MessageBoxButtons.YesNo, MessageBoxButtons.OK), MessageBoxIcon.Error) <> DialogResult.No Then
                    FNewRow = row
                    Return False
                End If
                bs.CancelEdit()
            Finally
                FEndingRow = False
            End Try
            Return True
        End Function

        Protected Overrides Function SetCurrentCellAddressCore(columnIndex As Integer, rowIndex As Integer, setAnchorCellAddress As Boolean, validateCurrentCell As Boolean, throughMouseClick As Boolean) As Boolean
            If FNewRow IsNot Nothing AndAlso rowIndex <> FNewRow.Index Then
                If rowIndex > FNewRow.Index AndAlso Not FNewRowInit Then Return False
                If Not EndRowEdit(rowIndex < FNewRow.Index) Then Return False
            End If
            Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
        End Function

        Protected Overrides Sub OnValidating(e As CancelEventArgs)
            MyBase.OnValidating(e)
            If Not EndRowEdit(True) Then e.Cancel = True
        End Sub

        Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
            InitNewRow()
            MyBase.OnCellBeginEdit(e)
        End Sub

        Protected Overrides Sub OnCellContentClick(e As DataGridViewCellEventArgs)
            MyBase.OnCellContentClick(e)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim col As GridColumn = TryCast(Columns(e.ColumnIndex).Tag, GridColumn)
            Dim ri As RepositoryItemButtonEdit = If(col Is Nothing, Nothing, TryCast(col.ColumnEdit, RepositoryItemButtonEdit))
            If ri Is Nothing Then Return
            InitNewRow()
            ' Always reports the first button, or null when the editor has none, whichever part of
            ' the cell was clicked. DevExpress reports the button actually pressed.
            ri.RaiseButtonClick(Me, New ButtonPressedEventArgs(If(ri.Buttons.Count > 0, ri.Buttons(0), Nothing)))
        End Sub

        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            Dim col As GridColumn = If(e.RowIndex < 0 OrElse e.ColumnIndex < 0, Nothing, TryCast(Columns(e.ColumnIndex).Tag, GridColumn))
            Dim view As GridView = TryCast(FMainView, GridView)
            If col IsNot Nothing AndAlso view IsNot Nothing Then
                If col.UnboundExpression <> "" Then e.Value = col.EvaluateUnbound(Me, Rows(e.RowIndex))
                For Each rule As GridFormatRule In view.FormatRules
                    If rule.ColumnApplyTo Is col AndAlso rule.Column IsNot Nothing Then rule.Apply(GetRowValue(Rows(e.RowIndex), rule.Column.FieldName), e.CellStyle)
                Next
            End If
            MyBase.OnCellFormatting(e)
        End Sub

        Friend Sub SyncChecks(ByVal firstRow As Integer, ByVal count As Integer)
            FSyncingChecks = True
            For i As Integer = firstRow To Math.Min(firstRow + count, Rows.Count) - 1
                If Rows(i).IsNewRow Then Continue For
                For Each chk As DataGridViewCheckBoxColumn In Columns.OfType(Of DataGridViewCheckBoxColumn)()
                    Rows(i).Cells(chk.Index).Value = Object.Equals(Convert.ToString(GetRowValue(Rows(i), CType(chk.Tag, GridColumn).FieldName)), Convert.ToString(chk.TrueValue))
                Next
            Next
            FSyncingChecks = False
        End Sub

        Protected Overrides Sub OnRowsAdded(e As DataGridViewRowsAddedEventArgs)
            MyBase.OnRowsAdded(e)
            SyncChecks(e.RowIndex, e.RowCount)
        End Sub

        Protected Overrides Sub OnDataBindingComplete(e As DataGridViewBindingCompleteEventArgs)
            MyBase.OnDataBindingComplete(e)
            SyncChecks(0, Rows.Count)
        End Sub

        Protected Overrides Sub OnCurrentCellDirtyStateChanged(e As EventArgs)
            MyBase.OnCurrentCellDirtyStateChanged(e)
            If IsCurrentCellDirty AndAlso TypeOf CurrentCell Is DataGridViewCheckBoxCell Then CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        Protected Overrides Sub OnCellValueChanged(e As DataGridViewCellEventArgs)
            MyBase.OnCellValueChanged(e)
            Dim chk As DataGridViewCheckBoxColumn = If(e.RowIndex < 0 OrElse e.ColumnIndex < 0, Nothing, TryCast(Columns(e.ColumnIndex), DataGridViewCheckBoxColumn))
            If chk Is Nothing OrElse FSyncingChecks Then Return
            Dim value As Object = Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            Dim isChecked As Boolean = Object.Equals(value, True) OrElse Object.Equals(value, CheckState.Checked)
            SetItemValue(Rows(e.RowIndex), CType(chk.Tag, GridColumn).FieldName, If(isChecked, chk.TrueValue, chk.FalseValue))
        End Sub

        Protected Overrides Sub OnDataError(displayErrorDialogIfNoHandler As Boolean, e As DataGridViewDataErrorEventArgs)
            MyBase.OnDataError(False, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            FInitializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            FInitializing = False
            BuildColumns()
            Dim bs As BindingSource = TryCast(DataSource, BindingSource)
            Dim ds As DataSet = If(bs Is Nothing, Nothing, TryCast(bs.DataSource, DataSet))
            If ds Is Nothing OrElse ds.IsInitialized Then
                ResolveDataMember()
            Else
                AddHandler ds.Initialized, Sub() ResolveDataMember()
            End If
        End Sub

    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    Public Class GridColumn
        Inherits Component

        Private Shared ReadOnly FDateDiffSecond As New Regex("^DateDiffSecond\(\[(\w+)\],\s*\[(\w+)\]\)$")

        Public Property Name As String
        Public Property FieldName As String = ""
        Public Property Caption As String = ""
        ''' <summary>
        ''' Visible and VisibleIndex are independent in this stub, and BuildColumns shows only
        ''' columns with Visible set. In DevExpress the two are linked: a VisibleIndex of zero or
        ''' more makes the column visible, and -1 hides it.
        ''' </summary>
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer = 75
        Public Property MinWidth As Integer
        Public Property ColumnEdit As RepositoryItem
        Public Property UnboundDataType As Type
        Public Property UnboundExpression As String = ""
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        ''' <summary>
        ''' Summary items are only stored here. Nothing computes or shows them, unlike the footer
        ''' summaries in DevExpress.
        ''' </summary>
        Public ReadOnly Property Summary As New List(Of GridSummaryItem)

        Friend Function CreateGridViewColumn() As DataGridViewColumn
            Dim col As DataGridViewColumn
            If TypeOf ColumnEdit Is RepositoryItemCheckEdit Then
                Dim chk As RepositoryItemCheckEdit = CType(ColumnEdit, RepositoryItemCheckEdit)
                col = New DataGridViewCheckBoxColumn With {.TrueValue = chk.ValueChecked, .FalseValue = chk.ValueUnchecked}
            ElseIf TypeOf ColumnEdit Is RepositoryItemButtonEdit Then
                col = New DataGridViewButtonColumn
            Else
                col = New DataGridViewTextBoxColumn
            End If
            col.Name = If(Name, FieldName)
            col.DataPropertyName = If(UnboundExpression = "" AndAlso Not TypeOf col Is DataGridViewCheckBoxColumn, FieldName, "")
            col.HeaderText = If(Caption = "", FieldName, Caption)
            col.MinimumWidth = Math.Max(MinWidth, 2)
            col.Width = Math.Max(Width, col.MinimumWidth)
            col.ReadOnly = OptionsColumn.ReadOnly OrElse Not OptionsColumn.AllowEdit
            If DisplayFormat.FormatType <> FormatType.None Then col.DefaultCellStyle.Format = DisplayFormat.FormatString
            col.Tag = Me
            Return col
        End Function

        ''' <summary>
        ''' Only an expression of exactly the form DateDiffSecond([a], [b]) is evaluated, giving
        ''' whole seconds from a to b. For example, 10:00:00 to 10:01:30 gives 90. Any other
        ''' expression, or a field that is not a DateTime, yields null, whereas DevExpress evaluates
        ''' its full expression language.
        ''' </summary>
        Friend Function EvaluateUnbound(ByVal grid As GridControl, ByVal row As DataGridViewRow) As Object
            Dim m As Match = FDateDiffSecond.Match(UnboundExpression)
            If Not m.Success Then Return Nothing
            Dim startValue As Object = grid.GetRowValue(row, m.Groups(1).Value)
            Dim endValue As Object = grid.GetRowValue(row, m.Groups(2).Value)
            If Not TypeOf startValue Is DateTime OrElse Not TypeOf endValue Is DateTime Then Return Nothing
            Return CLng((CDate(endValue) - CDate(startValue)).TotalSeconds)
        End Function

    End Class

    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)

        Public Sub AddRange(ByVal columns As GridColumn())
            For Each col As GridColumn In columns
                Add(col)
            Next
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal fieldName As String) As GridColumn
            Get
                Return Items.FirstOrDefault(Function(c) c.FieldName = fieldName)
            End Get
        End Property

    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Enum ShowButtonModeEnum
        [Default]
        ShowAlways
        ShowForFocusedRow
        ShowForFocusedCell
        ShowOnlyInEditor
    End Enum

    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private FGridControl As GridControl

        Public Property Name As String

        Public Property GridControl As GridControl
            Get
                Return FGridControl
            End Get
            Set(value As GridControl)
                FGridControl = value
                If value IsNot Nothing AndAlso value.MainView Is Nothing Then value.MainView = Me
            End Set
        End Property

        ''' <summary>
        ''' Does nothing in this stub. EndInit still rebuilds the grid's columns when this view is
        ''' the grid's main view.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If FGridControl IsNot Nothing AndAlso FGridControl.MainView Is Me Then FGridControl.BuildColumns()
        End Sub

    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Class InitNewRowEventArgs
        Inherits EventArgs

        Public Sub New(ByVal rowHandle As Integer)
            Me.RowHandle = rowHandle
        End Sub

        Public ReadOnly Property RowHandle As Integer
    End Class

    Public Class GridOptionsBehavior
        Public Property AllowIncrementalSearch As Boolean
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    Public Class GridOptionsCustomization
        Public Property AllowColumnMoving As Boolean = True
    End Class

    Public Class OptionsColumnLayout
        Public Property StoreAllOptions As Boolean
    End Class

    Public Class OptionsLayoutGrid
        Public Property StoreAllOptions As Boolean
        Public ReadOnly Property Columns As New OptionsColumnLayout
    End Class

    ''' <summary>
    ''' The grid reads only ColumnAutoWidth here. ShowButtonMode, ShowFooter and ShowGroupPanel are
    ''' stored but have no effect, unlike in DevExpress.
    ''' </summary>
    Public Class GridOptionsView
        Public Property ColumnAutoWidth As Boolean = True
        Public Property ShowButtonMode As ShowButtonModeEnum
        Public Property ShowFooter As Boolean
        Public Property ShowGroupPanel As Boolean = True
    End Class

    Public Class GridView
        Inherits BaseView

        Public Event InitNewRow(ByVal sender As Object, ByVal e As InitNewRowEventArgs)

        Public Property DetailHeight As Integer
        Public ReadOnly Property Columns As New GridColumnCollection
        Public ReadOnly Property FormatRules As New List(Of GridFormatRule)
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization
        Public ReadOnly Property OptionsLayout As New OptionsLayoutGrid
        Public ReadOnly Property OptionsView As New GridOptionsView

        Public ReadOnly Property DataRowCount As Integer
            Get
                If GridControl Is Nothing Then Return 0
                Return GridControl.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow)
            End Get
        End Property

        ''' <summary>
        ''' Read-only in this stub, while DevExpress also lets code set the focused row handle to
        ''' move focus.
        ''' </summary>
        Public ReadOnly Property FocusedRowHandle As Integer
            Get
                If GridControl Is Nothing OrElse GridControl.CurrentRow Is Nothing Then Return XtraGrid.GridControl.InvalidRowHandle
                If GridControl.CurrentRow.IsNewRow Then Return XtraGrid.GridControl.NewItemRowHandle
                Return GridControl.CurrentRow.Index
            End Get
        End Property

        Public Function GetFocusedRowCellValue(ByVal fieldName As String) As Object
            Return If(GridControl Is Nothing, Nothing, GridControl.GetRowValue(GridControl.CurrentRow, fieldName))
        End Function

        Public Sub SetFocusedRowCellValue(ByVal fieldName As String, ByVal value As Object)
            If GridControl IsNot Nothing Then GridControl.SetRowValue(GridControl.CurrentRow, fieldName, value)
        End Sub

        Public Sub BeginDataUpdate()
            If GridControl IsNot Nothing Then GridControl.SuspendLayout()
        End Sub

        Public Sub EndDataUpdate()
            If GridControl Is Nothing Then Return
            GridControl.ResumeLayout()
            RefreshData()
        End Sub

        Public Sub RefreshData()
            If GridControl Is Nothing Then Return
            Dim bs As BindingSource = TryCast(GridControl.DataSource, BindingSource)
            If bs IsNot Nothing Then bs.ResetBindings(False)
            GridControl.SyncChecks(0, GridControl.Rows.Count)
            GridControl.Invalidate()
        End Sub

        Friend Sub RaiseInitNewRow(ByVal rowHandle As Integer)
            RaiseEvent InitNewRow(Me, New InitNewRowEventArgs(rowHandle))
        End Sub

    End Class

End Namespace
