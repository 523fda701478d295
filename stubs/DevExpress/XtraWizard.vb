' Stands in for DevExpress.XtraWizard here: WizardControl is a WinForms panel that shows one page at a time
' under a header (page title and description) and above Back / Next (Finish on the last page) / Cancel
' buttons; Finish and Cancel close the form that holds the wizard.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace DevExpress.XtraWizard

    Public Class WizardImageOptions
        ''' <summary>
        ''' ImageWidth is stored but nothing here reads it, whereas in DevExpress it sets the width
        ''' of the side image on welcome and completion pages.
        ''' </summary>
        Public Property ImageWidth As Integer
    End Class

    Public Class WizardPageCollection
        Inherits Collection(Of BaseWizardPage)

        Private ReadOnly FOwner As WizardControl

        Friend Sub New(ByVal owner As WizardControl)
            FOwner = owner
        End Sub

        Public Sub AddRange(ByVal pages As BaseWizardPage())
            For Each page As BaseWizardPage In pages
                Add(page)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BaseWizardPage)
            MyBase.InsertItem(index, item)
            If FOwner.Controls.Contains(item) = False Then FOwner.Controls.Add(item)
            FOwner.UpdateView()
        End Sub

    End Class

    Public Class WizardControl
        Inherits Panel
        Implements ISupportInitialize

#Region "Fields"
        Private ReadOnly FPages As WizardPageCollection
        Private ReadOnly FImageOptions As New WizardImageOptions
        Private FSelectedPage As BaseWizardPage
        Private ReadOnly FHeader As New Panel With {.Dock = DockStyle.Top, .Height = 72, .BackColor = Color.White, .Padding = New Padding(16, 8, 16, 4)}
        Private ReadOnly FTitle As New Label With {.Dock = DockStyle.Top, .Height = 24, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 10, FontStyle.Bold)}
        Private ReadOnly FDescription As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12, 0, 0, 0)}
        Private ReadOnly FButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 40, .FlowDirection = FlowDirection.RightToLeft, .Padding = New Padding(6)}
        Private ReadOnly FBtnCancel As New Button With {.Text = "Cancel"}
        Private ReadOnly FBtnNext As New Button With {.Text = "Next >"}
        Private ReadOnly FBtnBack As New Button With {.Text = "< Back"}
#End Region

        Public Sub New()
            FPages = New WizardPageCollection(Me)
            FHeader.Controls.Add(FDescription)
            FHeader.Controls.Add(FTitle)
            FButtons.Controls.AddRange(New Control() {FBtnCancel, FBtnNext, FBtnBack})
            Controls.Add(FHeader)
            Controls.Add(FButtons)
            ' Back, Next and Cancel raise no events here, unlike DevExpress, whose WizardControl
            ' raises PrevClick, NextClick, FinishClick and CancelClick so handlers can react or
            ' cancel the step.
            AddHandler FBtnBack.Click, Sub() SelectedPage = FPages(FPages.IndexOf(FSelectedPage) - 1)
            AddHandler FBtnNext.Click, AddressOf OnNextClick
            AddHandler FBtnCancel.Click, Sub() If FindForm() IsNot Nothing Then FindForm().Close()
        End Sub

        Public ReadOnly Property Pages As WizardPageCollection
            Get
                Return FPages
            End Get
        End Property

        Public ReadOnly Property ImageOptions As WizardImageOptions
            Get
                Return FImageOptions
            End Get
        End Property

        ''' <summary>
        ''' SelectedPage is private in this stub, while DevExpress exposes it publicly for reading
        ''' and setting the shown page.
        ''' </summary>
        Private Property SelectedPage As BaseWizardPage
            Get
                Return FSelectedPage
            End Get
            Set(value As BaseWizardPage)
                FSelectedPage = value
                UpdateView()
            End Set
        End Property

        Public Sub SetNextPage()
            Dim index As Integer = FPages.IndexOf(FSelectedPage)
            If index < FPages.Count - 1 Then SelectedPage = FPages(index + 1)
        End Sub

        Private Sub OnNextClick(sender As Object, e As EventArgs)
            If FPages.IndexOf(FSelectedPage) = FPages.Count - 1 Then
                If FindForm() IsNot Nothing Then FindForm().Close()
            Else
                SetNextPage()
            End If
        End Sub

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is BaseWizardPage Then
                e.Control.Dock = DockStyle.Fill
                e.Control.BringToFront()
                UpdateView()
            End If
        End Sub

        Friend Sub UpdateView()
            If FPages Is Nothing Then Return
            If FSelectedPage Is Nothing AndAlso FPages.Count > 0 Then FSelectedPage = FPages(0)
            For Each page As BaseWizardPage In FPages
                page.Visible = page Is FSelectedPage
            Next
            Dim index As Integer = FPages.IndexOf(FSelectedPage)
            FTitle.Text = If(FSelectedPage Is Nothing OrElse FSelectedPage.Text = "", Text, FSelectedPage.Text)
            FDescription.Text = If(FSelectedPage Is Nothing, "", FSelectedPage.HeaderDescription)
            FBtnBack.Enabled = index > 0
            FBtnNext.Text = If(index = FPages.Count - 1, "Finish", "Next >")
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            UpdateView()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            UpdateView()
        End Sub

    End Class

    Public MustInherit Class BaseWizardPage
        Inherits Panel

        Friend MustOverride ReadOnly Property HeaderDescription As String

        Protected Sub OnHeaderChanged()
            Dim wizard As WizardControl = TryCast(Parent, WizardControl)
            If wizard IsNot Nothing Then wizard.UpdateView()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            OnHeaderChanged()
        End Sub

    End Class

    Public Class WizardPage
        Inherits BaseWizardPage

        Private FDescriptionText As String = ""

        Public Property DescriptionText As String
            Get
                Return FDescriptionText
            End Get
            Set(value As String)
                FDescriptionText = value
                OnHeaderChanged()
            End Set
        End Property

        Friend Overrides ReadOnly Property HeaderDescription As String
            Get
                Return FDescriptionText
            End Get
        End Property

    End Class

    Public Class WelcomeWizardPage
        Inherits BaseWizardPage

        Public Sub New()
            Text = "Welcome to the Wizard"
        End Sub

        Private FIntroductionText As String = ""

        Public Property IntroductionText As String
            Get
                Return FIntroductionText
            End Get
            Set(value As String)
                FIntroductionText = value
                OnHeaderChanged()
            End Set
        End Property

        ''' <summary>
        ''' The introduction text goes into the header description here, whereas DevExpress shows it
        ''' in the body of the welcome page.
        ''' </summary>
        Friend Overrides ReadOnly Property HeaderDescription As String
            Get
                Return FIntroductionText
            End Get
        End Property

    End Class

    Public Class CompletionWizardPage
        Inherits BaseWizardPage

        Public Sub New()
            Text = "Completing the Wizard"
        End Sub

        Private FFinishText As String = ""

        Public Property FinishText As String
            Get
                Return FFinishText
            End Get
            Set(value As String)
                FFinishText = value
                OnHeaderChanged()
            End Set
        End Property

        ''' <summary>
        ''' Likewise the finish text shows in the header here rather than in the body of the
        ''' completion page as in DevExpress.
        ''' </summary>
        Friend Overrides ReadOnly Property HeaderDescription As String
            Get
                Return FFinishText
            End Get
        End Property

    End Class

End Namespace
