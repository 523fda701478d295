Public Class smartScreenBase
#Region "declare variable"
    Private FSmartObjectID As String
#End Region

#Region "properties declare"
    Public Property SmartObjectID As String
    Get
      Return FSmartObjectID
    End Get
    Set(value As String)
      FSmartObjectID = value
    End Set
  End Property
#End Region

#Region "declare function"
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Icon = My.Resources.iCclientsocket_64
  End Sub
  Public Sub New(ByVal strObjectID As String, ByVal strCaption As String)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    FSmartObjectID = strObjectID


    If Not String.IsNullOrEmpty(strCaption) Then
      Text = strCaption
    End If
  End Sub
#End Region


End Class
