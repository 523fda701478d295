' Stands in for DevExpress.XtraEditors.Repository here: the Properties objects of the editors. Each raises
' PropertiesChanged (on EndInit and when a setting the screen shows changes) so its editor applies it.
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask

Namespace DevExpress.XtraEditors.Repository

    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly FAppearance As New AppearanceObject
        Private FReadOnly As Boolean

        Friend Event PropertiesChanged As EventHandler

        Public Sub New()
            AddHandler FAppearance.Changed, Sub() OnPropertiesChanged()
        End Sub

        Protected Sub OnPropertiesChanged()
            RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        Public Property Name As String = ""
        Public Property AutoHeight As Boolean = True
        Public ReadOnly Property AppearanceDisabled As New AppearanceObject
        Public ReadOnly Property AppearanceFocused As New AppearanceObject
        Public ReadOnly Property AppearanceReadOnly As New AppearanceObject
        Public ReadOnly Property LookAndFeel As New UserLookAndFeel

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return FAppearance
            End Get
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return FReadOnly
            End Get
            Set(value As Boolean)
                FReadOnly = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            OnPropertiesChanged()
        End Sub

    End Class

    Public Class AdvancedEditorOptions
        Public Property Label As String = ""
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Public ReadOnly Property Mask As New MaskProperties
        Public ReadOnly Property AdvancedModeOptions As New AdvancedEditorOptions
        Public Property UseAdvancedMode As DefaultBoolean
        Public Property CharacterCasing As System.Windows.Forms.CharacterCasing
        Public Property PasswordChar As Char
        Public Property MaxLength As Integer
        Public Property NullText As String = ""
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Private ReadOnly FButtons As New EditorButtonCollection

        Public Event ButtonClick As ButtonPressedEventHandler

        Public Sub New()
            AddHandler FButtons.CollectionChanged, Sub() OnPropertiesChanged()
        End Sub

        Public ReadOnly Property Buttons As EditorButtonCollection
            Get
                Return FButtons
            End Get
        End Property

        Friend Sub RaiseButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)
            RaiseEvent ButtonClick(sender, e)
        End Sub

    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemButtonEdit

        Public Property IsFloatValue As Boolean = True
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Private ReadOnly FItems As New ComboBoxItemCollection

        Public Sub New()
            AddHandler FItems.CollectionChanged, Sub() OnPropertiesChanged()
        End Sub

        Public ReadOnly Property Items As ComboBoxItemCollection
            Get
                Return FItems
            End Get
        End Property

    End Class

    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemButtonEdit

        Private FDataSource As Object
        Private FDisplayMember As String = ""
        Private FValueMember As String = ""

        Public ReadOnly Property Columns As New LookUpColumnInfoCollection

        Public Property DataSource As Object
            Get
                Return FDataSource
            End Get
            Set(value As Object)
                FDataSource = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return FDisplayMember
            End Get
            Set(value As String)
                FDisplayMember = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return FValueMember
            End Get
            Set(value As String)
                FValueMember = value
                OnPropertiesChanged()
            End Set
        End Property

    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemButtonEdit

        Public ReadOnly Property CalendarTimeProperties As New RepositoryItemButtonEdit
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private FCaption As String = ""

        Public Property Caption As String
            Get
                Return FCaption
            End Get
            Set(value As String)
                FCaption = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property ValueChecked As Object = True
        Public Property ValueUnchecked As Object = False
        Public Property DisplayValueChecked As String = ""
        Public Property DisplayValueUnchecked As String = ""
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem

        Private ReadOnly FItems As New RadioGroupItemCollection

        Public Sub New()
            AddHandler FItems.CollectionChanged, Sub() OnPropertiesChanged()
        End Sub

        Public ReadOnly Property Items As RadioGroupItemCollection
            Get
                Return FItems
            End Get
        End Property

        Public Property Columns As Integer
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Private FMinimum As Integer
        Private FMaximum As Integer = 100
        Private FStep As Integer = 10

        Public Property ShowTitle As Boolean

        Public Property Minimum As Integer
            Get
                Return FMinimum
            End Get
            Set(value As Integer)
                FMinimum = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property Maximum As Integer
            Get
                Return FMaximum
            End Get
            Set(value As Integer)
                FMaximum = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property [Step] As Integer
            Get
                Return FStep
            End Get
            Set(value As Integer)
                FStep = value
                OnPropertiesChanged()
            End Set
        End Property

    End Class

End Namespace
