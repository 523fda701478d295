' Stands in for RemObjects SDK's server side here: an HTTP server channel that listens on its Port
' on this machine (127.0.0.1 / localhost), reads each request message, finds the service named in it
' by its Service attribute, creates it through the attribute's activator, runs the method through
' the generated invoker class and sends the reply (or the error) back; plus in-memory sessions.
' Only the members the programs call.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Reflection

Namespace RemObjects.SDK.Server

    Public Enum ResponseOptions
        roDefault
        roNoResponse
    End Enum

    Public Enum ClientAccessPolicyType
        None
    End Enum

    Public Interface IServerChannelInfo
    End Interface

    Public Interface IServiceActivator
        Function CreateInstance() As IROService
    End Interface

    <AttributeUsage(AttributeTargets.Class)>
    Public Class ServiceAttribute
        Inherits Attribute
        Public Property Name As String
        Public Property InvokerClass As Type
        Public Property ActivatorClass As Type
    End Class

#Region " Sessions "

    ''' <summary>Sessions by client ID, dropped after Timeout seconds without use.</summary>
    Public Class MemorySessionManager
        Inherits Component

        Private Shared FInstance As New MemorySessionManager()
        Private ReadOnly FSessions As New Dictionary(Of Guid, Dictionary(Of String, Object))
        Private ReadOnly FLastUsed As New Dictionary(Of Guid, DateTime)

        Public Sub New()
        End Sub

        Public Sub New(aContainer As IContainer)
            aContainer.Add(Me)
            FInstance = Me
        End Sub

        Public Property Timeout As Integer = 1800

        Friend Shared ReadOnly Property Instance As MemorySessionManager
            Get
                Return FInstance
            End Get
        End Property

        Friend Function FindSession(aClientID As Guid, aCreate As Boolean) As Dictionary(Of String, Object)
            SyncLock FSessions
                Dim lSession As Dictionary(Of String, Object) = Nothing
                If FSessions.TryGetValue(aClientID, lSession) AndAlso (DateTime.Now - FLastUsed(aClientID)).TotalSeconds > Timeout Then
                    RemoveSession(aClientID)
                    lSession = Nothing
                End If
                If lSession Is Nothing AndAlso aCreate Then
                    lSession = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    FSessions(aClientID) = lSession
                End If
                If lSession IsNot Nothing Then FLastUsed(aClientID) = DateTime.Now
                Return lSession
            End SyncLock
        End Function

        Friend Sub RemoveSession(aClientID As Guid)
            SyncLock FSessions
                FSessions.Remove(aClientID)
                FLastUsed.Remove(aClientID)
            End SyncLock
        End Sub
    End Class

    Public Class MemoryMessageQueueManager
        Inherits Component
    End Class

    ''' <summary>Base of the services: the caller's session, kept by client ID.</summary>
    Public Class Service
        Inherits Component
        Implements IROService

        Private FSessionID As Guid

        Public Property RequireSession As Boolean

        Public ReadOnly Property SessionID As Guid
            Get
                Return FSessionID
            End Get
        End Property

        Public Property Session(aName As String) As Object
            Get
                Dim lSession As Dictionary(Of String, Object) = MemorySessionManager.Instance.FindSession(FSessionID, False)
                Dim lValue As Object = Nothing
                If lSession IsNot Nothing Then lSession.TryGetValue(aName, lValue)
                Return lValue
            End Get
            Set(aValue As Object)
                MemorySessionManager.Instance.FindSession(FSessionID, True)(aName) = aValue
            End Set
        End Property

        Public Sub DestroySession()
            MemorySessionManager.Instance.RemoveSession(FSessionID)
        End Sub

        ''' <summary>Called by the server channel before the method runs.</summary>
        Protected Friend Overridable Sub Activate(aClientID As Guid)
            FSessionID = aClientID
            If RequireSession AndAlso MemorySessionManager.Instance.FindSession(aClientID, False) Is Nothing Then
                Throw New InvalidOperationException("Session could not be found.")
            End If
        End Sub

        ''' <summary>Called by the server channel after the method has run.</summary>
        Protected Friend Overridable Sub Deactivate()
        End Sub
    End Class

#End Region

