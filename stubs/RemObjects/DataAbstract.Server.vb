' Stands in for RemObjects Data Abstract's server side here: the Data Abstract service base (its
' switches, its SQL Server connection taken from the connection manager, transactions and events),
' the connection manager that loads the program's .daConnections file, the multi-database login
' service (server, invoker and proxies) with its user info, and the proxy bases of the generated
' services. Only the members the programs call.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports RemObjects.SDK
Imports RemObjects.SDK.Server

Namespace RemObjects.DataAbstract.Server

#Region " Connections "

    Public Class ConnectionDefinition
        Inherits Common.Collections.NamedObject

        Public Property ConnectionString As String
        Public Property [Default] As Boolean
    End Class

    Public Class ConnectionDefinitionCollection
        Inherits List(Of ConnectionDefinition)

        Public Function FindItem(aName As String) As ConnectionDefinition
            Return Find(Function(d) String.Equals(d.Name, aName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetNames() As String()
            Return ConvertAll(Function(d) d.Name).ToArray()
        End Function

        Public ReadOnly Property DefaultItem As ConnectionDefinition
            Get
                Return If(Find(Function(d) d.Default), If(Count > 0, Item(0), Nothing))
            End Get
        End Property
    End Class

    ''' <summary>An open SQL Server connection and the transaction running on it.</summary>
    Public Class BaseConnection
        Implements IDisposable

        Private ReadOnly FConnection As SqlConnection
        Private FTransaction As SqlTransaction

        Public Sub New(aConnection As SqlConnection)
            FConnection = aConnection
        End Sub

        Public ReadOnly Property InTransaction As Boolean
            Get
                Return FTransaction IsNot Nothing
            End Get
        End Property

        Public Function NewCommand(aText As String, aType As CommandType) As IDbCommand
            Return New SqlCommand(aText, FConnection, FTransaction) With {.CommandType = aType}
        End Function

        Friend Sub BeginTransaction()
            FTransaction = FConnection.BeginTransaction()
        End Sub

        Friend Sub EndTransaction(aCommit As Boolean)
            If aCommit Then FTransaction.Commit() Else FTransaction.Rollback()
            FTransaction = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            FConnection.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Reads the connection definitions from the program's .daConnections file (Connections /
    ''' Definitions / Definition with Name, ConnectionString, Default) and opens SQL Server
    ''' connections from them.
    ''' </summary>
    Public Class ConnectionManager
        Inherits Component

        Public Sub New()
            Engine.ConnectionManager = Me
        End Sub

        Public Sub New(aContainer As IContainer)
            Me.New()
            aContainer.Add(Me)
        End Sub

        Public ReadOnly Property ConnectionDefinitions As New ConnectionDefinitionCollection()

        Public Sub Load()
            Dim lName As String = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetCallingAssembly()).GetName().Name & ".daConnections"
            Dim lDocument As New XmlDocument()
            lDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, lName))
            ConnectionDefinitions.Clear()
            For Each lNode As XmlNode In lDocument.GetElementsByTagName("Definition")
                ConnectionDefinitions.Add(New ConnectionDefinition With {
                    .Name = lNode("Name")?.InnerText,
                    .ConnectionString = lNode("ConnectionString")?.InnerText,
                    .Default = String.Equals(lNode("Default")?.InnerText, "True", StringComparison.OrdinalIgnoreCase)})
            Next
        End Sub

        ''' <summary>
        ''' Opens the named connection (the default one when no name is given). A Data Abstract
        ''' connection string starts with its driver ("MSSQL.NET?"), which is cut off here.
        ''' </summary>
        Public Function AcquireConnection(aName As String, aSpawnNew As Boolean) As BaseConnection
            Dim lDefinition As ConnectionDefinition = If(String.IsNullOrEmpty(aName), ConnectionDefinitions.DefaultItem, ConnectionDefinitions.FindItem(aName))
            If lDefinition Is Nothing Then
                Throw New DAException(String.Format("Connection ""{0}"" is not defined.", aName))
            End If
            ' Whatever driver prefix comes before the "?" is dropped, and the rest is always
            ' opened as a SQL Server connection. Data Abstract instead loads the driver that the
            ' prefix names.
            Dim lText As String = lDefinition.ConnectionString.Substring(lDefinition.ConnectionString.IndexOf("?"c) + 1)
            Dim lConnection As New SqlConnection(lText.Replace("UserID=", "User ID="))
            ' Each call opens a new SqlConnection, and aSpawnNew is ignored. Data Abstract's
            ' connection manager can hand out pooled connections when aSpawnNew is False.
            lConnection.Open()
            Return New BaseConnection(lConnection)
        End Function
    End Class

    ''' <summary>
    ''' Data Abstract's driver configuration. The only driver here is System.Data.SqlClient, which
    ''' needs no loading; the connections themselves are loaded by ConnectionManager.Load.
    ''' </summary>
    Public NotInheritable Class Configuration
        Public Shared Sub Load()
        End Sub
    End Class

    Public NotInheritable Class Engine
        Private Shared FConnectionManager As ConnectionManager

        Public Shared Property ConnectionManager As ConnectionManager
            Get
                If FConnectionManager Is Nothing Then FConnectionManager = New ConnectionManager()
                Return FConnectionManager
            End Get
            Set(aValue As ConnectionManager)
                FConnectionManager = aValue
            End Set
        End Property
    End Class

