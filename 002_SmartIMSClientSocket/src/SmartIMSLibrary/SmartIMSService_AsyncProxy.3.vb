Imports RemObjects.SDK
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Server
Imports SmartAccLibrary
Imports System.Xml

Namespace SmartIMSLibrary

#Region "Async Proxy"
    Partial Public Class SmartIMSService_AsyncProxy
        Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
        Implements ISmartIMSService_Async


#Region "INvoke methods"

#Region "SmartIMSService"
#Region "Check License"
        ''' <summary>
        ''' Client half of asynchronous remote calls to the SmartIMSLibrary service: license user
        ''' counts and expiry date, session user lists, approval request and respond calls keyed by
        ''' a transaction ID, and custom SQL sent with a connection string. Each Begin method builds
        ''' a request naming the service, ActiveInterfaceName and the operation, writes any
        ''' arguments, finalizes it and passes it to ClientChannel.AsyncDispatch. Each End method
        ''' takes that message back from the IAsyncResult, reads the field named Result and hands it
        ''' to ___ClearMessage in a Finally block. Each Async method starts Begin at once and lets
        ''' Task.Factory.FromAsync call End on completion; this End reads an Int32.
        ''' </summary>
        Public Overridable Function EndCheckLicenseUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseUserCount
            ' The cast sits before the Try, so an IAsyncResult that did not come from
            ' ClientChannel.AsyncDispatch makes DirectCast throw InvalidCastException and
            ' ___ClearMessage is never reached for it.
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The reply field is looked up by the name Result and decoded as a signed 32-bit
                ' value, so the count arrives already bounded to the Int32 range; a server reply
                ' of 5 users completes the call with 5.
                Return loc_Message.ReadInt32("Result")
            Finally
                ' Runs on both the success and the failure path of the read, so every End call
                ' that gets past the cast hands its message to ___ClearMessage exactly once.
                ___ClearMessage(loc_Message)
            End Try
        End Function

        ''' <summary>
        ''' BeginCheckLicenseUserCount is evaluated on the calling thread before FromAsync runs, so
        ''' a failure while building or dispatching the request is thrown from this method directly
        ''' instead of appearing as a faulted Task.
        ''' </summary>
        Public Overridable Function CheckLicenseUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseUserCountAsync
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicenseUserCount(Nothing, Nothing), AddressOf EndCheckLicenseUserCount)
        End Function

        ''' <summary>
        ''' Starts the parameterless CheckLicenseExpiryDate call; the returned IAsyncResult carries
        ''' the request message that EndCheckLicenseExpiryDate later reads the reply from, so the
        ''' two must be used as a pair.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseExpiryDate(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseExpiryDate
            ' From here until AsyncDispatch returns, this method is responsible for the message:
            ' the Catch below releases it on failure, and on success releasing it is left to the
            ' End method.
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                ' The service name, ActiveInterfaceName and the operation string together select
                ' the remote method, so a spelling change in the operation string points the call
                ' at a different or missing server operation.
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseExpiryDate")
                ' No arguments are written, so the request is finalized straight after
                ' initialization with an empty parameter list.
                loc_Message.FinalizeMessage()
                ' ___Callback and ___UserData are handed to the channel unchanged; the Async
                ' wrapper passes Nothing for both and relies on FromAsync to drive the End call
                ' instead.
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ' Releases the message only when building or dispatching fails, because no
                ' IAsyncResult is returned in that case and so no End call will ever run for it.
                ___ClearMessage(loc_Message)
                ' Passes the exception on to the caller after cleanup, so a failed Begin never
                ' returns an IAsyncResult.
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Returns the expiry date exactly as ReadDateTime decodes it from the Result field; no
        ''' time zone or Kind conversion is applied here.
        ''' </summary>
        Public Overridable Function EndCheckLicenseExpiryDate(ByVal ___AsyncResult As System.IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckLicenseExpiryDate
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' If decoding throws, the Finally below still releases the message before the
                ' exception leaves this method.
                Return loc_Message.ReadDateTime("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        ''' <summary>
        ''' The Task(Of DateTime) completes with whatever EndCheckLicenseExpiryDate returns, and an
        ''' exception thrown inside that End call faults the task rather than escaping to the thread
        ''' that completed the dispatch.
        ''' </summary>
        Public Overridable Function CheckLicenseExpiryDateAsync() As System.Threading.Tasks.Task(Of DateTime) Implements ISmartIMSService_Async.CheckLicenseExpiryDateAsync
            Return System.Threading.Tasks.Task(Of DateTime).Factory.FromAsync(BeginCheckLicenseExpiryDate(Nothing, Nothing), AddressOf EndCheckLicenseExpiryDate)
        End Function
