' Dispatches approval-response events carried in a message to the registered
' ISmartIMSApprovalRespondEvents handlers. Each method reads a transaction ID and a requestor ID,
' then calls the same-named interface method on every handler in list order.
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.ClientSideFilters
Imports RemObjects.SDK
Imports SmartIMSClientSocket.SmartIMSLibrary

Namespace SmartIMSLibrary

<System.Reflection.Obfuscation(Exclude := True)>
Public Class SmartIMSApprovalRespondEvents_EventSinkInvoker
    Inherits EventSinkInvoker
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnRespondApproval(___Handlers As IROEventSinkHandlers, Message As IMessage)
        Dim aTransactionID As String = Message.ReadWideString("aTransactionID")
        Dim aRequestorID As String = Message.ReadWideString("aRequestorID")
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), ISmartIMSApprovalRespondEvents).OnRespondApproval(aTransactionID, aRequestorID)
        Next
    End Sub
    <System.Reflection.Obfuscation(Exclude := True)>
    Public Shared Sub Invoke_OnRespondApprovalForSupplierCreditLimit(___Handlers As IROEventSinkHandlers, Message As IMessage)
        ' Unlike the method above, this one reads both parameters as ANSI strings rather than wide
        ' strings, so the sender must write them in that encoding for the values to decode as
        ' sent.
        Dim aTransactionID As String = Message.ReadAnsiString("aTransactionID")
        Dim aRequestorID As String = Message.ReadAnsiString("aRequestorID")
        ' An empty handler list skips the loop, leaving the message read but unhandled.
        For i As Integer = 0 To ___Handlers.Count - 1
            DirectCast(___Handlers(i), ISmartIMSApprovalRespondEvents).OnRespondApprovalForSupplierCreditLimit(aTransactionID, aRequestorID)
        Next
    End Sub
End Class

End Namespace