#End Region

#Region " Data Abstract service "

    Public Interface IDataAbstractService
        Inherits IROService
    End Interface

    Public Interface IDataAbstractService_Async
        Inherits IROService_Async
    End Interface

    Public Class BeforeAcquireConnectionEventArgs
        Inherits EventArgs

        Public Property ConnectionName As String
    End Class

    Public Class DataAbstractServiceSQLValidationEventArgs
        Inherits EventArgs

        Public Sub New(aService As DataAbstractService, aConnection As BaseConnection, aSQL As String, aParameterNames As String(), aParameterValues As Object(), aIsSelect As Boolean)
            SQL = aSQL
            IsSelect = aIsSelect
        End Sub

        Public ReadOnly Property SQL As String
        Public ReadOnly Property IsSelect As Boolean
    End Class

    Public Class DataAbstractServiceGetDataEventArgs
        Inherits EventArgs

        Public Sub New(aService As DataAbstractService, aTableNames As String(), aRequestInfo As Object)
        End Sub
    End Class

    Public Class DataAbstractServiceExecuteCommandEventArgs
        Inherits EventArgs

        Public Sub New(aService As DataAbstractService, aCommandName As String, aParameterNames As String(), aParameterValues As Object())
        End Sub
    End Class

    ''' <summary>
    ''' Base of the Data Abstract services. With AcquireConnection set, the connection is taken
    ''' from the connection manager when the service first uses it (BeforeAcquireConnection may
    ''' name it) and released when the call ends.
    ''' </summary>
    Public Class DataAbstractService
        Inherits Service
        Implements IDataAbstractService

        Private FConnection As BaseConnection

        ''' <summary>
        ''' These switches are only stored here, and nothing in this stub reads them. In Data
        ''' Abstract, a switch that is off makes the service refuse the matching kind of request,
        ''' such as updates, direct SQL or schema access.
        ''' </summary>
        Public Property AcquireConnection As Boolean
        Public Property AllowDataAccess As Boolean = True
        Public Property AllowExecuteCommands As Boolean
        Public Property AllowExecuteSQL As Boolean
        Public Property AllowDynamicSelect As Boolean
        Public Property AllowDynamicWhere As Boolean
        Public Property AllowHttpSchemaAccess As Boolean
        Public Property AllowSchemaAccess As Boolean
        Public Property AllowUpdates As Boolean
        Public Property ServiceDataStreamer As DataStreamer
        Public Property ServiceSchemaName As String

        Public Event BeforeAcquireConnection(aSender As DataAbstractService, e As BeforeAcquireConnectionEventArgs)
        Public Event ValidateDirectSQLAccess(aSender As DataAbstractService, e As DataAbstractServiceSQLValidationEventArgs)
        Public Event BeforeGetData(aSender As DataAbstractService, e As DataAbstractServiceGetDataEventArgs)
        Public Event AfterGetData(aSender As DataAbstractService, e As DataAbstractServiceGetDataEventArgs)
        Public Event BeforeExecuteCommand(aSender As DataAbstractService, e As DataAbstractServiceExecuteCommandEventArgs)
        Public Event AfterExecuteCommand(aSender As DataAbstractService, e As DataAbstractServiceExecuteCommandEventArgs)

        Public Property Connection As BaseConnection
            Get
                If FConnection Is Nothing AndAlso AcquireConnection Then
                    Dim e As New BeforeAcquireConnectionEventArgs()
                    RaiseEvent BeforeAcquireConnection(Me, e)
                    FConnection = Engine.ConnectionManager.AcquireConnection(e.ConnectionName, False)
                End If
                Return FConnection
            End Get
            Set(aValue As BaseConnection)
                FConnection = aValue
            End Set
        End Property

        Protected Friend Overrides Sub Deactivate()
            ' The acquired connection is disposed outright. Data Abstract's service instead
            ' releases it back to the connection manager, which may keep it for reuse.
            If FConnection IsNot Nothing Then
                FConnection.Dispose()
                FConnection = Nothing
            End If
            MyBase.Deactivate()
        End Sub

        Protected Sub TriggerValidateDirectSQLAccess(e As DataAbstractServiceSQLValidationEventArgs)
            RaiseEvent ValidateDirectSQLAccess(Me, e)
        End Sub

        Protected Sub TriggerBeforeGetData(e As DataAbstractServiceGetDataEventArgs)
            RaiseEvent BeforeGetData(Me, e)
        End Sub

        Protected Sub TriggerAfterGetData(e As DataAbstractServiceGetDataEventArgs)
            RaiseEvent AfterGetData(Me, e)
        End Sub

        Protected Sub TriggerBeforeExecuteCommand(e As DataAbstractServiceExecuteCommandEventArgs)
            RaiseEvent BeforeExecuteCommand(Me, e)
        End Sub

        Protected Sub TriggerAfterExecuteCommand(e As DataAbstractServiceExecuteCommandEventArgs)
            RaiseEvent AfterExecuteCommand(Me, e)
        End Sub

        Protected Sub BeginTransaction(aConnection As BaseConnection)
            aConnection.BeginTransaction()
        End Sub

        Protected Sub CommitTransaction(aConnection As BaseConnection)
            aConnection.EndTransaction(True)
        End Sub

        Protected Sub RollbackTransaction(aConnection As BaseConnection)
            aConnection.EndTransaction(False)
        End Sub
    End Class

    Public Class DataAbstractService_Invoker
    End Class

    Public MustInherit Class DataAbstractService_Proxy
        Inherits Proxy
        Implements IDataAbstractService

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

    Public MustInherit Class DataAbstractService_AsyncProxy
        Inherits AsyncProxy
        Implements IDataAbstractService_Async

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

