''' <summary>
''' A base window that can carry a screen object ID. The parameterless constructor sets the window
''' icon from resources. The other constructor stores the object ID and replaces the caption only
''' when a non-empty one is given.
''' </summary>
Public Class smartScreenBase

    'Current Screen's Objectlist
    Private FSmartObjectID As String
    Public Property SmartObjectID As String
        Get
            Return FSmartObjectID
        End Get
        Set(value As String)
            FSmartObjectID = value
        End Set
    End Property
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        Me.Icon = My.Resources.iCclientsocket_64

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。

    End Sub

    Public Sub New(ByVal strObjectID As String, ByVal strCaption As String)

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        FSmartObjectID = strObjectID

        If Not String.IsNullOrEmpty(strCaption) Then
            Me.Text = strCaption
        End If

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。

    End Sub

End Class
