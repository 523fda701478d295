' Stands in for DevExpress.XtraTabbedMdi here: XtraTabbedMdiManager shows the MDI child forms of its
' MdiParent maximized, with a WinForms tab strip above them (one tab per child) to switch between them.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace DevExpress.XtraTabbedMdi

    Public Class XtraTabbedMdiManager
        Inherits Component
        Implements ISupportInitialize

#Region "Fields"
        Private FMdiParent As Form
        Private ReadOnly FTabs As New TabControl With {.Dock = DockStyle.Top, .Height = 24, .Visible = False}
#End Region

        Public Sub New()
            AddHandler FTabs.SelectedIndexChanged, AddressOf OnTabSelected
        End Sub

        Public Sub New(ByVal container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        Public Property MdiParent As Form
            Get
                Return FMdiParent
            End Get
            Set(value As Form)
                If FMdiParent IsNot Nothing Then RemoveHandler FMdiParent.MdiChildActivate, AddressOf OnMdiChildActivate
                FMdiParent = value
                If value IsNot Nothing Then AddHandler value.MdiChildActivate, AddressOf OnMdiChildActivate
            End Set
        End Property

        Private Sub OnMdiChildActivate(sender As Object, e As EventArgs)
            Dim child As Form = FMdiParent.ActiveMdiChild
            If child Is Nothing Then Return
            If FTabs.Parent Is Nothing Then
                Dim index As Integer = FMdiParent.Controls.Count
                For Each ctl As Control In FMdiParent.Controls
                    If ctl.Dock = DockStyle.Top Then index = Math.Min(index, FMdiParent.Controls.GetChildIndex(ctl))
                Next
                FMdiParent.Controls.Add(FTabs)
                FMdiParent.Controls.SetChildIndex(FTabs, index)
            End If
            Dim page As TabPage = Nothing
            For Each p As TabPage In FTabs.TabPages
                If p.Tag Is child Then page = p
            Next
            If page Is Nothing Then
                page = New TabPage(child.Text) With {.Tag = child}
                FTabs.TabPages.Add(page)
                AddHandler child.TextChanged, Sub() page.Text = child.Text
                AddHandler child.FormClosed, Sub()
                                                 FTabs.TabPages.Remove(page)
                                                 FTabs.Visible = FTabs.TabPages.Count > 0
                                             End Sub
            End If
            FTabs.Visible = True
            FTabs.SelectedTab = page
            ' Each child is only maximized under the tab strip and keeps its own window frame,
            ' unlike DevExpress, which shows the child inside its tab without a frame.
            If child.WindowState <> FormWindowState.Maximized Then FMdiParent.BeginInvoke(New MethodInvoker(Sub() child.WindowState = FormWindowState.Maximized))
        End Sub

        Private Sub OnTabSelected(sender As Object, e As EventArgs)
            Dim child As Form = If(FTabs.SelectedTab Is Nothing, Nothing, TryCast(FTabs.SelectedTab.Tag, Form))
            If child IsNot Nothing AndAlso FMdiParent.ActiveMdiChild IsNot child Then child.Activate()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
