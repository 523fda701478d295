Imports System
Imports RemObjects.SDK
Imports RemObjects.SDK.Types

Namespace SmartIMSClientSocketLibrary
	''' <summary>
	''' Factory for the asynchronous SmartIMSClientSocketService client. Each overload calls the
	''' SmartIMSClientSocketService_AsyncProxy constructor with the same arguments and returns the
	''' result as ISmartIMSClientSocketService_Async. Callers can start from a message and channel,
	''' an existing remote service, a Uri, or a URL string.
	''' </summary>
	Public Class CoSmartIMSClientSocketServiceAsync
        Public Shared Function Create(ByVal message As IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel) As ISmartIMSClientSocketService_Async
            Return New SmartIMSClientSocketService_AsyncProxy(message, clientChannel)
        End Function

        Public Shared Function Create(ByVal remoteService As RemObjects.SDK.IRemoteService) As ISmartIMSClientSocketService_Async
            Return New SmartIMSClientSocketService_AsyncProxy(remoteService)
        End Function

        Public Shared Function Create(ByVal uri As System.Uri) As ISmartIMSClientSocketService_Async
            Return New SmartIMSClientSocketService_AsyncProxy(uri)
        End Function

        Public Shared Function Create(ByVal url As String) As ISmartIMSClientSocketService_Async
            Return New SmartIMSClientSocketService_AsyncProxy(url)
        End Function

    End Class

	''' <summary>
	''' Synchronous client for SmartMultiDBLoginService. Each constructor only forwards to
	''' MultiDbLoginServiceV5_Proxy. The overloads that take interfaceName let the caller choose the
	''' name sent with requests; the others rely on InterfaceName.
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

        Public Overrides ReadOnly Property InterfaceName() As String
            Get
                ' This name must equal the service name the server side uses,
                ' "SmartMultiDBLoginService", or requests will not reach
                ' SmartMultiDBLoginService_Invoker.
                Return "SmartMultiDBLoginService"
            End Get
        End Property

        ''' <summary>
        ''' Builds the request under ActiveInterfaceName and writes the parameter as UTF-8, as the
        ''' invoker reads it. Dispatch blocks until the reply has filled the same message, and then
        ''' "Result" is read as ANSI. The Finally block clears the message whether the call returns
        ''' or throws.
        ''' </summary>
        Public Overridable Function GetConnectionString(ByVal aConnectionName As String) As String Implements ISmartMultiDBLoginService.GetConnectionString
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "GetConnectionString")
                __Message.WriteUtf8String("aConnectionName", aConnectionName)
                __Message.FinalizeMessage()
                ClientChannel.Dispatch(__Message)
                Return __Message.ReadAnsiString("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

    End Class

	''' <summary>
	''' Factory that returns SmartMultiDBLoginService_Proxy as ISmartMultiDBLoginService. Its four
	''' overloads mirror the proxy's constructors that take no interface name.
	''' </summary>
	Public Class CoSmartMultiDBLoginService
        Public Shared Function Create(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel) As ISmartMultiDBLoginService
            Return New SmartMultiDBLoginService_Proxy(message, clientChannel)
        End Function

        Public Shared Function Create(ByVal remoteService As RemObjects.SDK.IRemoteService) As ISmartMultiDBLoginService
            Return New SmartMultiDBLoginService_Proxy(remoteService)
        End Function

        Public Shared Function Create(ByVal uri As System.Uri) As ISmartMultiDBLoginService
            Return New SmartMultiDBLoginService_Proxy(uri)
        End Function

        Public Shared Function Create(ByVal url As String) As ISmartMultiDBLoginService
            Return New SmartMultiDBLoginService_Proxy(url)
        End Function

    End Class

	''' <summary>
	''' Asynchronous client for SmartMultiDBLoginService. It offers a Begin/End pair plus a Task
	''' wrapper over the same GetConnectionString request, with the same constructors and
	''' InterfaceName as the synchronous proxy.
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

        Public Overrides ReadOnly Property InterfaceName() As String
            Get
                Return "SmartMultiDBLoginService"
            End Get
        End Property

        ''' <summary>
        ''' Builds the same request as the synchronous GetConnectionString but hands it to
        ''' AsyncDispatch. The message is cleared only when building or dispatching fails, because
        ''' after a successful start EndGetConnectionString still has to read the reply from it.
        ''' </summary>
        Public Overridable Function BeginGetConnectionString(ByVal aConnectionName As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartMultiDBLoginService_Async.BeginGetConnectionString
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "GetConnectionString")
                __Message.WriteUtf8String("aConnectionName", aConnectionName)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' Gets the message back through IClientAsyncResult, reads "Result" as ANSI and clears the
        ''' message in Finally. It must be called once for each successful Begin call, since that
        ''' call is what releases the message.
        ''' </summary>
        Public Overridable Function EndGetConnectionString(ByVal ___AsyncResult As System.IAsyncResult) As String Implements ISmartMultiDBLoginService_Async.EndGetConnectionString
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return __Message.ReadAnsiString("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        Public Overridable Function GetConnectionStringAsync(ByVal aConnectionName As String) As System.Threading.Tasks.Task(Of String) Implements ISmartMultiDBLoginService_Async.GetConnectionStringAsync
            ' Begin runs right away, so the request is already dispatched when the Task is
            ' returned. Callback and user data are Nothing because FromAsync calls
            ' EndGetConnectionString itself when the call completes.
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginGetConnectionString(aConnectionName, Nothing, Nothing), AddressOf Me.EndGetConnectionString)
        End Function

    End Class

	''' <summary>
	''' Factory that returns SmartMultiDBLoginService_AsyncProxy as ISmartMultiDBLoginService_Async,
	''' with one overload per supported constructor.
	''' </summary>
	Public Class CoSmartMultiDBLoginServiceAsync
        Public Shared Function Create(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel) As ISmartMultiDBLoginService_Async
            Return New SmartMultiDBLoginService_AsyncProxy(message, clientChannel)
        End Function

        Public Shared Function Create(ByVal remoteService As RemObjects.SDK.IRemoteService) As ISmartMultiDBLoginService_Async
            Return New SmartMultiDBLoginService_AsyncProxy(remoteService)
        End Function

        Public Shared Function Create(ByVal uri As System.Uri) As ISmartMultiDBLoginService_Async
            Return New SmartMultiDBLoginService_AsyncProxy(uri)
        End Function

        Public Shared Function Create(ByVal url As String) As ISmartMultiDBLoginService_Async
            Return New SmartMultiDBLoginService_AsyncProxy(url)
        End Function

    End Class

End Namespace
