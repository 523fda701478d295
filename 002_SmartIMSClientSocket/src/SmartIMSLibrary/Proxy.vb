' Asynchronous client calls to the SmartIMSLibrary service, plus a factory class that builds the
' proxy behind its interface. Each remote operation has three members that work as a set. The
' Begin method builds a request from the arguments and hands it to the client channel. The End
' method reads the value named "Result" from the same message once the call has finished. The
' Async method joins the two into a Task. The message travels from Begin to End inside the
' IAsyncResult, so after a successful Begin it is passed to ___ClearMessage only in End.
Imports _SDK = RemObjects.SDK
Imports _SDK_Types = RemObjects.SDK.Types

Namespace SmartIMSLibrary
Partial Public Class SmartIMSService_AsyncProxy
    Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
    Implements ISmartIMSService_Async

    ''' <summary>
    ''' Sends the six values as named parameters and returns the channel's IAsyncResult without
    ''' waiting; pass that result to EndDoEInvoiceActions_GetDocumentDetails_UpdateData to get the
    ''' Boolean reply.
    ''' </summary>
    Public Overridable Function BeginDoEInvoiceActions_GetDocumentDetails_UpdateData(
        ByVal AcEInvoiceTransactionMID As System.String,
        ByVal EInvoiceProcessLog As System.String,
        ByVal EInvoiceProcessBy As System.String,
        ByVal EInvoiceProcessName As System.String,
        ByVal EInvoiceProcessStartDate As System.DateTime,
        ByVal EInvoiceProcessEndDate As System.DateTime,
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceActions_GetDocumentDetails_UpdateData

        ' ___GetMessage supplies the one message object that carries the request and, after
        ' dispatch, the response.
        Dim message = [___GetMessage]()
        Try
            ' The operation name string, not this method's name, is what the request carries to
            ' the service, so the two can differ without effect but the string must match the
            ' service side.
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DoEInvoiceActions_GetDocumentDetails_UpdateData")
            message.WriteAnsiString("AcEInvoiceTransactionMID", AcEInvoiceTransactionMID)
            ' EInvoiceProcessLog is the only value here written as a wide string while the other
            ' text values are written as ANSI; the write call decides how the text is encoded, so
            ' keep each one matched to what the service reads.
            message.WriteWideString("EInvoiceProcessLog", EInvoiceProcessLog)
            message.WriteAnsiString("EInvoiceProcessBy", EInvoiceProcessBy)
            message.WriteAnsiString("EInvoiceProcessName", EInvoiceProcessName)
            message.WriteDateTime("EInvoiceProcessStartDate", EInvoiceProcessStartDate)
            message.WriteDateTime("EInvoiceProcessEndDate", EInvoiceProcessEndDate)

            ' Parameters are all written before this call and dispatch follows it; every Begin
            ' method in this class keeps that order.
            message.FinalizeMessage()
            ' On success the message is not cleared here: it goes out inside the returned
            ' IAsyncResult, and the End method reads the reply from it and then clears it.
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            ' Only a failure while building or dispatching clears the message here, because no
            ' IAsyncResult reaches the caller and End will never run for this message; the
            ' exception is then rethrown to whoever called Begin.
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Expects the IAsyncResult returned by the matching Begin; an object that is not an
    ''' IClientAsyncResult fails the CType cast with InvalidCastException before anything is read.
    ''' </summary>
    Public Overridable Function EndDoEInvoiceActions_GetDocumentDetails_UpdateData(
        ByVal [___AsyncResult] As System.IAsyncResult) As System.Boolean Implements ISmartIMSService_Async.EndDoEInvoiceActions_GetDocumentDetails_UpdateData

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            ' The Finally below passes the message to ___ClearMessage whether this read succeeds
            ' or throws.
            Return message.ReadBoolean("Result")
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    ''' <summary>
    ''' Task form of the call: Begin runs while FromAsync's arguments are evaluated, so a failure in
    ''' building or dispatching the request is thrown from this method itself rather than stored in
    ''' the returned Task; later failures surface when the Task runs End.
    ''' </summary>
    Public Overridable Function DoEInvoiceActions_GetDocumentDetails_UpdateDataAsync(
        ByVal AcEInvoiceTransactionMID As System.String,
        ByVal EInvoiceProcessLog As System.String,
        ByVal EInvoiceProcessBy As System.String,
        ByVal EInvoiceProcessName As System.String,
        ByVal EInvoiceProcessStartDate As System.DateTime,
        ByVal EInvoiceProcessEndDate As System.DateTime) As System.Threading.Tasks.Task(Of System.Boolean) Implements ISmartIMSService_Async.DoEInvoiceActions_GetDocumentDetails_UpdateDataAsync

        ' No callback or user data is given to Begin; FromAsync waits on the IAsyncResult and
        ' calls the End method when it completes.
        Return Task(Of System.Boolean).Factory.FromAsync(BeginDoEInvoiceActions_GetDocumentDetails_UpdateData(AcEInvoiceTransactionMID, EInvoiceProcessLog, EInvoiceProcessBy, EInvoiceProcessName, EInvoiceProcessStartDate, EInvoiceProcessEndDate, Nothing, Nothing), AddressOf EndDoEInvoiceActions_GetDocumentDetails_UpdateData)
    End Function

    ''' <summary>
    ''' Two text keys, both written as ANSI strings, for a call whose reply is a Boolean; the Begin,
    ''' End and Async members follow the same message life cycle as the update call above.
    ''' </summary>
    Public Overridable Function BeginDoEInvoiceGet_IsRecordExists(
        ByVal DocumentType As System.String,
        ByVal DocumentNumber As System.String,
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceGet_IsRecordExists

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DoEInvoiceGet_IsRecordExists")
            message.WriteAnsiString("DocumentType", DocumentType)
            message.WriteAnsiString("DocumentNumber", DocumentNumber)

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Should receive the IAsyncResult from BeginDoEInvoiceGet_IsRecordExists; any
    ''' IClientAsyncResult passes the cast, and its message is then read as this call's reply.
    ''' </summary>
    Public Overridable Function EndDoEInvoiceGet_IsRecordExists(
        ByVal [___AsyncResult] As System.IAsyncResult) As System.Boolean Implements ISmartIMSService_Async.EndDoEInvoiceGet_IsRecordExists

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            Return message.ReadBoolean("Result")
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function DoEInvoiceGet_IsRecordExistsAsync(
        ByVal DocumentType As System.String,
        ByVal DocumentNumber As System.String) As System.Threading.Tasks.Task(Of System.Boolean) Implements ISmartIMSService_Async.DoEInvoiceGet_IsRecordExistsAsync

        Return Task(Of System.Boolean).Factory.FromAsync(BeginDoEInvoiceGet_IsRecordExists(DocumentType, DocumentNumber, Nothing, Nothing), AddressOf EndDoEInvoiceGet_IsRecordExists)
    End Function

    ''' <summary>
    ''' Call with a single parameter whose reply is a Binary block rather than a simple value.
    ''' </summary>
    Public Overridable Function BeginDoEInvoiceGet_EInvoiceStoreForEInvoiceProcess(
        ByVal AcCompanyID As System.String,
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceGet_EInvoiceStoreForEInvoiceProcess

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DoEInvoiceGet_EInvoiceStoreForEInvoiceProcess")
            message.WriteAnsiString("AcCompanyID", AcCompanyID)

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    Public Overridable Function EndDoEInvoiceGet_EInvoiceStoreForEInvoiceProcess(
        ByVal [___AsyncResult] As System.IAsyncResult) As _SDK_Types.Binary Implements ISmartIMSService_Async.EndDoEInvoiceGet_EInvoiceStoreForEInvoiceProcess

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            ' Binary has no dedicated reader, so the generic Read is given the type and the
            ' default streaming format, and its Object result is narrowed with DirectCast; a reply
            ' of Nothing stays Nothing, and a value of any other type raises InvalidCastException.
            Return DirectCast(message.Read("Result", GetType(_SDK_Types.Binary), _SDK.StreamingFormat.Default), _SDK_Types.Binary)
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function DoEInvoiceGet_EInvoiceStoreForEInvoiceProcessAsync(
        ByVal AcCompanyID As System.String) As System.Threading.Tasks.Task(Of _SDK_Types.Binary) Implements ISmartIMSService_Async.DoEInvoiceGet_EInvoiceStoreForEInvoiceProcessAsync

        ' The Task completes with whatever End returns, including Nothing.
        Return Task(Of _SDK_Types.Binary).Factory.FromAsync(BeginDoEInvoiceGet_EInvoiceStoreForEInvoiceProcess(AcCompanyID, Nothing, Nothing), AddressOf EndDoEInvoiceGet_EInvoiceStoreForEInvoiceProcess)
    End Function

    ''' <summary>
    ''' Same two ANSI keys as the record-exists call, but the reply is read as Binary, as in the
    ''' store call.
    ''' </summary>
    Public Overridable Function BeginDoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess(
        ByVal DocumentType As System.String,
        ByVal DocumentNumber As System.String,
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess")
            message.WriteAnsiString("DocumentType", DocumentType)
            message.WriteAnsiString("DocumentNumber", DocumentNumber)

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    Public Overridable Function EndDoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess(
        ByVal [___AsyncResult] As System.IAsyncResult) As _SDK_Types.Binary Implements ISmartIMSService_Async.EndDoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            Return DirectCast(message.Read("Result", GetType(_SDK_Types.Binary), _SDK.StreamingFormat.Default), _SDK_Types.Binary)
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function DoEInvoiceGet_EInvoiceTransactionForEInvoiceProcessAsync(
        ByVal DocumentType As System.String,
        ByVal DocumentNumber As System.String) As System.Threading.Tasks.Task(Of _SDK_Types.Binary) Implements ISmartIMSService_Async.DoEInvoiceGet_EInvoiceTransactionForEInvoiceProcessAsync

        Return Task(Of _SDK_Types.Binary).Factory.FromAsync(BeginDoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess(DocumentType, DocumentNumber, Nothing, Nothing), AddressOf EndDoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess)
    End Function

    ''' <summary>
    ''' Operations without parameters go straight from InitializeRequestMessage to FinalizeMessage,
    ''' so the request carries only the library, interface and operation names.
    ''' </summary>
    Public Overridable Function BeginCheckProductLiteKey(
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductLiteKey

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductLiteKey")

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    Public Overridable Function EndCheckProductLiteKey(
        ByVal [___AsyncResult] As System.IAsyncResult) As System.Boolean Implements ISmartIMSService_Async.EndCheckProductLiteKey

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            Return message.ReadBoolean("Result")
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function CheckProductLiteKeyAsync() As System.Threading.Tasks.Task(Of System.Boolean) Implements ISmartIMSService_Async.CheckProductLiteKeyAsync
        Return Task(Of System.Boolean).Factory.FromAsync(BeginCheckProductLiteKey(Nothing, Nothing), AddressOf EndCheckProductLiteKey)
    End Function

    Public Overridable Function BeginCheckProductMiddlewareKey(
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductMiddlewareKey

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductMiddlewareKey")

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    Public Overridable Function EndCheckProductMiddlewareKey(
        ByVal [___AsyncResult] As System.IAsyncResult) As System.Boolean Implements ISmartIMSService_Async.EndCheckProductMiddlewareKey

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            Return message.ReadBoolean("Result")
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function CheckProductMiddlewareKeyAsync() As System.Threading.Tasks.Task(Of System.Boolean) Implements ISmartIMSService_Async.CheckProductMiddlewareKeyAsync
        Return Task(Of System.Boolean).Factory.FromAsync(BeginCheckProductMiddlewareKey(Nothing, Nothing), AddressOf EndCheckProductMiddlewareKey)
    End Function

    ''' <summary>
    ''' The three user-count calls share one shape and differ only in the operation name; each End
    ''' reads "Result" as Int32.
    ''' </summary>
    Public Overridable Function BeginCheckProductLiteAccountingUserCount(
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductLiteAccountingUserCount

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductLiteAccountingUserCount")

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    Public Overridable Function EndCheckProductLiteAccountingUserCount(
        ByVal [___AsyncResult] As System.IAsyncResult) As System.Int32 Implements ISmartIMSService_Async.EndCheckProductLiteAccountingUserCount

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            ' ReadInt32 returns the count as sent; no range check is made here, so zero or
            ' negative values reach the caller unchanged.
            Return message.ReadInt32("Result")
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function CheckProductLiteAccountingUserCountAsync() As System.Threading.Tasks.Task(Of System.Int32) Implements ISmartIMSService_Async.CheckProductLiteAccountingUserCountAsync
        Return Task(Of System.Int32).Factory.FromAsync(BeginCheckProductLiteAccountingUserCount(Nothing, Nothing), AddressOf EndCheckProductLiteAccountingUserCount)
    End Function

    Public Overridable Function BeginCheckProductLiteInventoryUserCount(
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductLiteInventoryUserCount

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductLiteInventoryUserCount")

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    Public Overridable Function EndCheckProductLiteInventoryUserCount(
        ByVal [___AsyncResult] As System.IAsyncResult) As System.Int32 Implements ISmartIMSService_Async.EndCheckProductLiteInventoryUserCount

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            Return message.ReadInt32("Result")
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function CheckProductLiteInventoryUserCountAsync() As System.Threading.Tasks.Task(Of System.Int32) Implements ISmartIMSService_Async.CheckProductLiteInventoryUserCountAsync
        Return Task(Of System.Int32).Factory.FromAsync(BeginCheckProductLiteInventoryUserCount(Nothing, Nothing), AddressOf EndCheckProductLiteInventoryUserCount)
    End Function

    Public Overridable Function BeginCheckProductLiteFullUserCount(
        ByVal [___Callback] As System.AsyncCallback,
        ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductLiteFullUserCount

        Dim message = [___GetMessage]()
        Try
            message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductLiteFullUserCount")

            message.FinalizeMessage()
            Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
        Catch ex As Exception
            [___ClearMessage](message)
            Throw ex
        End Try
    End Function

    Public Overridable Function EndCheckProductLiteFullUserCount(
        ByVal [___AsyncResult] As System.IAsyncResult) As System.Int32 Implements ISmartIMSService_Async.EndCheckProductLiteFullUserCount

        Dim message = CType([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
        Try
            Return message.ReadInt32("Result")
        Finally
            [___ClearMessage](message)
        End Try
    End Function


    Public Overridable Function CheckProductLiteFullUserCountAsync() As System.Threading.Tasks.Task(Of System.Int32) Implements ISmartIMSService_Async.CheckProductLiteFullUserCountAsync
        Return Task(Of System.Int32).Factory.FromAsync(BeginCheckProductLiteFullUserCount(Nothing, Nothing), AddressOf EndCheckProductLiteFullUserCount)
    End Function

End Class

''' <summary>
''' Factory whose four overloads each build a SmartIMSService_AsyncProxy from a message and channel,
''' a remote service, a Uri or a URL string, and return it typed as ISmartIMSService_Async, so
''' callers depend only on the interface.
''' </summary>
Public Class CoSmartIMSServiceAsync
    Public Shared Function Create(message As RemObjects.SDK.IMessage, clientChannel As RemObjects.SDK.IClientChannel) As ISmartIMSService_Async
        Return New SmartIMSService_AsyncProxy(message, clientChannel)
    End Function

    Public Shared Function Create(remoteService As RemObjects.SDK.IRemoteService) As ISmartIMSService_Async
        Return New SmartIMSService_AsyncProxy(remoteService)
    End Function

    Public Shared Function Create(uri As System.Uri) As ISmartIMSService_Async
        Return New SmartIMSService_AsyncProxy(uri)
    End Function

    Public Shared Function Create(url As String) As ISmartIMSService_Async
        Return New SmartIMSService_AsyncProxy(url)
    End Function
End Class
End Namespace
