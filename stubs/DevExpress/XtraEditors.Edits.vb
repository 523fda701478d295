' Stands in for the DevExpress.XtraEditors editors here: each is the nearest WinForms input control, keeps
' EditValue in step with what is typed or chosen, raises EditValueChanged, and applies its Properties.
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Class TextEdit
        Inherits TextBox

        Private ReadOnly FProperties As RepositoryItemTextEdit
        Private FEditValue As Object
        Private FSetting As Boolean
        Private FToolTip As String = ""
        Private FToolTipTitle As String = ""

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Me.New(New RepositoryItemTextEdit)
        End Sub

        Friend Sub New(ByVal properties As RepositoryItemTextEdit)
            FProperties = properties
            AddHandler properties.PropertiesChanged, Sub() ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return FProperties
            End Get
        End Property

        Public Property MenuManager As Object
        Public Property StyleController As IStyleController
        Public Property ToolTipIconType As ToolTipIconType
        Public Property ToolTipController As ToolTipController

        Public Property ToolTip As String
            Get
                Return FToolTip
            End Get
            Set(value As String)
                FToolTip = value
                EditorToolTip.Show(Me, ToolTipController, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return FToolTipTitle
            End Get
            Set(value As String)
                FToolTipTitle = value
                EditorToolTip.Show(Me, ToolTipController, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return FEditValue
            End Get
            Set(value As Object)
                FSetting = True
                Text = If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value))
                FSetting = False
                If Not Equals(FEditValue, value) Then
                    FEditValue = value
                    RaiseEvent EditValueChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Not FSetting AndAlso Not Equals(FEditValue, Text) Then
                FEditValue = Text
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overridable Sub ApplyProperties()
            FProperties.Appearance.ApplyTo(Me)
            [ReadOnly] = FProperties.ReadOnly
            CharacterCasing = FProperties.CharacterCasing
            PasswordChar = FProperties.PasswordChar
            If FProperties.MaxLength > 0 Then MaxLength = FProperties.MaxLength
        End Sub

    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Multiline = True
            ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        End Sub

    End Class

    Public Class ButtonEdit
        Inherits TextEdit

        Public Sub New()
            MyBase.New(New RepositoryItemButtonEdit)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemButtonEdit)
            End Get
        End Property

    End Class

    Public Class SpinEdit
        Inherits NumericUpDown

        Private ReadOnly FProperties As New RepositoryItemSpinEdit
        Private FToolTip As String = ""
        Private FToolTipTitle As String = ""

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Minimum = Decimal.MinValue
            Maximum = Decimal.MaxValue
            AddHandler FProperties.PropertiesChanged, Sub() ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemSpinEdit
            Get
                Return FProperties
            End Get
        End Property

        Public Property StyleController As IStyleController
        Public Property ToolTipIconType As ToolTipIconType
        Public Property ToolTipController As ToolTipController

        Public Property ToolTip As String
            Get
                Return FToolTip
            End Get
            Set(value As String)
                FToolTip = value
                EditorToolTip.Show(Me, ToolTipController, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return FToolTipTitle
            End Get
            Set(value As String)
                FToolTipTitle = value
                EditorToolTip.Show(Me, ToolTipController, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(value As Object)
                Dim d As Decimal
                Me.Value = If(Decimal.TryParse(Convert.ToString(value), d), d, 0D)
            End Set
        End Property

        Protected Overrides Sub OnValueChanged(ByVal e As EventArgs)
            MyBase.OnValueChanged(e)
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub ApplyProperties()
            FProperties.Appearance.ApplyTo(Me)
            [ReadOnly] = FProperties.ReadOnly
            Dim places As Integer
            Dim mask As String = FProperties.Mask.EditMask
            If FProperties.IsFloatValue AndAlso mask.Length > 1 AndAlso Integer.TryParse(mask.Substring(1), places) Then DecimalPlaces = places Else DecimalPlaces = 0
            ThousandsSeparator = mask.StartsWith("N", StringComparison.OrdinalIgnoreCase)
        End Sub

    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox

        Private ReadOnly FProperties As New RepositoryItemComboBox
        Private FEditValue As Object
        Private FSetting As Boolean
        Private FToolTip As String = ""
        Private FToolTipTitle As String = ""

        Public Event EditValueChanged As EventHandler
        Public Event ButtonClick As ButtonPressedEventHandler

        Public Sub New()
            AddHandler FProperties.PropertiesChanged, Sub() ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return FProperties
            End Get
        End Property

        Public Property ToolTipIconType As ToolTipIconType

        Public Property ToolTip As String
            Get
                Return FToolTip
            End Get
            Set(value As String)
                FToolTip = value
                EditorToolTip.Show(Me, Nothing, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return FToolTipTitle
            End Get
            Set(value As String)
                FToolTipTitle = value
                EditorToolTip.Show(Me, Nothing, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return FEditValue
            End Get
            Set(value As Object)
                FSetting = True
                Text = If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value))
                FSetting = False
                If Not Equals(FEditValue, value) Then
                    FEditValue = value
                    RaiseEvent EditValueChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Not FSetting AndAlso Not Equals(FEditValue, Text) Then
                FEditValue = Text
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
            Dim b As EditorButton = FProperties.Buttons.FirstOrDefault()
            Dim args As New ButtonPressedEventArgs(If(b, New EditorButton(ButtonPredefines.Combo)))
            RaiseEvent ButtonClick(Me, args)
            FProperties.RaiseButtonClick(Me, args)
            MyBase.OnDropDown(e)
        End Sub

        Private Sub ApplyProperties()
            FProperties.Appearance.ApplyTo(Me)
            Dim t As String = Text
            FSetting = True
            Items.Clear()
            Items.AddRange(FProperties.Items.ToArray())
            Text = t
            FSetting = False
        End Sub

    End Class

    Public Class LookUpEdit
        Inherits ComboBox

        Private ReadOnly FProperties As New RepositoryItemLookUpEdit
        Private FToolTip As String = ""
        Private FToolTipTitle As String = ""

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            AddHandler FProperties.PropertiesChanged, Sub() ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemLookUpEdit
            Get
                Return FProperties
            End Get
        End Property

        Public Property ToolTipIconType As ToolTipIconType

        Public Property ToolTip As String
            Get
                Return FToolTip
            End Get
            Set(value As String)
                FToolTip = value
                EditorToolTip.Show(Me, Nothing, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return FToolTipTitle
            End Get
            Set(value As String)
                FToolTipTitle = value
                EditorToolTip.Show(Me, Nothing, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return If(SelectedIndex < 0, FProperties.NullText, MyBase.Text)
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property

        Public Property EditValue As Object
            Get
                If SelectedIndex < 0 Then Return Nothing
                Return If(ValueMember <> "", SelectedValue, SelectedItem)
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    SelectedIndex = -1
                ElseIf ValueMember <> "" Then
                    SelectedValue = value
                Else
                    SelectedItem = value
                End If
            End Set
        End Property

        Public Function GetSelectedDataRow() As Object
            Return SelectedItem
        End Function

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub ApplyProperties()
            FProperties.Appearance.ApplyTo(Me)
            If Not Equals(DataSource, FProperties.DataSource) Then DataSource = FProperties.DataSource
            If DataSource IsNot Nothing Then
                DisplayMember = FProperties.DisplayMember
                If FProperties.ValueMember <> "" Then ValueMember = FProperties.ValueMember
            End If
            SelectedIndex = -1
        End Sub

    End Class

    Public Class DateEdit
        Inherits DateTimePicker

        Private ReadOnly FProperties As New RepositoryItemDateEdit

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Format = DateTimePickerFormat.Short
            AddHandler FProperties.PropertiesChanged, Sub() FProperties.Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemDateEdit
            Get
                Return FProperties
            End Get
        End Property

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(value As Object)
                Dim d As Date
                If TypeOf value Is Date OrElse Date.TryParse(Convert.ToString(value), d) Then Me.Value = If(TypeOf value Is Date, CDate(value), d)
            End Set
        End Property

        Protected Overrides Sub OnValueChanged(ByVal e As EventArgs)
            MyBase.OnValueChanged(e)
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

    End Class

    Public Class CheckEdit
        Inherits CheckBox

        Private ReadOnly FProperties As New RepositoryItemCheckEdit
        Private FToolTip As String = ""
        Private FToolTipTitle As String = ""

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            AddHandler FProperties.PropertiesChanged, Sub() ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return FProperties
            End Get
        End Property

        Public Property StyleController As IStyleController
        Public Property ToolTipIconType As ToolTipIconType

        Public Property ToolTip As String
            Get
                Return FToolTip
            End Get
            Set(value As String)
                FToolTip = value
                EditorToolTip.Show(Me, Nothing, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return FToolTipTitle
            End Get
            Set(value As String)
                FToolTipTitle = value
                EditorToolTip.Show(Me, Nothing, FToolTipTitle, FToolTip)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return If(Checked, FProperties.ValueChecked, FProperties.ValueUnchecked)
            End Get
            Set(value As Object)
                Checked = value IsNot Nothing AndAlso (value.Equals(FProperties.ValueChecked) OrElse Convert.ToString(value) = Convert.ToString(FProperties.ValueChecked))
            End Set
        End Property

        Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
            MyBase.OnCheckedChanged(e)
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        ' Click is raised while Checked still holds the state from before the click, then the box toggles.
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            Dim vToggle As Boolean = AutoCheck
            AutoCheck = False
            MyBase.OnClick(e)
            AutoCheck = vToggle
            If vToggle Then Checked = Not Checked
        End Sub

        Private Sub ApplyProperties()
            FProperties.Appearance.ApplyTo(Me)
            Text = FProperties.Caption
            AutoCheck = Not FProperties.ReadOnly
        End Sub

    End Class

    Public Class RadioGroup
        Inherits Panel

        Private ReadOnly FProperties As New RepositoryItemRadioGroup
        Private FSelectedIndex As Integer = -1

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            AddHandler FProperties.PropertiesChanged, Sub() ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemRadioGroup
            Get
                Return FProperties
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return FSelectedIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= FProperties.Items.Count Then value = -1
                If value = FSelectedIndex Then Return
                FSelectedIndex = value
                For i As Integer = 0 To Controls.Count - 1
                    CType(Controls(i), RadioButton).Checked = (i = value)
                Next
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return If(FSelectedIndex < 0, Nothing, FProperties.Items(FSelectedIndex).Value)
            End Get
            Set(value As Object)
                Dim idx As Integer = -1
                For i As Integer = 0 To FProperties.Items.Count - 1
                    Dim v As Object = FProperties.Items(i).Value
                    If Equals(v, value) OrElse (value IsNot Nothing AndAlso Convert.ToString(v) = Convert.ToString(value)) Then idx = i : Exit For
                Next
                SelectedIndex = idx
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return If(FSelectedIndex < 0, "", FProperties.Items(FSelectedIndex).Description)
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property

        Private Sub ApplyProperties()
            FProperties.Appearance.ApplyTo(Me)
            If Controls.Count <> FProperties.Items.Count Then
                Controls.Clear()
                For i As Integer = 0 To FProperties.Items.Count - 1
                    Dim rb As New RadioButton With {.Text = FProperties.Items(i).Description, .Tag = i, .Checked = (i = FSelectedIndex)}
                    AddHandler rb.CheckedChanged, Sub(s, e)
                                                      Dim r As RadioButton = CType(s, RadioButton)
                                                      If r.Checked Then SelectedIndex = CInt(r.Tag)
                                                  End Sub
                    Controls.Add(rb)
                Next
            End If
            LayoutItems()
        End Sub

        Protected Overrides Sub OnResize(ByVal eventargs As EventArgs)
            MyBase.OnResize(eventargs)
            LayoutItems()
        End Sub

        Private Sub LayoutItems()
            Dim n As Integer = Controls.Count
            If n = 0 Then Return
            Dim cols As Integer = If(FProperties.Columns > 0, FProperties.Columns, n)
            Dim rows As Integer = CInt(Math.Ceiling(n / cols))
            Dim w As Integer = ClientSize.Width \ cols
            Dim h As Integer = ClientSize.Height \ rows
            For i As Integer = 0 To n - 1
                Controls(i).SetBounds((i Mod cols) * w + 2, (i \ cols) * h, w - 2, h)
            Next
        End Sub

    End Class

End Namespace
