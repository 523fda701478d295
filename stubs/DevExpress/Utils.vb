' Stands in for DevExpress.Utils here: the appearance, text-option, tooltip and format types the forms set.
' An appearance raises Changed when its font or colours are set, so the control that owns it applies them.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum VertAlignment
        [Default]
        Top
        Center
        Bottom
    End Enum

    Public Enum WordWrap
        [Default]
        Wrap
        NoWrap
    End Enum

    Public Enum Trimming
        [Default]
        None
        Character
        Word
        EllipsisCharacter
        EllipsisWord
        EllipsisPath
    End Enum

    Public Enum HKeyPrefix
        [Default]
        None
        Show
        Hide
    End Enum

    Public Enum ToolTipIconType
        None
        Application
        Asterisk
        [Error]
        Exclamation
        Hand
        Information
        Question
        Warning
        WindLogo
    End Enum

    Public Enum ToolTipAnchor
        [Default]
        [Object]
        Cursor
    End Enum

    Public Enum FormatType
        None
        Numeric
        DateTime
        Custom
    End Enum

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
        Public Property VAlignment As VertAlignment
        Public Property WordWrap As WordWrap
        Public Property Trimming As Trimming
        Public Property HotkeyPrefix As HKeyPrefix
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseBackColor As Boolean
    End Class

    Public Class AppearanceObject

#Region "Fields"
        Private FFont As Font
        Private FForeColor As Color = Color.Empty
        Private FBackColor As Color = Color.Empty
        Private ReadOnly FTextOptions As New TextOptions
        Private ReadOnly FOptions As New AppearanceOptions
#End Region

        Friend Event Changed As EventHandler

        Public Property Font As Font
            Get
                Return FFont
            End Get
            Set(value As Font)
                FFont = value
                FOptions.UseFont = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return FForeColor
            End Get
            Set(value As Color)
                FForeColor = value
                FOptions.UseForeColor = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return FBackColor
            End Get
            Set(value As Color)
                FBackColor = value
                FOptions.UseBackColor = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property GradientMode As Drawing2D.LinearGradientMode
        Public Property ImageAlign As ContentAlignment

        Public ReadOnly Property TextOptions As TextOptions
            Get
                Return FTextOptions
            End Get
        End Property

        Public ReadOnly Property Options As AppearanceOptions
            Get
                Return FOptions
            End Get
        End Property

        Friend Sub ApplyTo(ByVal ctl As Control)
            If FOptions.UseFont AndAlso FFont IsNot Nothing Then ctl.Font = FFont
            If FOptions.UseForeColor AndAlso Not FForeColor.IsEmpty Then ctl.ForeColor = FForeColor
            If FOptions.UseBackColor AndAlso Not FBackColor.IsEmpty Then ctl.BackColor = FBackColor
        End Sub

    End Class

    Public Class SerializableAppearanceObject
        Inherits AppearanceObject
    End Class

    Public Class KeyShortcut
        Public Sub New(ByVal key As Keys)
        End Sub
    End Class

    Public Class ImageCollectionImageOptions
        Public Property Image As Image
    End Class

    Public Class FormatInfo
        Public Property FormatType As FormatType
        Public Property FormatString As String = ""
    End Class

    Public Class ToolTipController
        Inherits Component

        Private ReadOnly FToolTip As New ToolTip

        Friend Shared ReadOnly Property DefaultController As New ToolTipController

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Rounded As Boolean

        Public Sub SetToolTipIconType(ByVal ctl As Control, ByVal type As ToolTipIconType)
        End Sub

        Friend Sub SetToolTip(ByVal ctl As Control, ByVal title As String, ByVal text As String)
            FToolTip.SetToolTip(ctl, If(String.IsNullOrEmpty(title), text, If(String.IsNullOrEmpty(text), title, title & vbCrLf & text)))
        End Sub

    End Class

End Namespace
