' Declares an asynchronous contract in which each remote operation is a Begin/End pair following
' the .NET asynchronous programming model, and in most cases also a Task-returning method. A
' caller either passes an AsyncCallback and a state object to Begin and later hands the returned
' IAsyncResult to the matching End, which yields the result or raises the failure, or awaits the
' Task form instead. Data Abstract's own asynchronous data operations come in through the
' inherited interface. The operations added here cover SQL, file transfer, backup, connection
' lookup and sync scheduling.
Imports RemObjects.SDK.Types
Imports RemObjects.DataAbstract.Server


Namespace SmartIMSClientSocketLibrary
  Public Interface ISmartIMSClientSocketService_Async

    Inherits IDataAbstractService_Async

    Function BeginUploadDataToServer(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndUploadDataToServer(___AsyncResult As IAsyncResult) As String
    Function UploadDataToServerAsync() As Task(Of String)

    ''' <summary>
    ''' Runs caller-supplied SQL and returns the rows packed in a Binary. EndCustomSQLGetData must
    ''' receive the IAsyncResult from this Begin call, not one from another operation.
    ''' </summary>
    Function BeginCustomSQLGetData(aSQLText As String, aIncludeSchema As Boolean, aMaxRecords As Int32, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndCustomSQLGetData(___AsyncResult As IAsyncResult) As Binary
    Function CustomSQLGetDataAsync(aSQLText As String, aIncludeSchema As Boolean, aMaxRecords As Int32) As Task(Of Binary)

    ''' <summary>
    ''' Both compress calls take a connection string as an argument rather than a connection name,
    ''' so the caller picks the database on each call. The Boolean from End is the only success
    ''' signal.
    ''' </summary>
    Function BeginCompressDataToFile(aSQLText As String, aFileName As String, aConnectionString As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndCompressDataToFile(___AsyncResult As IAsyncResult) As Boolean
    Function CompressDataToFileAsync(aSQLText As String, aFileName As String, aConnectionString As String) As Task(Of Boolean)

    Function BeginCompressDataToRecord(aSQLText As String, aFileName As String, aFileSource As String, aConnectionString As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndCompressDataToRecord(___AsyncResult As IAsyncResult) As Boolean
    Function CompressDataToRecordAsync(aSQLText As String, aFileName As String, aFileSource As String, aConnectionString As String) As Task(Of Boolean)

    Function BeginCustomSQLExecuteCommand(aSQLText As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndCustomSQLExecuteCommand(___AsyncResult As IAsyncResult) As Int32
    Function CustomSQLExecuteCommandAsync(aSQLText As String) As Task(Of Int32)

    Function BeginGetFileList(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndGetFileList(___AsyncResult As IAsyncResult) As SmartIMSLibrary.TFileInfo()
    Function GetFileListAsync() As Task(Of SmartIMSLibrary.TFileInfo())

    ''' <summary>
    ''' Fetches one piece of FileName, chosen by PartNo and PartSize. DownloadFile below returns the
    ''' whole file in a single Binary instead.
    ''' </summary>
    Function BeginDownloadFilePart(FileName As String, PartNo As Integer, PartSize As Integer, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndDownloadFilePart(___AsyncResult As IAsyncResult) As Binary
    Function DownloadFilePartAsync(FileName As String, PartNo As Integer, PartSize As Integer) As Task(Of Binary)

    Function BeginDownloadFile(FileName As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndDownloadFile(___AsyncResult As IAsyncResult) As Binary
    Function DownloadFileAsync(FileName As String) As Task(Of Binary)

    Function BeginRemoveFile(FileName As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    ''' <summary>
    ''' This End is a Sub but still has to be called, since under this model End is where completion
    ''' is observed and a failed removal is raised.
    ''' </summary>
    Sub EndRemoveFile(___AsyncResult As IAsyncResult)
    Function RemoveFileAsync(FileName As String) As Task

    Function BeginGetSystemVersion(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndGetSystemVersion(___AsyncResult As IAsyncResult) As String
    Function GetSystemVersionAsync() As Task(Of String)

    ''' <summary>
    ''' There is no Task form, because ByRef outputs cannot travel through a Task. The file name and
    ''' error text come back through the ByRef arguments of EndBackupDatabase, next to its Boolean
    ''' result.
    ''' </summary>
    Function BeginBackupDatabase(ConnectionName As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndBackupDatabase(___AsyncResult As IAsyncResult, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean

    Function BeginDatabaseBackupDirectory(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndDatabaseBackupDirectory(___AsyncResult As IAsyncResult) As String
    Function DatabaseBackupDirectoryAsync() As Task(Of String)

    ''' <summary>
    ''' Takes no connection name, so the Int32 it returns is not tied to the ConnectionName passed
    ''' to BeginBackupDatabase.
    ''' </summary>
    Function BeginDatabaseBackupProgress(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndDatabaseBackupProgress(___AsyncResult As IAsyncResult) As Int32
    Function DatabaseBackupProgressAsync() As Task(Of Int32)

    Function BeginGetConnectionNames(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndGetConnectionNames(___AsyncResult As IAsyncResult) As String()
    Function GetConnectionNamesAsync() As Task(Of String())

    Function BeginGetDefaultConnectionName(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndGetDefaultConnectionName(___AsyncResult As IAsyncResult) As String
    Function GetDefaultConnectionNameAsync() As Task(Of String)

    Function BeginGetConnectionString(ConnectionName As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Function EndGetConnectionString(___AsyncResult As IAsyncResult) As String
    Function GetConnectionStringAsync(ConnectionName As String) As Task(Of String)

    ''' <summary>
    ''' The three SetSync calls address a sync entry by the AcClientSocketSyncID string and return
    ''' nothing. A failure shows only as an exception from End or as a faulted Task.
    ''' </summary>
    Function BeginSetSyncIsEnabledAutoRun(AcClientSocketSyncID As String, IsEnabledAutoRun As Boolean, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Sub EndSetSyncIsEnabledAutoRun(___AsyncResult As IAsyncResult)
    Function SetSyncIsEnabledAutoRunAsync(AcClientSocketSyncID As String, IsEnabledAutoRun As Boolean) As Task

    Function BeginSetSyncAutoRunMinute(AcClientSocketSyncID As String, AutoRunMinute As Int32, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Sub EndSetSyncAutoRunMinute(___AsyncResult As IAsyncResult)
    Function SetSyncAutoRunMinuteAsync(AcClientSocketSyncID As String, AutoRunMinute As Int32) As Task

    Function BeginSetSyncPerformAction(AcClientSocketSyncID As String, Action As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
    Sub EndSetSyncPerformAction(___AsyncResult As IAsyncResult)
    Function SetSyncPerformActionAsync(AcClientSocketSyncID As String, Action As String) As Task
  End Interface
End Namespace
