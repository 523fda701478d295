' Asynchronous client proxy for the remote SmartIMSService interface, built on the RemObjects Data
' Abstract proxy base. Each remote operation appears as three members: a Begin method that fills a
' request message with the operation name and its named arguments and dispatches it on the client
' channel, an End method that reads the "Result" value back from that same message, and an Async
' method that wraps the pair into a Task through Task.Factory.FromAsync. The message passes from
' Begin to End inside the IAsyncResult returned by AsyncDispatch. On the success path only End
' clears it, so each successful Begin needs a matching End call with that result. The operations
' cover SQL queries and commands, file listing, download and removal, two compression calls, and a
' set of product checks that take no arguments.
Imports RemObjects.DataAbstract
Imports RemObjects.SDK.Types
Imports RemObjects.SDK
Imports System.Diagnostics.CodeAnalysis

Namespace SmartIMSLibrary

    Partial Public Class SmartIMSService_AsyncProxy
        Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
        Implements ISmartIMSService_Async


        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartIMSService_AsyncProxy" /> class.
        ''' </summary>
        ''' <param name="message">The message.</param>
        ''' <param name="clientChannel">The client channel.</param>
        Public Sub New(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel)
            ' Every constructor only forwards its arguments to the base proxy, which supplies the
            ' ClientChannel used by each Begin method below; no state of this class is set here.
            MyBase.New(message, clientChannel)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartIMSService_AsyncProxy" /> class.
        ''' </summary>
        ''' <param name="message">The message.</param>
        ''' <param name="clientChannel">The client channel.</param>
        ''' <param name="interfaceName">Name of the interface.</param>
        Public Sub New(ByVal message As RemObjects.SDK.IMessage, ByVal clientChannel As RemObjects.SDK.IClientChannel, ByVal interfaceName As String)
            ' The interfaceName given here goes to the base unchanged; the InterfaceName property
            ' below still returns its fixed constant whichever overload built the object.
            MyBase.New(message, clientChannel, interfaceName)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartIMSService_AsyncProxy" /> class.
        ''' </summary>
        ''' <param name="remoteService">The remote service.</param>
        Public Sub New(ByVal remoteService As RemObjects.SDK.IRemoteService)
            MyBase.New(remoteService)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartIMSService_AsyncProxy" /> class.
        ''' </summary>
        ''' <param name="remoteService">The remote service.</param>
        ''' <param name="interfaceName">Name of the interface.</param>
        Public Sub New(ByVal remoteService As RemObjects.SDK.IRemoteService, ByVal interfaceName As String)
            MyBase.New(remoteService, interfaceName)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartIMSService_AsyncProxy" /> class.
        ''' </summary>
        ''' <param name="uri">The URI.</param>
        Public Sub New(ByVal uri As System.Uri)
            ' No address check happens in this class; whatever the base constructor does with a
            ' malformed Uri or URL string is what the caller sees.
            MyBase.New(uri)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartIMSService_AsyncProxy" /> class.
        ''' </summary>
        ''' <param name="url">The URL.</param>
        Public Sub New(ByVal url As String)
            MyBase.New(url)
        End Sub

        ''' <summary>
        ''' Gets the name of the interface.
        ''' </summary>
        ''' <value>
        ''' The name of the interface.
        ''' </value>
        Public Overrides ReadOnly Property InterfaceName As String
            Get
                ' Returned as a constant, so every instance reports the same name regardless of
                ' constructor; the requests themselves are addressed with ActiveInterfaceName,
                ' which this class reads from the base rather than setting.
                Return "SmartIMSService"
            End Get
        End Property


        ''' <summary>
        ''' Sends a SQL text with a schema flag and a record cap, returning the IAsyncResult that
        ''' EndCustomSQLGetData needs. Nothing is checked here, so a value such as 0 or -1 for
        ''' aMaxRecords is sent unchanged and its meaning is left to the server.
        ''' </summary>
        Public Overridable Function BeginCustomSQLGetData(ByVal aSQLText As String, ByVal aIncludeSchema As Boolean, ByVal aMaxRecords As Integer, ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCustomSQLGetData
            ' The message obtained here travels with the call: on success it is not released in
            ' this method but read and cleared later by the End method through the IAsyncResult.
            Dim message = [___GetMessage]()
            Try
                ' The library name, the active interface name and the operation name
                ' "CustomSQLGetData" together select the remote method; they are set before any
                ' argument is written.
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLGetData")
                ' The argument names, their order and the writer used for each (UTF-8 text,
                ' Boolean, Int32) make up the request the server reads, so changing any of them
                ' changes the call contract.
                message.WriteUtf8String("aSQLText", aSQLText)
                message.WriteBoolean("aIncludeSchema", aIncludeSchema)
                message.WriteInt32("aMaxRecords", aMaxRecords)
                ' FinalizeMessage closes the request after the last argument and before dispatch,
                ' so every argument must be written above it.
                message.FinalizeMessage()
                ' AsyncDispatch returns at once with an IAsyncResult; the callback and user data
                ' are passed through untouched, and the Async wrapper passes Nothing for both.
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                ' The message is cleared here only on failure, because no End call will ever
                ' receive it; the exception then goes back to the caller of Begin.
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        ''' <summary>
        ''' Completes a CustomSQLGetData call. The argument must be the IAsyncResult from
        ''' BeginCustomSQLGetData: the cast to IClientAsyncResult happens before the Try, so an
        ''' unrelated result raises InvalidCastException and no message is cleared.
        ''' </summary>
        Public Overridable Function EndCustomSQLGetData(ByVal [___AsyncResult] As System.IAsyncResult) As Binary Implements ISmartIMSService_Async.EndCustomSQLGetData
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The value named "Result" is read in the default streaming format and cast to
                ' Binary; if Read yields Nothing, DirectCast passes it through as Nothing instead
                ' of throwing.
                Return DirectCast(message.Read("Result", GetType(Binary), RemObjects.SDK.StreamingFormat.Default), Binary)
            Finally
                ' Finally clears the message whether the read succeeds or throws, so a failed read
                ' still releases it.
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CustomSQLGetDataAsync(ByVal aSQLText As String, ByVal aIncludeSchema As Boolean, ByVal aMaxRecords As Integer) As Task(Of Binary) Implements ISmartIMSService_Async.CustomSQLGetDataAsync
            ' Begin runs immediately as an argument to FromAsync, so an error while building or
            ' dispatching the request is thrown from this call directly rather than through the
            ' Task; FromAsync later invokes EndCustomSQLGetData, and the Task carries its Binary
            ' or its exception.
            Return Task(Of Binary).Factory.FromAsync(BeginCustomSQLGetData(aSQLText, aIncludeSchema, aMaxRecords, Nothing, Nothing), AddressOf EndCustomSQLGetData)
        End Function

        ''' <summary>
        ''' Sends the SQL text plus a file name and a connection string to the CompressDataToFile
        ''' operation; the proxy only transports them and returns the server's Boolean through
        ''' EndCompressDataToFile.
        ''' </summary>
        Public Overridable Function BeginCompressDataToFile(ByVal aSQLText As String, ByVal aFileName As String, ByVal aConnectionString As String, ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCompressDataToFile
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CompressDataToFile")
                message.WriteUtf8String("aSQLText", aSQLText)
                ' Only the SQL text is written as UTF-8; aFileName and aConnectionString go
                ' through the ANSI string writer, and each writer must match what the server reads
                ' for that name.
                message.WriteAnsiString("aFileName", aFileName)
                message.WriteAnsiString("aConnectionString", aConnectionString)
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        ''' <summary>
        ''' Reads a single Boolean "Result" and nothing else from the reply; the message is cleared
        ''' in Finally even if the read throws.
        ''' </summary>
        Public Overridable Function EndCompressDataToFile(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCompressDataToFile
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return message.ReadBoolean("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CompressDataToFileAsync(ByVal aSQLText As String, ByVal aFileName As String, ByVal aConnectionString As String) As Task(Of Boolean) Implements ISmartIMSService_Async.CompressDataToFileAsync
            ' An error in BeginCompressDataToFile surfaces from this call itself, while an
            ' exception thrown by EndCompressDataToFile faults the returned Task(Of Boolean).
            Return Task(Of Boolean).Factory.FromAsync(BeginCompressDataToFile(aSQLText, aFileName, aConnectionString, Nothing, Nothing), AddressOf EndCompressDataToFile)
        End Function

        ''' <summary>
        ''' Like CompressDataToFile but with an extra aFileSource string written between aFileName
        ''' and aConnectionString; the position matters, so keep the four writes in this order.
        ''' </summary>
        Public Overridable Function BeginCompressDataToRecord(ByVal aSQLText As String, ByVal aFileName As String, ByVal aFileSource As String, ByVal aConnectionString As String, ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCompressDataToRecord
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CompressDataToRecord")
                message.WriteUtf8String("aSQLText", aSQLText)
                message.WriteAnsiString("aFileName", aFileName)
                message.WriteAnsiString("aFileSource", aFileSource)
                message.WriteAnsiString("aConnectionString", aConnectionString)
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        ''' <summary>
        ''' The Boolean result is read the same way as for CompressDataToFile; the two End methods
        ''' differ only in which Begin produced the IAsyncResult.
        ''' </summary>
        Public Overridable Function EndCompressDataToRecord(ByVal [___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCompressDataToRecord
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return message.ReadBoolean("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CompressDataToRecordAsync(ByVal aSQLText As String, ByVal aFileName As String, ByVal aFileSource As String, ByVal aConnectionString As String) As Task(Of Boolean) Implements ISmartIMSService_Async.CompressDataToRecordAsync
            ' For example, CompressDataToRecordAsync(sql, "out.dat", "src", conn) sends the four
            ' strings in that order and yields True or False once EndCompressDataToRecord has read
            ' "Result".
            Return Task(Of Boolean).Factory.FromAsync(BeginCompressDataToRecord(aSQLText, aFileName, aFileSource, aConnectionString, Nothing, Nothing), AddressOf EndCompressDataToRecord)
        End Function

        ''' <summary>
        ''' Sends a single UTF-8 SQL text to CustomSQLExecuteCommand; unlike CustomSQLGetData there
        ''' is no schema flag or record cap, and the reply is an Int32 rather than Binary data.
        ''' </summary>
        Public Overridable Function BeginCustomSQLExecuteCommand(ByVal aSQLText As String, ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCustomSQLExecuteCommand
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLExecuteCommand")
                message.WriteUtf8String("aSQLText", aSQLText)
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCustomSQLExecuteCommand(ByVal [___AsyncResult] As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCustomSQLExecuteCommand
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The Int32 "Result" is returned as-is; this proxy gives no meaning to any
                ' particular value such as 0 or -1.
                Return message.ReadInt32("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CustomSQLExecuteCommandAsync(ByVal aSQLText As String) As Task(Of Integer) Implements ISmartIMSService_Async.CustomSQLExecuteCommandAsync
            ' The Task(Of Integer) completes with that Int32 once EndCustomSQLExecuteCommand has
            ' run.
            Return Task(Of Integer).Factory.FromAsync(BeginCustomSQLExecuteCommand(aSQLText, Nothing, Nothing), AddressOf EndCustomSQLExecuteCommand)
        End Function

        ''' <summary>
        ''' GetFileList takes no arguments, so the request carries only the library, interface and
        ''' operation names before FinalizeMessage.
        ''' </summary>
        Public Overridable Function BeginGetFileList([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginGetFileList
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetFileList")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        ''' <summary>
        ''' The same cast-then-Try order as every End method applies: a foreign IAsyncResult fails
        ''' at the cast, before any message is read or cleared.
        ''' </summary>
        Public Overridable Function EndGetFileList([___AsyncResult] As System.IAsyncResult) As TFileInfo() Implements ISmartIMSService_Async.EndGetFileList
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The whole listing arrives as one TFileInfo array; a Nothing from Read passes
                ' through DirectCast as Nothing, so callers should handle both Nothing and a
                ' zero-length array.
                Return DirectCast(message.Read("Result", GetType(TFileInfo()), RemObjects.SDK.StreamingFormat.Default), TFileInfo())
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function GetFileListAsync() As Task(Of TFileInfo()) Implements ISmartIMSService_Async.GetFileListAsync
            ' The request is already dispatched when this returns; awaiting the Task yields the
            ' array read by EndGetFileList.
            Return Task(Of TFileInfo()).Factory.FromAsync(BeginGetFileList(Nothing, Nothing), AddressOf EndGetFileList)
        End Function

        ''' <summary>
        ''' Requests one part of a named file; PartNo and PartSize are sent as two Int32 values with
        ''' no range check, so zero or negative values reach the server unchanged.
        ''' </summary>
        Public Overridable Function BeginDownloadFilePart(ByVal FileName As String, ByVal PartNo As Integer, ByVal PartSize As Integer, ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDownloadFilePart
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DownloadFilePart")
                message.WriteAnsiString("FileName", FileName)
                ' For example, FileName "data.bin", PartNo 3 and PartSize 65536 are written as an
                ' ANSI string followed by the Int32 values 3 and 65536, in that order.
                message.WriteInt32("PartNo", PartNo)
                message.WriteInt32("PartSize", PartSize)
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndDownloadFilePart(ByVal [___AsyncResult] As System.IAsyncResult) As Binary Implements ISmartIMSService_Async.EndDownloadFilePart
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' Each part comes back as its own Binary, read exactly as in EndDownloadFile and
                ' EndCustomSQLGetData.
                Return DirectCast(message.Read("Result", GetType(Binary), RemObjects.SDK.StreamingFormat.Default), Binary)
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function DownloadFilePartAsync(ByVal FileName As String, ByVal PartNo As Integer, ByVal PartSize As Integer) As Task(Of Binary) Implements ISmartIMSService_Async.DownloadFilePartAsync
            ' Returns a Task(Of Binary) for a single part; the request has already been dispatched
            ' when this method returns.
            Return Task(Of Binary).Factory.FromAsync(BeginDownloadFilePart(FileName, PartNo, PartSize, Nothing, Nothing), AddressOf EndDownloadFilePart)
        End Function

        ''' <summary>
        ''' Requests a whole file by name in one call, in contrast to DownloadFilePart; only the
        ''' ANSI FileName is written.
        ''' </summary>
        Public Overridable Function BeginDownloadFile(ByVal FileName As String, ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginDownloadFile
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DownloadFile")
                message.WriteAnsiString("FileName", FileName)
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndDownloadFile(ByVal [___AsyncResult] As System.IAsyncResult) As Binary Implements ISmartIMSService_Async.EndDownloadFile
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The full file content comes back as one Binary value under "Result".
                Return DirectCast(message.Read("Result", GetType(Binary), RemObjects.SDK.StreamingFormat.Default), Binary)
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function DownloadFileAsync(ByVal FileName As String) As Task(Of Binary) Implements ISmartIMSService_Async.DownloadFileAsync
            Return Task(Of Binary).Factory.FromAsync(BeginDownloadFile(FileName, Nothing, Nothing), AddressOf EndDownloadFile)
        End Function

        ''' <summary>
        ''' Sends the file name to RemoveFile; the operation returns no value, so only completion or
        ''' an exception tells the caller the outcome.
        ''' </summary>
        Public Overridable Function BeginRemoveFile(ByVal FileName As String, ByVal [___Callback] As System.AsyncCallback, ByVal [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginRemoveFile
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "RemoveFile")
                message.WriteAnsiString("FileName", FileName)
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        ''' <summary>
        ''' Ending RemoveFile reads nothing from the reply; its only work is to release the message
        ''' through ___ClearMessage.
        ''' </summary>
        Public Overridable Sub EndRemoveFile(ByVal [___AsyncResult] As System.IAsyncResult) Implements ISmartIMSService_Async.EndRemoveFile
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try

            Finally
                Me.[___ClearMessage](message)
            End Try
        End Sub

        Public Overridable Function RemoveFileAsync(ByVal FileName As String) As Task Implements ISmartIMSService_Async.RemoveFileAsync
            ' The non-generic FromAsync returns a Task with no result value; it completes after
            ' EndRemoveFile has run.
            Return Task.Factory.FromAsync(BeginRemoveFile(FileName, Nothing, Nothing), AddressOf EndRemoveFile)
        End Function

        ''' <summary>
        ''' GetSystemVersion has no arguments, so the request holds only the operation name and its
        ''' addressing.
        ''' </summary>
        Public Overridable Function BeginGetSystemVersion([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginGetSystemVersion
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetSystemVersion")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndGetSystemVersion([___AsyncResult] As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndGetSystemVersion
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' This is the only string result in the file read with ReadWideString; the other
                ' string results use ReadAnsiString, and the reader must match how the server
                ' wrote the value.
                Return message.ReadWideString("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function GetSystemVersionAsync() As Task(Of String) Implements ISmartIMSService_Async.GetSystemVersionAsync
            Return Task(Of String).Factory.FromAsync(BeginGetSystemVersion(Nothing, Nothing), AddressOf EndGetSystemVersion)
        End Function

        ''' <summary>
        ''' The product checks from here to the end of the class all take no arguments and differ
        ''' only in operation name and in the type read back as "Result".
        ''' </summary>
        Public Overridable Function BeginCheckProductIsActivate([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductIsActivate
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductIsActivate")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductIsActivate([___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductIsActivate
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The Boolean is passed on as received; this proxy adds no interpretation of True
                ' or False.
                Return message.ReadBoolean("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CheckProductIsActivateAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductIsActivateAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductIsActivate(Nothing, Nothing), AddressOf EndCheckProductIsActivate)
        End Function

        Public Overridable Function BeginCheckProductRegisteredToCompanyName([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductRegisteredToCompanyName
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductRegisteredToCompanyName")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductRegisteredToCompanyName([___AsyncResult] As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckProductRegisteredToCompanyName
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The company name is read with ReadAnsiString, as are the other CheckProduct
                ' string queries.
                Return message.ReadAnsiString("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CheckProductRegisteredToCompanyNameAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckProductRegisteredToCompanyNameAsync
            Return Task(Of String).Factory.FromAsync(BeginCheckProductRegisteredToCompanyName(Nothing, Nothing), AddressOf EndCheckProductRegisteredToCompanyName)
        End Function

        ''' <summary>
        ''' Same request shape as CheckProductRegisteredToCompanyName; the literal operation name is
        ''' the only thing that tells the two calls apart.
        ''' </summary>
        Public Overridable Function BeginCheckProductRegisteredToCompanyROC([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductRegisteredToCompanyROC
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductRegisteredToCompanyROC")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductRegisteredToCompanyROC([___AsyncResult] As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckProductRegisteredToCompanyROC
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The string result is returned unmodified and the message is cleared in Finally.
                Return message.ReadAnsiString("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CheckProductRegisteredToCompanyROCAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckProductRegisteredToCompanyROCAsync
            Return Task(Of String).Factory.FromAsync(BeginCheckProductRegisteredToCompanyROC(Nothing, Nothing), AddressOf EndCheckProductRegisteredToCompanyROC)
        End Function

        ''' <summary>
        ''' CheckProductSerialKey follows the same no-argument pattern; its ANSI string result is
        ''' returned unmodified by EndCheckProductSerialKey.
        ''' </summary>
        Public Overridable Function BeginCheckProductSerialKey([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductSerialKey
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductSerialKey")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductSerialKey([___AsyncResult] As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckProductSerialKey
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return message.ReadAnsiString("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CheckProductSerialKeyAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckProductSerialKeyAsync
            Return Task(Of String).Factory.FromAsync(BeginCheckProductSerialKey(Nothing, Nothing), AddressOf EndCheckProductSerialKey)
        End Function

        ''' <summary>
        ''' Asks for the activation date; EndCheckProductActivationDate reads it with ReadDateTime
        ''' and returns a DateTime value type, which cannot be a null reference.
        ''' </summary>
        Public Overridable Function BeginCheckProductActivationDate([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductActivationDate
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductActivationDate")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductActivationDate([___AsyncResult] As System.IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductActivationDate
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' No time zone conversion is applied here; the DateTime is returned exactly as
                ' ReadDateTime produces it.
                Return message.ReadDateTime("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CheckProductActivationDateAsync() As Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductActivationDateAsync
            Return Task(Of DateTime).Factory.FromAsync(BeginCheckProductActivationDate(Nothing, Nothing), AddressOf EndCheckProductActivationDate)
        End Function

        ''' <summary>
        ''' The expiry date uses the same ReadDateTime path as CheckProductActivationDate.
        ''' </summary>
        Public Overridable Function BeginCheckProductExpiryDate([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductExpiryDate
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductExpiryDate")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductExpiryDate([___AsyncResult] As System.IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductExpiryDate
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return message.ReadDateTime("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CheckProductExpiryDateAsync() As Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductExpiryDateAsync
            Return Task(Of DateTime).Factory.FromAsync(BeginCheckProductExpiryDate(Nothing, Nothing), AddressOf EndCheckProductExpiryDate)
        End Function

        ''' <summary>
        ''' CheckProductIsExpired returns the server's Boolean; this proxy does not compare it with
        ''' the date from CheckProductExpiryDate.
        ''' </summary>
        Public Overridable Function BeginCheckProductIsExpired([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductIsExpired
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductIsExpired")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        ''' <summary>
        ''' The Boolean is read the same way as in EndCheckProductIsActivate, with the message
        ''' cleared in Finally.
        ''' </summary>
        Public Overridable Function EndCheckProductIsExpired([___AsyncResult] As System.IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductIsExpired
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                Return message.ReadBoolean("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CheckProductIsExpiredAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductIsExpiredAsync
            Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductIsExpired(Nothing, Nothing), AddressOf EndCheckProductIsExpired)
        End Function

        Public Overridable Function BeginCheckProductLicenseType([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductLicenseType
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductLicenseType")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductLicenseType([___AsyncResult] As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckProductLicenseType
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The license type comes back as an ANSI string; the proxy attaches no meaning to
                ' its values.
                Return message.ReadAnsiString("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        ''' <summary>
        ''' The Task(Of String) wraps the Begin/End pair; the request is already sent when this
        ''' returns.
        ''' </summary>
        Public Overridable Function CheckProductLicenseTypeAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckProductLicenseTypeAsync
            Return Task(Of String).Factory.FromAsync(BeginCheckProductLicenseType(Nothing, Nothing), AddressOf EndCheckProductLicenseType)
        End Function

        Public Overridable Function BeginCheckProductCountryName([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductCountryName
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductCountryName")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductCountryName([___AsyncResult] As System.IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckProductCountryName
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The country name is read with ReadAnsiString like the other string checks and
                ' returned unchanged.
                Return message.ReadAnsiString("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function

        Public Overridable Function CheckProductCountryNameAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckProductCountryNameAsync
            Return Task(Of String).Factory.FromAsync(BeginCheckProductCountryName(Nothing, Nothing), AddressOf EndCheckProductCountryName)
        End Function

        ''' <summary>
        ''' Requests a user count with no arguments; the reply is read by
        ''' EndCheckProductLicenseUserCount below.
        ''' </summary>
        Public Overridable Function BeginCheckProductLicenseUserCount([___Callback] As System.AsyncCallback, [___UserData] As Object) As System.IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductLicenseUserCount
            Dim message = [___GetMessage]()
            Try
                message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductLicenseUserCount")
                message.FinalizeMessage()
                Return Me.ClientChannel.AsyncDispatch(message, [___Callback], [___UserData])
            Catch __exception As Exception
                Me.[___ClearMessage](message)
                Throw __exception
            End Try
        End Function

        Public Overridable Function EndCheckProductLicenseUserCount([___AsyncResult] As System.IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckProductLicenseUserCount
            Dim message = DirectCast([___AsyncResult], RemObjects.SDK.IClientAsyncResult).Message
            Try
                ' The count is read as Int32, like the CustomSQLExecuteCommand result, and
                ' returned without any range check, so zero or negative values are passed on as
                ' received.
                Return message.ReadInt32("Result")
            Finally
                Me.[___ClearMessage](message)
            End Try
        End Function


    End Class
End Namespace
