' Dispatches approval-request events from a message to the registered ISmartIMSApprovalEvents
' handlers. Both methods read a transaction ID and an approver user ID as wide strings, then call
' the same-named interface method on each handler in list order. They differ only in which handler
' method they call.
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.ClientSideFilters
Imports RemObjects.SDK
Imports SmartIMSClientSocket.SmartIMSLibrary

Namespace SmartIMSLibrary

<System.Reflection.Obfuscation(Exclude := True)>
Public Class SmartIMSApprovalEvents_EventSinkInvoker
    Inherits EventSinkInvoker
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnRequestApproval(___Handlers As IROEventSinkHandlers, Message As IMessage)
        ' The parameters are read once, before the loop, so each handler gets the same two
        ' strings. If the cast fails for one handler, the handlers after it are skipped.
        Dim aTransactionID As String = Message.ReadWideString("aTransactionID")
        Dim aApproverUserID As String = Message.ReadWideString("aApproverUserID")
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), ISmartIMSApprovalEvents).OnRequestApproval(aTransactionID, aApproverUserID)
        Next
    End Sub
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnRequestApprovalForSupplierCreditLimit(___Handlers As IROEventSinkHandlers, Message As IMessage)
        Dim aTransactionID As String = Message.ReadWideString("aTransactionID")
        Dim aApproverUserID As String = Message.ReadWideString("aApproverUserID")
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), ISmartIMSApprovalEvents).OnRequestApprovalForSupplierCreditLimit(aTransactionID, aApproverUserID)
        Next
    End Sub
End Class

End Namespace
