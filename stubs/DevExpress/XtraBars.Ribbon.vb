' Stands in for DevExpress.XtraBars.Ribbon here: the ribbon is a WinForms TabControl docked on top, one tab
' per ribbon page; each page group is a group box (its caption the group's text) holding a ToolStrip of large
' item buttons; the ribbon status bar is a StatusStrip holding its item links. RibbonForm is an XtraForm.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars.Ribbon

    Public Enum RibbonControlStyle
        [Default]
        Office2007
        Office2010
        Office2013
    End Enum

    Public Class RibbonControl
        Inherits TabControl
        Implements ISupportInitialize

        Public Sub New()
            Dock = DockStyle.Top
        End Sub

        Public Property ApplicationButtonText As String
        Public Property MaxItemId As Integer
        Public Property OptionsMenuMinWidth As Integer
        Public Property RibbonStyle As RibbonControlStyle
        Public Property StatusBar As RibbonStatusBar
        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem
        Public ReadOnly Property SearchEditItem As New BarEditItem
        Public ReadOnly Property Items As New List(Of BarItem)
        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItem)

        Public ReadOnly Property Pages As TabPageCollection
            Get
                Return TabPages
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class RibbonPageGroupCollection
        Inherits Collection(Of RibbonPageGroup)

        Private ReadOnly FPage As RibbonPage

        Friend Sub New(ByVal page As RibbonPage)
            FPage = page
        End Sub

        Public Sub AddRange(ByVal groups As RibbonPageGroup())
            For Each group As RibbonPageGroup In groups
                Add(group)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As RibbonPageGroup)
            MyBase.InsertItem(index, item)
            FPage.Controls.Add(item)
            item.BringToFront()
        End Sub

    End Class

    Public Class RibbonPage
        Inherits TabPage

        Public Sub New()
            Groups = New RibbonPageGroupCollection(Me)
        End Sub

        Public ReadOnly Property Groups As RibbonPageGroupCollection

    End Class

    Public Class RibbonPageGroup
        Inherits GroupBox

        Private ReadOnly FStrip As New ToolStrip With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden, .AutoSize = False}

        Public Sub New()
            Dock = DockStyle.Left
            Controls.Add(FStrip)
            ItemLinks = New BarItemLinkCollection(FStrip, True)
            AddHandler FStrip.ItemAdded, Sub() Width = FStrip.PreferredSize.Width + 12
        End Sub

        Public ReadOnly Property ItemLinks As BarItemLinkCollection

    End Class

    Public Class RibbonStatusBar
        Inherits StatusStrip

        Public Sub New()
            LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow
            ItemLinks = New BarItemLinkCollection(Me, False)
        End Sub

        Public Property Ribbon As RibbonControl
        Public ReadOnly Property ItemLinks As BarItemLinkCollection

    End Class

    Public Class RibbonForm
        Inherits XtraForm

        Public Property Ribbon As RibbonControl
        Public Property StatusBar As RibbonStatusBar

    End Class

End Namespace
