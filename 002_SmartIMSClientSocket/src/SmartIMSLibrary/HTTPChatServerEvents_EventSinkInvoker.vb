' Unpacks chat server event messages and hands them to client handlers. Each shared method reads
' the event's named parameters from the message, then calls the matching IHTTPChatServerEvents
' method on each registered handler in list order, passing the same values to every one.
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.ClientSideFilters
Imports RemObjects.SDK
Imports SmartIMSClientSocket.SmartIMSLibrary

Namespace SmartIMSLibrary

<System.Reflection.Obfuscation(Exclude := True)>
Public Class HTTPChatServerEvents_EventSinkInvoker
    Inherits EventSinkInvoker
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnMandatoryClose(___Handlers As IROEventSinkHandlers, Message As IMessage)
        Dim aClientID As String = Message.ReadWideString("aClientID")
        Dim aReason As String = Message.ReadWideString("aReason")
        ' With no handlers, Count - 1 is -1 and the loop body never runs, though the message has
        ' already been read. If a handler does not implement the interface, DirectCast throws and
        ' later handlers are not called.
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), IHTTPChatServerEvents).OnMandatoryClose(aClientID, aReason)
        Next
    End Sub
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnSystemShutdown(___Handlers As IROEventSinkHandlers, Message As IMessage)
        Dim aShutdownDelay As Integer = Message.ReadInt32("aShutdownDelay")
        Dim aReason As String = Message.ReadWideString("aReason")
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), IHTTPChatServerEvents).OnSystemShutdown(aShutdownDelay, aReason)
        Next
    End Sub
End Class

End Namespace
