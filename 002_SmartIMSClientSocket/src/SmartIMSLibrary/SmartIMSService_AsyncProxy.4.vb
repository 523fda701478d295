' Client-side asynchronous proxy for a set of parameterless remote calls on the SmartIMSLibrary
' service. Three of the calls return license user counts as integers, and the rest return product
' feature permissions as booleans. Each operation has three methods: a Begin method builds and
' dispatches a request message over the client channel, an End method reads the "Result" field
' from the reply and releases the message, and an Async method joins the two into a Task using
' FromAsync. The message is the state that Begin and End share, and it travels inside the
' IClientAsyncResult that Begin returns. Callers must pass that same handle to the matching End,
' or await the Async task, so that the reply is read and the message is cleared.
Namespace SmartIMSLibrary
    
    Partial Public Class SmartIMSService_AsyncProxy
        Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
        Implements ISmartIMSService_Async
        
        ''' <summary>
        ''' Starts CheckLicenseLITEAccountingUserCount without waiting for the reply. The operation
        ''' takes no arguments, so the request is only the header written by
        ''' InitializeRequestMessage. The returned handle belongs to
        ''' EndCheckLicenseLITEAccountingUserCount. The callback and user data are passed to the
        ''' channel unchanged, so a null callback simply means nobody is notified on completion.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseLITEAccountingUserCount(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseLITEAccountingUserCount
            Dim [__result] As System.IAsyncResult
            ' The message comes from the base proxy. From this point until the matching End runs,
            ' the message is owned by this call, and this code is responsible for clearing it on
            ' every path.
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Writes the request header: the library name, the interface name currently active
                ' on this proxy, and the operation name. The server uses these strings to choose
                ' the method to run, so the operation name must exactly match the server method,
                ' or the call will not reach it.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckLicenseLITEAccountingUserCount")
                ' Closes the request. Because the operation has no parameters, nothing is written
                ' between initialization and finalization. An operation that gained parameters
                ' would need them written before this call.
                [__msg].FinalizeMessage
                ' The channel sends the message and returns a handle right away. On success the
                ' message is not cleared here, because the End method still reads the reply
                ' through it.
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' If initializing, finalizing or dispatching throws, no End call will ever receive
                ' this message, so it is released here. The exception then reaches the caller of
                ' Begin.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            ' This line is reached only after a successful dispatch, because the Catch block
            ' always rethrows. A caller therefore never receives a handle for a request that was
            ' not sent.
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Finishes the call started by BeginCheckLicenseLITEAccountingUserCount and returns the
        ''' integer the server placed in the reply. The handle must come from this proxy's Begin
        ''' methods. Any other IAsyncResult makes the CType cast throw InvalidCastException before a
        ''' message is reached.
        ''' </summary>
        Public Overridable Function EndCheckLicenseLITEAccountingUserCount(ByVal [___AsyncResult] As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseLITEAccountingUserCount
            Dim [__result] As Integer
            ' The reply is read through the message carried by the client async result. This
            ' method does not check which operation produced the handle; it reads whatever
            ' "Result" field that message contains.
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' Reads the field named "Result" as a 32-bit integer. For example, if the server
                ' wrote 5 into Result, this method returns 5. If ReadInt32 throws, the exception
                ' reaches the caller, and the Finally block still runs first.
                [__result] = CType([__msg].ReadInt32("Result"),Integer)
            Finally
                ' Runs whether the read succeeds or fails. Together with the Catch in Begin, this
                ' ensures the message is cleared once: in Begin if dispatch fails, or here after a
                ' successful dispatch.
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task-based form of the accounting user count call, for use with Await. Begin runs at
        ''' once with no callback and no user data. An exception while building or sending the
        ''' request is therefore thrown directly from this method, not stored in the task.
        ''' </summary>
        Public Overridable Function CheckLicenseLITEAccountingUserCountAsync() As Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseLITEAccountingUserCountAsync
            ' When the operation completes, FromAsync calls EndCheckLicenseLITEAccountingUserCount
            ' with Begin's handle. The integer it returns becomes the task's result, and an
            ' exception from End faults the task instead.
            Return Task(Of Integer).Factory.FromAsync(BeginCheckLicenseLITEAccountingUserCount(Nothing, Nothing), AddressOf EndCheckLicenseLITEAccountingUserCount)
        End Function
        
        ''' <summary>
        ''' Same dispatch sequence as the accounting count, but the header names
        ''' CheckLicenseLITEInventoryUserCount. The handle it returns is meant for
        ''' EndCheckLicenseLITEInventoryUserCount, which is where its message is released.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseLITEInventoryUserCount(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseLITEInventoryUserCount
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' The fourth argument is the only thing that separates this request from the other
                ' license count requests. If it is copied without changing it, this method
                ' silently calls a different server operation.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckLicenseLITEInventoryUserCount")
                [__msg].FinalizeMessage
                ' After this call the message is in flight. If nothing ever calls the matching
                ' End, this code does not clear the message.
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' Cleanup on a failed send, so a request that never left the proxy does not keep
                ' its message.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads the inventory user count from the reply. The result is an Integer, and a Boolean
        ''' read would not match what the server sends for this operation.
        ''' </summary>
        Public Overridable Function EndCheckLicenseLITEInventoryUserCount(ByVal [___AsyncResult] As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseLITEInventoryUserCount
            Dim [__result] As Integer
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' For example, a reply whose Result holds 12 makes this End, and the Task from
                ' CheckLicenseLITEInventoryUserCountAsync, produce 12.
                [__result] = CType([__msg].ReadInt32("Result"),Integer)
            Finally
                ' The Finally block releases the message even when the read throws, so a bad reply
                ' does not leave the message held.
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Calls BeginCheckLicenseLITEInventoryUserCount immediately, then lets FromAsync call the
        ''' End method on completion. Awaiting the task gives the inventory count.
        ''' </summary>
        Public Overridable Function CheckLicenseLITEInventoryUserCountAsync() As Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseLITEInventoryUserCountAsync
            Return Task(Of Integer).Factory.FromAsync(BeginCheckLicenseLITEInventoryUserCount(Nothing, Nothing), AddressOf EndCheckLicenseLITEInventoryUserCount)
        End Function
        
        ''' <summary>
        ''' Starts CheckLicenseLITEFullUserCount, the third integer-returning license query, using
        ''' the same get, initialize, finalize and dispatch sequence.
        ''' </summary>
        Public Overridable Function BeginCheckLicenseLITEFullUserCount(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseLITEFullUserCount
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' The operation name written here must match the name expected by the server's
                ' SmartIMSLibrary interface under ActiveInterfaceName.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckLicenseLITEFullUserCount")
                [__msg].FinalizeMessage
                ' Callback and user data go straight to the channel. This proxy keeps no state of
                ' its own between Begin and End apart from the message inside the returned handle.
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' If the exception comes from AsyncDispatch, the message is still owned here, so
                ' it is cleared before the exception is rethrown.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Completes the full user count call by reading an Integer named "Result". Any
        ''' IAsyncResult not returned by this proxy's Begin methods fails the cast on the next line.
        ''' </summary>
        Public Overridable Function EndCheckLicenseLITEFullUserCount(ByVal [___AsyncResult] As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicenseLITEFullUserCount
            Dim [__result] As Integer
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' For example, a Result field of 0 returns 0. This method does not treat zero
                ' differently from any other count.
                [__result] = CType([__msg].ReadInt32("Result"),Integer)
            Finally
                ' Releases the reply message. After this the handle's message must not be read
                ' again.
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task wrapper for the full user count. Begin is evaluated before FromAsync, so the
        ''' request is already in flight by the time the Task is created.
        ''' </summary>
        Public Overridable Function CheckLicenseLITEFullUserCountAsync() As Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseLITEFullUserCountAsync
            Return Task(Of Integer).Factory.FromAsync(BeginCheckLicenseLITEFullUserCount(Nothing, Nothing), AddressOf EndCheckLicenseLITEFullUserCount)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_Stock_Matrix, the first of the boolean feature checks. The
        ''' sending side is identical to the license count calls; only the operation name and the
        ''' End method's result type differ.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_Stock_Matrix(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Stock_Matrix
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Names the stock matrix permission check on the server. No product or user
                ' identifier is sent, so the answer depends on server-side state and not on any
                ' argument.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Stock_Matrix")
                [__msg].FinalizeMessage
                ' Dispatch hands the message to the channel and returns a handle whose message
                ' EndCheckProductAllow_Stock_Matrix will later read and clear.
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' Clears the message if the send failed, so it cannot be left held by a Begin that
                ' threw.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Finishes the stock matrix check and returns the Boolean found in the reply's "Result"
        ''' field.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_Stock_Matrix(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Stock_Matrix
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' ReadBoolean is used because this operation's result is a Boolean. For example, a
                ' Result of True returns True, and the Async wrapper's task completes with True.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                ' The message is released here after a successful dispatch, whether or not the
                ' read succeeds.
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable form of the stock matrix check. FromAsync ties the handle from
        ''' BeginCheckProductAllow_Stock_Matrix to its End method.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Stock_MatrixAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Stock_MatrixAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Stock_Matrix(Nothing, Nothing), AddressOf EndCheckProductAllow_Stock_Matrix)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_Serial_Number with no arguments. The handle it returns must go
        ''' to EndCheckProductAllow_Serial_Number.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_Serial_Number(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Serial_Number
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' The header names the serial number permission operation. A typo here would send
                ' the request to an operation the server does not recognize.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Serial_Number")
                [__msg].FinalizeMessage
                ' After a successful dispatch the message is owned by the pending call, and
                ' clearing it is left to the End method.
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads the serial number permission from the reply as a Boolean and releases the message
        ''' in the Finally block.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_Serial_Number(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Serial_Number
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' If the server wrote False, this returns False. No other value is possible for a
                ' Boolean field, so callers can branch on the result directly.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task wrapper for the serial number check. Send failures are thrown synchronously from
        ''' here, while reply failures appear when the task is awaited.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Serial_NumberAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Serial_NumberAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Serial_Number(Nothing, Nothing), AddressOf EndCheckProductAllow_Serial_Number)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_Subsidiary_Company, following the same request sequence as the
        ''' other permission checks.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_Subsidiary_Company(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Subsidiary_Company
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Writes the subsidiary company operation name into the header under the currently
                ' active interface name.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Subsidiary_Company")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' Failure path: the message was never handed to a pending call, so it is released
                ' before the exception is rethrown.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Returns the subsidiary company permission from the reply's "Result" field.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_Subsidiary_Company(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Subsidiary_Company
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' A True reply returns True, and a False reply returns False.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                ' Clearing in the Finally block keeps the rule that an End call releases the
                ' message exactly once.
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable subsidiary company check built from the Begin and End pair above.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Subsidiary_CompanyAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Subsidiary_CompanyAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Subsidiary_Company(Nothing, Nothing), AddressOf EndCheckProductAllow_Subsidiary_Company)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_PurchaseGroupControl. Like the others, it sends an
        ''' empty-argument request and returns the channel's handle.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_PurchaseGroupControl(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_PurchaseGroupControl
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' The operation name in the header is the only input the server receives for this
                ' check.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_PurchaseGroupControl")
                [__msg].FinalizeMessage
                ' The callback, if one was given, is invoked by the channel and not by this proxy.
                ' That callback normally calls EndCheckProductAllow_PurchaseGroupControl with the
                ' handle it receives.
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads the purchase group control permission. The cast on the next line requires a handle
        ''' produced by this proxy's Begin methods.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_PurchaseGroupControl(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_PurchaseGroupControl
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' For example, a Result of True makes this method and
                ' CheckProductAllow_PurchaseGroupControlAsync report True.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task form of the purchase group control check, using no callback and no user data.
        ''' </summary>
        Public Overridable Function CheckProductAllow_PurchaseGroupControlAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_PurchaseGroupControlAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_PurchaseGroupControl(Nothing, Nothing), AddressOf EndCheckProductAllow_PurchaseGroupControl)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_PurchaseRequestControl with the shared get, initialize,
        ''' finalize and dispatch sequence.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_PurchaseRequestControl(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_PurchaseRequestControl
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Note that this operation name differs from the purchase group control request
                ' only in one word. The two must stay distinct so each Begin reaches its own
                ' server method.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_PurchaseRequestControl")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' Releases the unsent request message before the exception leaves Begin.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Completes the purchase request control check and returns the Boolean from "Result". The
        ''' message is freed even if reading it throws.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_PurchaseRequestControl(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_PurchaseRequestControl
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' A reply carrying False returns False here.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable purchase request control check. Begin is called immediately when this method
        ''' runs, not when the task is first awaited.
        ''' </summary>
        Public Overridable Function CheckProductAllow_PurchaseRequestControlAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_PurchaseRequestControlAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_PurchaseRequestControl(Nothing, Nothing), AddressOf EndCheckProductAllow_PurchaseRequestControl)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_LocationControl. The request carries only the header fields.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_LocationControl(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_LocationControl
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' The header names the location control operation on the SmartIMSLibrary
                ' interface.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_LocationControl")
                [__msg].FinalizeMessage
                ' Once dispatched, the message remains held until
                ' EndCheckProductAllow_LocationControl clears it.
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads the location control permission from the reply as a Boolean.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_LocationControl(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_LocationControl
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' For example, a True in Result returns True.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task wrapper pairing BeginCheckProductAllow_LocationControl with its End method through
        ''' FromAsync.
        ''' </summary>
        Public Overridable Function CheckProductAllow_LocationControlAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_LocationControlAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_LocationControl(Nothing, Nothing), AddressOf EndCheckProductAllow_LocationControl)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_AdvanceMultiCurrency, which is dispatched the same way as the
        ''' other permission checks.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_AdvanceMultiCurrency(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_AdvanceMultiCurrency
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Names the advance multi-currency permission operation in the request header.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_AdvanceMultiCurrency")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' On any exception before or during dispatch, the message is cleared so it is not
                ' left held.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Returns the multi-currency permission read from the reply's "Result" field.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_AdvanceMultiCurrency(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_AdvanceMultiCurrency
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' ReadBoolean maps the server's answer directly: True returns True, and False
                ' returns False.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable multi-currency check. Exceptions from End fault the task instead of being
        ''' thrown here.
        ''' </summary>
        Public Overridable Function CheckProductAllow_AdvanceMultiCurrencyAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_AdvanceMultiCurrencyAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_AdvanceMultiCurrency(Nothing, Nothing), AddressOf EndCheckProductAllow_AdvanceMultiCurrency)
        End Function
        
        ''' <summary>
        ''' Starts the first of the marketplace permission checks,
        ''' CheckProductAllow_MarketplaceShopify. These checks differ from one another only in the
        ''' operation name they send.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_MarketplaceShopify(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceShopify
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Each marketplace check has its own server operation, selected by this name
                ' string.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceShopify")
                [__msg].FinalizeMessage
                ' The handle returned here must be ended by
                ' EndCheckProductAllow_MarketplaceShopify to read the answer and release the
                ' message.
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads this marketplace permission as a Boolean from the reply.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_MarketplaceShopify(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceShopify
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' A Result of False returns False.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task form of this marketplace check, built with FromAsync.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShopifyAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceShopifyAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_MarketplaceShopify(Nothing, Nothing), AddressOf EndCheckProductAllow_MarketplaceShopify)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_MarketplaceSmartShoppe using the shared request sequence.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_MarketplaceSmartShoppe(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceSmartShoppe
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' The marketplace named in the operation string is the only thing that
                ' distinguishes this request from the neighboring ones.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceSmartShoppe")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' Clears the message on a failed send before rethrowing.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Completes the SmartShoppe marketplace check and returns the Boolean in "Result".
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_MarketplaceSmartShoppe(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceSmartShoppe
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable form of this check. Begin runs at once with a null callback.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceSmartShoppeAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceSmartShoppeAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_MarketplaceSmartShoppe(Nothing, Nothing), AddressOf EndCheckProductAllow_MarketplaceSmartShoppe)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_MarketplaceLazada with an argument-free request.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_MarketplaceLazada(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceLazada
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Writes the operation name that routes this request to the matching server check.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceLazada")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads this marketplace permission. The message is released in the Finally block after
        ''' the read.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_MarketplaceLazada(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceLazada
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task wrapper for this marketplace check.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceLazadaAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceLazadaAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_MarketplaceLazada(Nothing, Nothing), AddressOf EndCheckProductAllow_MarketplaceLazada)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_MarketplaceShopee using the shared request sequence.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_MarketplaceShopee(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceShopee
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' The operation string selects this marketplace's permission check on the server.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceShopee")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Returns the Boolean from the reply's "Result" field, for example True if the server
        ''' wrote True.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_MarketplaceShopee(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceShopee
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable form that pairs this Begin with its End.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShopeeAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceShopeeAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_MarketplaceShopee(Nothing, Nothing), AddressOf EndCheckProductAllow_MarketplaceShopee)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_Marketplace11Street. The name begins with digits after
        ''' "Marketplace", and it must be sent exactly as written.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_Marketplace11Street(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Marketplace11Street
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Exact operation name sent to the server for this marketplace check.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Marketplace11Street")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads this marketplace permission as a Boolean and clears the message afterwards.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_Marketplace11Street(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Marketplace11Street
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task wrapper for this marketplace check.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Marketplace11StreetAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Marketplace11StreetAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Marketplace11Street(Nothing, Nothing), AddressOf EndCheckProductAllow_Marketplace11Street)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_MarketplaceSiteGiant using the same get, initialize, finalize
        ''' and dispatch sequence.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_MarketplaceSiteGiant(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceSiteGiant
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' The header's operation name picks this marketplace check on the server.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceSiteGiant")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Returns the SiteGiant permission from "Result" and frees the reply message in the
        ''' Finally block.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_MarketplaceSiteGiant(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceSiteGiant
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable SiteGiant check.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceSiteGiantAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceSiteGiantAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_MarketplaceSiteGiant(Nothing, Nothing), AddressOf EndCheckProductAllow_MarketplaceSiteGiant)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_MarketplaceOnlineStore with no arguments.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_MarketplaceOnlineStore(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceOnlineStore
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Names the online store permission operation in the request header.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceOnlineStore")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads the online store permission from the reply as a Boolean.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_MarketplaceOnlineStore(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceOnlineStore
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Task form of the online store check.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceOnlineStoreAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceOnlineStoreAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_MarketplaceOnlineStore(Nothing, Nothing), AddressOf EndCheckProductAllow_MarketplaceOnlineStore)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_MarketplaceShoppe2GoBasic. This request and the next one differ
        ''' only in their final word, so the two names must stay distinct.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_MarketplaceShoppe2GoBasic(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceShoppe2GoBasic
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Operation name for the basic tier check, sent as it stands.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceShoppe2GoBasic")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Reads the basic tier permission from "Result" and releases the message even if the read
        ''' throws.
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_MarketplaceShoppe2GoBasic(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceShoppe2GoBasic
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable basic tier check.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShoppe2GoBasicAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceShoppe2GoBasicAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_MarketplaceShoppe2GoBasic(Nothing, Nothing), AddressOf EndCheckProductAllow_MarketplaceShoppe2GoBasic)
        End Function
        
        ''' <summary>
        ''' Starts CheckProductAllow_MarketplaceShoppe2GoPlus, the last permission check in this
        ''' class, with the same request sequence.
        ''' </summary>
        Public Overridable Function BeginCheckProductAllow_MarketplaceShoppe2GoPlus(ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceShoppe2GoPlus
            Dim [__result] As System.IAsyncResult
            Dim [__msg] As RemObjects.SDK.IMessage = Me.[___GetMessage]
            Try 
                ' Operation name for the plus tier check. Swapping it with the basic tier name
                ' would return the other tier's answer.
                [__msg].InitializeRequestMessage(CType(Me.ClientChannel,RemObjects.SDK.IChannel), "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceShoppe2GoPlus")
                [__msg].FinalizeMessage
                [__result] = Me.ClientChannel.AsyncDispatch([__msg], [___Callback], [___UserData])
            Catch [__exception] As System.Exception
                ' Clears the unsent message before the exception propagates from Begin.
                Me.[___ClearMessage]([__msg])
                Throw [__exception]
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Completes the plus tier check and returns the Boolean the server placed in "Result".
        ''' </summary>
        Public Overridable Function EndCheckProductAllow_MarketplaceShoppe2GoPlus(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceShoppe2GoPlus
            Dim [__result] As Boolean
            Dim [__msg] As RemObjects.SDK.IMessage = CType(([___AsyncResult]),RemObjects.SDK.IClientAsyncResult).Message
            Try 
                ' For example, a reply with Result True returns True, and
                ' CheckProductAllow_MarketplaceShoppe2GoPlusAsync completes with True.
                [__result] = CType([__msg].ReadBoolean("Result"),Boolean)
            Finally
                ' Final release of the message for this call. Afterwards the handle carries
                ' nothing further to read.
                Me.[___ClearMessage]([__msg])
            End Try
            Return [__result]
        End Function
        
        ''' <summary>
        ''' Awaitable plus tier check. FromAsync calls EndCheckProductAllow_MarketplaceShoppe2GoPlus
        ''' once the channel completes the operation.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShoppe2GoPlusAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceShoppe2GoPlusAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_MarketplaceShoppe2GoPlus(Nothing, Nothing), AddressOf EndCheckProductAllow_MarketplaceShoppe2GoPlus)
        End Function
        
    End Class
    
End Namespace
