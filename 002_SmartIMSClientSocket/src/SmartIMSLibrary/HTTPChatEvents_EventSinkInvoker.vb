Imports RemObjects.SDK

Namespace SmartIMSLibrary

''' <summary>
''' Each Shared Invoke_ method decodes one event's parameters from the incoming message by name. It
''' then calls the matching IHTTPChatEvents method on every registered handler in index order, and
''' every handler gets the same decoded values.
''' </summary>
<System.Reflection.Obfuscation(Exclude := True)>
Public Class HTTPChatEvents_EventSinkInvoker
    Inherits EventSinkInvoker
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnLogin(___Handlers As IROEventSinkHandlers, Message As IMessage)
        Dim aUserInfo As TUserInfo = DirectCast(Message.Read("aUserInfo", GetType(TUserInfo), StreamingFormat.Default), TUserInfo)
        ' The message is read before the loop, so it is decoded even when Count is 0. A handler
        ' that does not implement IHTTPChatEvents makes DirectCast throw, and the handlers after
        ' it are skipped.
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), IHTTPChatEvents).OnLogin(aUserInfo)
        Next
    End Sub
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnLogout(___Handlers As IROEventSinkHandlers, Message As IMessage)
        Dim aUserID As String = Message.ReadWideString("aUserID")
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), IHTTPChatEvents).OnLogout(aUserID)
        Next
    End Sub
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnSendMessage(___Handlers As IROEventSinkHandlers, Message As IMessage)
        ' Strings here are read as wide strings, and the names must match those the sender wrote.
        Dim aSenderUserID As String = Message.ReadWideString("aSenderUserID")
        Dim aMessage As String = Message.ReadWideString("aMessage")
        Dim aIsPrivateMessage As Boolean = Message.ReadBoolean("aIsPrivateMessage")
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), IHTTPChatEvents).OnSendMessage(aSenderUserID, aMessage, aIsPrivateMessage)
        Next
    End Sub
End Class

End Namespace