#End Region

#Region "SessionUserList"
        ''' <summary>
        ''' Sends GetSessionUserList with no arguments; the reply is decoded as typed TUserInfo
        ''' records in EndGetSessionUserList, unlike the single-string form returned by
        ''' GetSessionUserStringList.
        ''' </summary>
        Public Overridable Function BeginGetSessionUserList(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginGetSessionUserList
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetSessionUserList")
                loc_Message.FinalizeMessage()
                ' Returns as soon as the channel accepts the message; the reply is not available
                ' until the End method is called with this result.
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Decodes the Result field as a TUserInfo array; the matching Begin must be
        ''' BeginGetSessionUserList, since only that request produces a reply of this shape.
        ''' </summary>
        Public Overridable Function EndGetSessionUserList(ByVal ___AsyncResult As System.IAsyncResult) As TUserInfo() Implements ISmartIMSService_Async.EndGetSessionUserList
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' Read is asked for the TUserInfo() type with StreamingFormat.Default, and
                ' DirectCast then requires exactly that array type; a Nothing result passes
                ' through as Nothing, so callers see either Nothing or an array that may be empty.
                Return DirectCast(loc_Message.Read("Result", GetType(TUserInfo()), StreamingFormat.Default), TUserInfo())
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        ''' <summary>
        ''' Wraps the Begin/End pair so callers can await a TUserInfo() instead of handling
        ''' IAsyncResult themselves.
        ''' </summary>
        Public Overridable Function GetSessionUserListAsync() As System.Threading.Tasks.Task(Of TUserInfo()) Implements ISmartIMSService_Async.GetSessionUserListAsync
            Return System.Threading.Tasks.Task(Of TUserInfo()).Factory.FromAsync(BeginGetSessionUserList(Nothing, Nothing), AddressOf EndGetSessionUserList)
        End Function

        ''' <summary>
        ''' Same request shape as BeginGetSessionUserList, differing only in the operation name
        ''' GetSessionUserStringList.
        ''' </summary>
        Public Overridable Function BeginGetSessionUserStringList(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginGetSessionUserStringList
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetSessionUserStringList")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' The reply for GetSessionUserStringList is a single string rather than typed records; its
        ''' content is passed through without any parsing here.
        ''' </summary>
        Public Overridable Function EndGetSessionUserStringList(ByVal ___AsyncResult As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndGetSessionUserStringList
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' Decoded as UTF-8, so this read has to agree with how the server encodes the
                ' Result field of this operation.
                Return loc_Message.ReadUtf8String("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        ''' <summary>
        ''' The task completes with the raw string from EndGetSessionUserStringList; splitting or
        ''' interpreting it is up to the caller.
        ''' </summary>
        Public Overridable Function GetSessionUserStringListAsync() As System.Threading.Tasks.Task(Of String) Implements ISmartIMSService_Async.GetSessionUserStringListAsync
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(BeginGetSessionUserStringList(Nothing, Nothing), AddressOf EndGetSessionUserStringList)
        End Function
#End Region

#Region "Approval Request"
        ''' <summary>
        ''' Sends one transaction identifier to the SendRequestForApproval operation; there is no
        ''' result value, so completion of EndSendRequestForApproval is the only outcome the caller
        ''' observes.
        ''' </summary>
        Public Overridable Function BeginSendRequestForApproval(ByVal aTransactionID As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginSendRequestForApproval
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "SendRequestForApproval")
                ' Written as a wide (Unicode) string under the name aTransactionID; the name and
                ' string kind must agree with the server's parameter definition for the request to
                ' decode there.
                loc_Message.WriteWideString("aTransactionID", aTransactionID)
                ' Finalizing after the single argument write closes the parameter list, so any
                ' further argument would have to be written before this call.
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Reads nothing from the reply; the empty Try exists so that ___ClearMessage runs in the
        ''' Finally, which means callers still have to call this End to release the message on the
        ''' success path.
        ''' </summary>
        Public Overridable Sub EndSendRequestForApproval(ByVal ___AsyncResult As System.IAsyncResult) Implements ISmartIMSService_Async.EndSendRequestForApproval
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Sub

        ''' <summary>
        ''' Returns a non-generic Task because the operation has no result; the task completes once
        ''' EndSendRequestForApproval has run.
        ''' </summary>
        Public Overridable Function SendRequestForApprovalAsync(ByVal aTransactionID As String) As System.Threading.Tasks.Task Implements ISmartIMSService_Async.SendRequestForApprovalAsync
            Return System.Threading.Tasks.Task.Factory.FromAsync(Me.BeginSendRequestForApproval(aTransactionID, Nothing, Nothing), AddressOf Me.EndSendRequestForApproval)
        End Function
        ''' <summary>
        ''' Same wire layout as BeginSendRequestForApproval, one wide-string aTransactionID, but
        ''' sent to SendRequestForApprovalForSupplierCreditLimit; the operation name is the only
        ''' difference between the two requests.
        ''' </summary>
        Public Overridable Function BeginSendRequestForApprovalForSupplierCreditLimit(ByVal aTransactionID As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginSendRequestForApprovalForSupplierCreditLimit
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "SendRequestForApprovalForSupplierCreditLimit")
                ' The argument name aTransactionID is shared with the other approval calls, so one
                ' identifier value can be passed to either operation without conversion.
                loc_Message.WriteWideString("aTransactionID", aTransactionID)
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Pairs only with BeginSendRequestForApprovalForSupplierCreditLimit; like the other End
        ''' methods without a result, its whole job is releasing the reply message.
        ''' </summary>
        Public Overridable Sub EndSendRequestForApprovalForSupplierCreditLimit(ByVal ___AsyncResult As System.IAsyncResult) Implements ISmartIMSService_Async.EndSendRequestForApprovalForSupplierCreditLimit
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Sub

        Public Overridable Function SendRequestForApprovalForSupplierCreditLimitAsync(ByVal aTransactionID As String) As System.Threading.Tasks.Task Implements ISmartIMSService_Async.SendRequestForApprovalForSupplierCreditLimitAsync
            ' Begin runs immediately with Nothing for callback and user data, so the IAsyncResult
            ' it returns is consumed only by FromAsync.
            Return System.Threading.Tasks.Task.Factory.FromAsync(Me.BeginSendRequestForApprovalForSupplierCreditLimit(aTransactionID, Nothing, Nothing), AddressOf Me.EndSendRequestForApprovalForSupplierCreditLimit)
        End Function

        ''' <summary>
        ''' Sends aTransactionID to the SendRespondForApproval operation with the same single
        ''' wide-string argument as the request-side calls above.
        ''' </summary>
        Public Overridable Function BeginSendRespondForApproval(ByVal aTransactionID As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginSendRespondForApproval
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "SendRespondForApproval")
                ' The identifier is the only data sent, so which transaction the respond call
                ' applies to is decided entirely by this value.
                loc_Message.WriteWideString("aTransactionID", aTransactionID)
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Releases the reply of SendRespondForApproval; no fields are read because the operation
        ''' returns nothing.
        ''' </summary>
        Public Overridable Sub EndSendRespondForApproval(ByVal ___AsyncResult As System.IAsyncResult) Implements ISmartIMSService_Async.EndSendRespondForApproval
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Sub

        Public Overridable Function SendRespondForApprovalAsync(ByVal aTransactionID As String) As System.Threading.Tasks.Task Implements ISmartIMSService_Async.SendRespondForApprovalAsync
            ' Exceptions raised while starting the call come out of this method synchronously,
            ' while failures reported through EndSendRespondForApproval fault the returned Task.
            Return System.Threading.Tasks.Task.Factory.FromAsync(Me.BeginSendRespondForApproval(aTransactionID, Nothing, Nothing), AddressOf Me.EndSendRespondForApproval)
        End Function

        ''' <summary>
        ''' Respond counterpart for the supplier credit limit flow, with the same single
        ''' aTransactionID argument and no result.
        ''' </summary>
        Public Overridable Function BeginSendRespondForApprovalForSupplierCreditLimit(ByVal aTransactionID As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginSendRespondForApprovalForSupplierCreditLimit
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "SendRespondForApprovalForSupplierCreditLimit")
                loc_Message.WriteWideString("aTransactionID", aTransactionID)
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Must receive the IAsyncResult from BeginSendRespondForApprovalForSupplierCreditLimit;
        ''' the message it carries is released in the Finally.
        ''' </summary>
        Public Overridable Sub EndSendRespondForApprovalForSupplierCreditLimit(ByVal ___AsyncResult As System.IAsyncResult) Implements ISmartIMSService_Async.EndSendRespondForApprovalForSupplierCreditLimit
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Sub

        Public Overridable Function SendRespondForApprovalForSupplierCreditLimitAsync(ByVal aTransactionID As String) As System.Threading.Tasks.Task Implements ISmartIMSService_Async.SendRespondForApprovalForSupplierCreditLimitAsync
            ' The returned Task has no value and completes after
            ' EndSendRespondForApprovalForSupplierCreditLimit has released the message.
            Return System.Threading.Tasks.Task.Factory.FromAsync(Me.BeginSendRespondForApprovalForSupplierCreditLimit(aTransactionID, Nothing, Nothing), AddressOf Me.EndSendRespondForApprovalForSupplierCreditLimit)
        End Function
