' Client-side asynchronous calls to remote service operations, each built from a message obtained
' through ___GetMessage and sent over the proxy's ClientChannel. A Begin method initializes a
' request naming the library, the ActiveInterfaceName and the operation, writes each argument
' under its service parameter name, finalizes the message and dispatches it with the caller's
' callback and state. The matching End method casts the returned IAsyncResult to
' IClientAsyncResult, reads the Boolean "Result" plus any ByRef outputs from its Message, and
' always releases that message. Three operations also get a Task wrapper that calls Begin at once
' and lets FromAsync call End when the dispatch completes. Begin releases the message only when
' something fails before dispatch returns; otherwise release happens in End, so every successful
' Begin must be paired with exactly one End.
Option Strict Off
Option Explicit On

Imports System

Imports RemObjects.SDK
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Server
Imports RemObjects.SDK.Server

Namespace SmartIMSLibrary
    
    Partial Public Class SmartIMSService_AsyncProxy
        Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
        Implements ISmartIMSService_Async
        
        ''' <summary>
        ''' Completes a DoEInvoiceGetDocumentStatus call. It returns the service's Boolean "Result"
        ''' and fills four ByRef strings from the same reply. The argument must be an object the
        ''' channel produced for that call; any IAsyncResult that is not an IClientAsyncResult makes
        ''' the CType below throw InvalidCastException before anything is read or released.
        ''' </summary>
        Public Overridable Function EndDoEInvoiceGetDocumentStatus(ByVal ___AsyncResult As System.IAsyncResult, ByRef AcEInvoiceDocumentFlowID As String, ByRef AcEInvoiceDocumentStatusID As String, ByRef AcEInvoiceDocumentOverallStatusID As String, ByRef EInvoiceValidationLink As String) As Boolean Implements ISmartIMSService_Async.EndDoEInvoiceGetDocumentStatus
            Dim ___Result As Boolean
            ' The reply is reached through the async result's Message property rather than a new
            ' message. That same object is what the Finally block hands to ___ClearMessage.
            Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' Result is held in a local and copied to ___Result only after all four outputs
                ' are read. If a later read throws, the exception leaves the method with no return
                ' value, but ByRef outputs already assigned keep their new values in the caller's
                ' variables.
                Dim Result As Boolean = ___Message.ReadBoolean("Result")
                ' Each output is looked up by the quoted parameter name and read as an Ansi
                ' string. Renaming the ByRef parameter is harmless, but changing the quoted text
                ' or switching to a wide-string read changes what the reply must contain.
                AcEInvoiceDocumentFlowID = ___Message.ReadAnsiString("AcEInvoiceDocumentFlowID")
                AcEInvoiceDocumentStatusID = ___Message.ReadAnsiString("AcEInvoiceDocumentStatusID")
                AcEInvoiceDocumentOverallStatusID = ___Message.ReadAnsiString("AcEInvoiceDocumentOverallStatusID")
                ' This is read as an Ansi string. The GetSubmission_UpdateData request further
                ' down writes a field of the same name with WriteWideString; each operation
                ' follows its own service signature, so keep them independent when editing either.
                EInvoiceValidationLink = ___Message.ReadAnsiString("EInvoiceValidationLink")
                ___Result = Result
            Finally
                ' Runs on success and on a throwing read alike, so the reply message is released
                ' exactly once per End call. Moving this out of Finally would skip the release
                ' whenever a read fails.
                Me.___ClearMessage(___Message)
            End Try
            Return ___Result
        End Function

        ''' <summary>
        ''' Starts DoEInvoiceTestSetDocumentFlow with three string arguments and returns without
        ''' waiting for the reply. ___Callback and ___UserData go straight to AsyncDispatch in the
        ''' usual Begin/End pattern. The returned IAsyncResult must later be passed to
        ''' EndDoEInvoiceTestSetDocumentFlow to obtain the Boolean answer and free the message.
        ''' </summary>
        Public Overridable Function BeginDoEInvoiceTestSetDocumentFlow(ByVal DocumentType As String, ByVal DocumentNumber As String, ByVal AcEInvoiceDocumentFlowID As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceTestSetDocumentFlow
            Dim ___Result As System.IAsyncResult
            ' From this point until AsyncDispatch returns, this method is responsible for the
            ' message and releases it itself if anything throws.
            Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try 
                ' Sets up the request with the channel, the fixed library name, the proxy's
                ' current ActiveInterfaceName and the operation name. The quoted operation name
                ' selects the server-side method; the local Begin/End method names are never sent.
                ' This precedes the writes so they go into the initialized request.
                ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DoEInvoiceTestSetDocumentFlow")
                ' Arguments are written under the service's parameter names, in signature order.
                ' Only the quoted names and the writer type (Ansi here) matter on the wire; local
                ' variable names do not.
                ___Message.WriteAnsiString("DocumentType", DocumentType)
                ___Message.WriteAnsiString("DocumentNumber", DocumentNumber)
                ___Message.WriteAnsiString("AcEInvoiceDocumentFlowID", AcEInvoiceDocumentFlowID)

                ' Closes the request body. AsyncDispatch is only reached after this, so the
                ' channel never receives a half-built message.
                ___Message.FinalizeMessage()
                ' The channel's IAsyncResult is returned to the caller. It is the object End later
                ' casts to IClientAsyncResult to recover the reply.
                ___Result = Me.ClientChannel.AsyncDispatch(___Message,___Callback,___UserData)
            Catch e As Exception
                ' Any exception above, including one from AsyncDispatch itself, lands here. The
                ' message is released before rethrowing, and since no async result was returned,
                ' no End call follows for it.
                Me.___ClearMessage(___Message)
                Throw e
            End Try
            Return ___Result
        End Function

        ''' <summary>
        ''' Completes DoEInvoiceTestSetDocumentFlow. The operation has no output parameters, so
        ''' Result is the only value read from the reply.
        ''' </summary>
        Public Overridable Function EndDoEInvoiceTestSetDocumentFlow(ByVal ___AsyncResult As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndDoEInvoiceTestSetDocumentFlow
            Dim ___Result As Boolean
            Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' False here is a value the service sent back. A failed read does not become
                ' False; it surfaces as an exception thrown out of this method after the Finally
                ' block runs.
                Dim Result As Boolean = ___Message.ReadBoolean("Result")

                ___Result = Result
            Finally
                ' Unlike Begin, which releases only on failure, End releases on every path.
                ' Together the two methods release each message exactly once.
                Me.___ClearMessage(___Message)
            End Try
            Return ___Result
        End Function

        ''' <summary>
        ''' Task-based form of the same operation, with no callback or user state. FromAsync calls
        ''' EndDoEInvoiceTestSetDocumentFlow once the Begin result completes, so the Task's value is
        ''' the Boolean End read. For example, a reply with Result True completes the Task with
        ''' True.
        ''' </summary>
        Public Overridable Function DoEInvoiceTestSetDocumentFlowAsync(ByVal DocumentType As String, ByVal DocumentNumber As String, ByVal AcEInvoiceDocumentFlowID As String) As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.DoEInvoiceTestSetDocumentFlowAsync
            ' Begin runs on the calling thread before FromAsync receives its result. An exception
            ' from Begin, such as a failed dispatch, is therefore thrown directly to the caller
            ' instead of being stored in the Task. Exceptions from End fault the returned Task
            ' instead.
            Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginDoEInvoiceTestSetDocumentFlow(DocumentType, DocumentNumber, AcEInvoiceDocumentFlowID, Nothing, Nothing), AddressOf Me.EndDoEInvoiceTestSetDocumentFlow)
        End Function

        ''' <summary>
        ''' Starts DoEInvoiceActions_SubmitDocument_UpdateData with thirty data arguments, followed
        ''' by the callback and user state. They carry identifiers, status IDs, rejection details,
        ''' the submission request and response records, and process log fields. Flags such as
        ''' EInvoiceSubmissionDocumentIsRejected are Strings and are sent as text, not as Booleans.
        ''' </summary>
        Public Overridable Function BeginDoEInvoiceActions_SubmitDocument_UpdateData(ByVal AcEInvoiceTransactionMID As String, ByVal AcEInvoiceDocumentFlowID As String, ByVal AcEInvoiceDocumentStatusID As String, ByVal AcEInvoiceDocumentOverallStatusID As String, ByVal EInvoiceSubmissionUUID As String, ByVal EInvoiceValidationUUID As String, ByVal EInvoiceSubmissionDocumentUUID As String, ByVal EInvoiceSubmissionDocumentInvoiceCodeNumber As String, ByVal EInvoiceSubmissionDocumentIsRejected As String, ByVal EInvoiceSubmissionDocumentRejectedErrorCode As String, ByVal EInvoiceSubmissionDocumentRejectedErrorMessage As String, ByVal EInvoiceSubmissionDocumentRejectedErrorTarget As String, ByVal EInvoiceSubmissionDocumentRejectedErrorDetails As String, ByVal EInvoiceSubmissionRequestDate As Date, ByVal EInvoiceSubmissionRequestBy As String, ByVal EInvoiceSubmissionRequestBody As String, ByVal EInvoiceSubmissionResponseDate As Date, ByVal EInvoiceSubmissionResponseBy As String, ByVal EInvoiceSubmissionResponseBody As String, ByVal EInvoiceSubmissionResponseIsError As String, ByVal EInvoiceSubmissionResponseErrorHttpStatusCode As String, ByVal EInvoiceSubmissionResponseErrorCode As String, ByVal EInvoiceSubmissionResponseErrorMessage As String, ByVal EInvoiceSubmissionResponseErrorTarget As String, ByVal EInvoiceSubmissionResponseErrorDetails As String, ByVal EInvoiceProcessLog As String, ByVal EInvoiceProcessBy As String, ByVal EInvoiceProcessName As String, ByVal EInvoiceProcessStartDate As Date, ByVal EInvoiceProcessEndDate As Date, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceActions_SubmitDocument_UpdateData
            Dim ___Result As System.IAsyncResult
            Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try 
                ' The same initialize, write, finalize, dispatch sequence as the other Begin
                ' methods, so the same message-ownership rule applies.
                ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DoEInvoiceActions_SubmitDocument_UpdateData")
                ' Writes follow the parameter list one for one. When a parameter is added or
                ' moved, change the signature, this block, the interface member and the Async
                ' wrapper's forwarding list together, because the wrapper passes arguments by
                ' position.
                ___Message.WriteAnsiString("AcEInvoiceTransactionMID", AcEInvoiceTransactionMID)
                ___Message.WriteAnsiString("AcEInvoiceDocumentFlowID", AcEInvoiceDocumentFlowID)
                ___Message.WriteAnsiString("AcEInvoiceDocumentStatusID", AcEInvoiceDocumentStatusID)
                ___Message.WriteAnsiString("AcEInvoiceDocumentOverallStatusID", AcEInvoiceDocumentOverallStatusID)
                ___Message.WriteAnsiString("EInvoiceSubmissionUUID", EInvoiceSubmissionUUID)
                ___Message.WriteAnsiString("EInvoiceValidationUUID", EInvoiceValidationUUID)
                ___Message.WriteAnsiString("EInvoiceSubmissionDocumentUUID", EInvoiceSubmissionDocumentUUID)
                ___Message.WriteAnsiString("EInvoiceSubmissionDocumentInvoiceCodeNumber", EInvoiceSubmissionDocumentInvoiceCodeNumber)
                ___Message.WriteAnsiString("EInvoiceSubmissionDocumentIsRejected", EInvoiceSubmissionDocumentIsRejected)
                ___Message.WriteAnsiString("EInvoiceSubmissionDocumentRejectedErrorCode", EInvoiceSubmissionDocumentRejectedErrorCode)
                ' The rejection message, target and details switch to WriteWideString, so they
                ' keep full Unicode text. The rejection code and flag above stay Ansi; changing a
                ' field's writer changes its wire type and must match the service.
                ___Message.WriteWideString("EInvoiceSubmissionDocumentRejectedErrorMessage", EInvoiceSubmissionDocumentRejectedErrorMessage)
                ___Message.WriteWideString("EInvoiceSubmissionDocumentRejectedErrorTarget", EInvoiceSubmissionDocumentRejectedErrorTarget)
                ___Message.WriteWideString("EInvoiceSubmissionDocumentRejectedErrorDetails", EInvoiceSubmissionDocumentRejectedErrorDetails)
                ' Date parameters are value types and can never be Nothing. A caller that leaves
                ' one unset sends Date's default value (Date.MinValue), and nothing here marks it
                ' as missing.
                ___Message.WriteDateTime("EInvoiceSubmissionRequestDate", EInvoiceSubmissionRequestDate)
                ___Message.WriteAnsiString("EInvoiceSubmissionRequestBy", EInvoiceSubmissionRequestBy)
                ' The raw request and response bodies are sent as wide strings, so their content
                ' is passed through unchanged as Unicode text.
                ___Message.WriteWideString("EInvoiceSubmissionRequestBody", EInvoiceSubmissionRequestBody)
                ___Message.WriteDateTime("EInvoiceSubmissionResponseDate", EInvoiceSubmissionResponseDate)
                ___Message.WriteAnsiString("EInvoiceSubmissionResponseBy", EInvoiceSubmissionResponseBy)
                ___Message.WriteWideString("EInvoiceSubmissionResponseBody", EInvoiceSubmissionResponseBody)
                ___Message.WriteAnsiString("EInvoiceSubmissionResponseIsError", EInvoiceSubmissionResponseIsError)
                ' The HTTP status code travels as an Ansi string. Because Option Strict is Off, an
                ' Integer argument such as 400 is implicitly converted to the text "400" at the
                ' call site.
                ___Message.WriteAnsiString("EInvoiceSubmissionResponseErrorHttpStatusCode", EInvoiceSubmissionResponseErrorHttpStatusCode)
                ___Message.WriteAnsiString("EInvoiceSubmissionResponseErrorCode", EInvoiceSubmissionResponseErrorCode)
                ___Message.WriteWideString("EInvoiceSubmissionResponseErrorMessage", EInvoiceSubmissionResponseErrorMessage)
                ___Message.WriteWideString("EInvoiceSubmissionResponseErrorTarget", EInvoiceSubmissionResponseErrorTarget)
                ___Message.WriteWideString("EInvoiceSubmissionResponseErrorDetails", EInvoiceSubmissionResponseErrorDetails)
                ' The process log is wide, while the process By and Name fields are Ansi.
                ' GetSubmission_UpdateData below writes these five process fields with the same
                ' writer types.
                ___Message.WriteWideString("EInvoiceProcessLog", EInvoiceProcessLog)
                ___Message.WriteAnsiString("EInvoiceProcessBy", EInvoiceProcessBy)
                ___Message.WriteAnsiString("EInvoiceProcessName", EInvoiceProcessName)
                ___Message.WriteDateTime("EInvoiceProcessStartDate", EInvoiceProcessStartDate)
                ___Message.WriteDateTime("EInvoiceProcessEndDate", EInvoiceProcessEndDate)

                ___Message.FinalizeMessage()
                ' Dispatch only happens after FinalizeMessage. If it throws, the Catch below still
                ' owns and releases the message.
                ___Result = Me.ClientChannel.AsyncDispatch(___Message,___Callback,___UserData)
            Catch e As Exception
                ' On failure the message is released and the exception rethrown. The caller gets
                ' no IAsyncResult, so EndDoEInvoiceActions_SubmitDocument_UpdateData must not be
                ' called for this attempt.
                Me.___ClearMessage(___Message)
                Throw e
            End Try
            Return ___Result
        End Function

        ''' <summary>
        ''' Completes the submit-data update and returns only the service's Boolean. None of the
        ''' thirty sent values come back through this method.
        ''' </summary>
        Public Overridable Function EndDoEInvoiceActions_SubmitDocument_UpdateData(ByVal ___AsyncResult As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndDoEInvoiceActions_SubmitDocument_UpdateData
            Dim ___Result As Boolean
            Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' A reply without a readable Result causes an exception here. The Finally block
                ' below still releases the message before the exception propagates.
                Dim Result As Boolean = ___Message.ReadBoolean("Result")

                ___Result = Result
            Finally
                Me.___ClearMessage(___Message)
            End Try
            Return ___Result
        End Function

        ''' <summary>
        ''' Forwards all thirty arguments positionally to the Begin method, followed by Nothing for
        ''' the callback and Nothing for the state. Many neighbouring parameters are Strings, so a
        ''' reordering in one signature that is not mirrored here would swap values without any
        ''' compile error.
        ''' </summary>
        Public Overridable Function DoEInvoiceActions_SubmitDocument_UpdateDataAsync(ByVal AcEInvoiceTransactionMID As String, ByVal AcEInvoiceDocumentFlowID As String, ByVal AcEInvoiceDocumentStatusID As String, ByVal AcEInvoiceDocumentOverallStatusID As String, ByVal EInvoiceSubmissionUUID As String, ByVal EInvoiceValidationUUID As String, ByVal EInvoiceSubmissionDocumentUUID As String, ByVal EInvoiceSubmissionDocumentInvoiceCodeNumber As String, ByVal EInvoiceSubmissionDocumentIsRejected As String, ByVal EInvoiceSubmissionDocumentRejectedErrorCode As String, ByVal EInvoiceSubmissionDocumentRejectedErrorMessage As String, ByVal EInvoiceSubmissionDocumentRejectedErrorTarget As String, ByVal EInvoiceSubmissionDocumentRejectedErrorDetails As String, ByVal EInvoiceSubmissionRequestDate As Date, ByVal EInvoiceSubmissionRequestBy As String, ByVal EInvoiceSubmissionRequestBody As String, ByVal EInvoiceSubmissionResponseDate As Date, ByVal EInvoiceSubmissionResponseBy As String, ByVal EInvoiceSubmissionResponseBody As String, ByVal EInvoiceSubmissionResponseIsError As String, ByVal EInvoiceSubmissionResponseErrorHttpStatusCode As String, ByVal EInvoiceSubmissionResponseErrorCode As String, ByVal EInvoiceSubmissionResponseErrorMessage As String, ByVal EInvoiceSubmissionResponseErrorTarget As String, ByVal EInvoiceSubmissionResponseErrorDetails As String, ByVal EInvoiceProcessLog As String, ByVal EInvoiceProcessBy As String, ByVal EInvoiceProcessName As String, ByVal EInvoiceProcessStartDate As Date, ByVal EInvoiceProcessEndDate As Date) As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.DoEInvoiceActions_SubmitDocument_UpdateDataAsync
            Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginDoEInvoiceActions_SubmitDocument_UpdateData(AcEInvoiceTransactionMID, AcEInvoiceDocumentFlowID, AcEInvoiceDocumentStatusID, AcEInvoiceDocumentOverallStatusID, EInvoiceSubmissionUUID, EInvoiceValidationUUID, EInvoiceSubmissionDocumentUUID, EInvoiceSubmissionDocumentInvoiceCodeNumber, EInvoiceSubmissionDocumentIsRejected, EInvoiceSubmissionDocumentRejectedErrorCode, EInvoiceSubmissionDocumentRejectedErrorMessage, EInvoiceSubmissionDocumentRejectedErrorTarget, EInvoiceSubmissionDocumentRejectedErrorDetails, EInvoiceSubmissionRequestDate, EInvoiceSubmissionRequestBy, EInvoiceSubmissionRequestBody, EInvoiceSubmissionResponseDate, EInvoiceSubmissionResponseBy, EInvoiceSubmissionResponseBody, EInvoiceSubmissionResponseIsError, EInvoiceSubmissionResponseErrorHttpStatusCode, EInvoiceSubmissionResponseErrorCode, EInvoiceSubmissionResponseErrorMessage, EInvoiceSubmissionResponseErrorTarget, EInvoiceSubmissionResponseErrorDetails, EInvoiceProcessLog, EInvoiceProcessBy, EInvoiceProcessName, EInvoiceProcessStartDate, EInvoiceProcessEndDate, Nothing, Nothing), AddressOf Me.EndDoEInvoiceActions_SubmitDocument_UpdateData)
        End Function

        ''' <summary>
        ''' Starts DoEInvoiceActions_GetSubmission_UpdateData with fifty-two data arguments. They
        ''' cover the validation result, the get-submission request and response records, the
        ''' per-document output fields and the process log, followed by the callback and user state.
        ''' Dispatch and release follow the same rules as the other Begin methods.
        ''' </summary>
        Public Overridable Function BeginDoEInvoiceActions_GetSubmission_UpdateData(ByVal AcEInvoiceTransactionMID As String, ByVal AcEInvoiceDocumentFlowID As String, ByVal AcEInvoiceDocumentStatusID As String, ByVal AcEInvoiceDocumentOverallStatusID As String, ByVal EInvoiceSubmissionUUID As String, ByVal EInvoiceValidationUUID As String, ByVal EInvoiceValidationDateTime As Date, ByVal EInvoiceValidationDate As Date, ByVal EInvoiceValidationLink As String, ByVal EInvoiceGetSubmissionRequestDate As Date, ByVal EInvoiceGetSubmissionRequestBy As String, ByVal EInvoiceGetSubmissionRequestBody As String, ByVal EInvoiceGetSubmissionResponseDate As Date, ByVal EInvoiceGetSubmissionResponseBy As String, ByVal EInvoiceGetSubmissionResponseBody As String, ByVal EInvoiceGetSubmissionResponseIsError As String, ByVal EInvoiceGetSubmissionResponseErrorHttpStatusCode As String, ByVal EInvoiceGetSubmissionResponseErrorCode As String, ByVal EInvoiceGetSubmissionResponseErrorMessage As String, ByVal EInvoiceGetSubmissionResponseErrorTarget As String, ByVal EInvoiceGetSubmissionResponseErrorDetails As String, ByVal EInvoiceGetSubmissionOutputSubmissionUUID As String, ByVal EInvoiceGetSubmissionOutputDocumentCount As Integer, ByVal EInvoiceGetSubmissionOutputDateTimeReceived As Date, ByVal EInvoiceGetSubmissionOutputOverallStatus As String, ByVal EInvoiceGetSubmissionOutputDocumentUUID As String, ByVal EInvoiceGetSubmissionOutputDocumentSubmissionUUID As String, ByVal EInvoiceGetSubmissionOutputDocumentLongID As String, ByVal EInvoiceGetSubmissionOutputDocumentInternalID As String, ByVal EInvoiceGetSubmissionOutputDocumentTypeName As String, ByVal EInvoiceGetSubmissionOutputDocumentTypeVersionName As String, ByVal EInvoiceGetSubmissionOutputDocumentIssuerTIN As String, ByVal EInvoiceGetSubmissionOutputDocumentIssuerName As String, ByVal EInvoiceGetSubmissionOutputDocumentReceiverID As String, ByVal EInvoiceGetSubmissionOutputDocumentReceiverName As String, ByVal EInvoiceGetSubmissionOutputDocumentDateTimeIssued As Date, ByVal EInvoiceGetSubmissionOutputDocumentDateTimeReceived As Date, ByVal EInvoiceGetSubmissionOutputDocumentDateTimeValidated As Date, ByVal EInvoiceGetSubmissionOutputDocumentTotalSales As Decimal, ByVal EInvoiceGetSubmissionOutputDocumentTotalDiscount As Decimal, ByVal EInvoiceGetSubmissionOutputDocumentNetAmount As Decimal, ByVal EInvoiceGetSubmissionOutputDocumentTotal As Decimal, ByVal EInvoiceGetSubmissionOutputDocumentStatus As String, ByVal EInvoiceGetSubmissionOutputCancelDateTime As Date, ByVal EInvoiceGetSubmissionOutputRejectRequestDateTime As Date, ByVal EInvoiceGetSubmissionOutputDocumentStatusReason As String, ByVal EInvoiceGetSubmissionOutputDocumentCreatedByUserID As String, ByVal EInvoiceProcessLog As String, ByVal EInvoiceProcessBy As String, ByVal EInvoiceProcessName As String, ByVal EInvoiceProcessStartDate As Date, ByVal EInvoiceProcessEndDate As Date, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceActions_GetSubmission_UpdateData
            Dim ___Result As System.IAsyncResult
            Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try 
                ' The operation name here is distinct from the submit-data operation, even though
                ' many field names are shared. The two requests are separate service calls.
                ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DoEInvoiceActions_GetSubmission_UpdateData")
                ___Message.WriteAnsiString("AcEInvoiceTransactionMID", AcEInvoiceTransactionMID)
                ___Message.WriteAnsiString("AcEInvoiceDocumentFlowID", AcEInvoiceDocumentFlowID)
                ___Message.WriteAnsiString("AcEInvoiceDocumentStatusID", AcEInvoiceDocumentStatusID)
                ___Message.WriteAnsiString("AcEInvoiceDocumentOverallStatusID", AcEInvoiceDocumentOverallStatusID)
                ___Message.WriteAnsiString("EInvoiceSubmissionUUID", EInvoiceSubmissionUUID)
                ___Message.WriteAnsiString("EInvoiceValidationUUID", EInvoiceValidationUUID)
                ' Both validation fields are full Date values written with WriteDateTime. Nothing
                ' here strips the time part of EInvoiceValidationDate, so any date-only meaning
                ' depends on what the caller passes.
                ___Message.WriteDateTime("EInvoiceValidationDateTime", EInvoiceValidationDateTime)
                ___Message.WriteDateTime("EInvoiceValidationDate", EInvoiceValidationDate)
                ' The validation link is written as a wide string in this request.
                ___Message.WriteWideString("EInvoiceValidationLink", EInvoiceValidationLink)
                ___Message.WriteDateTime("EInvoiceGetSubmissionRequestDate", EInvoiceGetSubmissionRequestDate)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionRequestBy", EInvoiceGetSubmissionRequestBy)
                ___Message.WriteWideString("EInvoiceGetSubmissionRequestBody", EInvoiceGetSubmissionRequestBody)
                ___Message.WriteDateTime("EInvoiceGetSubmissionResponseDate", EInvoiceGetSubmissionResponseDate)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionResponseBy", EInvoiceGetSubmissionResponseBy)
                ___Message.WriteWideString("EInvoiceGetSubmissionResponseBody", EInvoiceGetSubmissionResponseBody)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionResponseIsError", EInvoiceGetSubmissionResponseIsError)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionResponseErrorHttpStatusCode", EInvoiceGetSubmissionResponseErrorHttpStatusCode)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionResponseErrorCode", EInvoiceGetSubmissionResponseErrorCode)
                ___Message.WriteWideString("EInvoiceGetSubmissionResponseErrorMessage", EInvoiceGetSubmissionResponseErrorMessage)
                ___Message.WriteWideString("EInvoiceGetSubmissionResponseErrorTarget", EInvoiceGetSubmissionResponseErrorTarget)
                ___Message.WriteWideString("EInvoiceGetSubmissionResponseErrorDetails", EInvoiceGetSubmissionResponseErrorDetails)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputSubmissionUUID", EInvoiceGetSubmissionOutputSubmissionUUID)
                ' The document count is the only integer in this request and is written with
                ' WriteInt32. A VB Integer is 32 bits, so every value fits without truncation.
                ___Message.WriteInt32("EInvoiceGetSubmissionOutputDocumentCount", EInvoiceGetSubmissionOutputDocumentCount)
                ___Message.WriteDateTime("EInvoiceGetSubmissionOutputDateTimeReceived", EInvoiceGetSubmissionOutputDateTimeReceived)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputOverallStatus", EInvoiceGetSubmissionOutputOverallStatus)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentUUID", EInvoiceGetSubmissionOutputDocumentUUID)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentSubmissionUUID", EInvoiceGetSubmissionOutputDocumentSubmissionUUID)
                ' LongID is written as a wide string while the neighbouring UUIDs and internal ID
                ' are Ansi. Changing it to Ansi would alter its wire type.
                ___Message.WriteWideString("EInvoiceGetSubmissionOutputDocumentLongID", EInvoiceGetSubmissionOutputDocumentLongID)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentInternalID", EInvoiceGetSubmissionOutputDocumentInternalID)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentTypeName", EInvoiceGetSubmissionOutputDocumentTypeName)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentTypeVersionName", EInvoiceGetSubmissionOutputDocumentTypeVersionName)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentIssuerTIN", EInvoiceGetSubmissionOutputDocumentIssuerTIN)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentIssuerName", EInvoiceGetSubmissionOutputDocumentIssuerName)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentReceiverID", EInvoiceGetSubmissionOutputDocumentReceiverID)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentReceiverName", EInvoiceGetSubmissionOutputDocumentReceiverName)
                ___Message.WriteDateTime("EInvoiceGetSubmissionOutputDocumentDateTimeIssued", EInvoiceGetSubmissionOutputDocumentDateTimeIssued)
                ___Message.WriteDateTime("EInvoiceGetSubmissionOutputDocumentDateTimeReceived", EInvoiceGetSubmissionOutputDocumentDateTimeReceived)
                ___Message.WriteDateTime("EInvoiceGetSubmissionOutputDocumentDateTimeValidated", EInvoiceGetSubmissionOutputDocumentDateTimeValidated)
                ' The four amounts go out as Decimal values exactly as given, with no arithmetic
                ' or cross-check. For example, TotalSales 100.00, TotalDiscount 10.00 and
                ' NetAmount 95.00 would all be sent unchanged, because no consistency check is
                ' done here.
                ___Message.WriteDecimal("EInvoiceGetSubmissionOutputDocumentTotalSales", EInvoiceGetSubmissionOutputDocumentTotalSales)
                ___Message.WriteDecimal("EInvoiceGetSubmissionOutputDocumentTotalDiscount", EInvoiceGetSubmissionOutputDocumentTotalDiscount)
                ___Message.WriteDecimal("EInvoiceGetSubmissionOutputDocumentNetAmount", EInvoiceGetSubmissionOutputDocumentNetAmount)
                ___Message.WriteDecimal("EInvoiceGetSubmissionOutputDocumentTotal", EInvoiceGetSubmissionOutputDocumentTotal)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentStatus", EInvoiceGetSubmissionOutputDocumentStatus)
                ' Cancel and reject-request times are plain Date values and cannot be Nothing. A
                ' document that was never cancelled still sends whatever Date the caller supplied,
                ' Date.MinValue if it was left unset.
                ___Message.WriteDateTime("EInvoiceGetSubmissionOutputCancelDateTime", EInvoiceGetSubmissionOutputCancelDateTime)
                ___Message.WriteDateTime("EInvoiceGetSubmissionOutputRejectRequestDateTime", EInvoiceGetSubmissionOutputRejectRequestDateTime)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentStatusReason", EInvoiceGetSubmissionOutputDocumentStatusReason)
                ___Message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentCreatedByUserID", EInvoiceGetSubmissionOutputDocumentCreatedByUserID)
                ' These five process fields use the same names and writer types as in the
                ' submit-data request, so the same caller-side logging values can feed both
                ' operations.
                ___Message.WriteWideString("EInvoiceProcessLog", EInvoiceProcessLog)
                ___Message.WriteAnsiString("EInvoiceProcessBy", EInvoiceProcessBy)
                ___Message.WriteAnsiString("EInvoiceProcessName", EInvoiceProcessName)
                ___Message.WriteDateTime("EInvoiceProcessStartDate", EInvoiceProcessStartDate)
                ___Message.WriteDateTime("EInvoiceProcessEndDate", EInvoiceProcessEndDate)

                ___Message.FinalizeMessage()
                ' Returns the channel's IAsyncResult only after all fifty-two fields are written
                ' and the message is finalized.
                ___Result = Me.ClientChannel.AsyncDispatch(___Message,___Callback,___UserData)
            Catch e As Exception
                ' The message is released if initialization, any write, finalization or dispatch
                ' throws. Without this, a failed Begin would leave the message unreleased, since
                ' no End call can follow.
                Me.___ClearMessage(___Message)
                Throw e
            End Try
            Return ___Result
        End Function

        ''' <summary>
        ''' Completes the get-submission update and returns the service's Boolean. The argument must
        ''' be the IAsyncResult from BeginDoEInvoiceActions_GetSubmission_UpdateData.
        ''' </summary>
        Public Overridable Function EndDoEInvoiceActions_GetSubmission_UpdateData(ByVal ___AsyncResult As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndDoEInvoiceActions_GetSubmission_UpdateData
            Dim ___Result As Boolean
            Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' Only Result is read. The fifty-two values sent in the request are not echoed
                ' back, so callers keep their own copies if they need them afterwards.
                Dim Result As Boolean = ___Message.ReadBoolean("Result")

                ___Result = Result
            Finally
                ' The message is released on both success and failure, completing the ownership
                ' handed over when Begin returned.
                Me.___ClearMessage(___Message)
            End Try
            Return ___Result
        End Function

        ''' <summary>
        ''' Task wrapper for the get-submission update. The Task completes with the Boolean read by
        ''' EndDoEInvoiceActions_GetSubmission_UpdateData, and exceptions from Begin are thrown
        ''' immediately rather than stored in the Task.
        ''' </summary>
        Public Overridable Function DoEInvoiceActions_GetSubmission_UpdateDataAsync(ByVal AcEInvoiceTransactionMID As String, ByVal AcEInvoiceDocumentFlowID As String, ByVal AcEInvoiceDocumentStatusID As String, ByVal AcEInvoiceDocumentOverallStatusID As String, ByVal EInvoiceSubmissionUUID As String, ByVal EInvoiceValidationUUID As String, ByVal EInvoiceValidationDateTime As Date, ByVal EInvoiceValidationDate As Date, ByVal EInvoiceValidationLink As String, ByVal EInvoiceGetSubmissionRequestDate As Date, ByVal EInvoiceGetSubmissionRequestBy As String, ByVal EInvoiceGetSubmissionRequestBody As String, ByVal EInvoiceGetSubmissionResponseDate As Date, ByVal EInvoiceGetSubmissionResponseBy As String, ByVal EInvoiceGetSubmissionResponseBody As String, ByVal EInvoiceGetSubmissionResponseIsError As String, ByVal EInvoiceGetSubmissionResponseErrorHttpStatusCode As String, ByVal EInvoiceGetSubmissionResponseErrorCode As String, ByVal EInvoiceGetSubmissionResponseErrorMessage As String, ByVal EInvoiceGetSubmissionResponseErrorTarget As String, ByVal EInvoiceGetSubmissionResponseErrorDetails As String, ByVal EInvoiceGetSubmissionOutputSubmissionUUID As String, ByVal EInvoiceGetSubmissionOutputDocumentCount As Integer, ByVal EInvoiceGetSubmissionOutputDateTimeReceived As Date, ByVal EInvoiceGetSubmissionOutputOverallStatus As String, ByVal EInvoiceGetSubmissionOutputDocumentUUID As String, ByVal EInvoiceGetSubmissionOutputDocumentSubmissionUUID As String, ByVal EInvoiceGetSubmissionOutputDocumentLongID As String, ByVal EInvoiceGetSubmissionOutputDocumentInternalID As String, ByVal EInvoiceGetSubmissionOutputDocumentTypeName As String, ByVal EInvoiceGetSubmissionOutputDocumentTypeVersionName As String, ByVal EInvoiceGetSubmissionOutputDocumentIssuerTIN As String, ByVal EInvoiceGetSubmissionOutputDocumentIssuerName As String, ByVal EInvoiceGetSubmissionOutputDocumentReceiverID As String, ByVal EInvoiceGetSubmissionOutputDocumentReceiverName As String, ByVal EInvoiceGetSubmissionOutputDocumentDateTimeIssued As Date, ByVal EInvoiceGetSubmissionOutputDocumentDateTimeReceived As Date, ByVal EInvoiceGetSubmissionOutputDocumentDateTimeValidated As Date, ByVal EInvoiceGetSubmissionOutputDocumentTotalSales As Decimal, ByVal EInvoiceGetSubmissionOutputDocumentTotalDiscount As Decimal, ByVal EInvoiceGetSubmissionOutputDocumentNetAmount As Decimal, ByVal EInvoiceGetSubmissionOutputDocumentTotal As Decimal, ByVal EInvoiceGetSubmissionOutputDocumentStatus As String, ByVal EInvoiceGetSubmissionOutputCancelDateTime As Date, ByVal EInvoiceGetSubmissionOutputRejectRequestDateTime As Date, ByVal EInvoiceGetSubmissionOutputDocumentStatusReason As String, ByVal EInvoiceGetSubmissionOutputDocumentCreatedByUserID As String, ByVal EInvoiceProcessLog As String, ByVal EInvoiceProcessBy As String, ByVal EInvoiceProcessName As String, ByVal EInvoiceProcessStartDate As Date, ByVal EInvoiceProcessEndDate As Date) As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.DoEInvoiceActions_GetSubmission_UpdateDataAsync
            ' All fifty-two arguments are forwarded positionally, then Nothing for the callback
            ' and state. Keep this list in the same order as the Begin signature, because adjacent
            ' String, Date and Decimal parameters of the same type would accept swapped values
            ' without complaint.
            Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginDoEInvoiceActions_GetSubmission_UpdateData(AcEInvoiceTransactionMID, AcEInvoiceDocumentFlowID, AcEInvoiceDocumentStatusID, AcEInvoiceDocumentOverallStatusID, EInvoiceSubmissionUUID, EInvoiceValidationUUID, EInvoiceValidationDateTime, EInvoiceValidationDate, EInvoiceValidationLink, EInvoiceGetSubmissionRequestDate, EInvoiceGetSubmissionRequestBy, EInvoiceGetSubmissionRequestBody, EInvoiceGetSubmissionResponseDate, EInvoiceGetSubmissionResponseBy, EInvoiceGetSubmissionResponseBody, EInvoiceGetSubmissionResponseIsError, EInvoiceGetSubmissionResponseErrorHttpStatusCode, EInvoiceGetSubmissionResponseErrorCode, EInvoiceGetSubmissionResponseErrorMessage, EInvoiceGetSubmissionResponseErrorTarget, EInvoiceGetSubmissionResponseErrorDetails, EInvoiceGetSubmissionOutputSubmissionUUID, EInvoiceGetSubmissionOutputDocumentCount, EInvoiceGetSubmissionOutputDateTimeReceived, EInvoiceGetSubmissionOutputOverallStatus, EInvoiceGetSubmissionOutputDocumentUUID, EInvoiceGetSubmissionOutputDocumentSubmissionUUID, EInvoiceGetSubmissionOutputDocumentLongID, EInvoiceGetSubmissionOutputDocumentInternalID, EInvoiceGetSubmissionOutputDocumentTypeName, EInvoiceGetSubmissionOutputDocumentTypeVersionName, EInvoiceGetSubmissionOutputDocumentIssuerTIN, EInvoiceGetSubmissionOutputDocumentIssuerName, EInvoiceGetSubmissionOutputDocumentReceiverID, EInvoiceGetSubmissionOutputDocumentReceiverName, EInvoiceGetSubmissionOutputDocumentDateTimeIssued, EInvoiceGetSubmissionOutputDocumentDateTimeReceived, EInvoiceGetSubmissionOutputDocumentDateTimeValidated, EInvoiceGetSubmissionOutputDocumentTotalSales, EInvoiceGetSubmissionOutputDocumentTotalDiscount, EInvoiceGetSubmissionOutputDocumentNetAmount, EInvoiceGetSubmissionOutputDocumentTotal, EInvoiceGetSubmissionOutputDocumentStatus, EInvoiceGetSubmissionOutputCancelDateTime, EInvoiceGetSubmissionOutputRejectRequestDateTime, EInvoiceGetSubmissionOutputDocumentStatusReason, EInvoiceGetSubmissionOutputDocumentCreatedByUserID, EInvoiceProcessLog, EInvoiceProcessBy, EInvoiceProcessName, EInvoiceProcessStartDate, EInvoiceProcessEndDate, Nothing, Nothing), AddressOf Me.EndDoEInvoiceActions_GetSubmission_UpdateData)
        End Function

    End Class

End Namespace
