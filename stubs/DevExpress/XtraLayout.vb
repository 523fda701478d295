' Stands in for DevExpress.XtraLayout here: a panel that places each item's control at the item's location,
' after the item's caption, which it paints at the left of the item.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Namespace DevExpress.XtraLayout

    Public Class BaseLayoutItemOptionsToolTip
        Public Property ToolTipIconType As ToolTipIconType
    End Class

    Public Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String = ""
        Public Property Text As String = ""
        Public Property Location As Point
        Public Property Size As Size
        Public Property TextVisible As Boolean = True
        Public Property TextSize As Size
        Public Property TextToControlDistance As Integer = 5
        Public ReadOnly Property OptionsToolTip As New BaseLayoutItemOptionsToolTip

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Public Property Control As Control

        Friend ReadOnly Property TextWidth As Integer
            Get
                Return If(TextVisible AndAlso Text <> "", TextSize.Width + TextToControlDistance, 0)
            End Get
        End Property

    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New List(Of BaseLayoutItem)
    End Class

    Public Class LayoutControl
        Inherits Panel
        Implements IStyleController, ISupportInitialize

        Public Property Root As LayoutControlGroup

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            If Root Is Nothing Then Return
            ' Only LayoutControlItems placed directly in Root get laid out, and items inside
            ' nested groups get no bounds, unlike DevExpress, which lays out nested groups as
            ' well.
            For Each item As LayoutControlItem In Root.Items.OfType(Of LayoutControlItem)()
                If item.Control Is Nothing Then Continue For
                Dim tw As Integer = item.TextWidth
                item.Control.SetBounds(Root.Location.X + item.Location.X + tw, Root.Location.Y + item.Location.Y, Math.Max(0, item.Size.Width - tw), item.Size.Height)
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Root Is Nothing Then Return
            For Each item As LayoutControlItem In Root.Items.OfType(Of LayoutControlItem)()
                If item.TextWidth = 0 Then Continue For
                Dim r As New Rectangle(Root.Location.X + item.Location.X, Root.Location.Y + item.Location.Y, item.TextSize.Width, item.Size.Height)
                TextRenderer.DrawText(e.Graphics, item.Text, Font, r, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            PerformLayout()
        End Sub

    End Class

End Namespace