#End Region

#Region "Custom SQl"
        ''' <summary>
        ''' Sends SQL text and a connection string to CustomSQLGetXML; both are taken as given, and
        ''' the result comes back from EndCustomSQLGetXML as XML.
        ''' </summary>
        Public Overridable Function BeginCustomSQLGetXML(ByVal aSQLText As String, ByVal aConnectionString As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCustomSQLGetXML
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLGetXML")
                ' The SQL text goes as UTF-8, so any Unicode characters in literals or identifiers
                ' are preserved in transit.
                loc_Message.WriteUtf8String("aSQLText", aSQLText)
                ' The connection string is written as ANSI, unlike the SQL text, so characters
                ' outside the ANSI code page in it may not arrive unchanged at the server.
                loc_Message.WriteAnsiString("aConnectionString", aConnectionString)
                ' Both arguments must be written before finalizing; the write order and names here
                ' have to match the server's parameter list.
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' ReadXml returns the Result field as an XmlNode, whose structure depends entirely on how
        ''' the server renders the query result; nothing here inspects it.
        ''' </summary>
        Public Overridable Function EndCustomSQLGetXML(ByVal ___AsyncResult As System.IAsyncResult) As XmlNode Implements ISmartIMSService_Async.EndCustomSQLGetXML
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadXml("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CustomSQLGetXMLAsync(ByVal aSQLText As String, ByVal aConnectionString As String) As System.Threading.Tasks.Task(Of XmlNode) Implements ISmartIMSService_Async.CustomSQLGetXMLAsync
            ' Begin is called with both SQL arguments before FromAsync runs, so an error while
            ' building the request is thrown from this call rather than through the task.
            Return System.Threading.Tasks.Task(Of XmlNode).Factory.FromAsync(Me.BeginCustomSQLGetXML(aSQLText, aConnectionString, Nothing, Nothing), AddressOf Me.EndCustomSQLGetXML)
        End Function

        ''' <summary>
        ''' Same arguments and encodings as BeginCustomSQLGetXML, but sent to CustomSQLGetXMLString,
        ''' whose answer is read back as text instead of an XmlNode.
        ''' </summary>
        Public Overridable Function BeginCustomSQLGetXMLString(ByVal aSQLText As String, ByVal aConnectionString As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCustomSQLGetXMLString
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLGetXMLString")
                loc_Message.WriteUtf8String("aSQLText", aSQLText)
                loc_Message.WriteAnsiString("aConnectionString", aConnectionString)
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        Public Overridable Function EndCustomSQLGetXMLString(ByVal ___AsyncResult As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndCustomSQLGetXMLString
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' Read as a wide string even though the SQL went out as UTF-8; request and reply
                ' fields are encoded independently.
                Return loc_Message.ReadWideString("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        ''' <summary>
        ''' Gives the caller the XML as a plain string, leaving any parsing into a document to the
        ''' caller.
        ''' </summary>
        Public Overridable Function CustomSQLGetXMLStringAsync(ByVal aSQLText As String, ByVal aConnectionString As String) As System.Threading.Tasks.Task(Of String) Implements ISmartIMSService_Async.CustomSQLGetXMLStringAsync
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginCustomSQLGetXMLString(aSQLText, aConnectionString, Nothing, Nothing), AddressOf Me.EndCustomSQLGetXMLString)
        End Function
        ''' <summary>
        ''' Same two-argument layout as the CustomSQLGetXML calls, sent to CustomSQLClientCommand;
        ''' its single wide-string result is returned unchanged by EndCustomSQLClientCommand.
        ''' </summary>
        Public Overridable Function BeginCustomSQLClientCommand(ByVal aSQLText As String, ByVal aConnectionString As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCustomSQLClientCommand
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLClientCommand")
                loc_Message.WriteUtf8String("aSQLText", aSQLText)
                loc_Message.WriteAnsiString("aConnectionString", aConnectionString)
                loc_Message.FinalizeMessage()
                ' As in every Begin here, the IAsyncResult returned by the channel is the only
                ' handle through which the reply can later be read.
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Returns the wide-string Result of CustomSQLClientCommand; the Finally releases the
        ''' message even if decoding that string fails.
        ''' </summary>
        Public Overridable Function EndCustomSQLClientCommand(ByVal ___AsyncResult As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndCustomSQLClientCommand
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadWideString("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CustomSQLClientCommandAsync(ByVal aSQLText As String, ByVal aConnectionString As String) As System.Threading.Tasks.Task(Of String) Implements ISmartIMSService_Async.CustomSQLClientCommandAsync
            ' The task completes with the string from EndCustomSQLClientCommand and faults if that
            ' End call throws.
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginCustomSQLClientCommand(aSQLText, aConnectionString, Nothing, Nothing), AddressOf Me.EndCustomSQLClientCommand)
        End Function
#End Region

#Region "Check LicnseUserCount"
        ''' <summary>
        ''' Begins the parameterless CheckLicenseSTDAccountingUserCount call; this and the eight
        ''' license-count calls after it differ only in operation name, and each returns one Int32
        ''' read from Result.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseSTDAccountingUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseSTDAccountingUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseSTDAccountingUserCount")
                loc_Message.FinalizeMessage()
                ' Dispatches an argument-free request; everything the server needs to answer is
                ' identified by the operation name alone.
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Reads the count for CheckLicenseSTDAccountingUserCount; the IAsyncResult must come from
        ''' the matching Begin, since another operation's reply would be decoded under the same
        ''' field name.
        ''' </summary>
        Public Overridable Function EndCheckLicenseSTDAccountingUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseSTDAccountingUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicenseSTDAccountingUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseSTDAccountingUserCountAsync
            ' Awaiting this task yields the STD accounting count, for example 3 when the server's
            ' Result holds 3.
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicenseSTDAccountingUserCount(Nothing, Nothing), AddressOf EndCheckLicenseSTDAccountingUserCount)
        End Function

        ''' <summary>
        ''' Parameterless request for CheckLicenseSTDInventoryUserCount, built exactly like the
        ''' accounting variant above.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseSTDInventoryUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseSTDInventoryUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseSTDInventoryUserCount")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Int32 result of CheckLicenseSTDInventoryUserCount, read from Result and released in the
        ''' Finally whether or not the read succeeds.
        ''' </summary>
        Public Overridable Function EndCheckLicenseSTDInventoryUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseSTDInventoryUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicenseSTDInventoryUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseSTDInventoryUserCountAsync
            ' Wraps the STD inventory Begin/End pair into a Task(Of Integer).
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicenseSTDInventoryUserCount(Nothing, Nothing), AddressOf EndCheckLicenseSTDInventoryUserCount)
        End Function

        ''' <summary>
        ''' Parameterless request for CheckLicenseSTDFullUserCount.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseSTDFullUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseSTDFullUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseSTDFullUserCount")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Decodes the STD full user count; like the other End methods, it expects the message
        ''' carried by its own Begin's IAsyncResult.
        ''' </summary>
        Public Overridable Function EndCheckLicenseSTDFullUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseSTDFullUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicenseSTDFullUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseSTDFullUserCountAsync
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicenseSTDFullUserCount(Nothing, Nothing), AddressOf EndCheckLicenseSTDFullUserCount)
        End Function


        ''' <summary>
        ''' Parameterless request for CheckLicensePROAccountingUserCount, the PRO counterpart of the
        ''' STD accounting call.
        ''' </summary>
        Public Overridable Function BeginCheckLicensePROAccountingUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicensePROAccountingUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicensePROAccountingUserCount")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Reads the PRO accounting count as an Int32 from Result.
        ''' </summary>
        Public Overridable Function EndCheckLicensePROAccountingUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicensePROAccountingUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicensePROAccountingUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicensePROAccountingUserCountAsync
            ' Exceptions from starting the request surface synchronously here; failures during End
            ' fault the task.
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicensePROAccountingUserCount(Nothing, Nothing), AddressOf EndCheckLicensePROAccountingUserCount)
        End Function

        ''' <summary>
        ''' Parameterless request for CheckLicensePROInventoryUserCount.
        ''' </summary>
        Public Overridable Function BeginCheckLicensePROInventoryUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicensePROInventoryUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicensePROInventoryUserCount")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Reads the PRO inventory count as an Int32 from Result.
        ''' </summary>
        Public Overridable Function EndCheckLicensePROInventoryUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicensePROInventoryUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicensePROInventoryUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicensePROInventoryUserCountAsync
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicensePROInventoryUserCount(Nothing, Nothing), AddressOf EndCheckLicensePROInventoryUserCount)
        End Function

        ''' <summary>
        ''' Parameterless request for CheckLicensePROFullUserCount.
        ''' </summary>
        Public Overridable Function BeginCheckLicensePROFullUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicensePROFullUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicensePROFullUserCount")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Reads the PRO full count; the message is released in the Finally on every path past the
        ''' cast.
        ''' </summary>
        Public Overridable Function EndCheckLicensePROFullUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicensePROFullUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicensePROFullUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicensePROFullUserCountAsync
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicensePROFullUserCount(Nothing, Nothing), AddressOf EndCheckLicensePROFullUserCount)
        End Function


        ''' <summary>
        ''' Parameterless request for CheckLicenseENTAccountingUserCount, the ENT counterpart of the
        ''' STD and PRO accounting calls.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseENTAccountingUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseENTAccountingUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseENTAccountingUserCount")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Reads the ENT accounting count as an Int32 from Result.
        ''' </summary>
        Public Overridable Function EndCheckLicenseENTAccountingUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseENTAccountingUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicenseENTAccountingUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseENTAccountingUserCountAsync
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicenseENTAccountingUserCount(Nothing, Nothing), AddressOf EndCheckLicenseENTAccountingUserCount)
        End Function

        ''' <summary>
        ''' Parameterless request for CheckLicenseENTInventoryUserCount.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseENTInventoryUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseENTInventoryUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseENTInventoryUserCount")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Reads the ENT inventory count as an Int32 from Result.
        ''' </summary>
        Public Overridable Function EndCheckLicenseENTInventoryUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseENTInventoryUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicenseENTInventoryUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseENTInventoryUserCountAsync
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicenseENTInventoryUserCount(Nothing, Nothing), AddressOf EndCheckLicenseENTInventoryUserCount)
        End Function

        ''' <summary>
        ''' Parameterless request for CheckLicenseENTFullUserCount, the last of the nine
        ''' license-count operations in this group.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseENTFullUserCount(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseENTFullUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = ___GetMessage()
            Try
                loc_Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseENTFullUserCount")
                loc_Message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(loc_Message, ___Callback, ___UserData)

            Catch generatedExceptionName As Exception
                ___ClearMessage(loc_Message)
                Throw generatedExceptionName
            End Try
        End Function

        ''' <summary>
        ''' Reads the ENT full count; as with every End here, calling it with an IAsyncResult from
        ''' another operation decodes the wrong reply.
        ''' </summary>
        Public Overridable Function EndCheckLicenseENTFullUserCount(ByVal ___AsyncResult As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseENTFullUserCount
            Dim loc_Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return loc_Message.ReadInt32("Result")
            Finally
                ___ClearMessage(loc_Message)
            End Try
        End Function

        Public Overridable Function CheckLicenseENTFullUserCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseENTFullUserCountAsync
            ' Wraps the ENT full Begin/End pair so the count can be awaited as a Task(Of Integer).
            Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckLicenseENTFullUserCount(Nothing, Nothing), AddressOf EndCheckLicenseENTFullUserCount)
        End Function
#End Region

#End Region

#End Region

    End Class

#End Region
End Namespace
