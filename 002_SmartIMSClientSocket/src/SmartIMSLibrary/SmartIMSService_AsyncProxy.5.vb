' Client-side asynchronous calls to a remote service: each remote operation is a Begin/End pair
' that runs over the client channel inherited from the data-abstract async proxy base class, and
' most also have a Task-returning wrapper. A Begin method takes a message from the base class's
' ___GetMessage and stamps it with the service name "SmartIMSLibrary", the currently active
' interface name and the operation name. It then writes any parameters, finalizes the message and
' hands it to ClientChannel.AsyncDispatch, which returns an IAsyncResult carrying that message.
' The matching End method takes the message back out of that result, reads the reply fields by
' name and clears the message. Begin must run before End, and each IAsyncResult should reach End
' once, because End clears the message it carries.
Namespace SmartIMSLibrary
  
  Partial Public Class SmartIMSService_AsyncProxy
    Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
    Implements ISmartIMSService_Async
    
    
#Region "ISmartIMSService Members"
    
    
    #Region "CheckProductAllow_MarketplaceShoppe2GoPremium"
    
    ''' <summary>
    ''' Sends a request with no parameters, since nothing is written between
    ''' InitializeRequestMessage and FinalizeMessage. The callback and user data pass unchanged to
    ''' AsyncDispatch, and the IAsyncResult it returns is what the caller must later hand to the
    ''' matching End method.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_MarketplaceShoppe2GoPremium(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_MarketplaceShoppe2GoPremium
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ' The arguments route the call: the service library name, the interface name this proxy is
        ' bound to, and the operation name. The operation string, not the .NET method name,
        ' selects the remote operation, so renaming this method leaves the wire call unchanged,
        ' while editing the string alone retargets it.
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_MarketplaceShoppe2GoPremium")
        ' Closes the request body after all parameter writes and before dispatch. Here there are
        ' none, so the body holds only the routing data set by InitializeRequestMessage.
        ___Message.FinalizeMessage
        ' Returns at once with an IAsyncResult. From here the message travels inside that result,
        ' and on this success path only the End method clears it.
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        ' If initialize, finalize or dispatch throws, the caller receives no IAsyncResult and End
        ' can never run for this message, so it is cleared here before the exception is rethrown.
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' The CType to IClientAsyncResult expects a result produced by this proxy's Begin call. Any
    ''' other IAsyncResult fails the cast with an InvalidCastException before the Try is entered, so
    ''' nothing is cleared in that case, and a Nothing argument fails on the .Message access.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_MarketplaceShoppe2GoPremium(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_MarketplaceShoppe2GoPremium
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        ' The reply is read by field name "Result" as a Boolean. Any exception from this read
        ' still passes through the Finally, so the message is cleared on both success and failure.
        Dim ___locResult As Boolean = ___Message.ReadBoolean("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Begin runs while this line evaluates its arguments, so the request is already sent before
    ''' FromAsync is entered, and a failure in Begin throws from this call instead of producing a
    ''' faulted task. FromAsync calls the End delegate when the IAsyncResult completes; End's
    ''' Boolean becomes the task result, and an exception from End faults the task.
    ''' </summary>
    Public Overridable Function CheckProductAllow_MarketplaceShoppe2GoPremiumAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_MarketplaceShoppe2GoPremiumAsync
      Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_MarketplaceShoppe2GoPremium(Nothing, Nothing), New Func(Of IAsyncResult, Boolean)(AddressOf Me.EndCheckProductAllow_MarketplaceShoppe2GoPremium))
    End Function
    
    #End Region
    
    #Region "BackupDatabase"
    
    ''' <summary>
    ''' ConnectionName is the only parameter and is written as an ANSI string under the field name
    ''' "ConnectionName". Nothing here checks it, so a Nothing or any other value goes to
    ''' WriteAnsiString as given.
    ''' </summary>
    Public Overridable Function BeginBackupDatabase(ByVal ConnectionName As String, ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginBackupDatabase
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "BackupDatabase")
        ' Write the parameters of the method to be called
        ___Message.WriteAnsiString("ConnectionName", ConnectionName)
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Returns the success flag and fills two ByRef outputs by reading the reply fields in the
    ''' order Result, DatabaseFileName, ErrorMessage. If the ErrorMessage read throws,
    ''' DatabaseFileName has already been assigned to the caller's variable, while ErrorMessage
    ''' keeps the value it held before the call.
    ''' </summary>
    Public Overridable Function EndBackupDatabase(ByVal ___AsyncResult As IAsyncResult, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean Implements ISmartIMSService_Async.EndBackupDatabase
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Boolean = ___Message.ReadBoolean("Result")
        ' Both outputs are read as ANSI strings by name, and each is assigned as soon as it is
        ' read, before the Boolean is returned.
        DatabaseFileName = ___Message.ReadAnsiString("DatabaseFileName")
        ErrorMessage = ___Message.ReadAnsiString("ErrorMessage")
        ' The flag is returned only after both outputs are set, so a caller that gets a return
        ' value also has both output strings from the same reply.
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    #End Region
    
    #Region "DatabaseBackupDirectory"
    
    ''' <summary>
    ''' Takes no parameters; the reply is read by the matching End method as a single string.
    ''' </summary>
    Public Overridable Function BeginDatabaseBackupDirectory(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginDatabaseBackupDirectory
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DatabaseBackupDirectory")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Same cast-and-clear pattern as the other End methods, but with a String result instead of a
    ''' flag.
    ''' </summary>
    Public Overridable Function EndDatabaseBackupDirectory(ByVal ___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndDatabaseBackupDirectory
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        ' The string read from the reply is returned as is, with no trimming or substitution, so
        ' whatever the reply holds reaches the caller unchanged.
        Dim ___locResult As String = ___Message.ReadAnsiString("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Wraps the Begin/End pair above into a Task(Of String). Begin is called with Nothing for both
    ''' the callback and the user data, because FromAsync supplies its own completion handling.
    ''' </summary>
    Public Overridable Function DatabaseBackupDirectoryAsync() As System.Threading.Tasks.Task(Of String) Implements ISmartIMSService_Async.DatabaseBackupDirectoryAsync
      Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginDatabaseBackupDirectory(Nothing, Nothing), New Func(Of IAsyncResult, String)(AddressOf Me.EndDatabaseBackupDirectory))
    End Function
    
    #End Region
    
    #Region "DatabaseBackupProgress"
    
    ''' <summary>
    ''' No parameters; the reply carries a single 32-bit integer.
    ''' </summary>
    Public Overridable Function BeginDatabaseBackupProgress(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginDatabaseBackupProgress
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "DatabaseBackupProgress")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    Public Overridable Function EndDatabaseBackupProgress(ByVal ___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndDatabaseBackupProgress
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        ' ReadInt32 yields a signed 32-bit value in the range -2,147,483,648 to 2,147,483,647. It
        ' is passed through with no range check, so a caller that expects a bounded value must
        ' check it.
        Dim ___locResult As Integer = ___Message.ReadInt32("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Each call to this method sends a new request, so polling it in a loop makes one remote round
    ''' trip per poll; for example, ten polls mean ten separate Begin/End exchanges.
    ''' </summary>
    Public Overridable Function DatabaseBackupProgressAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.DatabaseBackupProgressAsync
      Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(Me.BeginDatabaseBackupProgress(Nothing, Nothing), New Func(Of IAsyncResult, Integer)(AddressOf Me.EndDatabaseBackupProgress))
    End Function
    
    #End Region
    
    #Region "GetDynamodLicenseInfo"
    
    ''' <summary>
    ''' No parameters; the reply carries a structured record rather than a primitive.
    ''' </summary>
    Public Overridable Function BeginGetDynamodLicenseInfo(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginGetDynamodLicenseInfo
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "GetDynamodLicenseInfo")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    Public Overridable Function EndGetDynamodLicenseInfo(ByVal ___AsyncResult As IAsyncResult) As TDynamodLicenseInfo Implements ISmartIMSService_Async.EndGetDynamodLicenseInfo
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        ' The generic Read is used because the result is a structured type: the type argument
        ' tells the message what to build from the "Result" field, using the default streaming
        ' format. Read returns Object, and the CType only converts it to the declared type; a
        ' different object would throw InvalidCastException, which the Finally still follows with
        ' a clear.
        Dim ___locResult As TDynamodLicenseInfo = CType(___Message.Read("Result", GetType(TDynamodLicenseInfo), RemObjects.SDK.StreamingFormat.Default),TDynamodLicenseInfo)
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Task(Of TDynamodLicenseInfo) wrapper; the task's result is the same object End returns, with
    ''' no copy made here.
    ''' </summary>
    Public Overridable Function GetDynamodLicenseInfoAsync() As System.Threading.Tasks.Task(Of TDynamodLicenseInfo) Implements ISmartIMSService_Async.GetDynamodLicenseInfoAsync
      Return System.Threading.Tasks.Task(Of TDynamodLicenseInfo).Factory.FromAsync(Me.BeginGetDynamodLicenseInfo(Nothing, Nothing), New Func(Of IAsyncResult, TDynamodLicenseInfo)(AddressOf Me.EndGetDynamodLicenseInfo))
    End Function
    
    #End Region
    
    #Region "CheckDynaMod_MarketPlace_ExpiryDate"
    
    ''' <summary>
    ''' No parameters; the reply holds a date value.
    ''' </summary>
    Public Overridable Function BeginCheckDynaMod_MarketPlace_ExpiryDate(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_MarketPlace_ExpiryDate
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckDynaMod_MarketPlace_ExpiryDate")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    Public Overridable Function EndCheckDynaMod_MarketPlace_ExpiryDate(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckDynaMod_MarketPlace_ExpiryDate
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        ' ReadDateTime returns the value as a Date. No time-zone or calendar conversion is applied
        ' here, so comparisons with local time are left to the caller.
        Dim ___locResult As Date = ___Message.ReadDateTime("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Wraps the date call into a Task(Of Date); as with the other wrappers, a failure while
    ''' sending throws from this method, while a failure while reading faults the task.
    ''' </summary>
    Public Overridable Function CheckDynaMod_MarketPlace_ExpiryDateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckDynaMod_MarketPlace_ExpiryDateAsync
      Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(Me.BeginCheckDynaMod_MarketPlace_ExpiryDate(Nothing, Nothing), New Func(Of IAsyncResult, Date)(AddressOf Me.EndCheckDynaMod_MarketPlace_ExpiryDate))
    End Function
    
    #End Region
    
    #Region "CheckDynaMod_MarketPlace_StoreCount"
    
    ''' <summary>
    ''' No parameters; the reply carries one integer count.
    ''' </summary>
    Public Overridable Function BeginCheckDynaMod_MarketPlace_StoreCount(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_MarketPlace_StoreCount
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckDynaMod_MarketPlace_StoreCount")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    Public Overridable Function EndCheckDynaMod_MarketPlace_StoreCount(ByVal ___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckDynaMod_MarketPlace_StoreCount
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        ' The count is returned exactly as received, with no clamping or conversion; for example,
        ' a reply of 0 comes back as 0 and is not treated as an error here.
        Dim ___locResult As Integer = ___Message.ReadInt32("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Task(Of Integer) wrapper over the store-count Begin/End pair.
    ''' </summary>
    Public Overridable Function CheckDynaMod_MarketPlace_StoreCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckDynaMod_MarketPlace_StoreCountAsync
      Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(Me.BeginCheckDynaMod_MarketPlace_StoreCount(Nothing, Nothing), New Func(Of IAsyncResult, Integer)(AddressOf Me.EndCheckDynaMod_MarketPlace_StoreCount))
    End Function
    
    #End Region
    
    #Region "CheckDynaMod_Online_Store_ExpiryDate"
    
    ''' <summary>
    ''' Same request shape as the other parameterless calls; only the operation string differs, and
    ''' it must stay in step with the End method's expected reply type.
    ''' </summary>
    Public Overridable Function BeginCheckDynaMod_Online_Store_ExpiryDate(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_Online_Store_ExpiryDate
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckDynaMod_Online_Store_ExpiryDate")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Reads "Result" as a Date; the message is cleared in the Finally, whether or not the read
    ''' succeeds.
    ''' </summary>
    Public Overridable Function EndCheckDynaMod_Online_Store_ExpiryDate(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckDynaMod_Online_Store_ExpiryDate
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Date = ___Message.ReadDateTime("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Task(Of Date) wrapper; awaiting it completes once the End method above has read and cleared
    ''' the reply.
    ''' </summary>
    Public Overridable Function CheckDynaMod_Online_Store_ExpiryDateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckDynaMod_Online_Store_ExpiryDateAsync
      Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(Me.BeginCheckDynaMod_Online_Store_ExpiryDate(Nothing, Nothing), New Func(Of IAsyncResult, Date)(AddressOf Me.EndCheckDynaMod_Online_Store_ExpiryDate))
    End Function
    
    #End Region
    
    #Region "CheckDynaMod_Online_Store_StoreCount"
    
    ''' <summary>
    ''' Parameterless request for an integer count, sent the same way as the other parameterless
    ''' calls.
    ''' </summary>
    Public Overridable Function BeginCheckDynaMod_Online_Store_StoreCount(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_Online_Store_StoreCount
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckDynaMod_Online_Store_StoreCount")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Reads "Result" as a 32-bit integer, with the same pass-through and clear-in-Finally
    ''' behaviour as the other count call.
    ''' </summary>
    Public Overridable Function EndCheckDynaMod_Online_Store_StoreCount(ByVal ___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckDynaMod_Online_Store_StoreCount
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Integer = ___Message.ReadInt32("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    Public Overridable Function CheckDynaMod_Online_Store_StoreCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckDynaMod_Online_Store_StoreCountAsync
      Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(Me.BeginCheckDynaMod_Online_Store_StoreCount(Nothing, Nothing), New Func(Of IAsyncResult, Integer)(AddressOf Me.EndCheckDynaMod_Online_Store_StoreCount))
    End Function
    
    #End Region
    
    #Region "CheckShowLicenseInfo"
    
    ''' <summary>
    ''' Parameterless request whose reply is a single flag.
    ''' </summary>
    Public Overridable Function BeginCheckShowLicenseInfo(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckShowLicenseInfo
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckShowLicenseInfo")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Reads "Result" as a Boolean; a reply that cannot be read this way surfaces as an exception
    ''' from this call, not as False.
    ''' </summary>
    Public Overridable Function EndCheckShowLicenseInfo(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckShowLicenseInfo
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Boolean = ___Message.ReadBoolean("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Task(Of Boolean) wrapper; each await is one fresh remote check.
    ''' </summary>
    Public Overridable Function CheckShowLicenseInfoAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckShowLicenseInfoAsync
      Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCheckShowLicenseInfo(Nothing, Nothing), New Func(Of IAsyncResult, Boolean)(AddressOf Me.EndCheckShowLicenseInfo))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_Adidas_Integration"
    
    ''' <summary>
    ''' Parameterless flag request; pairs by name with the expiry-date call that follows.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_Adidas_Integration(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Adidas_Integration
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Adidas_Integration")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Boolean reply read by field name; the message is released in the Finally.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_Adidas_Integration(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Adidas_Integration
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Boolean = ___Message.ReadBoolean("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    Public Overridable Function CheckProductAllow_Adidas_IntegrationAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Adidas_IntegrationAsync
      Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Adidas_Integration(Nothing, Nothing), New Func(Of IAsyncResult, Boolean)(AddressOf Me.EndCheckProductAllow_Adidas_Integration))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_Adidas_Integration_Expiry_Date"
    
    ''' <summary>
    ''' Each flag check in this class has a separate expiry-date call with the same prefix. The two
    ''' are independent round trips with their own messages, so if the server state changes between
    ''' them, a caller can see a flag and a date that do not come from the same moment.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_Adidas_Integration_Expiry_Date(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Adidas_Integration_Expiry_Date
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Adidas_Integration_Expiry_Date")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Reads the expiry as a Date from the "Result" field; no validation of its value happens here.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_Adidas_Integration_Expiry_Date(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckProductAllow_Adidas_Integration_Expiry_Date
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Date = ___Message.ReadDateTime("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Task(Of Date) wrapper for the expiry call above; it can run concurrently with the flag task,
    ''' since each owns its own IAsyncResult.
    ''' </summary>
    Public Overridable Function CheckProductAllow_Adidas_Integration_Expiry_DateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckProductAllow_Adidas_Integration_Expiry_DateAsync
      Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(Me.BeginCheckProductAllow_Adidas_Integration_Expiry_Date(Nothing, Nothing), New Func(Of IAsyncResult, Date)(AddressOf Me.EndCheckProductAllow_Adidas_Integration_Expiry_Date))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_Karl_Lagerfeld_Integration"
    
    ''' <summary>
    ''' These members are Overridable, and the Task wrappers call them through Me, so a subclass
    ''' that overrides this Begin method also changes what the Async wrapper sends.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_Karl_Lagerfeld_Integration(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Karl_Lagerfeld_Integration
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Karl_Lagerfeld_Integration")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Boolean reply; like every End here, it must receive the IAsyncResult from its own Begin
    ''' method, since the cast and the field read assume that message.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_Karl_Lagerfeld_Integration(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Karl_Lagerfeld_Integration
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Boolean = ___Message.ReadBoolean("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    Public Overridable Function CheckProductAllow_Karl_Lagerfeld_IntegrationAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Karl_Lagerfeld_IntegrationAsync
      Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_Karl_Lagerfeld_Integration(Nothing, Nothing), New Func(Of IAsyncResult, Boolean)(AddressOf Me.EndCheckProductAllow_Karl_Lagerfeld_Integration))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date"
    
    ''' <summary>
    ''' Parameterless expiry-date request; only the operation string distinguishes it from its flag
    ''' counterpart.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Date read from the reply, then the message is cleared.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Date = ___Message.ReadDateTime("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Begin is evaluated before FromAsync, so this call has already dispatched the request by the
    ''' time the task object exists.
    ''' </summary>
    Public Overridable Function CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_DateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_DateAsync
      Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(Me.BeginCheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date(Nothing, Nothing), New Func(Of IAsyncResult, Date)(AddressOf Me.EndCheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_i_Bank_Integration"
    
    ''' <summary>
    ''' Ownership of the message is split: Begin clears it only on failure, handing it to the
    ''' IAsyncResult on success, while End always clears it. Adding a parameter write between
    ''' initialize and finalize keeps this split intact, because any exception from the write is
    ''' caught by the same Catch.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_i_Bank_Integration(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_i_Bank_Integration
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_i_Bank_Integration")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Boolean flag from the "Result" field, with the same cleanup on every exit path.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_i_Bank_Integration(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_i_Bank_Integration
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Boolean = ___Message.ReadBoolean("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    Public Overridable Function CheckProductAllow_i_Bank_IntegrationAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_i_Bank_IntegrationAsync
      Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_i_Bank_Integration(Nothing, Nothing), New Func(Of IAsyncResult, Boolean)(AddressOf Me.EndCheckProductAllow_i_Bank_Integration))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_i_Bank_Integration_Expiry_Date"
    
    ''' <summary>
    ''' Expiry-date request for the flag above, sent with no parameters.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_i_Bank_Integration_Expiry_Date(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_i_Bank_Integration_Expiry_Date
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_i_Bank_Integration_Expiry_Date")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' The Date is read and returned before the Finally clears the message, so the returned value
    ''' does not depend on the message afterwards.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_i_Bank_Integration_Expiry_Date(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckProductAllow_i_Bank_Integration_Expiry_Date
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Date = ___Message.ReadDateTime("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Task(Of Date) wrapper for the expiry call above.
    ''' </summary>
    Public Overridable Function CheckProductAllow_i_Bank_Integration_Expiry_DateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckProductAllow_i_Bank_Integration_Expiry_DateAsync
      Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(Me.BeginCheckProductAllow_i_Bank_Integration_Expiry_Date(Nothing, Nothing), New Func(Of IAsyncResult, Date)(AddressOf Me.EndCheckProductAllow_i_Bank_Integration_Expiry_Date))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_SQL_Accounting_Integration"
    
    ''' <summary>
    ''' Parameterless flag request, dispatched through the same channel and interface name as every
    ''' other call in the class.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_SQL_Accounting_Integration(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_SQL_Accounting_Integration
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_SQL_Accounting_Integration")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Reads the Boolean reply; the Finally runs after the Return value has been captured.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_SQL_Accounting_Integration(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_SQL_Accounting_Integration
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Boolean = ___Message.ReadBoolean("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    Public Overridable Function CheckProductAllow_SQL_Accounting_IntegrationAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_SQL_Accounting_IntegrationAsync
      Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_SQL_Accounting_Integration(Nothing, Nothing), New Func(Of IAsyncResult, Boolean)(AddressOf Me.EndCheckProductAllow_SQL_Accounting_Integration))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_SQL_Accounting_Integration_Expiry_Date"
    
    ''' <summary>
    ''' Expiry-date request paired with the flag call above.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_SQL_Accounting_Integration_Expiry_Date(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_SQL_Accounting_Integration_Expiry_Date
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_SQL_Accounting_Integration_Expiry_Date")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Date reply read by name and returned unchanged.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_SQL_Accounting_Integration_Expiry_Date(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckProductAllow_SQL_Accounting_Integration_Expiry_Date
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        Dim ___locResult As Date = ___Message.ReadDateTime("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Task(Of Date) wrapper; both the callback and the user data passed to Begin are Nothing.
    ''' </summary>
    Public Overridable Function CheckProductAllow_SQL_Accounting_Integration_Expiry_DateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckProductAllow_SQL_Accounting_Integration_Expiry_DateAsync
      Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(Me.BeginCheckProductAllow_SQL_Accounting_Integration_Expiry_Date(Nothing, Nothing), New Func(Of IAsyncResult, Date)(AddressOf Me.EndCheckProductAllow_SQL_Accounting_Integration_Expiry_Date))
    End Function
    
    #End Region
    
    #Region "CheckProductAllow_WMS_BCS_Integration"
    
    ''' <summary>
    ''' Last parameterless flag request in this part of the class; it is built the same way as the
    ''' others.
    ''' </summary>
    Public Overridable Function BeginCheckProductAllow_WMS_BCS_Integration(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_WMS_BCS_Integration
      Dim ___Message As RemObjects.SDK.IMessage = Me.___GetMessage
      Try
        ___Message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_WMS_BCS_Integration")
        ___Message.FinalizeMessage
        Return ClientChannel.AsyncDispatch(___Message, ___Callback, ___UserData)
      Catch ___Exception As Exception
        Me.___ClearMessage(___Message)
        Throw ___Exception
      End Try
    End Function
    
    ''' <summary>
    ''' Reads the Boolean reply and clears the message in the Finally.
    ''' </summary>
    Public Overridable Function EndCheckProductAllow_WMS_BCS_Integration(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_WMS_BCS_Integration
      Dim ___Message As RemObjects.SDK.IMessage = CType(___AsyncResult,RemObjects.SDK.IClientAsyncResult).Message
      Try
        ' A missing or mistyped "Result" field surfaces as an exception from ReadBoolean and does
        ' not default to False here.
        Dim ___locResult As Boolean = ___Message.ReadBoolean("Result")
        Return ___locResult
      Finally
        Me.___ClearMessage(___Message)
      End Try
    End Function
    
    ''' <summary>
    ''' Task(Of Boolean) wrapper; an exception from the End method above faults the returned task
    ''' instead of being thrown from this call.
    ''' </summary>
    Public Overridable Function CheckProductAllow_WMS_BCS_IntegrationAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_WMS_BCS_IntegrationAsync
      Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCheckProductAllow_WMS_BCS_Integration(Nothing, Nothing), New Func(Of IAsyncResult, Boolean)(AddressOf Me.EndCheckProductAllow_WMS_BCS_Integration))
    End Function
    
    #End Region
    
#End Region
    
  End Class
  
End Namespace
