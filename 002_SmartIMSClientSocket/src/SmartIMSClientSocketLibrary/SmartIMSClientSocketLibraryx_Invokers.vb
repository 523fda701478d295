Imports System
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports RemObjects.DataAbstract.Server

Namespace SmartIMSClientSocketLibrary
	''' <summary>
	''' Server-side dispatcher for SmartIMSClientSocketService. Every Shared Invoke_ method follows
	''' one sequence. It first reads the request parameters from ___Message by name. It then casts
	''' ___Instance to ISmartIMSClientSocketService and calls the method of the same name. Finally
	''' it builds the reply in the same message object: InitializeResponseMessage, the result
	''' fields, FinalizeMessage, and then the response option. Operations not listed here are left
	''' to the inherited DataAbstractService_Invoker.
	''' </summary>
	<System.Reflection.Obfuscation(Exclude:=true)> _
	Public Class SmartIMSClientSocketService_Invoker
        Inherits RemObjects.DataAbstract.Server.DataAbstractService_Invoker

        ''' <summary>
        ''' Takes no parameters, so nothing is read from the request before the service call. The
        ''' returned string goes back as UTF-8 under "Result".
        ''' </summary>
        Public Shared Sub Invoke_UploadDataToServer(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim vResult As String = CType(___Instance, ISmartIMSClientSocketService).UploadDataToServer()
            ' The response is built in the same message object that carried the request. This is
            ' why every invoker in this class reads all of its parameters before this call. The
            ' response name is the method name plus "Response" and must match what the client
            ' proxy expects.
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "UploadDataToServerResponse")
            ___Message.WriteUtf8String("Result", vResult)
            ___Message.FinalizeMessage()
            ' roDefault lets the finalized response travel back to the caller. The void operations
            ' below use roNoResponse instead.
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_CustomSQLGetData(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            ' The disposer holds the one disposable result. Because the Using block ends only
            ' after Write and FinalizeMessage, the Binary stream stays alive until it has been
            ' written into the response.
            Using __disposer = New RemObjects.SDK.ObjectDisposer(1)
                Dim aSQLText As String
                ' Parameters are read by the same names the client writes them under, and with
                ' matching types. aSQLText is UTF-8, aIncludeSchema is Boolean and aMaxRecords is
                ' Int32. Renaming one side or changing one encoding alone breaks decoding.
                aSQLText = ___Message.ReadUtf8String("aSQLText")
                Dim aIncludeSchema As Boolean
                aIncludeSchema = ___Message.ReadBoolean("aIncludeSchema")
                Dim aMaxRecords As Integer
                aMaxRecords = ___Message.ReadInt32("aMaxRecords")
                ' All three values go to the service unchanged. Nothing here checks the SQL text
                ' or the record limit, so a zero or negative aMaxRecords reaches the service as
                ' is.
                Dim vResult As Binary = CType(___Instance, ISmartIMSClientSocketService).CustomSQLGetData(aSQLText, aIncludeSchema, aMaxRecords)
                ' Registering the result before the response is written means it is disposed even
                ' if InitializeResponseMessage or Write throws.
                __disposer.Add(vResult)
                ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "CustomSQLGetDataResponse")
                ' The Binary result is written through the general Write call with its type and
                ' the default streaming format, not through a typed helper.
                ___Message.Write("Result", vResult, GetType(Binary), StreamingFormat.Default)
                ___Message.FinalizeMessage()
                ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
            End Using
        End Sub

        Public Shared Sub Invoke_CompressDataToFile(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim aSQLText As String
            aSQLText = ___Message.ReadUtf8String("aSQLText")
            Dim aFileName As String
            ' The file name and connection string are read as ANSI strings while the SQL text is
            ' UTF-8. Each read must use the encoding the client used to write that field.
            aFileName = ___Message.ReadAnsiString("aFileName")
            Dim aConnectionString As String
            aConnectionString = ___Message.ReadAnsiString("aConnectionString")
            ' The Boolean returned by the service is the only thing written back.
            Dim vResult As Boolean = CType(___Instance, ISmartIMSClientSocketService).CompressDataToFile(aSQLText, aFileName, aConnectionString)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "CompressDataToFileResponse")
            ___Message.WriteBoolean("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_CompressDataToRecord(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim aSQLText As String
            aSQLText = ___Message.ReadUtf8String("aSQLText")
            Dim aFileName As String
            aFileName = ___Message.ReadAnsiString("aFileName")
            Dim aFileSource As String
            ' CompressDataToRecord reads the same fields as CompressDataToFile plus aFileSource,
            ' between the file name and the connection string. It returns a Boolean in the same
            ' way.
            aFileSource = ___Message.ReadAnsiString("aFileSource")
            Dim aConnectionString As String
            aConnectionString = ___Message.ReadAnsiString("aConnectionString")
            Dim vResult As Boolean = CType(___Instance, ISmartIMSClientSocketService).CompressDataToRecord(aSQLText, aFileName, aFileSource, aConnectionString)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "CompressDataToRecordResponse")
            ___Message.WriteBoolean("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_CustomSQLExecuteCommand(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim aSQLText As String
            aSQLText = ___Message.ReadUtf8String("aSQLText")
            ' The Int32 returned by the service is written back as is, with no interpretation
            ' here.
            Dim vResult As Integer = CType(___Instance, ISmartIMSClientSocketService).CustomSQLExecuteCommand(aSQLText)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "CustomSQLExecuteCommandResponse")
            ___Message.WriteInt32("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_GetFileList(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Using __disposer = New RemObjects.SDK.ObjectDisposer(1)
                ' The TFileInfo array is registered with the disposer and written with its array
                ' type. This follows the same order as the Binary results, so serialization
                ' finishes before the Using block ends.
                Dim vResult As SmartIMSLibrary.TFileInfo() = CType(___Instance, ISmartIMSClientSocketService).GetFileList()
                __disposer.Add(vResult)
                ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "GetFileListResponse")
                ___Message.Write("Result", vResult, GetType(SmartIMSLibrary.TFileInfo()), StreamingFormat.Default)
                ___Message.FinalizeMessage()
                ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
            End Using
        End Sub

        ''' <summary>
        ''' FileName is ANSI; PartNo and PartSize are Int32. All three go to the service untouched,
        ''' so how a part number and size map onto the file's bytes is decided entirely by the
        ''' service.
        ''' </summary>
        Public Shared Sub Invoke_DownloadFilePart(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Using __disposer = New RemObjects.SDK.ObjectDisposer(1)
                Dim FileName As String
                FileName = ___Message.ReadAnsiString("FileName")
                Dim PartNo As Integer
                PartNo = ___Message.ReadInt32("PartNo")
                Dim PartSize As Integer
                PartSize = ___Message.ReadInt32("PartSize")
                ' The returned chunk is a Binary stream. It is disposed when the Using block ends,
                ' after it has been serialized into the response.
                Dim vResult As Binary = CType(___Instance, ISmartIMSClientSocketService).DownloadFilePart(FileName, PartNo, PartSize)
                __disposer.Add(vResult)
                ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "DownloadFilePartResponse")
                ___Message.Write("Result", vResult, GetType(Binary), StreamingFormat.Default)
                ___Message.FinalizeMessage()
                ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
            End Using
        End Sub

        Public Shared Sub Invoke_DownloadFile(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Using __disposer = New RemObjects.SDK.ObjectDisposer(1)
                Dim FileName As String
                FileName = ___Message.ReadAnsiString("FileName")
                ' Returns the whole file as one Binary, unlike DownloadFilePart, which returns one
                ' part per call.
                Dim vResult As Binary = CType(___Instance, ISmartIMSClientSocketService).DownloadFile(FileName)
                __disposer.Add(vResult)
                ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "DownloadFileResponse")
                ___Message.Write("Result", vResult, GetType(Binary), StreamingFormat.Default)
                ___Message.FinalizeMessage()
                ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
            End Using
        End Sub

        Public Shared Sub Invoke_RemoveFile(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim FileName As String
            FileName = ___Message.ReadAnsiString("FileName")
            ' The service method returns nothing, so no result field is written.
            CType(___Instance, ISmartIMSClientSocketService).RemoveFile(FileName)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "RemoveFileResponse")
            ___Message.FinalizeMessage()
            ' roNoResponse means the empty, finalized response is not sent back, so the client
            ' gets no confirmation. The same holds for the three SetSync operations below.
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roNoResponse
        End Sub

        Public Shared Sub Invoke_GetSystemVersion(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim vResult As String = CType(___Instance, ISmartIMSClientSocketService).GetSystemVersion()
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "GetSystemVersionResponse")
            ' The version string is written as a wide string, not UTF-8 or ANSI. The client must
            ' read "Result" with the matching wide-string method.
            ___Message.WriteWideString("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_BackupDatabase(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim ConnectionName As String
            ConnectionName = ___Message.ReadAnsiString("ConnectionName")
            ' DatabaseFileName and ErrorMessage are not read from the request. They start as
            ' Nothing and are passed ByRef so the service can fill them. If the service leaves
            ' either one untouched, Nothing is written back for it.
            Dim DatabaseFileName As String = Nothing
            Dim ErrorMessage As String = Nothing
            Dim vResult As Boolean = CType(___Instance, ISmartIMSClientSocketService).BackupDatabase(ConnectionName, DatabaseFileName, ErrorMessage)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "BackupDatabaseResponse")
            ' Output order is Result, then DatabaseFileName, then ErrorMessage, all alongside the
            ' Boolean outcome.
            ___Message.WriteBoolean("Result", vResult)
            ___Message.WriteAnsiString("DatabaseFileName", DatabaseFileName)
            ___Message.WriteAnsiString("ErrorMessage", ErrorMessage)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_DatabaseBackupDirectory(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            ' Takes no parameters and returns the string from the service as ANSI.
            Dim vResult As String = CType(___Instance, ISmartIMSClientSocketService).DatabaseBackupDirectory()
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "DatabaseBackupDirectoryResponse")
            ___Message.WriteAnsiString("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_DatabaseBackupProgress(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            ' Takes no parameters and returns the service's Int32 unchanged.
            Dim vResult As Integer = CType(___Instance, ISmartIMSClientSocketService).DatabaseBackupProgress()
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "DatabaseBackupProgressResponse")
            ___Message.WriteInt32("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_GetConnectionNames(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Using __disposer = New RemObjects.SDK.ObjectDisposer(1)
                ' The string array is registered with the disposer like the other non-scalar
                ' results before it is serialized.
                Dim vResult As String() = CType(___Instance, ISmartIMSClientSocketService).GetConnectionNames()
                __disposer.Add(vResult)
                ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "GetConnectionNamesResponse")
                ' This write passes an explicit StreamingFormat value built from a number, not
                ' StreamingFormat.Default. A client reading this field has to use the same format.
                ___Message.Write("Result", vResult, GetType(String()), CType(3, StreamingFormat))
                ___Message.FinalizeMessage()
                ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
            End Using
        End Sub

        Public Shared Sub Invoke_GetDefaultConnectionName(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim vResult As String = CType(___Instance, ISmartIMSClientSocketService).GetDefaultConnectionName()
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "GetDefaultConnectionNameResponse")
            ' Returns the service's string as ANSI with no further handling.
            ___Message.WriteAnsiString("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_GetConnectionString(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim ConnectionName As String
            ' Here ConnectionName is read as ANSI. The login service's GetConnectionString further
            ' down reads its parameter as UTF-8 under a different name, aConnectionName, so the
            ' two operations are not interchangeable on the wire.
            ConnectionName = ___Message.ReadAnsiString("ConnectionName")
            Dim vResult As String = CType(___Instance, ISmartIMSClientSocketService).GetConnectionString(ConnectionName)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "GetConnectionStringResponse")
            ___Message.WriteAnsiString("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_SetSyncIsEnabledAutoRun(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim AcClientSocketSyncID As String
            ' The sync ID is ANSI and the flag is Boolean. Both go to the service without checks.
            AcClientSocketSyncID = ___Message.ReadAnsiString("AcClientSocketSyncID")
            Dim IsEnabledAutoRun As Boolean
            IsEnabledAutoRun = ___Message.ReadBoolean("IsEnabledAutoRun")
            CType(___Instance, ISmartIMSClientSocketService).SetSyncIsEnabledAutoRun(AcClientSocketSyncID, IsEnabledAutoRun)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "SetSyncIsEnabledAutoRunResponse")
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roNoResponse
        End Sub

        Public Shared Sub Invoke_SetSyncAutoRunMinute(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim AcClientSocketSyncID As String
            AcClientSocketSyncID = ___Message.ReadAnsiString("AcClientSocketSyncID")
            Dim AutoRunMinute As Integer
            ' AutoRunMinute is passed through as read. No range is enforced here, so zero or
            ' negative values reach the service.
            AutoRunMinute = ___Message.ReadInt32("AutoRunMinute")
            CType(___Instance, ISmartIMSClientSocketService).SetSyncAutoRunMinute(AcClientSocketSyncID, AutoRunMinute)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "SetSyncAutoRunMinuteResponse")
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roNoResponse
        End Sub

        Public Shared Sub Invoke_SetSyncPerformAction(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim AcClientSocketSyncID As String
            AcClientSocketSyncID = ___Message.ReadAnsiString("AcClientSocketSyncID")
            Dim Action As String
            ' Action is passed as an arbitrary ANSI string. Which values mean anything is left to
            ' the service.
            Action = ___Message.ReadAnsiString("Action")
            CType(___Instance, ISmartIMSClientSocketService).SetSyncPerformAction(AcClientSocketSyncID, Action)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartIMSClientSocketService", "SetSyncPerformActionResponse")
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roNoResponse
        End Sub
    End Class

	''' <summary>
	''' Creates the service object for each dispatch. CreateInstance builds a new
	''' SmartIMSClientSocketService on every call and keeps no reference to it.
	''' </summary>
	<System.Reflection.Obfuscation(Exclude:=true, ApplyToMembers:=false)> _
	Public Class SmartIMSClientSocketService_Activator
		Implements RemObjects.SDK.Server.IServiceActivator

		Public Function CreateInstance() As RemObjects.SDK.IROService Implements RemObjects.SDK.Server.IServiceActivator.CreateInstance
			Return new SmartIMSClientSocketService()
		End Function
	End Class

	''' <summary>
	''' Dispatcher for SmartMultiDBLoginService. It adds GetConnectionString on top of the inherited
	''' MultiDbLoginServiceV5_Invoker operations and follows the same read, call, respond order as
	''' the class above.
	''' </summary>
	<System.Reflection.Obfuscation(Exclude:=true)> _
	Public Class SmartMultiDBLoginService_Invoker
        Inherits RemObjects.DataAbstract.Server.MultiDbLoginServiceV5_Invoker

        Public Shared Sub Invoke_GetConnectionString(ByVal ___Instance As RemObjects.SDK.IROService, ByVal ___Message As RemObjects.SDK.IMessage, ByVal ___ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef ___oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
            Dim aConnectionName As String
            ' aConnectionName is read as UTF-8, matching the UTF-8 write in
            ' SmartMultiDBLoginService_Proxy. The result goes back as ANSI, matching that proxy's
            ' ReadAnsiString.
            aConnectionName = ___Message.ReadUtf8String("aConnectionName")
            Dim vResult As String = CType(___Instance, ISmartMultiDBLoginService).GetConnectionString(aConnectionName)
            ___Message.InitializeResponseMessage(___ServerChannelInfo, "SmartIMSClientSocketLibrary", "SmartMultiDBLoginService", "GetConnectionStringResponse")
            ___Message.WriteAnsiString("Result", vResult)
            ___Message.FinalizeMessage()
            ___oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
        End Sub
    End Class

	''' <summary>
	''' Like the activator above, it returns a new SmartMultiDBLoginService on each call.
	''' </summary>
	<System.Reflection.Obfuscation(Exclude:=true, ApplyToMembers:=false)> _
	Public Class SmartMultiDBLoginService_Activator
		Implements RemObjects.SDK.Server.IServiceActivator

		Public Function CreateInstance() As RemObjects.SDK.IROService Implements RemObjects.SDK.Server.IServiceActivator.CreateInstance
			Return new SmartMultiDBLoginService()
		End Function
	End Class
End Namespace
