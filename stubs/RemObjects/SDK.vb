' Stands in for RemObjects SDK here: messages that stream named, typed values (strings, numbers,
' dates, Binary, complex types and arrays) into a binary body of this stand-in's own layout, and a
' client channel that POSTs that body over HTTP to its TargetUrl and reads the answer back into the
' message (a server error comes back as an exception). Only the members the programs call.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Threading.Tasks

Namespace RemObjects.SDK

    Public Enum StreamingFormat
        [Default] = 0
        AnsiString = 1
        WideString = 2
        Utf8String = 3
    End Enum

    Public Enum ParameterDirection
        [In]
        Result
    End Enum

#Region " Attributes and marker interfaces "

    <AttributeUsage(AttributeTargets.Class)>
    Public Class RemotableAttribute
        Inherits Attribute
        Public Property ActivatorClass As Type
    End Class

    <AttributeUsage(AttributeTargets.Property)>
    Public Class StreamAsAttribute
        Inherits Attribute
        Public Sub New(aFormat As StreamingFormat)
            Format = aFormat
        End Sub
        Public ReadOnly Property Format As StreamingFormat
    End Class

    <AttributeUsage(AttributeTargets.Interface)>
    Public Class EventSinkAttribute
        Inherits Attribute
        Public Property Name As String
        Public Property InvokerClass As Type
    End Class

    Public Interface ITypeActivator
        Function CreateInstance() As Object
    End Interface

    Public Interface IROService
    End Interface

    Public Interface IROService_Async
    End Interface

    Public Interface IROEventSink
    End Interface

    Public Interface IROEventSinkHandlers
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(aIndex As Integer) As Object
    End Interface

    Public Class EventSinkInvoker
    End Class

#End Region

