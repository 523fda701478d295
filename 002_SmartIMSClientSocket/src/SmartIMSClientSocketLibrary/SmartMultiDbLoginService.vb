Imports RemObjects.DataAbstract.Server
Imports RemObjects.DataAbstract

Namespace SmartIMSClientSocketLibrary
  ''' <summary>
  ''' The attributes register this class with the RemObjects SDK under the service name
  ''' SmartMultiDBLoginService and name the invoker and activator classes the framework uses to
  ''' dispatch calls to it.
  ''' </summary>
  <RemObjects.SDK.Server.ClassFactories.StandardClassFactory()> _
  <RemObjects.SDK.Server.Service(Name:="SmartMultiDBLoginService", InvokerClass:=GetType(SmartMultiDBLoginService_Invoker), ActivatorClass:=GetType(SmartMultiDBLoginService_Activator))> _
  Public Class SmartMultiDBLoginService
    Inherits MultiDbLoginServiceV5
    Implements ISmartMultiDBLoginService

    Private components As System.ComponentModel.Container = Nothing

    Public Sub New()
      MyBase.New()

      ' This call is required by the Service Designer.
      InitializeComponent()
      ' Add your own initialization code after the InitializeComponent() call

    End Sub

    Private Sub InitializeComponent()
      'NOTE: The following procedures are required by the Service Designer
      'It can be modified using the Service Designer.  
      'Do not modify it using the code editor.
      AllowDataAccess = true
      AllowDynamicSelect = true
      AllowDynamicWhere = true
      AllowExecuteCommands = true
      AllowExecuteSQL = false
      AllowHttpSchemaAccess = true
      AllowSchemaAccess = true
      AllowUpdates = true
      ServiceSchemaName = "SmartIMSClientSocketService"
    End Sub

    ''' <summary>
    ''' The designer container is released only on an explicit dispose, when aDisposing is True; the
    ''' base class is disposed on both paths.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal aDisposing As Boolean)
      If aDisposing Then
        If components IsNot Nothing Then
          components.Dispose()
        End If
      End If
      MyBase.Dispose(aDisposing)
    End Sub

    ''' <summary>
    ''' Login succeeds exactly when a connection for the requested connection name can be acquired;
    ''' no other check is made before LoginSuccessful is set.
    ''' </summary>
    Private Sub SmartMultiDBLoginService_ExecuteLogin(ByVal aSender As RemObjects.DataAbstract.Server.BaseLoginService, ByVal e As RemObjects.DataAbstract.Server.MultiDbLoginEventArgs) Handles Me.ExecuteLogin
      Try
        Me.Connection = Engine.ConnectionManager.AcquireConnection(e.Connection, True)
        e.LoginSuccessful = True
        If e.LoginSuccessful Then
          e.UserInfo = New UserInfo
          e.UserInfo.UserID = e.UserID
          ' The user ID and connection name are kept in the session under the keys "UserID" and
          ' "DAConnectionName" so code running later in the same session can read them.
          e.UserInfo.SessionID = Me.SessionID.ToString
          Me.Session("UserID") = e.UserID
          Me.Session("DAConnectionName") = e.Connection
        End If
      Catch ex As Exception
        ' Any exception, including a failed connection acquisition, is swallowed here and reported
        ' to the caller only as a failed login.
        e.LoginSuccessful = False
      End Try
    End Sub

    Private Sub SmartMultiDBLoginService_ExecuteLogout(ByVal aSender As RemObjects.DataAbstract.Server.BaseLoginService, ByVal e As RemObjects.DataAbstract.Server.LogoutEventArgs) Handles Me.ExecuteLogout
      ' Destroying the session drops the values stored at login.
      Me.DestroySession()
    End Sub

    ''' <summary>
    ''' Returns an empty string rather than Nothing when no connection definition has the given
    ''' name.
    ''' </summary>
    Public Function GetConnectionString(ConnectionName As String) As String Implements ISmartMultiDBLoginService.GetConnectionString
      Dim strResult As String = String.Empty
      Dim cd As ConnectionDefinition = Engine.ConnectionManager.ConnectionDefinitions.FindItem(ConnectionName)
      If Not cd Is Nothing Then strResult = cd.ConnectionString
      Return strResult
    End Function
  End Class
End Namespace
