' Calls parameterless remote operations of the SmartIMSLibrary service over the inherited client
' channel without blocking, and hands back either a Boolean or a DateTime read from each response.
' Each operation has three members that work as one unit. The Begin method builds a request
' message named after the operation, finalizes it and dispatches it. The End method takes the
' IAsyncResult back, reads the field named "Result" and clears the message. The ...Async method
' joins the two into a Task through Task.Factory.FromAsync. The request message is the only
' per-call state, and it is cleared either in Begin's Catch when dispatch fails or in End's
' Finally after the read.
Imports RemObjects.SDK
Imports RemObjects.SDK.Types


Namespace SmartIMSLibrary
Partial Public Class SmartIMSService_AsyncProxy
  Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
  Implements ISmartIMSService_Async

  ''' <summary>
  ''' Starts the call and returns at once; the IAsyncResult it returns is the only way to get the
  ''' date back, through the matching End method. Because this is Overridable and the Async wrapper
  ''' calls it through Me, an override here also changes what the Task-based call sends.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_WMS_BCS_Integration_Expiry_Date(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_WMS_BCS_Integration_Expiry_Date
    ' The message taken here belongs to this call until it is cleared; the Catch below and the
    ' matching End method are the two places that clear it.
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      ' The arguments are the inherited channel, the library name, the interface name the base
      ' class reports when this runs, and the operation name. The operation string alone tells the
      ' server which method to run, so it must match the server's name exactly, or the mismatch
      ' only shows at run time.
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_WMS_BCS_Integration_Expiry_Date")
      ' Nothing is written between initializing and finalizing because the operation takes no
      ' parameters; any parameter added later would have to be written before this line.
      __Message.FinalizeMessage
      ' The callback and user data pass through to the channel untouched; the Async wrapper passes
      ' Nothing for both and lets FromAsync watch the IAsyncResult instead.
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      ' If initializing, finalizing or dispatching throws, the caller never receives an
      ' IAsyncResult and so can never call End, which makes this the only point where this call's
      ' message can be cleared.
      Me.___ClearMessage(__Message)
      ' The original failure still reaches the caller after the cleanup.
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Finishes the call started by the matching Begin method and turns the response into a DateTime.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_WMS_BCS_Integration_Expiry_Date(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductAllow_WMS_BCS_Integration_Expiry_Date
    ' The cast sits before the Try, so an IAsyncResult that did not come from the channel's
    ' AsyncDispatch throws InvalidCastException here and no message is cleared.
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      ' The value is looked up by the name "Result", which has to be the name the server writes
      ' the return value under.
      Return __Message.ReadDateTime("Result")
    Finally
      ' Runs after the Return value has been read and also when the read throws, so the message
      ' from Begin is cleared on this path whether or not the response holds a usable date.
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Begin is evaluated as an argument before FromAsync runs, so the request is already sent when
  ''' the Task is returned, and an exception from Begin is thrown from this method directly instead
  ''' of faulting the Task. Once the IAsyncResult completes, FromAsync calls the End method, and a
  ''' failure there faults the Task.
  ''' </summary>
  Public Overridable Function CheckProductAllow_WMS_BCS_Integration_Expiry_DateAsync() As System.Threading.Tasks.Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductAllow_WMS_BCS_Integration_Expiry_DateAsync
    Return Task(Of DateTime).Factory.FromAsync(Me.BeginCheckProductAllow_WMS_BCS_Integration_Expiry_Date(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_WMS_BCS_Integration_Expiry_Date)
  End Function

  ''' <summary>
  ''' Same request shape as the date call above, differing only in the operation name; the answer is
  ''' read later as a Boolean by the matching End method.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Web_API(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Web_API
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      ' Worked example: this sends operation "CheckProductAllow_Web_API"; if the response carries
      ' True under "Result", the End method returns True and the awaited Task yields True.
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Web_API")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      ' Clearing before the rethrow keeps a failed dispatch from holding a message that no End
      ' call will ever reach.
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Expects the IAsyncResult from BeginCheckProductAllow_Web_API. One from another Begin method of
  ''' this proxy would pass the cast but be read against that other operation's response, so each
  ''' result must go back to the End of its own operation.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Web_API(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Web_API
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      ' ReadBoolean matches this operation's Boolean return; the expiry operations use
      ' ReadDateTime on the same field name.
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Returns a Task(Of Boolean) whose value is whatever EndCheckProductAllow_Web_API reads, so
  ''' callers can await the check without touching IAsyncResult.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Web_APIAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Web_APIAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Web_API(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Web_API)
  End Function

  ''' <summary>
  ''' The date counterpart of the Boolean check above is a separate remote call under its own
  ''' operation name, with its own message.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Web_API_Expiry_Date(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Web_API_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Web_API_Expiry_Date")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      ' A request that never left the client is cleaned up here, and the same exception object is
      ' passed on.
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Returns the DateTime from the response. The Finally clears the message even if ReadDateTime
  ''' throws, so a malformed response does not keep the message alive.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Web_API_Expiry_Date(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductAllow_Web_API_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadDateTime("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' No callback or state is given to Begin here because FromAsync itself waits for the
  ''' IAsyncResult to complete before it calls End.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Web_API_Expiry_DateAsync() As System.Threading.Tasks.Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductAllow_Web_API_Expiry_DateAsync
    Return Task(Of DateTime).Factory.FromAsync(Me.BeginCheckProductAllow_Web_API_Expiry_Date(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Web_API_Expiry_Date)
  End Function

  ''' <summary>
  ''' Begin side of a Boolean integration check. Callers who use it directly must keep the
  ''' IAsyncResult and pass it to the matching End method, which is the only place the message is
  ''' cleared after a successful dispatch.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_AutoCount_Integration(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_AutoCount_Integration
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_AutoCount_Integration")
      __Message.FinalizeMessage
      ' Returning the channel's IAsyncResult unchanged is what lets the End method cast it back to
      ' IClientAsyncResult and recover the message.
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Call once per Begin: this is where the message from that Begin is read and cleared.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_AutoCount_Integration(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_AutoCount_Integration
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' AddressOf binds to the End method only because its Boolean return matches Task(Of Boolean);
  ''' changing one return type means changing the other.
  ''' </summary>
  Public Overridable Function CheckProductAllow_AutoCount_IntegrationAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_AutoCount_IntegrationAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_AutoCount_Integration(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_AutoCount_Integration)
  End Function

  ''' <summary>
  ''' Asks for the date that goes with the Boolean integration check above; the two are independent
  ''' remote calls.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_AutoCount_Expiry_Date(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_AutoCount_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_AutoCount_Expiry_Date")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Reads the DateTime the server wrote as "Result"; the message is cleared in the Finally after
  ''' the read.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_AutoCount_Expiry_Date(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductAllow_AutoCount_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadDateTime("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Exceptions raised while building or dispatching the request escape synchronously from here,
  ''' while those raised when the response is read appear only when the Task is awaited.
  ''' </summary>
  Public Overridable Function CheckProductAllow_AutoCount_Expiry_DateAsync() As System.Threading.Tasks.Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductAllow_AutoCount_Expiry_DateAsync
    Return Task(Of DateTime).Factory.FromAsync(Me.BeginCheckProductAllow_AutoCount_Expiry_Date(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_AutoCount_Expiry_Date)
  End Function

  ''' <summary>
  ''' Dispatches the batch-email check; the request carries only the library, interface and
  ''' operation names.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_BatchEmail(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_BatchEmail
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_BatchEmail")
      __Message.FinalizeMessage
      ' AsyncDispatch returns with an IAsyncResult before any response exists; nothing is read
      ' from the message in this method.
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Turns the response into a Boolean and clears the message whether the read succeeds or throws.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_BatchEmail(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_BatchEmail
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Task wrapper for the batch-email check; the Task's value is the Boolean read by the End
  ''' method.
  ''' </summary>
  Public Overridable Function CheckProductAllow_BatchEmailAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_BatchEmailAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_BatchEmail(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_BatchEmail)
  End Function

  ''' <summary>
  ''' Begins the plain Business_Intelligence_Plus check. The Standard and Enterprise checks further
  ''' down are separate operations with their own names, not options of this one.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Business_Intelligence_Plus(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Business_Intelligence_Plus
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Boolean result of the plain Business_Intelligence_Plus check, read from "Result".
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Business_Intelligence_Plus(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Business_Intelligence_Plus
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Awaiting this gives the same value as calling Begin and then End by hand, without keeping the
  ''' IAsyncResult.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Business_Intelligence_PlusAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Business_Intelligence_PlusAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Business_Intelligence_Plus(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Business_Intelligence_Plus)
  End Function

  ''' <summary>
  ''' Date companion to the plain Business_Intelligence_Plus check, sent as its own operation.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Business_Intelligence_Plus_Expiry_Date(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Business_Intelligence_Plus_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Expiry_Date")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Like the other date readers, this returns the DateTime exactly as ReadDateTime decodes it,
  ''' with no adjustment here.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Business_Intelligence_Plus_Expiry_Date(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductAllow_Business_Intelligence_Plus_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadDateTime("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Task(Of DateTime) matches the End method's DateTime return; a failed read surfaces as a
  ''' faulted Task.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_Expiry_DateAsync() As System.Threading.Tasks.Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductAllow_Business_Intelligence_Plus_Expiry_DateAsync
    Return Task(Of DateTime).Factory.FromAsync(Me.BeginCheckProductAllow_Business_Intelligence_Plus_Expiry_Date(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Business_Intelligence_Plus_Expiry_Date)
  End Function

  ''' <summary>
  ''' Begins the price-book check; like every Begin here, it either returns the dispatched
  ''' IAsyncResult or clears the message and rethrows.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_PriceBook(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_PriceBook
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_PriceBook")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Boolean answer of the price-book check, cleared from the message in the Finally.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_PriceBook(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_PriceBook
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' The request goes out as soon as this method is called, not when the Task is first awaited.
  ''' </summary>
  Public Overridable Function CheckProductAllow_PriceBookAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_PriceBookAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_PriceBook(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_PriceBook)
  End Function

  ''' <summary>
  ''' Begins the Business_Intelligence_Plus_Standard check, a separate operation from the plain and
  ''' Enterprise variants.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Business_Intelligence_Plus_Standard(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Business_Intelligence_Plus_Standard
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Standard")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Reads the Standard variant's Boolean; an IAsyncResult from the plain or Enterprise Begin would
  ''' be read against the wrong response.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Business_Intelligence_Plus_Standard(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Business_Intelligence_Plus_Standard
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Task wrapper for the Standard variant; the Begin method runs on the calling thread before the
  ''' Task exists.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_StandardAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Business_Intelligence_Plus_StandardAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Business_Intelligence_Plus_Standard(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Business_Intelligence_Plus_Standard)
  End Function

  ''' <summary>
  ''' Date request for the Standard variant; its operation string is the longest here and must still
  ''' match the server's name character for character.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Reads the Standard variant's date from "Result" and clears the message even if the read fails.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadDateTime("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Exceptions from the Begin call above escape from this method directly; those from the End
  ''' method fault the returned Task.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_DateAsync() As System.Threading.Tasks.Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_DateAsync
    Return Task(Of DateTime).Factory.FromAsync(Me.BeginCheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date)
  End Function

  ''' <summary>
  ''' Begins the Business_Intelligence_Plus_Enterprise check, the third variant alongside the plain
  ''' and Standard ones.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Business_Intelligence_Plus_Enterprise(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Business_Intelligence_Plus_Enterprise
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Enterprise")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Enterprise variant's Boolean, read and then cleared in the Finally.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Business_Intelligence_Plus_Enterprise(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Business_Intelligence_Plus_Enterprise
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Task(Of Boolean) for the Enterprise variant, completed once FromAsync sees the dispatch finish
  ''' and calls the End method.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_EnterpriseAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Business_Intelligence_Plus_EnterpriseAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Business_Intelligence_Plus_Enterprise(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Business_Intelligence_Plus_Enterprise)
  End Function

  ''' <summary>
  ''' Date request for the Enterprise variant; nothing is written into the message beyond the
  ''' operation header.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Returns the Enterprise variant's DateTime; the cast before the Try is not covered by the
  ''' Finally.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadDateTime("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Same FromAsync pairing as the other date wrappers, bound to the Enterprise End method.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_DateAsync() As System.Threading.Tasks.Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_DateAsync
    Return Task(Of DateTime).Factory.FromAsync(Me.BeginCheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date)
  End Function

  ''' <summary>
  ''' Begins the extended-field check; the callback, if given, is called by the channel, not by this
  ''' proxy.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Extended_Field(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Extended_Field
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Extended_Field")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Boolean answer for the extended-field check; the message is cleared whether or not "Result"
  ''' can be read.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Extended_Field(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Extended_Field
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Awaitable form of the extended-field check.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Extended_FieldAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Extended_FieldAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Extended_Field(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Extended_Field)
  End Function

  ''' <summary>
  ''' Begins the OEM check under operation "CheckProductAllow_OEM".
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_OEM(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_OEM
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_OEM")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Reads the OEM check's Boolean; the IAsyncResult must be the one BeginCheckProductAllow_OEM
  ''' returned.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_OEM(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_OEM
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Because Begin is called through Me, an override of BeginCheckProductAllow_OEM also governs
  ''' this Task.
  ''' </summary>
  Public Overridable Function CheckProductAllow_OEMAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_OEMAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_OEM(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_OEM)
  End Function

  ''' <summary>
  ''' Begins the serial-number check for the ERP integration; like the others it sends no arguments.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_SiteGiantERPSerialNumber(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_SiteGiantERPSerialNumber
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_SiteGiantERPSerialNumber")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Boolean answer of the serial-number check, read before the Finally clears the message.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_SiteGiantERPSerialNumber(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_SiteGiantERPSerialNumber
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Task wrapper for the serial-number check.
  ''' </summary>
  Public Overridable Function CheckProductAllow_SiteGiantERPSerialNumberAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_SiteGiantERPSerialNumberAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_SiteGiantERPSerialNumber(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_SiteGiantERPSerialNumber)
  End Function

  ''' <summary>
  ''' Begins the meter-reading check; a dispatch failure clears the message in the Catch and
  ''' rethrows.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Meter_Reading(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Meter_Reading
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Meter_Reading")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Boolean answer of the meter-reading check.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Meter_Reading(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Meter_Reading
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' The Task's result is exactly what EndCheckProductAllow_Meter_Reading returns.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Meter_ReadingAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Meter_ReadingAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Meter_Reading(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Meter_Reading)
  End Function

  ''' <summary>
  ''' Begins the batch-number check, a different operation from the batch-email check despite the
  ''' similar name.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Batch_Number(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Batch_Number
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Batch_Number")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Boolean answer of the batch-number check; the Finally clears the message from the matching
  ''' Begin.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Batch_Number(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Batch_Number
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Awaitable form of the batch-number check.
  ''' </summary>
  Public Overridable Function CheckProductAllow_Batch_NumberAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Batch_NumberAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Batch_Number(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Batch_Number)
  End Function

  ''' <summary>
  ''' Begins the workshop check, the last operation in this proxy; it follows the same initialize,
  ''' finalize and dispatch order as every other Begin.
  ''' </summary>
  Public Overridable Function BeginCheckProductAllow_Workshop(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Workshop
    Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage
    Try
      __Message.InitializeRequestMessage(MyBase.ClientChannel, "SmartIMSLibrary", MyBase.ActiveInterfaceName, "CheckProductAllow_Workshop")
      __Message.FinalizeMessage
      Return MyBase.ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
    Catch __Exception As Exception
      Me.___ClearMessage(__Message)
      Throw __Exception
    End Try
  End Function

  ''' <summary>
  ''' Reads the workshop check's Boolean and clears the message in every outcome of the read.
  ''' </summary>
  Public Overridable Function EndCheckProductAllow_Workshop(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Workshop
    Dim __Message As RemObjects.SDK.IMessage = DirectCast(___AsyncResult,IClientAsyncResult).Message
    Try
      Return __Message.ReadBoolean("Result")
    Finally
      Me.___ClearMessage(__Message)
    End Try
  End Function

  ''' <summary>
  ''' Task wrapper for the workshop check; as with every wrapper here, the request is sent before
  ''' this method returns.
  ''' </summary>
  Public Overridable Function CheckProductAllow_WorkshopAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_WorkshopAsync
    Return Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Workshop(Nothing, Nothing), AddressOf Me.EndCheckProductAllow_Workshop)
  End Function
End Class
End Namespace
