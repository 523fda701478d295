' Stands in for DevExpress.XtraTab here: XtraTabControl is a WinForms TabControl whose pages are
' XtraTabPage tab pages; the header location and the selected page go to the TabControl underneath.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace DevExpress.XtraTab

    Public Enum TabHeaderLocation
        Top
        Bottom
        Left
        Right
    End Enum

    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

#Region "Fields"
        Private FHeaderLocation As TabHeaderLocation = TabHeaderLocation.Top
#End Region

        Public Property HeaderLocation As TabHeaderLocation
            Get
                Return FHeaderLocation
            End Get
            Set(value As TabHeaderLocation)
                FHeaderLocation = value
                Select Case value
                    Case TabHeaderLocation.Bottom : Alignment = TabAlignment.Bottom
                    Case TabHeaderLocation.Left : Alignment = TabAlignment.Left
                    Case TabHeaderLocation.Right : Alignment = TabAlignment.Right
                    Case Else : Alignment = TabAlignment.Top
                End Select
            End Set
        End Property

        Public Property SelectedTabPage As XtraTabPage
            Get
                ' A page that is not an XtraTabPage reads back as Nothing here, whereas DevExpress
                ' TabPages holds only XtraTabPage objects.
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                SelectedTab = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class XtraTabPage
        Inherits TabPage
    End Class

End Namespace
