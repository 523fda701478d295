' Synchronous client proxy for a chat service interface in the SmartIMSLibrary library, plus a
' factory that builds it. Each operation builds a request on a message from ___GetMessage,
' dispatches it and waits until the reply arrives. It then reads any result from the same message
' before the Finally passes the message to ___ClearMessage. Login returns a string, GetLoggedUsers
' returns an array of TUserInfo, and Logout and SendMessage return nothing.
Imports _SDK = RemObjects.SDK
Imports _SDK_Types = RemObjects.SDK.Types

Namespace SmartIMSLibrary
''' <summary>
''' Derives directly from the SDK's base Proxy rather than a Data Abstract proxy; the constructors
''' just forward their arguments to it.
''' </summary>
Public Class SmartIMSChatService_Proxy
    Inherits _SDK.Proxy
    Implements ISmartIMSChatService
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
            Return "SmartIMSChatService"
        End Get
    End Property

    ''' <summary>
    ''' The user ID goes out and the reply comes back as wide strings; the returned text is whatever
    ''' the service sends as "Result".
    ''' </summary>
    Public Overridable Function Login(ByVal aUserID As System.String) As System.String Implements ISmartIMSChatService.Login

        Dim message = ___GetMessage()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "Login")
            message.WriteWideString("aUserID", aUserID)

            message.FinalizeMessage()
            Me.ClientChannel.Dispatch(message)

            Return message.ReadWideString("Result")
        Finally
            ___ClearMessage(message)
        End Try
    End Function

    ''' <summary>
    ''' No parameters are written and no result is read; if dispatch fails, the exception still
    ''' reaches the caller after the message is cleared.
    ''' </summary>
    Public Overridable Sub Logout() Implements ISmartIMSChatService.Logout

        Dim message = ___GetMessage()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "Logout")
            message.FinalizeMessage()
            Me.ClientChannel.Dispatch(message)
        Finally
            ___ClearMessage(message)
        End Try
    End Sub

    ''' <summary>
    ''' Text and destination are written in that order as wide strings; nothing is read back after
    ''' dispatch.
    ''' </summary>
    Public Overridable Sub SendMessage(ByVal aMessageText As System.String, ByVal aDestination As System.String) Implements ISmartIMSChatService.SendMessage

        Dim message = ___GetMessage()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "SendMessage")
            message.WriteWideString("aMessageText", aMessageText)
            message.WriteWideString("aDestination", aDestination)


            message.FinalizeMessage()
            Me.ClientChannel.Dispatch(message)
        Finally
            ___ClearMessage(message)
        End Try
    End Sub

    Public Overridable Function GetLoggedUsers() As TUserInfo() Implements ISmartIMSChatService.GetLoggedUsers

        Dim message = ___GetMessage()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "GetLoggedUsers")

            message.FinalizeMessage()
            Me.ClientChannel.Dispatch(message)
            ' An array of a user-defined type needs the generic Read with its type and the default
            ' streaming format; DirectCast keeps a reply of Nothing as Nothing.
            Return DirectCast(message.Read("Result", GetType(TUserInfo()), _SDK.StreamingFormat.Default), TUserInfo())
        Finally
            ___ClearMessage(message)
        End Try
    End Function
End Class

''' <summary>
''' Factory returning the chat proxy typed as ISmartIMSChatService.
''' </summary>
Public Class CoSmartIMSChatService
    Public Shared Function Create(message As RemObjects.SDK.IMessage, clientChannel As RemObjects.SDK.IClientChannel) As ISmartIMSChatService
        Return New SmartIMSChatService_Proxy(message, clientChannel)
    End Function

    Public Shared Function Create(remoteService As RemObjects.SDK.IRemoteService) As ISmartIMSChatService
        Return New SmartIMSChatService_Proxy(remoteService)
    End Function

    Public Shared Function Create(uri As System.Uri) As ISmartIMSChatService
        Return New SmartIMSChatService_Proxy(uri)
    End Function

    Public Shared Function Create(url As String) As ISmartIMSChatService
        Return New SmartIMSChatService_Proxy(url)
    End Function
End Class
End Namespace