#Region " Serializer "

    ''' <summary>
    ''' Writes and reads named values in order. Each value is its name, a presence flag and the
    ''' value itself; a complex type streams its own fields, an array its length and items.
    ''' </summary>
    Public Class Serializer
        Private ReadOnly FWriter As BinaryWriter
        Private ReadOnly FReader As BinaryReader

        Public Sub New(aStream As Stream)
            FWriter = New BinaryWriter(aStream, Text.Encoding.UTF8)
            FReader = New BinaryReader(aStream, Text.Encoding.UTF8)
        End Sub

        Public ReadOnly Property RecordStrictOrder As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub WriteAnsiString(aName As String, aValue As String)
            Write(aName, aValue, GetType(String), StreamingFormat.AnsiString)
        End Sub

        Public Sub WriteInt32(aName As String, aValue As Integer)
            Write(aName, aValue, GetType(Integer), StreamingFormat.Default)
        End Sub

        Public Sub WriteBoolean(aName As String, aValue As Boolean)
            Write(aName, aValue, GetType(Boolean), StreamingFormat.Default)
        End Sub

        Public Sub WriteDateTime(aName As String, aValue As DateTime)
            Write(aName, aValue, GetType(DateTime), StreamingFormat.Default)
        End Sub

        Public Function ReadAnsiString(aName As String) As String
            Return DirectCast(Read(aName, GetType(String), StreamingFormat.AnsiString), String)
        End Function

        Public Function ReadBoolean(aName As String) As Boolean
            Return CBool(Read(aName, GetType(Boolean), StreamingFormat.Default))
        End Function

        Public Function ReadDateTime(aName As String) As DateTime
            Return CDate(Read(aName, GetType(DateTime), StreamingFormat.Default))
        End Function

        Public Function ReadInt32(aName As String) As Integer
            Return CInt(Read(aName, GetType(Integer), StreamingFormat.Default))
        End Function

        ''' <summary>
        ''' The aFormat argument is ignored here, so AnsiString, WideString and Utf8String values
        ''' all go out in the same UTF-8, length-prefixed form; RemObjects SDK streams each of these
        ''' string formats in its own encoding.
        ''' </summary>
        Public Sub Write(aName As String, aValue As Object, aType As Type, aFormat As StreamingFormat)
            FWriter.Write(aName)
            WriteValue(aValue, aType)
        End Sub

        Public Function Read(aName As String, aType As Type, aFormat As StreamingFormat) As Object
            Dim lName As String = FReader.ReadString()
            If lName <> aName Then
                Throw New InvalidDataException(String.Format("Expected value ""{0}"" in the message, found ""{1}"".", aName, lName))
            End If
            Return ReadValue(aType)
        End Function

        Private Sub WriteValue(aValue As Object, aType As Type)
            FWriter.Write(aValue IsNot Nothing)
            If aValue Is Nothing Then Return
            If aType.IsArray Then
                Dim lArray As Array = DirectCast(aValue, Array)
                FWriter.Write(lArray.Length)
                For Each lItem As Object In lArray
                    WriteValue(lItem, aType.GetElementType())
                Next
            ElseIf GetType(Types.ComplexType).IsAssignableFrom(aType) Then
                DirectCast(aValue, Types.ComplexType).WriteComplex(Me)
            ElseIf GetType(MemoryStream).IsAssignableFrom(aType) Then
                Dim lBytes As Byte() = DirectCast(aValue, MemoryStream).ToArray()
                FWriter.Write(lBytes.Length)
                FWriter.Write(lBytes)
            ElseIf GetType(Xml.XmlNode).IsAssignableFrom(aType) Then
                FWriter.Write(DirectCast(aValue, Xml.XmlNode).OuterXml)
            Else
                Select Case Type.GetTypeCode(aType)
                    Case TypeCode.String : FWriter.Write(CStr(aValue))
                    Case TypeCode.Int32 : FWriter.Write(CInt(aValue))
                    Case TypeCode.Boolean : FWriter.Write(CBool(aValue))
                    Case TypeCode.Decimal : FWriter.Write(CDec(aValue))
                    Case TypeCode.Double : FWriter.Write(CDbl(aValue))
                    Case TypeCode.DateTime : FWriter.Write(CDate(aValue).ToBinary())
                    Case Else : Throw New NotSupportedException("Cannot stream a value of type " & aType.FullName)
                End Select
            End If
        End Sub

        Private Function ReadValue(aType As Type) As Object
            If Not FReader.ReadBoolean() Then Return Nothing
            If aType.IsArray Then
                Dim lArray As Array = Array.CreateInstance(aType.GetElementType(), FReader.ReadInt32())
                For i As Integer = 0 To lArray.Length - 1
                    lArray.SetValue(ReadValue(aType.GetElementType()), i)
                Next
                Return lArray
            ElseIf GetType(Types.ComplexType).IsAssignableFrom(aType) Then
                Dim lValue As Types.ComplexType = DirectCast(Activator.CreateInstance(aType), Types.ComplexType)
                lValue.ReadComplex(Me)
                Return lValue
            ElseIf GetType(MemoryStream).IsAssignableFrom(aType) Then
                Return New Types.Binary(FReader.ReadBytes(FReader.ReadInt32()))
            ElseIf GetType(Xml.XmlNode).IsAssignableFrom(aType) Then
                Dim lDocument As New Xml.XmlDocument()
                lDocument.LoadXml(FReader.ReadString())
                Return lDocument.DocumentElement
            End If
            Select Case Type.GetTypeCode(aType)
                Case TypeCode.String : Return FReader.ReadString()
                Case TypeCode.Int32 : Return FReader.ReadInt32()
                Case TypeCode.Boolean : Return FReader.ReadBoolean()
                Case TypeCode.Decimal : Return FReader.ReadDecimal()
                Case TypeCode.Double : Return FReader.ReadDouble()
                Case TypeCode.DateTime : Return DateTime.FromBinary(FReader.ReadInt64())
                Case Else : Throw New NotSupportedException("Cannot stream a value of type " & aType.FullName)
            End Select
        End Function
    End Class

#End Region

#Region " Messages "

    Public Interface IMessage
        Sub InitializeRequestMessage(aChannel As IChannel, aLibraryName As String, aInterfaceName As String, aMessageName As String)
        Sub InitializeResponseMessage(aChannelInfo As Server.IServerChannelInfo, aLibraryName As String, aInterfaceName As String, aMessageName As String)
        Sub FinalizeMessage()
        Sub WriteAnsiString(aName As String, aValue As String)
        Sub WriteWideString(aName As String, aValue As String)
        Sub WriteUtf8String(aName As String, aValue As String)
        Sub WriteInt32(aName As String, aValue As Integer)
        Sub WriteBoolean(aName As String, aValue As Boolean)
        Sub WriteDateTime(aName As String, aValue As DateTime)
        Sub WriteDecimal(aName As String, aValue As Decimal)
        Sub Write(aName As String, aValue As Object, aType As Type, aFormat As StreamingFormat)
        Function ReadAnsiString(aName As String) As String
        Function ReadWideString(aName As String) As String
        Function ReadUtf8String(aName As String) As String
        Function ReadInt32(aName As String) As Integer
        Function ReadBoolean(aName As String) As Boolean
        Function ReadDateTime(aName As String) As DateTime
        Function ReadXml(aName As String) As Xml.XmlNode
        Function Read(aName As String, aType As Type, aFormat As StreamingFormat) As Object
    End Interface

    ''' <summary>
    ''' A message body is: kind (request, response or error), client ID, interface name, message
    ''' name, then the streamed values. Request and reply use the same object: Dispatch replaces
    ''' the request with the reply.
    ''' </summary>
    Public MustInherit Class Message
        Inherits Component
        Implements IMessage

        Friend Const KindRequest As Byte = 0
        Friend Const KindResponse As Byte = 1
        Friend Const KindError As Byte = 2

        Private FBody As New MemoryStream()
        Private FSerializer As New Serializer(FBody)

        Public Property ClientID As Guid = Guid.NewGuid()
        Public Property InterfaceName As String
        Public Property MessageName As String
        Public Property ContentType As String = "application/octet-stream"
        Public Property SerializerInstance As Serializer
        Public Property MaxMessageSize As Integer = Integer.MaxValue
        Public Property MaxDecompressedMessageSize As Integer = Integer.MaxValue
        Public Property EnforceMaxMessageSize As Boolean = True
        Public Property UseCompression As Boolean

        Protected MustOverride Function CreateCopy() As Message

        ''' <summary>A fresh message with the same settings and client ID, for one call.</summary>
        Friend Function Clone() As Message
            Dim lCopy As Message = CreateCopy()
            lCopy.ClientID = ClientID
            lCopy.ContentType = ContentType
            lCopy.MaxMessageSize = MaxMessageSize
            lCopy.MaxDecompressedMessageSize = MaxDecompressedMessageSize
            lCopy.EnforceMaxMessageSize = EnforceMaxMessageSize
            lCopy.UseCompression = UseCompression
            Return lCopy
        End Function

        Private Sub StartBody(aKind As Byte, aInterfaceName As String, aMessageName As String)
            FBody = New MemoryStream()
            FSerializer = New Serializer(FBody)
            InterfaceName = aInterfaceName
            MessageName = aMessageName
            Dim lWriter As New BinaryWriter(FBody, Text.Encoding.UTF8)
            lWriter.Write(aKind)
            lWriter.Write(ClientID.ToString())
            lWriter.Write(If(aInterfaceName, ""))
            lWriter.Write(If(aMessageName, ""))
        End Sub

        Public Sub InitializeRequestMessage(aChannel As IChannel, aLibraryName As String, aInterfaceName As String, aMessageName As String) Implements IMessage.InitializeRequestMessage
            StartBody(KindRequest, aInterfaceName, aMessageName)
        End Sub

        Public Sub InitializeResponseMessage(aChannelInfo As Server.IServerChannelInfo, aLibraryName As String, aInterfaceName As String, aMessageName As String) Implements IMessage.InitializeResponseMessage
            StartBody(KindResponse, aInterfaceName, aMessageName)
        End Sub

        Friend Sub WriteError(aError As Exception)
            StartBody(KindError, InterfaceName, MessageName)
            FSerializer.Write("Message", aError.Message, GetType(String), StreamingFormat.Default)
        End Sub

        Public Sub FinalizeMessage() Implements IMessage.FinalizeMessage
            FBody.Flush()
        End Sub

        ''' <summary>The finished body as sent on the wire (first byte: 1 when compressed).</summary>
        Friend Function GetBytes() As Byte()
            Dim lBody As Byte() = FBody.ToArray()
            Using lOut As New MemoryStream()
                lOut.WriteByte(If(UseCompression, CByte(1), CByte(0)))
                If UseCompression Then
                    Using lZip As New DeflateStream(lOut, CompressionMode.Compress, True)
                        lZip.Write(lBody, 0, lBody.Length)
                    End Using
                Else
                    lOut.Write(lBody, 0, lBody.Length)
                End If
                If EnforceMaxMessageSize AndAlso lOut.Length > MaxMessageSize Then
                    Throw New InvalidOperationException("Message exceeds the maximum message size.")
                End If
                Return lOut.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Takes a body received from the other side and leaves the reader at its first value. An
        ''' error body is raised here as an exception.
        ''' </summary>
        Friend Sub LoadBytes(aBytes As Byte())
            Dim lCompressed As Boolean = aBytes.Length > 0 AndAlso aBytes(0) = 1
            UseCompression = lCompressed
            FBody = New MemoryStream()
            Using lIn As New MemoryStream(aBytes, 1, aBytes.Length - 1)
                If lCompressed Then
                    Using lZip As New DeflateStream(lIn, CompressionMode.Decompress)
                        lZip.CopyTo(FBody)
                    End Using
                Else
                    lIn.CopyTo(FBody)
                End If
            End Using
            If EnforceMaxMessageSize AndAlso FBody.Length > MaxDecompressedMessageSize Then
                Throw New InvalidOperationException("Message exceeds the maximum decompressed message size.")
            End If
            FBody.Position = 0
            FSerializer = New Serializer(FBody)
            Dim lReader As New BinaryReader(FBody, Text.Encoding.UTF8)
            Dim lKind As Byte = lReader.ReadByte()
            ClientID = New Guid(lReader.ReadString())
            InterfaceName = lReader.ReadString()
            MessageName = lReader.ReadString()
            If lKind = KindError Then
                ' Only the exception's message text travels in an error body, so in this stub
                ' every server error reaches the client as a plain Exception; RemObjects SDK also
                ' streams the exception's class name and raises a matching exception type on the
                ' client.
                Throw New Exception(CStr(FSerializer.Read("Message", GetType(String), StreamingFormat.Default)))
            End If
        End Sub

        Public Sub WriteAnsiString(aName As String, aValue As String) Implements IMessage.WriteAnsiString
            FSerializer.Write(aName, aValue, GetType(String), StreamingFormat.AnsiString)
        End Sub

        Public Sub WriteWideString(aName As String, aValue As String) Implements IMessage.WriteWideString
            FSerializer.Write(aName, aValue, GetType(String), StreamingFormat.WideString)
        End Sub

        Public Sub WriteUtf8String(aName As String, aValue As String) Implements IMessage.WriteUtf8String
            FSerializer.Write(aName, aValue, GetType(String), StreamingFormat.Utf8String)
        End Sub

        Public Sub WriteInt32(aName As String, aValue As Integer) Implements IMessage.WriteInt32
            FSerializer.Write(aName, aValue, GetType(Integer), StreamingFormat.Default)
        End Sub

        Public Sub WriteBoolean(aName As String, aValue As Boolean) Implements IMessage.WriteBoolean
            FSerializer.Write(aName, aValue, GetType(Boolean), StreamingFormat.Default)
        End Sub

        Public Sub WriteDateTime(aName As String, aValue As DateTime) Implements IMessage.WriteDateTime
            FSerializer.Write(aName, aValue, GetType(DateTime), StreamingFormat.Default)
        End Sub

        Public Sub WriteDecimal(aName As String, aValue As Decimal) Implements IMessage.WriteDecimal
            FSerializer.Write(aName, aValue, GetType(Decimal), StreamingFormat.Default)
        End Sub

        Public Sub Write(aName As String, aValue As Object, aType As Type, aFormat As StreamingFormat) Implements IMessage.Write
            FSerializer.Write(aName, aValue, aType, aFormat)
        End Sub

        Public Function ReadAnsiString(aName As String) As String Implements IMessage.ReadAnsiString
            Return DirectCast(FSerializer.Read(aName, GetType(String), StreamingFormat.AnsiString), String)
        End Function

        Public Function ReadWideString(aName As String) As String Implements IMessage.ReadWideString
            Return DirectCast(FSerializer.Read(aName, GetType(String), StreamingFormat.WideString), String)
        End Function

        Public Function ReadUtf8String(aName As String) As String Implements IMessage.ReadUtf8String
            Return DirectCast(FSerializer.Read(aName, GetType(String), StreamingFormat.Utf8String), String)
        End Function

        Public Function ReadInt32(aName As String) As Integer Implements IMessage.ReadInt32
            Return CInt(FSerializer.Read(aName, GetType(Integer), StreamingFormat.Default))
        End Function

        Public Function ReadBoolean(aName As String) As Boolean Implements IMessage.ReadBoolean
            Return CBool(FSerializer.Read(aName, GetType(Boolean), StreamingFormat.Default))
        End Function

        Public Function ReadDateTime(aName As String) As DateTime Implements IMessage.ReadDateTime
            Return CDate(FSerializer.Read(aName, GetType(DateTime), StreamingFormat.Default))
        End Function

        Public Function ReadXml(aName As String) As Xml.XmlNode Implements IMessage.ReadXml
            Return DirectCast(FSerializer.Read(aName, GetType(Xml.XmlNode), StreamingFormat.Default), Xml.XmlNode)
        End Function

        Public Function Read(aName As String, aType As Type, aFormat As StreamingFormat) As Object Implements IMessage.Read
            Return FSerializer.Read(aName, aType, aFormat)
        End Function
    End Class

    Public Class BinMessage
        Inherits Message

        Protected Overrides Function CreateCopy() As Message
            Return New BinMessage()
        End Function
    End Class

