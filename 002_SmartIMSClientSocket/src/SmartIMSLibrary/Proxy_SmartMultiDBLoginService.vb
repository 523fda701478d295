' Client proxies and factories for the SmartMultiDBLoginService interface, which adds a
' GetConnectionString operation to the inherited multi-database login proxies.
' SmartMultiDBLoginService_Proxy makes the call synchronously and returns the string directly.
' SmartMultiDBLoginService_AsyncProxy splits the call into Begin and End methods joined by a Task
' wrapper. Both proxies report the same interface name and send to the "SmartIMSLibrary" library.
' The two Co classes build each proxy from a message and channel, a remote service, a Uri or a URL
' string.
Imports _SDK = RemObjects.SDK
Imports _SDK_Types = RemObjects.SDK.Types

Namespace SmartIMSLibrary
''' <summary>
''' Blocking proxy; each constructor only passes its arguments on to MultiDbLoginServiceV5_Proxy.
''' </summary>
Public Class SmartMultiDBLoginService_Proxy
    Inherits RemObjects.DataAbstract.Server.MultiDbLoginServiceV5_Proxy
    Implements ISmartMultiDBLoginService
    Public Sub New(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel)
        MyBase.New(message, clientChannel)
    End Sub

    Public Sub New(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel, ByVal interfaceName As String)
        MyBase.New(message, clientChannel, interfaceName)
    End Sub


    Public Sub New(ByVal remoteService As RemObjects.SDK.IRemoteService)
        MyBase.New(remoteService)
    End Sub


    Public Sub New(ByVal remoteService As RemObjects.SDK.IRemoteService, ByVal interfaceName As String)
        MyBase.New(remoteService, interfaceName)
    End Sub

    Public Sub New(ByVal uri As System.Uri)
        MyBase.New(uri)
    End Sub

    Public Sub New(ByVal url As String)
        MyBase.New(url)
    End Sub

    ''' <summary>
    ''' Both proxies in this file return the same name, so their sync and async calls address one
    ''' service interface.
    ''' </summary>
    Public Overrides ReadOnly Property InterfaceName As String
        Get
            Return "SmartMultiDBLoginService"
        End Get
    End Property

    ''' <summary>
    ''' Request and reply share one message: Dispatch returns once the response is back, and
    ''' ReadAnsiString then takes "Result" from that same object.
    ''' </summary>
    Public Overridable Function GetConnectionString(ByVal aConnectionName As System.String) As System.String Implements ISmartMultiDBLoginService.GetConnectionString

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "GetConnectionString")
            ' The name goes out as UTF-8 while the reply is read as ANSI; each direction's
            ' encoding is set by its own write or read call.
            message.WriteUtf8String("aConnectionName", aConnectionName)

            message.FinalizeMessage()
            Me.ClientChannel.Dispatch(message)
            Return message.ReadAnsiString("Result")
        Finally
            ' Unlike the async Begin, this clears the message on both success and failure, because
            ' the reply has already been read before the Finally runs.
            [___ClearMessage](message)
        End Try
    End Function

End Class

''' <summary>
''' Factory returning the blocking proxy as ISmartMultiDBLoginService; its overloads mirror the
''' proxy constructors that take no interfaceName.
''' </summary>
Public Class CoSmartMultiDBLoginService
    Public Shared Function Create(message As RemObjects.SDK.IMessage, clientChannel As RemObjects.SDK.IClientChannel) As ISmartMultiDBLoginService
        Return New SmartMultiDBLoginService_Proxy(message, clientChannel)
    End Function

    Public Shared Function Create(remoteService As RemObjects.SDK.IRemoteService) As ISmartMultiDBLoginService
        Return New SmartMultiDBLoginService_Proxy(remoteService)
    End Function

    Public Shared Function Create(uri As System.Uri) As ISmartMultiDBLoginService
        Return New SmartMultiDBLoginService_Proxy(uri)
    End Function

    Public Shared Function Create(url As String) As ISmartMultiDBLoginService
        Return New SmartMultiDBLoginService_Proxy(url)
    End Function
End Class

''' <summary>
''' Asynchronous counterpart; its Begin clears the message only when building or dispatch throws,
''' and leaves the successful case to EndGetConnectionString.
''' </summary>
Public Class SmartMultiDBLoginService_AsyncProxy
    Inherits RemObjects.DataAbstract.Server.MultiDbLoginServiceV5_AsyncProxy
    Implements ISmartMultiDBLoginService_Async

    Public Sub New(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel)
        MyBase.New(message, clientChannel)
    End Sub

    Public Sub New(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel, ByVal interfaceName As String)
        MyBase.New(message, clientChannel, interfaceName)
    End Sub


    Public Sub New(ByVal remoteService As RemObjects.SDK.IRemoteService)
        MyBase.New(remoteService)
    End Sub


    Public Sub New(ByVal remoteService As RemObjects.SDK.IRemoteService, ByVal interfaceName As String)
        MyBase.New(remoteService, interfaceName)
    End Sub

    Public Sub New(ByVal uri As System.Uri)
        MyBase.New(uri)
    End Sub

    Public Sub New(ByVal url As String)
        MyBase.New(url)
    End Sub

    Public Overrides ReadOnly Property InterfaceName As String
        Get
            Return "SmartMultiDBLoginService"
        End Get
    End Property


    Public Overridable Function BeginGetConnectionString(
        ByVal aConnectionName As System.String,
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartMultiDBLoginService_Async.BeginGetConnectionString

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "GetConnectionString")
            message.WriteUtf8String("aConnectionName", aConnectionName)

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Expects the IAsyncResult from BeginGetConnectionString; an object that is not an
    ''' IClientAsyncResult fails the cast before the reply is read.
    ''' </summary>
    Public Overridable Function EndGetConnectionString(
        ByVal [___AsyncResult] As System.IAsyncResult) As System.String Implements ISmartMultiDBLoginService_Async.EndGetConnectionString

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            Return message.ReadAnsiString("Result")
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function GetConnectionStringAsync(
        ByVal aConnectionName As System.String) As System.Threading.Tasks.Task(Of System.String) Implements ISmartMultiDBLoginService_Async.GetConnectionStringAsync

        ' BeginGetConnectionString runs while the arguments are evaluated, so dispatch errors are
        ' thrown from this call; the Task later completes with the ANSI string that End returns.
        Return Task(Of System.String).Factory.FromAsync(BeginGetConnectionString(aConnectionName, Nothing, Nothing), AddressOf EndGetConnectionString)
    End Function

End Class

''' <summary>
''' Offers the same four ways to create a proxy as CoSmartMultiDBLoginService, typed as the async
''' interface.
''' </summary>
Public Class CoSmartMultiDBLoginServiceAsync
    Public Shared Function Create(message As RemObjects.SDK.IMessage, clientChannel As RemObjects.SDK.IClientChannel) As ISmartMultiDBLoginService_Async
        Return New SmartMultiDBLoginService_AsyncProxy(message, clientChannel)
    End Function

    Public Shared Function Create(remoteService As RemObjects.SDK.IRemoteService) As ISmartMultiDBLoginService_Async
        Return New SmartMultiDBLoginService_AsyncProxy(remoteService)
    End Function

    Public Shared Function Create(uri As System.Uri) As ISmartMultiDBLoginService_Async
        Return New SmartMultiDBLoginService_AsyncProxy(uri)
    End Function

    Public Shared Function Create(url As String) As ISmartMultiDBLoginService_Async
        Return New SmartMultiDBLoginService_AsyncProxy(url)
    End Function
End Class
End Namespace
