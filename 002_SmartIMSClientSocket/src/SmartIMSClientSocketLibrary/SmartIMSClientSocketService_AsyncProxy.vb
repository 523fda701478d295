Imports RemObjects.SDK
Imports RemObjects.SDK.Types

Namespace SmartIMSClientSocketLibrary
	''' <summary>
	''' This is the client-side asynchronous proxy for SmartIMSClientSocketService. Each Begin
	''' method builds and dispatches a request message, and its End method reads the reply from that
	''' same message. Most operations also have an Async method that joins the pair into a Task.
	''' Every Begin call must be matched by exactly one End call on the IAsyncResult it returned.
	''' </summary>
	Public Class SmartIMSClientSocketService_AsyncProxy
        Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
		Implements ISmartIMSClientSocketService_Async

        ''' <summary>
        ''' Every constructor only forwards its arguments to the DataAbstractService_AsyncProxy base
        ''' and sets nothing of its own. The Begin methods then rely on ClientChannel and
        ''' ___GetMessage from that base.
        ''' </summary>
        Public Sub New(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel)
            MyBase.New(message, clientChannel)
        End Sub

        ''' <summary>
        ''' This overload and the other interfaceName overload pass a name to the base. Requests are
        ''' addressed with ActiveInterfaceName, not with the InterfaceName constant below.
        ''' </summary>
        Public Sub New(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel, ByVal interfaceName As String)
            MyBase.New(message, clientChannel, interfaceName)
        End Sub

        Public Sub New(ByVal remoteService As RemObjects.SDK.IRemoteService)
            MyBase.New(remoteService)
        End Sub

        Public Sub New(ByVal remoteService As RemObjects.SDK.IRemoteService, ByVal interfaceName As String)
            MyBase.New(remoteService, interfaceName)
        End Sub

        ''' <summary>
        ''' When given only an address, this overload and the String overload leave building the
        ''' message and channel to the base.
        ''' </summary>
        Public Sub New(ByVal uri As System.Uri)
            MyBase.New(uri)
        End Sub

        Public Sub New(ByVal url As String)
            MyBase.New(url)
        End Sub

        ''' <summary>
        ''' This is the fixed service name reported by the proxy. The Begin methods do not read it
        ''' directly; they use ActiveInterfaceName when they address a request.
        ''' </summary>
        Public Overrides ReadOnly Property InterfaceName() As String
            Get
                Return "SmartIMSClientSocketService"
            End Get
        End Property

        ''' <summary>
        ''' Every Begin method here follows this pattern. It gets a message, names the library,
        ''' interface and operation, writes the parameters, finalizes the message, and then calls
        ''' AsyncDispatch with the caller's callback and state. UploadDataToServer sends no
        ''' parameters.
        ''' </summary>
        Public Overridable Function BeginUploadDataToServer(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginUploadDataToServer
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                ' "SmartIMSClientSocketLibrary" and the operation name are sent as literal text.
                ' They must match the service's library and operation names exactly for the
                ' request to reach this operation.
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "UploadDataToServer")
                __Message.FinalizeMessage()
                ' The method returns as soon as the request is dispatched. The IAsyncResult
                ' carries the message that the End method later reads the reply from.
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' Every End method follows this pattern. It casts the IAsyncResult back to
        ''' IClientAsyncResult, reads the reply values by name, and passes the message to
        ''' ___ClearMessage in Finally whether or not the read succeeds. An IAsyncResult that did
        ''' not come from this proxy's Begin method fails the cast.
        ''' </summary>
        Public Overridable Function EndUploadDataToServer(ByVal ___AsyncResult As IAsyncResult) As String Implements ISmartIMSClientSocketService_Async.EndUploadDataToServer
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The result is read as UTF-8 text. Each Read call must use the same type that the
                ' service declares for "Result".
                Return __Message.ReadUtf8String("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        ''' <summary>
        ''' Begin runs at once, before FromAsync is called, so a dispatch failure is thrown from
        ''' this method instead of faulting the returned Task. End runs when the reply arrives, and
        ''' its value or exception becomes the Task's outcome.
        ''' </summary>
        Public Overridable Function UploadDataToServerAsync() As Task(Of String) Implements ISmartIMSClientSocketService_Async.UploadDataToServerAsync
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginUploadDataToServer(Nothing, Nothing), AddressOf Me.EndUploadDataToServer)
        End Function

        ''' <summary>
        ''' Parameters are written under their names in the order of the operation signature. When
        ''' the service changes, keep this order and these Write types in step with it.
        ''' </summary>
        Public Overridable Function BeginCustomSQLGetData(ByVal aSQLText As String, ByVal aIncludeSchema As Boolean, ByVal aMaxRecords As Int32, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginCustomSQLGetData
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "CustomSQLGetData")
                ' The SQL statement is sent as UTF-8 text in one piece. Nothing here binds values
                ' separately, so the caller builds the complete statement.
                __Message.WriteUtf8String("aSQLText", aSQLText)
                __Message.WriteBoolean("aIncludeSchema", aIncludeSchema)
                ' The proxy does not check aMaxRecords; any Int32, including zero or a negative
                ' number, goes to the service as given.
                __Message.WriteInt32("aMaxRecords", aMaxRecords)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The reply is read as a Binary with the default streaming format. The proxy hands it back
        ''' without decoding it, so the caller must know how the service packed it.
        ''' </summary>
        Public Overridable Function EndCustomSQLGetData(ByVal ___AsyncResult As IAsyncResult) As Binary Implements ISmartIMSClientSocketService_Async.EndCustomSQLGetData
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' DirectCast does not convert, so a reply that holds anything other than a Binary
                ' throws InvalidCastException here.
                Return DirectCast(__Message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        ''' <summary>
        ''' All three arguments go straight into the Begin call, so the request is already
        ''' dispatched when the Task is returned.
        ''' </summary>
        Public Overridable Function CustomSQLGetDataAsync(ByVal aSQLText As String, ByVal aIncludeSchema As Boolean, ByVal aMaxRecords As Int32) As Task(Of Binary) Implements ISmartIMSClientSocketService_Async.CustomSQLGetDataAsync
            Return System.Threading.Tasks.Task(Of Binary).Factory.FromAsync(Me.BeginCustomSQLGetData(aSQLText, aIncludeSchema, aMaxRecords, Nothing, Nothing), AddressOf Me.EndCustomSQLGetData)
        End Function

        ''' <summary>
        ''' The SQL stays UTF-8, but the file name and connection string are written as ANSI
        ''' strings. Each parameter's encoding must match the service definition, or the server
        ''' reads it wrongly.
        ''' </summary>
        Public Overridable Function BeginCompressDataToFile(ByVal aSQLText As String, ByVal aFileName As String, ByVal aConnectionString As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginCompressDataToFile
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "CompressDataToFile")
                __Message.WriteUtf8String("aSQLText", aSQLText)
                __Message.WriteAnsiString("aFileName", aFileName)
                __Message.WriteAnsiString("aConnectionString", aConnectionString)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The Boolean is the service's own success flag. A False reply is returned as a value and
        ''' is not turned into an exception here.
        ''' </summary>
        Public Overridable Function EndCompressDataToFile(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSClientSocketService_Async.EndCompressDataToFile
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return __Message.ReadBoolean("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        ''' <summary>
        ''' A True or False reply completes the Task normally; only transport or read errors fault
        ''' it.
        ''' </summary>
        Public Overridable Function CompressDataToFileAsync(ByVal aSQLText As String, ByVal aFileName As String, ByVal aConnectionString As String) As Task(Of Boolean) Implements ISmartIMSClientSocketService_Async.CompressDataToFileAsync
            Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCompressDataToFile(aSQLText, aFileName, aConnectionString, Nothing, Nothing), AddressOf Me.EndCompressDataToFile)
        End Function

        ''' <summary>
        ''' Four parameters are written: the SQL as UTF-8, then the file name, file source and
        ''' connection string as ANSI, in that order.
        ''' </summary>
        Public Overridable Function BeginCompressDataToRecord(ByVal aSQLText As String, ByVal aFileName As String, ByVal aFileSource As String, ByVal aConnectionString As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginCompressDataToRecord
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "CompressDataToRecord")
                __Message.WriteUtf8String("aSQLText", aSQLText)
                __Message.WriteAnsiString("aFileName", aFileName)
                __Message.WriteAnsiString("aFileSource", aFileSource)
                __Message.WriteAnsiString("aConnectionString", aConnectionString)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' Only the Boolean flag is read, so this method reports no error text when the result is
        ''' False.
        ''' </summary>
        Public Overridable Function EndCompressDataToRecord(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSClientSocketService_Async.EndCompressDataToRecord
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return __Message.ReadBoolean("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        ''' <summary>
        ''' Arguments are passed through unchanged to BeginCompressDataToRecord, with no callback or
        ''' user state, because the Task takes their place.
        ''' </summary>
        Public Overridable Function CompressDataToRecordAsync(ByVal aSQLText As String, ByVal aFileName As String, ByVal aFileSource As String, ByVal aConnectionString As String) As Task(Of Boolean) Implements ISmartIMSClientSocketService_Async.CompressDataToRecordAsync
            Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(Me.BeginCompressDataToRecord(aSQLText, aFileName, aFileSource, aConnectionString, Nothing, Nothing), AddressOf Me.EndCompressDataToRecord)
        End Function

        ''' <summary>
        ''' One SQL statement is sent as UTF-8 text for the service to execute.
        ''' </summary>
        Public Overridable Function BeginCustomSQLExecuteCommand(ByVal aSQLText As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginCustomSQLExecuteCommand
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "CustomSQLExecuteCommand")
                __Message.WriteUtf8String("aSQLText", aSQLText)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The Int32 reply is returned without any check, so a zero or negative value reaches the
        ''' caller as is.
        ''' </summary>
        Public Overridable Function EndCustomSQLExecuteCommand(ByVal ___AsyncResult As IAsyncResult) As Int32 Implements ISmartIMSClientSocketService_Async.EndCustomSQLExecuteCommand
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return __Message.ReadInt32("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        ''' <summary>
        ''' Awaiting this Task yields the same Int32 that EndCustomSQLExecuteCommand reads.
        ''' </summary>
        Public Overridable Function CustomSQLExecuteCommandAsync(ByVal aSQLText As String) As Task(Of Int32) Implements ISmartIMSClientSocketService_Async.CustomSQLExecuteCommandAsync
            Return System.Threading.Tasks.Task(Of Int32).Factory.FromAsync(Me.BeginCustomSQLExecuteCommand(aSQLText, Nothing, Nothing), AddressOf Me.EndCustomSQLExecuteCommand)
        End Function

        ''' <summary>
        ''' This request has no parameters; only the operation name is written before the message is
        ''' finalized.
        ''' </summary>
        Public Overridable Function BeginGetFileList(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginGetFileList
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "GetFileList")
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The reply is read as an array of SmartIMSLibrary.TFileInfo in the default format. The
        ''' cast requires the reply to hold exactly that array type.
        ''' </summary>
        Public Overridable Function EndGetFileList(ByVal ___AsyncResult As IAsyncResult) As SmartIMSLibrary.TFileInfo() Implements ISmartIMSClientSocketService_Async.EndGetFileList
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return DirectCast(__Message.Read("Result", GetType(SmartIMSLibrary.TFileInfo()), StreamingFormat.Default), SmartIMSLibrary.TFileInfo())
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        ''' <summary>
        ''' The Task's result is the array itself; the proxy does not sort or filter it.
        ''' </summary>
        Public Overridable Function GetFileListAsync() As Task(Of SmartIMSLibrary.TFileInfo()) Implements ISmartIMSClientSocketService_Async.GetFileListAsync
            Return System.Threading.Tasks.Task(Of SmartIMSLibrary.TFileInfo()).Factory.FromAsync(Me.BeginGetFileList(Nothing, Nothing), AddressOf Me.EndGetFileList)
        End Function

        ''' <summary>
        ''' The file name is sent as ANSI text, and PartNo and PartSize are sent as Int32 values
        ''' with no check here. The caller decides how its requested parts cover a file.
        ''' </summary>
        Public Overridable Function BeginDownloadFilePart(ByVal FileName As String, ByVal PartNo As Integer, ByVal PartSize As Integer, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginDownloadFilePart
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "DownloadFilePart")
                __Message.WriteAnsiString("FileName", FileName)
                __Message.WriteInt32("PartNo", PartNo)
                __Message.WriteInt32("PartSize", PartSize)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' Each part comes back as its own Binary, so the caller must join the parts.
        ''' </summary>
        Public Overridable Function EndDownloadFilePart(ByVal ___AsyncResult As IAsyncResult) As Binary Implements ISmartIMSClientSocketService_Async.EndDownloadFilePart
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return DirectCast(__Message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        ''' <summary>
        ''' Each call dispatches one part request; concurrent calls for several parts are
        ''' independent Tasks.
        ''' </summary>
        Public Overridable Function DownloadFilePartAsync(ByVal FileName As String, ByVal PartNo As Integer, ByVal PartSize As Integer) As Task(Of Binary) Implements ISmartIMSClientSocketService_Async.DownloadFilePartAsync
            Return System.Threading.Tasks.Task(Of Binary).Factory.FromAsync(Me.BeginDownloadFilePart(FileName, PartNo, PartSize, Nothing, Nothing), AddressOf Me.EndDownloadFilePart)
        End Function

        ''' <summary>
        ''' Only the file name is sent, and the whole result comes back in one Binary reply.
        ''' </summary>
        Public Overridable Function BeginDownloadFile(ByVal FileName As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginDownloadFile
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "DownloadFile")
                __Message.WriteAnsiString("FileName", FileName)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The whole file is held in the single Binary returned here.
        ''' </summary>
        Public Overridable Function EndDownloadFile(ByVal ___AsyncResult As IAsyncResult) As Binary Implements ISmartIMSClientSocketService_Async.EndDownloadFile
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return DirectCast(__Message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        Public Overridable Function DownloadFileAsync(ByVal FileName As String) As Task(Of Binary) Implements ISmartIMSClientSocketService_Async.DownloadFileAsync
            Return System.Threading.Tasks.Task(Of Binary).Factory.FromAsync(Me.BeginDownloadFile(FileName, Nothing, Nothing), AddressOf Me.EndDownloadFile)
        End Function

        ''' <summary>
        ''' Only the file name is sent; the operation returns no value.
        ''' </summary>
        Public Overridable Function BeginRemoveFile(ByVal FileName As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginRemoveFile
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "RemoveFile")
                __Message.WriteAnsiString("FileName", FileName)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' Nothing is read from this reply. The empty Try exists so that the Finally still passes
        ''' this call's message to ___ClearMessage.
        ''' </summary>
        Public Overridable Sub EndRemoveFile(ByVal ___AsyncResult As IAsyncResult) Implements ISmartIMSClientSocketService_Async.EndRemoveFile
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Sub

        ''' <summary>
        ''' The non-generic Task.Factory.FromAsync is used because EndRemoveFile returns nothing.
        ''' The Task only signals completion or failure.
        ''' </summary>
        Public Overridable Function RemoveFileAsync(ByVal FileName As String) As Task Implements ISmartIMSClientSocketService_Async.RemoveFileAsync
            Return System.Threading.Tasks.Task.Factory.FromAsync(Me.BeginRemoveFile(FileName, Nothing, Nothing), AddressOf Me.EndRemoveFile)
        End Function

        ''' <summary>
        ''' This request has no parameters; the version is all that the reply carries.
        ''' </summary>
        Public Overridable Function BeginGetSystemVersion(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginGetSystemVersion
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "GetSystemVersion")
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        Public Overridable Function EndGetSystemVersion(ByVal ___AsyncResult As IAsyncResult) As String Implements ISmartIMSClientSocketService_Async.EndGetSystemVersion
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' This reply is read as a wide string, unlike the UTF-8 and ANSI results of other
                ' operations. Each result's Read type follows the service's declaration.
                Return __Message.ReadWideString("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        Public Overridable Function GetSystemVersionAsync() As Task(Of String) Implements ISmartIMSClientSocketService_Async.GetSystemVersionAsync
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginGetSystemVersion(Nothing, Nothing), AddressOf Me.EndGetSystemVersion)
        End Function

        ''' <summary>
        ''' The connection name is sent as ANSI text and selects what the service backs up.
        ''' </summary>
        Public Overridable Function BeginBackupDatabase(ByVal ConnectionName As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginBackupDatabase
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "BackupDatabase")
                __Message.WriteAnsiString("ConnectionName", ConnectionName)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' Besides the Boolean result, this method fills two ByRef outputs. That signature does not
        ''' fit FromAsync's end-method delegate, so callers pair Begin and End themselves.
        ''' </summary>
        Public Overridable Function EndBackupDatabase(ByVal ___AsyncResult As IAsyncResult, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean Implements ISmartIMSClientSocketService_Async.EndBackupDatabase
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' Result is read before the two outputs. If a read fails, the Finally still runs,
                ' and any ByRef output after the failing read keeps the value it had on entry.
                Dim __Result As Boolean = __Message.ReadBoolean("Result")
                DatabaseFileName = __Message.ReadAnsiString("DatabaseFileName")
                ErrorMessage = __Message.ReadAnsiString("ErrorMessage")
                Return __Result
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        ''' <summary>
        ''' This request has no parameters; the reply is a single ANSI string.
        ''' </summary>
        Public Overridable Function BeginDatabaseBackupDirectory(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginDatabaseBackupDirectory
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "DatabaseBackupDirectory")
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The directory comes back as ANSI text exactly as the service sends it; no path checks
        ''' are made here.
        ''' </summary>
        Public Overridable Function EndDatabaseBackupDirectory(ByVal ___AsyncResult As IAsyncResult) As String Implements ISmartIMSClientSocketService_Async.EndDatabaseBackupDirectory
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return __Message.ReadAnsiString("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        Public Overridable Function DatabaseBackupDirectoryAsync() As Task(Of String) Implements ISmartIMSClientSocketService_Async.DatabaseBackupDirectoryAsync
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginDatabaseBackupDirectory(Nothing, Nothing), AddressOf Me.EndDatabaseBackupDirectory)
        End Function

        ''' <summary>
        ''' This request has no parameters. Each call dispatches a fresh request, so a caller that
        ''' wants repeated readings calls it again.
        ''' </summary>
        Public Overridable Function BeginDatabaseBackupProgress(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginDatabaseBackupProgress
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "DatabaseBackupProgress")
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The Int32 value is passed through without a range check; its scale is set by the
        ''' service.
        ''' </summary>
        Public Overridable Function EndDatabaseBackupProgress(ByVal ___AsyncResult As IAsyncResult) As Int32 Implements ISmartIMSClientSocketService_Async.EndDatabaseBackupProgress
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return __Message.ReadInt32("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        Public Overridable Function DatabaseBackupProgressAsync() As Task(Of Int32) Implements ISmartIMSClientSocketService_Async.DatabaseBackupProgressAsync
            Return System.Threading.Tasks.Task(Of Int32).Factory.FromAsync(Me.BeginDatabaseBackupProgress(Nothing, Nothing), AddressOf Me.EndDatabaseBackupProgress)
        End Function

        ''' <summary>
        ''' This request has no parameters and returns the service's list of connection names.
        ''' </summary>
        Public Overridable Function BeginGetConnectionNames(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginGetConnectionNames
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "GetConnectionNames")
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        Public Overridable Function EndGetConnectionNames(ByVal ___AsyncResult As IAsyncResult) As String() Implements ISmartIMSClientSocketService_Async.EndGetConnectionNames
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' Unlike the other array and Binary reads, which use StreamingFormat.Default, this
                ' read passes an explicit StreamingFormat value. Change it only together with how
                ' the service writes this array.
                Return DirectCast(__Message.Read("Result", GetType(String()), CType(3, StreamingFormat)), String())
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        Public Overridable Function GetConnectionNamesAsync() As Task(Of String()) Implements ISmartIMSClientSocketService_Async.GetConnectionNamesAsync
            Return System.Threading.Tasks.Task(Of String()).Factory.FromAsync(Me.BeginGetConnectionNames(Nothing, Nothing), AddressOf Me.EndGetConnectionNames)
        End Function

        ''' <summary>
        ''' This request has no parameters; the reply is one connection name.
        ''' </summary>
        Public Overridable Function BeginGetDefaultConnectionName(ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginGetDefaultConnectionName
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "GetDefaultConnectionName")
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The name is read as ANSI text. It can be passed on as the ConnectionName of
        ''' GetConnectionString or BackupDatabase.
        ''' </summary>
        Public Overridable Function EndGetDefaultConnectionName(ByVal ___AsyncResult As IAsyncResult) As String Implements ISmartIMSClientSocketService_Async.EndGetDefaultConnectionName
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return __Message.ReadAnsiString("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        Public Overridable Function GetDefaultConnectionNameAsync() As Task(Of String) Implements ISmartIMSClientSocketService_Async.GetDefaultConnectionNameAsync
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginGetDefaultConnectionName(Nothing, Nothing), AddressOf Me.EndGetDefaultConnectionName)
        End Function

        ''' <summary>
        ''' The connection name is sent as ANSI text to select which connection string to return.
        ''' </summary>
        Public Overridable Function BeginGetConnectionString(ByVal ConnectionName As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginGetConnectionString
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "GetConnectionString")
                __Message.WriteAnsiString("ConnectionName", ConnectionName)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' The connection string comes back as ANSI text, and the proxy returns it without parsing
        ''' it.
        ''' </summary>
        Public Overridable Function EndGetConnectionString(ByVal ___AsyncResult As IAsyncResult) As String Implements ISmartIMSClientSocketService_Async.EndGetConnectionString
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return __Message.ReadAnsiString("Result")
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Function

        Public Overridable Function GetConnectionStringAsync(ByVal ConnectionName As String) As Task(Of String) Implements ISmartIMSClientSocketService_Async.GetConnectionStringAsync
            Return System.Threading.Tasks.Task(Of String).Factory.FromAsync(Me.BeginGetConnectionString(ConnectionName, Nothing, Nothing), AddressOf Me.EndGetConnectionString)
        End Function

        ''' <summary>
        ''' The sync id is written as ANSI text and the flag as a Boolean, in that order.
        ''' </summary>
        Public Overridable Function BeginSetSyncIsEnabledAutoRun(ByVal AcClientSocketSyncID As String, ByVal IsEnabledAutoRun As Boolean, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginSetSyncIsEnabledAutoRun
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "SetSyncIsEnabledAutoRun")
                __Message.WriteAnsiString("AcClientSocketSyncID", AcClientSocketSyncID)
                __Message.WriteBoolean("IsEnabledAutoRun", IsEnabledAutoRun)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' No reply value is read. Ending the call only confirms that the request came back, and
        ''' the Finally still passes the message to ___ClearMessage.
        ''' </summary>
        Public Overridable Sub EndSetSyncIsEnabledAutoRun(ByVal ___AsyncResult As IAsyncResult) Implements ISmartIMSClientSocketService_Async.EndSetSyncIsEnabledAutoRun
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Sub

        ''' <summary>
        ''' The non-generic Task completes when the service has answered; it carries no value.
        ''' </summary>
        Public Overridable Function SetSyncIsEnabledAutoRunAsync(ByVal AcClientSocketSyncID As String, ByVal IsEnabledAutoRun As Boolean) As Task Implements ISmartIMSClientSocketService_Async.SetSyncIsEnabledAutoRunAsync
            Return System.Threading.Tasks.Task.Factory.FromAsync(Me.BeginSetSyncIsEnabledAutoRun(AcClientSocketSyncID, IsEnabledAutoRun, Nothing, Nothing), AddressOf Me.EndSetSyncIsEnabledAutoRun)
        End Function

        ''' <summary>
        ''' AutoRunMinute is sent as an Int32 with no range check here, so a zero or negative minute
        ''' count goes to the service unchanged.
        ''' </summary>
        Public Overridable Function BeginSetSyncAutoRunMinute(ByVal AcClientSocketSyncID As String, ByVal AutoRunMinute As Int32, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginSetSyncAutoRunMinute
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "SetSyncAutoRunMinute")
                __Message.WriteAnsiString("AcClientSocketSyncID", AcClientSocketSyncID)
                __Message.WriteInt32("AutoRunMinute", AutoRunMinute)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' Like the other Sub End methods, this one reads nothing and only releases the message in
        ''' Finally.
        ''' </summary>
        Public Overridable Sub EndSetSyncAutoRunMinute(ByVal ___AsyncResult As IAsyncResult) Implements ISmartIMSClientSocketService_Async.EndSetSyncAutoRunMinute
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Sub

        Public Overridable Function SetSyncAutoRunMinuteAsync(ByVal AcClientSocketSyncID As String, ByVal AutoRunMinute As Int32) As Task Implements ISmartIMSClientSocketService_Async.SetSyncAutoRunMinuteAsync
            Return System.Threading.Tasks.Task.Factory.FromAsync(Me.BeginSetSyncAutoRunMinute(AcClientSocketSyncID, AutoRunMinute, Nothing, Nothing), AddressOf Me.EndSetSyncAutoRunMinute)
        End Function

        ''' <summary>
        ''' Action is free text sent as ANSI. The proxy does not check it against any list of
        ''' actions, so the spelling must match what the service accepts.
        ''' </summary>
        Public Overridable Function BeginSetSyncPerformAction(ByVal AcClientSocketSyncID As String, ByVal Action As String, ByVal ___Callback As System.AsyncCallback, ByVal ___UserData As Object) As System.IAsyncResult Implements ISmartIMSClientSocketService_Async.BeginSetSyncPerformAction
            Dim __Message As RemObjects.SDK.IMessage = Me.___GetMessage()
            Try
                __Message.InitializeRequestMessage(ClientChannel, "SmartIMSClientSocketLibrary", Me.ActiveInterfaceName, "SetSyncPerformAction")
                __Message.WriteAnsiString("AcClientSocketSyncID", AcClientSocketSyncID)
                __Message.WriteAnsiString("Action", Action)
                __Message.FinalizeMessage()
                Return ClientChannel.AsyncDispatch(__Message, ___Callback, ___UserData)
            Catch __Exception As System.Exception
                Me.___ClearMessage(__Message)
                Throw __Exception
            End Try
        End Function

        ''' <summary>
        ''' Nothing is read back, so the caller gets no sign of whether the service carried out the
        ''' action beyond the call completing.
        ''' </summary>
        Public Overridable Sub EndSetSyncPerformAction(ByVal ___AsyncResult As IAsyncResult) Implements ISmartIMSClientSocketService_Async.EndSetSyncPerformAction
            Dim __Message As RemObjects.SDK.IMessage = CType(___AsyncResult, RemObjects.SDK.IClientAsyncResult).Message
            Try
            Finally
                Me.___ClearMessage(__Message)
            End Try
        End Sub

        ''' <summary>
        ''' The Task completes or faults with EndSetSyncPerformAction; it has no result value.
        ''' </summary>
        Public Overridable Function SetSyncPerformActionAsync(ByVal AcClientSocketSyncID As String, ByVal Action As String) As Task Implements ISmartIMSClientSocketService_Async.SetSyncPerformActionAsync
            Return System.Threading.Tasks.Task.Factory.FromAsync(Me.BeginSetSyncPerformAction(AcClientSocketSyncID, Action, Nothing, Nothing), AddressOf Me.EndSetSyncPerformAction)
        End Function

    End Class
End Namespace