#Region " HTTP server channel "

    Public Class MessageDispatcher
        Public Sub New(aPath As String, aMessage As Message)
            Path = aPath
            Message = aMessage
        End Sub

        Public ReadOnly Property Path As String
        Public ReadOnly Property Message As Message
    End Class

    Public Class HttpServerOptions
        Public Property Port As Integer
        Public Property ServerName As String
    End Class

    Public Class ServerSecurityOptions
        Public Property MaxRequestSize As Integer = Integer.MaxValue
        ''' <summary>Seconds.</summary>
        Public Property MaxRequestTime As Integer
    End Class

    Public Class IpHttpServerChannel
        Inherits Component
        Implements ISupportInitialize, IServerChannelInfo

        Private FListener As HttpListener

        Public Sub New()
        End Sub

        Public Sub New(aContainer As IContainer)
            aContainer.Add(Me)
        End Sub

        Public Property Port As Integer = 8099
        Public ReadOnly Property Dispatchers As New List(Of MessageDispatcher)
        Public ReadOnly Property HttpServer As New HttpServerOptions()
        Public ReadOnly Property SecurityOptions As New ServerSecurityOptions()
        Public ReadOnly Property SslOptions As New SslOptions()
        Public Property SendClientAccessPolicyXml As ClientAccessPolicyType
        ''' <summary>
        ''' This is stored but never read, so this stub adds no cross-origin headers to any reply,
        ''' while RemObjects SDK's server channel sends them when this is set.
        ''' </summary>
        Public Property SendCrossOriginHeader As Boolean

        Public Property Active As Boolean
            Get
                Return FListener IsNot Nothing
            End Get
            Set(aValue As Boolean)
                If aValue Then Open() Else Close()
            End Set
        End Property

        Public Sub Open()
            If FListener IsNot Nothing Then Return
            Dim lListener As New HttpListener()
            ' Only loopback prefixes are registered, and the listener speaks plain HTTP whatever
            ' SslOptions holds, so in this stub the channel is reachable only from this machine
            ' and never over TLS; RemObjects SDK's IpHttpServerChannel binds all interfaces by
            ' default and serves HTTPS when SslOptions.Enabled is set.
            lListener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", Port))
            lListener.Prefixes.Add(String.Format("http://localhost:{0}/", Port))
            lListener.Start()
            FListener = lListener
            lListener.BeginGetContext(AddressOf OnContext, lListener)
        End Sub

        Public Sub Close()
            If FListener Is Nothing Then Return
            FListener.Close()
            FListener = Nothing
        End Sub

        Private Sub OnContext(aResult As IAsyncResult)
            Dim lListener As HttpListener = DirectCast(aResult.AsyncState, HttpListener)
            Dim lContext As HttpListenerContext
            Try
                lContext = lListener.EndGetContext(aResult)
                lListener.BeginGetContext(AddressOf OnContext, lListener)
            Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is HttpListenerException
                Return
            End Try
            Using lResponse As HttpListenerResponse = lContext.Response
                Dim lPath As String = lContext.Request.Url.AbsolutePath.Trim("/"c)
                Dim lDispatcher As MessageDispatcher = Dispatchers.Find(Function(d) String.Equals(d.Path, lPath, StringComparison.OrdinalIgnoreCase))
                If lDispatcher Is Nothing OrElse lContext.Request.HttpMethod <> "POST" OrElse lContext.Request.ContentLength64 > SecurityOptions.MaxRequestSize Then
                    lResponse.StatusCode = If(lDispatcher Is Nothing, 404, 400)
                    Return
                End If
                Dim lMessage As Message = lDispatcher.Message.Clone()
                Dim lBody As Byte()
                Using lCopy As New MemoryStream()
                    lContext.Request.InputStream.CopyTo(lCopy)
                    lBody = lCopy.ToArray()
                End Using
                Try
                    lMessage.LoadBytes(lBody)
                    Invoke(lMessage)
                Catch ex As Exception
                    While TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing
                        ex = ex.InnerException
                    End While
                    lMessage.WriteError(ex)
                    lResponse.StatusCode = 500
                End Try
                Dim lReply As Byte() = lMessage.GetBytes()
                lResponse.ContentType = lMessage.ContentType
                lResponse.ContentLength64 = lReply.Length
                lResponse.OutputStream.Write(lReply, 0, lReply.Length)
            End Using
        End Sub

        ''' <summary>Finds the service named in the message, runs its invoker method, leaves the reply in the message.</summary>
        Private Sub Invoke(aMessage As Message)
            Dim lAttribute As ServiceAttribute = FindService(aMessage.InterfaceName)
            If lAttribute Is Nothing Then
                Throw New InvalidOperationException(String.Format("Unknown service ""{0}"".", aMessage.InterfaceName))
            End If
            Dim lMethod As MethodInfo = lAttribute.InvokerClass.GetMethod("Invoke_" & aMessage.MessageName, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
            If lMethod Is Nothing Then
                Throw New InvalidOperationException(String.Format("Unknown method ""{0}"" of service ""{1}"".", aMessage.MessageName, aMessage.InterfaceName))
            End If
            Dim lInstance As IROService = DirectCast(Activator.CreateInstance(lAttribute.ActivatorClass), IServiceActivator).CreateInstance()
            Dim lService As Service = TryCast(lInstance, Service)
            Try
                If lService IsNot Nothing Then lService.Activate(aMessage.ClientID)
                lMethod.Invoke(Nothing, New Object() {lInstance, aMessage, Me, ResponseOptions.roDefault})
            Finally
                If lService IsNot Nothing Then
                    lService.Deactivate()
                    lService.Dispose()
                End If
            End Try
        End Sub

        Private Shared Function FindService(aName As String) As ServiceAttribute
            For Each lAssembly As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If lAssembly.IsDynamic Then Continue For
                Dim lTypes As Type()
                Try
                    lTypes = lAssembly.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    lTypes = ex.Types
                End Try
                For Each lType As Type In lTypes
                    If lType Is Nothing Then Continue For
                    Dim lAttribute As ServiceAttribute = lType.GetCustomAttribute(Of ServiceAttribute)(False)
                    If lAttribute IsNot Nothing AndAlso String.Equals(lAttribute.Name, aName, StringComparison.OrdinalIgnoreCase) Then Return lAttribute
                Next
            Next
            Return Nothing
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub Dispose(aDisposing As Boolean)
            If aDisposing Then Close()
            MyBase.Dispose(aDisposing)
        End Sub
    End Class

#End Region

End Namespace

Namespace RemObjects.SDK.Server.ClassFactories

    ''' <summary>A new service instance for each request (the channel creates one per call).</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class StandardClassFactoryAttribute
        Inherits Attribute
    End Class

End Namespace