#Region " Login service "

    ''' <summary>The logged-in user, returned by Login.</summary>
    Public Class UserInfo
        Inherits Types.ComplexType

        Public Property UserID As String
        Public Property SessionID As String

        ''' <summary>
        ''' Only UserID and SessionID are streamed here. Data Abstract's UserInfo also carries
        ''' privileges, attributes and user data.
        ''' </summary>
        Public Overrides Sub ReadComplex(aSerializer As Serializer)
            UserID = aSerializer.ReadAnsiString("UserID")
            SessionID = aSerializer.ReadAnsiString("SessionID")
        End Sub

        Public Overrides Sub WriteComplex(aSerializer As Serializer)
            aSerializer.WriteAnsiString("UserID", UserID)
            aSerializer.WriteAnsiString("SessionID", SessionID)
        End Sub
    End Class

    Public Class MultiDbLoginEventArgs
        Inherits EventArgs

        Public Sub New(aUserID As String, aPassword As String, aConnection As String)
            UserID = aUserID
            Password = aPassword
            Connection = aConnection
        End Sub

        Public ReadOnly Property UserID As String
        Public ReadOnly Property Password As String
        Public ReadOnly Property Connection As String
        Public Property LoginSuccessful As Boolean
        Public Property UserInfo As UserInfo
    End Class

    Public Class LogoutEventArgs
        Inherits EventArgs
    End Class

    Public Class BaseLoginService
        Inherits DataAbstractService

        Public Event ExecuteLogout(aSender As BaseLoginService, e As LogoutEventArgs)

        Protected Sub TriggerExecuteLogout()
            RaiseEvent ExecuteLogout(Me, New LogoutEventArgs())
        End Sub
    End Class

    Public Interface IMultiDbLoginServiceV5
        Inherits IDataAbstractService
        Function Login(aUserID As String, aPassword As String, aConnectionName As String, ByRef aUserInfo As UserInfo) As Boolean
        Sub Logout()
        Function GetConnectionNames() As String()
        Function GetDefaultConnectionName() As String
    End Interface

    Public Interface IMultiDbLoginServiceV5_Async
        Inherits IDataAbstractService_Async
    End Interface

    ''' <summary>Login raises ExecuteLogin; a failed login drops the session.</summary>
    Public Class MultiDbLoginServiceV5
        Inherits BaseLoginService
        Implements IMultiDbLoginServiceV5

        Public Event ExecuteLogin(aSender As BaseLoginService, e As MultiDbLoginEventArgs)

        Public Function Login(aUserID As String, aPassword As String, aConnectionName As String, ByRef aUserInfo As UserInfo) As Boolean Implements IMultiDbLoginServiceV5.Login
            Dim e As New MultiDbLoginEventArgs(aUserID, aPassword, aConnectionName)
            RaiseEvent ExecuteLogin(Me, e)
            If Not e.LoginSuccessful Then DestroySession()
            aUserInfo = e.UserInfo
            Return e.LoginSuccessful
        End Function

        Public Sub Logout() Implements IMultiDbLoginServiceV5.Logout
            TriggerExecuteLogout()
        End Sub

        Public Function GetConnectionNames() As String() Implements IMultiDbLoginServiceV5.GetConnectionNames
            Return Engine.ConnectionManager.ConnectionDefinitions.GetNames()
        End Function

        Public Function GetDefaultConnectionName() As String Implements IMultiDbLoginServiceV5.GetDefaultConnectionName
            Dim lDefinition As ConnectionDefinition = Engine.ConnectionManager.ConnectionDefinitions.DefaultItem
            Return If(lDefinition Is Nothing, "", lDefinition.Name)
        End Function
    End Class

    Public Class MultiDbLoginServiceV5_Invoker
        Inherits DataAbstractService_Invoker

        Private Const LibraryName As String = "DataAbstract"

        Public Shared Sub Invoke_Login(aInstance As IROService, aMessage As IMessage, aChannelInfo As IServerChannelInfo, ByRef aResponseOptions As ResponseOptions)
            Dim lUserID As String = aMessage.ReadUtf8String("aUserID")
            Dim lPassword As String = aMessage.ReadUtf8String("aPassword")
            Dim lConnectionName As String = aMessage.ReadUtf8String("aConnectionName")
            Dim lUserInfo As UserInfo = Nothing
            Dim lResult As Boolean = DirectCast(aInstance, IMultiDbLoginServiceV5).Login(lUserID, lPassword, lConnectionName, lUserInfo)
            aMessage.InitializeResponseMessage(aChannelInfo, LibraryName, "MultiDbLoginServiceV5", "LoginResponse")
            aMessage.WriteBoolean("Result", lResult)
            aMessage.Write("aUserInfo", lUserInfo, GetType(UserInfo), StreamingFormat.Default)
            aMessage.FinalizeMessage()
        End Sub

        Public Shared Sub Invoke_Logout(aInstance As IROService, aMessage As IMessage, aChannelInfo As IServerChannelInfo, ByRef aResponseOptions As ResponseOptions)
            DirectCast(aInstance, IMultiDbLoginServiceV5).Logout()
            aMessage.InitializeResponseMessage(aChannelInfo, LibraryName, "MultiDbLoginServiceV5", "LogoutResponse")
            aMessage.FinalizeMessage()
        End Sub

        Public Shared Sub Invoke_GetConnectionNames(aInstance As IROService, aMessage As IMessage, aChannelInfo As IServerChannelInfo, ByRef aResponseOptions As ResponseOptions)
            Dim lResult As String() = DirectCast(aInstance, IMultiDbLoginServiceV5).GetConnectionNames()
            aMessage.InitializeResponseMessage(aChannelInfo, LibraryName, "MultiDbLoginServiceV5", "GetConnectionNamesResponse")
            aMessage.Write("Result", lResult, GetType(String()), StreamingFormat.Utf8String)
            aMessage.FinalizeMessage()
        End Sub

        Public Shared Sub Invoke_GetDefaultConnectionName(aInstance As IROService, aMessage As IMessage, aChannelInfo As IServerChannelInfo, ByRef aResponseOptions As ResponseOptions)
            Dim lResult As String = DirectCast(aInstance, IMultiDbLoginServiceV5).GetDefaultConnectionName()
            aMessage.InitializeResponseMessage(aChannelInfo, LibraryName, "MultiDbLoginServiceV5", "GetDefaultConnectionNameResponse")
            aMessage.WriteUtf8String("Result", lResult)
            aMessage.FinalizeMessage()
        End Sub
    End Class

    Public MustInherit Class MultiDbLoginServiceV5_Proxy
        Inherits DataAbstractService_Proxy
        Implements IMultiDbLoginServiceV5

        Private Const LibraryName As String = "DataAbstract"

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

        Public Overridable Function Login(aUserID As String, aPassword As String, aConnectionName As String, ByRef aUserInfo As UserInfo) As Boolean Implements IMultiDbLoginServiceV5.Login
            Dim lMessage As IMessage = ___GetMessage()
            Try
                lMessage.InitializeRequestMessage(ClientChannel, LibraryName, ActiveInterfaceName, "Login")
                lMessage.WriteUtf8String("aUserID", aUserID)
                lMessage.WriteUtf8String("aPassword", aPassword)
                lMessage.WriteUtf8String("aConnectionName", aConnectionName)
                lMessage.FinalizeMessage()
                ClientChannel.Dispatch(lMessage)
                Dim lResult As Boolean = lMessage.ReadBoolean("Result")
                aUserInfo = DirectCast(lMessage.Read("aUserInfo", GetType(UserInfo), StreamingFormat.Default), UserInfo)
                Return lResult
            Finally
                ___ClearMessage(lMessage)
            End Try
        End Function

        Public Overridable Sub Logout() Implements IMultiDbLoginServiceV5.Logout
            Dim lMessage As IMessage = ___GetMessage()
            Try
                lMessage.InitializeRequestMessage(ClientChannel, LibraryName, ActiveInterfaceName, "Logout")
                lMessage.FinalizeMessage()
                ClientChannel.Dispatch(lMessage)
            Finally
                ___ClearMessage(lMessage)
            End Try
        End Sub

        Public Overridable Function GetConnectionNames() As String() Implements IMultiDbLoginServiceV5.GetConnectionNames
            Dim lMessage As IMessage = ___GetMessage()
            Try
                lMessage.InitializeRequestMessage(ClientChannel, LibraryName, ActiveInterfaceName, "GetConnectionNames")
                lMessage.FinalizeMessage()
                ClientChannel.Dispatch(lMessage)
                Return DirectCast(lMessage.Read("Result", GetType(String()), StreamingFormat.Utf8String), String())
            Finally
                ___ClearMessage(lMessage)
            End Try
        End Function

        Public Overridable Function GetDefaultConnectionName() As String Implements IMultiDbLoginServiceV5.GetDefaultConnectionName
            Dim lMessage As IMessage = ___GetMessage()
            Try
                lMessage.InitializeRequestMessage(ClientChannel, LibraryName, ActiveInterfaceName, "GetDefaultConnectionName")
                lMessage.FinalizeMessage()
                ClientChannel.Dispatch(lMessage)
                Return lMessage.ReadUtf8String("Result")
            Finally
                ___ClearMessage(lMessage)
            End Try
        End Function
    End Class

    Public MustInherit Class MultiDbLoginServiceV5_AsyncProxy
        Inherits DataAbstractService_AsyncProxy
        Implements IMultiDbLoginServiceV5_Async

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

End Namespace
