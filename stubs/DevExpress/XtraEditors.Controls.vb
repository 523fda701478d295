' Stands in for DevExpress.XtraEditors.Controls, .Mask and the editor enums here: editor buttons, radio and
' look-up items, masks and the event data the forms handle. Editors read these to build their WinForms parts.
Imports DevExpress.Utils

Namespace DevExpress.XtraEditors

    Public Enum ImageLocation
        [Default]
        TopCenter
        TopLeft
        TopRight
        MiddleCenter
        MiddleLeft
        MiddleRight
        BottomCenter
        BottomLeft
        BottomRight
    End Enum

    Public Enum LabelAutoSizeMode
        [Default]
        None
        Horizontal
        Vertical
    End Enum

    Public Enum NavigatorButtonsTextLocation
        None
        Center
        Begin
        [End]
    End Enum

    Public Enum FormatCondition
        None
        Equal
        NotEqual
        Between
        NotBetween
        Less
        Greater
        GreaterOrEqual
        LessOrEqual
        Expression
    End Enum

    Public Class FormatConditionRuleValue
        Public Property Condition As FormatCondition
        Public Property PredefinedName As String = ""
        Public Property Value1 As Object
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Mask

    Public Enum MaskType
        None
        DateTime
        DateTimeAdvancingCaret
        Numeric
        RegEx
        Regular
        Simple
        Custom
    End Enum

    Public Enum AutoCompleteType
        [Default]
        None
        Strong
        Optimistic
    End Enum

    Public Class MaskProperties
        Public Property MaskType As MaskType
        Public Property EditMask As String = ""
        Public Property AutoComplete As AutoCompleteType
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Glyph
        Close
        Combo
    End Enum

    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
        Flat
        HotFlat
        UltraFlat
        Style3D
        Office2003
    End Enum

    Public Class EditorButtonImageOptions
    End Class

    Public Class EditorButton

        Public Sub New()
        End Sub

        Public Sub New(ByVal kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Sub New(ByVal kind As ButtonPredefines, ByVal caption As String, ByVal width As Integer, ByVal enabled As Boolean, ByVal visible As Boolean, ByVal isLeft As Boolean,
                       ByVal imageOptions As EditorButtonImageOptions, ByVal shortcut As KeyShortcut, ByVal appearance As AppearanceObject, ByVal appearanceHovered As AppearanceObject,
                       ByVal appearancePressed As AppearanceObject, ByVal appearanceDisabled As AppearanceObject, ByVal toolTip As String, ByVal tag As Object, ByVal superTip As Object,
                       ByVal toolTipAnchor As ToolTipAnchor)
            Me.Kind = kind
            Me.Caption = caption
            Me.Enabled = enabled
            Me.Visible = visible
        End Sub

        Public Property Kind As ButtonPredefines
        Public Property Caption As String = ""
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True

    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)

        Friend Event CollectionChanged As EventHandler

        Public Sub AddRange(ByVal buttons As EditorButton())
            For Each b As EditorButton In buttons
                Add(b)
            Next
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal button As EditorButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
    End Class

    Public Delegate Sub ButtonPressedEventHandler(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)

    Public Class RadioGroupItem

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As Object, ByVal description As String)
            Me.Value = value
            Me.Description = description
        End Sub

        Public Property Value As Object
        Public Property Description As String = ""
    End Class

    Public Class RadioGroupItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of RadioGroupItem)

        Friend Event CollectionChanged As EventHandler

        Public Sub AddRange(ByVal items As RadioGroupItem())
            For Each i As RadioGroupItem In items
                Add(i)
            Next
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

    End Class

    Public Class ComboBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)

        Friend Event CollectionChanged As EventHandler

        Public Sub AddRange(ByVal items As System.Collections.ICollection)
            For Each i As Object In items
                Add(i)
            Next
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

    End Class

    Public Class LookUpColumnInfo

        Public Sub New()
        End Sub

        Public Sub New(ByVal fieldName As String, ByVal caption As String)
            Me.FieldName = fieldName
            Me.Caption = caption
        End Sub

        Public Sub New(ByVal fieldName As String, ByVal caption As String, ByVal width As Integer, ByVal formatType As FormatType, ByVal formatString As String, ByVal visible As Boolean,
                       ByVal alignment As HorzAlignment, ByVal sortOrder As DevExpress.Data.ColumnSortOrder, ByVal allowSort As DefaultBoolean)
            Me.New(fieldName, caption)
        End Sub

        Public Property FieldName As String = ""
        Public Property Caption As String = ""
    End Class

    Public Class LookUpColumnInfoCollection
        Inherits System.Collections.ObjectModel.Collection(Of LookUpColumnInfo)

        Public Sub AddRange(ByVal columns As LookUpColumnInfo())
            For Each c As LookUpColumnInfo In columns
                Add(c)
            Next
        End Sub
    End Class

End Namespace
