' Declares the remote service contract the client calls through its data-abstract proxy. It covers
' SQL reads and commands, server-side compression of a query result into a file or record, file
' listing, whole or part-wise download and removal, database backup with progress, connection
' lookup, and per-sync auto-run settings.
Namespace SmartIMSClientSocketLibrary
Public Interface ISmartIMSClientSocketService
    Inherits RemObjects.DataAbstract.Server.IDataAbstractService
    Function UploadDataToServer() As String
    Function CustomSQLGetData(ByVal aSQLText As String, ByVal aIncludeSchema As Boolean, ByVal aMaxRecords As Integer) As RemObjects.SDK.Types.Binary
    Function CompressDataToFile(ByVal aSQLText As String, ByVal aFileName As String, ByVal aConnectionString As String) As Boolean
    Function CompressDataToRecord(ByVal aSQLText As String, ByVal aFileName As String, ByVal aFileSource As String, ByVal aConnectionString As String) As Boolean
    Function CustomSQLExecuteCommand(ByVal aSQLText As String) As Integer

    Function GetFileList() As SmartIMSLibrary.TFileInfo()
    ''' <summary>
    ''' PartNo and PartSize select one slice of the file. The chunked caller passes 1-based part
    ''' numbers and writes each part at PartSize * (PartNo - 1).
    ''' </summary>
    Function DownloadFilePart(FileName As String, PartNo As Integer, PartSize As Integer) As RemObjects.SDK.Types.Binary
    Function DownloadFile(FileName As String) As RemObjects.SDK.Types.Binary
    Sub RemoveFile(FileName As String)
    Function GetSystemVersion() As String
    ''' <summary>
    ''' DatabaseFileName and ErrorMessage are ByRef, so the call hands them back alongside the
    ''' success flag.
    ''' </summary>
    Function BackupDatabase(ByVal ConnectionName As String, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean
    Function DatabaseBackupDirectory() As String
    Function DatabaseBackupProgress() As Integer
    Function GetConnectionNames() As String()
    Function GetDefaultConnectionName() As String
    Function GetConnectionString(ConnectionName As String) As String
    Sub SetSyncIsEnabledAutoRun(ByVal AcClientSocketSyncID As String, ByVal IsEnabledAutoRun As Boolean)
    Sub SetSyncAutoRunMinute(ByVal AcClientSocketSyncID As String, ByVal AutoRunMinute As Integer)
    Sub SetSyncPerformAction(ByVal AcClientSocketSyncID As String, ByVal Action As String)
End Interface
End Namespace