#End Region

#Region " Client channels "

    Public Interface IClientAsyncResult
        Inherits IAsyncResult
        ReadOnly Property Message As IMessage
    End Interface

    Public Interface IChannel
    End Interface

    Public Interface IClientChannel
        Inherits IChannel
        Sub Dispatch(aMessage As IMessage)
        Function AsyncDispatch(aMessage As IMessage, aCallback As AsyncCallback, aUserData As Object) As IClientAsyncResult
    End Interface

    ''' <summary>TLS is taken from the https scheme of the URL; these only record the setting.</summary>
    Public Class SslOptions
        Public Property Certificate As System.Security.Cryptography.X509Certificates.X509Certificate2
        Public Property Enabled As Boolean
        Public Property UseTls As Boolean
    End Class

    Public MustInherit Class ClientChannel
        Inherits Component
        Implements IClientChannel

        Public Property TargetUrl As String

        Public MustOverride Sub Dispatch(aMessage As IMessage) Implements IClientChannel.Dispatch

        ''' <summary>Runs Dispatch on a worker; the result's Message waits for it and raises its error.</summary>
        Public Function AsyncDispatch(aMessage As IMessage, aCallback As AsyncCallback, aUserData As Object) As IClientAsyncResult Implements IClientChannel.AsyncDispatch
            Dim lTask As Task = Task.Factory.StartNew(Sub(aState) Dispatch(aMessage), aUserData)
            Dim lResult As New ClientAsyncResult(lTask, aMessage)
            If aCallback IsNot Nothing Then
                lTask.ContinueWith(Sub(t) aCallback(lResult))
            End If
            Return lResult
        End Function

        Private Class ClientAsyncResult
            Implements IClientAsyncResult

            Private ReadOnly FTask As Task
            Private ReadOnly FMessage As IMessage

            Public Sub New(aTask As Task, aMessage As IMessage)
                FTask = aTask
                FMessage = aMessage
            End Sub

            Public ReadOnly Property Message As IMessage Implements IClientAsyncResult.Message
                Get
                    Try
                        FTask.Wait()
                    Catch ex As AggregateException
                        Throw ex.InnerException
                    End Try
                    Return FMessage
                End Get
            End Property

            Public ReadOnly Property IsCompleted As Boolean Implements IAsyncResult.IsCompleted
                Get
                    Return FTask.IsCompleted
                End Get
            End Property

            Public ReadOnly Property AsyncWaitHandle As Threading.WaitHandle Implements IAsyncResult.AsyncWaitHandle
                Get
                    Return DirectCast(FTask, IAsyncResult).AsyncWaitHandle
                End Get
            End Property

            Public ReadOnly Property AsyncState As Object Implements IAsyncResult.AsyncState
                Get
                    Return FTask.AsyncState
                End Get
            End Property

            Public ReadOnly Property CompletedSynchronously As Boolean Implements IAsyncResult.CompletedSynchronously
                Get
                    Return False
                End Get
            End Property
        End Class
    End Class

    ''' <summary>POSTs the message body to TargetUrl and loads the reply into the same message.</summary>
    Public Class IpHttpClientChannel
        Inherits ClientChannel

        Public Property UserName As String
        Public Property Password As String
        Public Property UseConnectionPooling As Boolean
        Public Property KeepAlive As Boolean
        Public Property TimeoutEnabled As Boolean
        ''' <summary>Seconds.</summary>
        Public Property Timeout As Integer = 100
        Public ReadOnly Property SslOptions As New SslOptions()

        Public Overrides Sub Dispatch(aMessage As IMessage)
            Dim lMessage As Message = DirectCast(aMessage, Message)
            Dim lBody As Byte() = lMessage.GetBytes()
            Dim lRequest As HttpWebRequest = DirectCast(WebRequest.Create(TargetUrl), HttpWebRequest)
            lRequest.Method = "POST"
            lRequest.ContentType = lMessage.ContentType
            lRequest.KeepAlive = KeepAlive
            If TimeoutEnabled Then
                lRequest.Timeout = Timeout * 1000
                lRequest.ReadWriteTimeout = Timeout * 1000
            End If
            If Not String.IsNullOrEmpty(UserName) Then
                lRequest.Credentials = New NetworkCredential(UserName, Password)
            End If
            lRequest.ContentLength = lBody.Length
            Using lStream As Stream = lRequest.GetRequestStream()
                lStream.Write(lBody, 0, lBody.Length)
            End Using
            Dim lResponse As HttpWebResponse
            Try
                lResponse = DirectCast(lRequest.GetResponse(), HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing AndAlso ex.Response.ContentType = lMessage.ContentType
                lResponse = DirectCast(ex.Response, HttpWebResponse)
            End Try
            Using lResponse
                Using lIn As Stream = lResponse.GetResponseStream(), lCopy As New MemoryStream()
                    lIn.CopyTo(lCopy)
                    lMessage.LoadBytes(lCopy.ToArray())
                End Using
            End Using
        End Sub
    End Class

#End Region

#Region " Remote service and proxies "

    Public Interface IRemoteService
        ReadOnly Property Message As IMessage
        ReadOnly Property Channel As IClientChannel
        ReadOnly Property ServiceName As String
    End Interface

    Public Class RemoteService
        Inherits Component
        Implements IRemoteService

        Public Sub New()
        End Sub

        Public Sub New(aContainer As IContainer)
            aContainer.Add(Me)
        End Sub

        Public Property Message As IMessage
        Public Property Channel As IClientChannel
        Public Property ServiceName As String

        Private ReadOnly Property IRemoteService_Message As IMessage Implements IRemoteService.Message
            Get
                Return Message
            End Get
        End Property

        Private ReadOnly Property IRemoteService_Channel As IClientChannel Implements IRemoteService.Channel
            Get
                Return Channel
            End Get
        End Property

        Private ReadOnly Property IRemoteService_ServiceName As String Implements IRemoteService.ServiceName
            Get
                Return ServiceName
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Base of the generated proxies. Each call takes its own copy of the message (same client ID),
    ''' so calls on one proxy may run side by side.
    ''' </summary>
    Public MustInherit Class Proxy
        Private ReadOnly FMessage As IMessage
        Private ReadOnly FClientChannel As IClientChannel
        Private ReadOnly FInterfaceName As String

        Public Sub New(aMessage As IMessage, aClientChannel As IClientChannel)
            Me.New(aMessage, aClientChannel, Nothing)
        End Sub

        Public Sub New(aMessage As IMessage, aClientChannel As IClientChannel, aInterfaceName As String)
            FMessage = aMessage
            FClientChannel = aClientChannel
            FInterfaceName = aInterfaceName
        End Sub

        Public Sub New(aRemoteService As IRemoteService)
            Me.New(aRemoteService.Message, aRemoteService.Channel, aRemoteService.ServiceName)
        End Sub

        Public Sub New(aRemoteService As IRemoteService, aInterfaceName As String)
            Me.New(aRemoteService.Message, aRemoteService.Channel, aInterfaceName)
        End Sub

        Public Sub New(aUri As Uri)
            Me.New(aUri.ToString())
        End Sub

        Public Sub New(aUrl As String)
            Me.New(New BinMessage(), New IpHttpClientChannel() With {.TargetUrl = aUrl}, Nothing)
        End Sub

        Public MustOverride ReadOnly Property InterfaceName As String

        Public ReadOnly Property ActiveInterfaceName As String
            Get
                Return If(String.IsNullOrEmpty(FInterfaceName), InterfaceName, FInterfaceName)
            End Get
        End Property

        Public ReadOnly Property ClientChannel As IClientChannel
            Get
                Return FClientChannel
            End Get
        End Property

        Protected Function ___GetMessage() As IMessage
            Return DirectCast(FMessage, Message).Clone()
        End Function

        Protected Sub ___ClearMessage(aMessage As IMessage)
            DirectCast(aMessage, Message).Dispose()
        End Sub
    End Class

    Public MustInherit Class AsyncProxy
        Inherits Proxy

        Public Sub New(aMessage As IMessage, aClientChannel As IClientChannel)
            MyBase.New(aMessage, aClientChannel)
        End Sub

        Public Sub New(aMessage As IMessage, aClientChannel As IClientChannel, aInterfaceName As String)
            MyBase.New(aMessage, aClientChannel, aInterfaceName)
        End Sub

        Public Sub New(aRemoteService As IRemoteService)
            MyBase.New(aRemoteService)
        End Sub

        Public Sub New(aRemoteService As IRemoteService, aInterfaceName As String)
            MyBase.New(aRemoteService, aInterfaceName)
        End Sub

        Public Sub New(aUri As Uri)
            MyBase.New(aUri)
        End Sub

        Public Sub New(aUrl As String)
            MyBase.New(aUrl)
        End Sub
    End Class

#End Region

    ''' <summary>Disposes what was added to it when it is disposed.</summary>
    Public Class ObjectDisposer
        Implements IDisposable

        Private ReadOnly FItems As List(Of Object)

        Public Sub New(aCapacity As Integer)
            FItems = New List(Of Object)(aCapacity)
        End Sub

        Public Sub Add(aItem As Object)
            FItems.Add(aItem)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each lItem As Object In FItems
                If TypeOf lItem Is IDisposable Then DirectCast(lItem, IDisposable).Dispose()
            Next
            FItems.Clear()
        End Sub
    End Class

End Namespace

Namespace RemObjects.SDK.Helpers

    Public Class StreamHelpers
        Public Shared Sub CopyStreamToStream(aSource As Stream, aTarget As Stream)
            aSource.CopyTo(aTarget)
        End Sub
    End Class

End Namespace

Namespace RemObjects.SDK.Types

    ''' <summary>Binary data passed by value: a memory stream.</summary>
    Public Class Binary
        Inherits MemoryStream

        Public Sub New()
        End Sub

        Public Sub New(aBytes As Byte())
            MyBase.New()
            MyBase.Write(aBytes, 0, aBytes.Length)
            Position = 0
        End Sub

        Public Overloads Sub Write(aBuffer As Byte(), aCount As Integer)
            MyBase.Write(aBuffer, 0, aCount)
        End Sub

        Public Overloads Function Read(aBuffer As Byte(), aCount As Integer) As Integer
            Return MyBase.Read(aBuffer, 0, aCount)
        End Function

        Public Sub SaveToStream(aStream As Stream)
            WriteTo(aStream)
        End Sub
    End Class

    ''' <summary>Base of the generated structs; each streams its own fields in a fixed order.</summary>
    Public MustInherit Class ComplexType
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub TriggerPropertyChanged(aPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(aPropertyName))
        End Sub

        Public MustOverride Sub ReadComplex(aSerializer As Serializer)
        Public MustOverride Sub WriteComplex(aSerializer As Serializer)
    End Class

End Namespace
