Imports System.IO
Imports ComponentSoft.Compression
Imports System.Data.SqlClient
Imports RemObjects.DataAbstract
Imports Microsoft.SqlServer.Management.Smo
Imports RemObjects.DataAbstract.Server
Imports RemObjects.SDK.Server
Imports RemObjects.SDK.Types

Namespace SmartIMSClientSocketLibrary
	''' <summary>
	''' The remoted SmartIMSClientSocketService type.
	''' Can be accessed as "SmartIMSClientSocketService" from clients.
	''' </summary>
	<RemObjects.SDK.Server.ServiceAttribute(Name:="SmartIMSClientSocketService", InvokerClass:=GetType(SmartIMSClientSocketService_Invoker), ActivatorClass:=GetType(SmartIMSClientSocketService_Activator)),
	 RemObjects.SDK.Server.ClassFactories.StandardClassFactoryAttribute()>
	Public Class SmartIMSClientSocketService
		Inherits RemObjects.DataAbstract.Server.DataAbstractService
		Implements ISmartIMSClientSocketService

		Private components As System.ComponentModel.IContainer
		''' <summary>
		''' Shared by every service instance, so all callers of DatabaseBackupProgress read the same
		''' value. BackupDatabase sets it back to 0 when a run starts, and ProgressEventHandler
		''' overwrites it on each progress event.
		''' </summary>
		Private Shared FDatabaseBackupProgress As Integer
		''' <summary>
		''' Ends in a backslash, so the prefix test in DataSyncFilePath matches only paths inside
		''' this folder and not a sibling such as "DataSync2". The folder sits under the application
		''' directory.
		''' </summary>
		Private Shared FDataSyncFolder As String = My.Application.Info.DirectoryPath & "\DataSync\"
		''' <summary>
		''' Creates a new instance of SmartIMSClientSocketService and initializes its streamer.
		''' </summary>
		Public Sub New()
			' always call standard InitializeComponent
			InitializeComponent()
		End Sub

		''' <summary>
		''' CustomSQLGetData writes its results through this streamer. Because it is created with
		''' the component container, Dispose releases it together with the container.
		''' </summary>
		Private WithEvents binDataStreamer As RemObjects.DataAbstract.Bin2DataStreamer
		Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container()
			binDataStreamer = New RemObjects.DataAbstract.Bin2DataStreamer(Me.components)
			binDataStreamer.SendReducedDelta = False
			AcquireConnection = True
			AllowExecuteCommands = True
			AllowExecuteSQL = True
			RequireSession = True
			ServiceDataStreamer = binDataStreamer
			ServiceSchemaName = "SmartIMSClientSocket"
		End Sub

		''' <summary>
		''' The container, and with it the streamer, is released only on explicit disposal. The base
		''' service then releases its own resources.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal aDisposing As Boolean)
			If aDisposing Then
				If components IsNot Nothing Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(aDisposing)
		End Sub

		''' <summary>
		''' Because AcquireConnection is True, every call gets a connection picked by the name
		''' stored in the session under "DAConnectionName". RequireSession is also True, so that key
		''' must already be in the session when a method runs.
		''' </summary>
		Private Sub SmartIMSClientSocketService_BeforeAcquireConnection(ByVal sender As RemObjects.DataAbstract.Server.DataAbstractService, ByVal e As RemObjects.DataAbstract.Server.BeforeAcquireConnectionEventArgs) Handles Me.BeforeAcquireConnection
			e.ConnectionName = Session("DAConnectionName")
		End Sub

		Delegate Sub SetShowDialogCallBack(paramUploadForm As cli40050UploadOnly, paramParentForm As cli00000)
		''' <summary>
		''' Remote calls arrive off the UI thread. When the parent form needs marshalling, this
		''' method calls itself again through a synchronous Invoke on the form's thread. On the UI
		''' thread it always builds a new upload form, whatever was passed in, shows it modally over
		''' the parent and disposes it once it closes.
		''' </summary>
		Private Sub SetShowDialog(paramUploadForm As cli40050UploadOnly, paramParentForm As cli00000)
			If paramParentForm.InvokeRequired Then
				Dim d As New SetShowDialogCallBack(AddressOf SetShowDialog)
				paramParentForm.Invoke(d, New Object() {paramUploadForm, paramParentForm})
			Else
				paramUploadForm = New cli40050UploadOnly
				paramUploadForm.WindowState = FormWindowState.Normal
				' ShowDialog blocks until the user closes the form, and Invoke waits for that. So
				' the remote caller of UploadDataToServer gets no reply until the dialog is
				' dismissed.
				paramUploadForm.ShowDialog(paramParentForm)
				paramUploadForm.Dispose()
			End If
		End Sub

#Region "SmartIMSClientSocket exposed methods"
		''' <summary>
		''' Upload data to server
		''' </summary>
		Public Overridable Function UploadDataToServer() As String Implements ISmartIMSClientSocketService.UploadDataToServer
			' Any exception is shown in a message box on the machine running this service rather
			' than sent to the client. The method then falls through and returns "OK" regardless.
			Try
				Dim myParentForm As cli00000 = Nothing
				Dim myUploadForm As cli40050UploadOnly = Nothing
				' The loop variable is typed XtraForm, so each open form is cast to that type. If
				' several forms are named cli00000, the last one found is used.
				For Each mf As DevExpress.XtraEditors.XtraForm In My.Application.OpenForms 'Get current opened form
					If mf.Name = "cli00000" Then
						myParentForm = CType(mf, cli00000)
					End If
				Next

				' When no form named cli00000 is open, nothing is shown, and the client still
				' receives "OK".
				If myParentForm IsNot Nothing Then
					Me.SetShowDialog(myUploadForm, myParentForm)
				End If
			Catch ex As Exception
				MessageBox.Show(ex.Message, "Error on UploadDataToServer", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End Try

			Return "OK"
		End Function
#End Region

#Region "POSClientSocket exposed methods"
		''' <summary>
		''' Returns data as a streamed binary.
		''' </summary>
		''' <param name="aSQLText">Any SELECT SQL Query.</param>
		''' <param name="aIncludeSchema">Include Schema or not.</param>
		''' <param name="aMaxRecords">The maximum records can take from SQL Server.</param>
		Public Function CustomSQLGetData(
				ByVal aSQLText As String, ByVal aIncludeSchema As Boolean, ByVal aMaxRecords As Integer) As Binary Implements ISmartIMSClientSocketService.CustomSQLGetData

			' Replaced by a new Binary once the reader is open. On failure the method throws
			' instead of returning this empty instance.
			Dim resultStream As Binary = New Binary()

			' Each check throws a DAException before any SQL runs. A call that reached this
			' service without an acquired connection therefore fails here rather than inside
			' NewCommand.
			If (Not AllowDataAccess) Then Throw New DAException("Data access has been disabled (SQLGetData)")
			If (Not AllowExecuteSQL) Then Throw New DAException("Execution of SQL has been disabled (SQLGetData)")
			If (Connection Is Nothing) Then Throw New DAException("No connection was acquired by " & Me.GetType().Name)

			' Validation handlers receive the raw SQL text with empty parameter name and value
			' arrays, before any command is created.
			TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Connection, aSQLText, New String() {}, New Object() {}, True))
			TriggerBeforeGetData(New DataAbstractServiceGetDataEventArgs(Me, Nothing, Nothing))

			' A transaction is begun, and later committed or rolled back, only when none is open
			' yet. A call made inside an existing transaction joins it and leaves the outcome to
			' whoever opened it.
			Dim createdTx As Boolean = Not Connection.InTransaction
			Try
				If createdTx Then BeginTransaction(Connection)

				Using cmd As IDbCommand = Connection.NewCommand(aSQLText, CommandType.Text)
					' CommandTimeout is in seconds, so 6000 allows a query to run for 100 minutes
					' before the provider cancels it.
					cmd.CommandTimeout = 6000
					Using reader = cmd.ExecuteReader()
						resultStream = New Binary()
						ServiceDataStreamer.InitializeStreamer(resultStream, RemObjects.DataAbstract.StreamerInitialization.Write)
						Try
							' The schema is derived from the live reader and named "SQLResult". At
							' most aMaxRecords rows are written, and aIncludeSchema decides
							' whether that schema is written into the stream.
							ServiceDataStreamer.WriteDataReader(reader, RemObjects.DataAbstract.Schema.Schema.DeriveDataReaderSchema(reader, "SQLResult"), aMaxRecords, aIncludeSchema)
						Finally
							' Finalizing in Finally closes the stream out even when writing the
							' rows throws.
							ServiceDataStreamer.FinalizeStreamer()
						End Try
						' Fires only after the stream is complete, while the reader is still open.
						TriggerAfterGetData(New DataAbstractServiceGetDataEventArgs(Me, Nothing, Nothing))
					End Using
				End Using

				' Runs after both Using blocks end, so the reader and command are already closed
				' when the commit happens.
				If createdTx Then CommitTransaction(Connection)
			Catch ex As Exception
				' The rethrow sits in Finally, so it still happens if the rollback itself throws.
				' In that case it replaces the rollback error. Clients see a plain Exception that
				' carries only the original message text.
				Try
					If createdTx Then
						RollbackTransaction(Connection)
					End If
				Finally
					Throw New Exception(ex.Message)
				End Try
			End Try

			Return resultStream
		End Function

		''' <summary>
		''' Executes custom SQL command (Non SELECT command).
		''' </summary>
		''' <param name="aSQLText">Any non SELECT SQL Query.</param>
		''' <returns>Return the record count which has been altered (deleted, inserted or updated).</returns>
		Public Function CustomSQLExecuteCommand(
				ByVal aSQLText As String) As Integer Implements ISmartIMSClientSocketService.CustomSQLExecuteCommand

			' Uses the same guards, validation event, own-transaction rule and rethrow pattern as
			' CustomSQLGetData, but runs a non-query.
			If (Not AllowDataAccess) Then Throw New DAException("Data access has been disabled (SQLExecuteCommand)")
			If (Not AllowExecuteSQL) Then Throw New DAException("Execution of SQL has been disabled (SQLExecuteCommand)")
			If (Connection Is Nothing) Then Throw New DAException("No connection was acquired by " & Me.GetType().Name)

			TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Connection, aSQLText, New String() {}, New Object() {}, True))
			TriggerBeforeExecuteCommand(New DataAbstractServiceExecuteCommandEventArgs(Me, Nothing, Nothing, Nothing))

			' ExecuteNonQuery returns the rows affected by INSERT, UPDATE and DELETE, and -1 for
			' other statements. That value is returned to the client unchanged.
			Dim rowCount As Integer
			Dim createdTx As Boolean = Not Connection.InTransaction
			Try
				If createdTx Then BeginTransaction(Connection)
				Using cmd As IDbCommand = Connection.NewCommand(aSQLText, CommandType.Text)
					' 6000 seconds, the same 100-minute limit used for queries.
					cmd.CommandTimeout = 6000
					rowCount = cmd.ExecuteNonQuery()
					TriggerAfterExecuteCommand(New DataAbstractServiceExecuteCommandEventArgs(Me, Nothing, Nothing, Nothing))
				End Using
				If createdTx Then CommitTransaction(Connection)
			Catch ex As Exception
				Try
					If createdTx Then
						RollbackTransaction(Connection)
					End If
				Finally
					' The client receives only the message text of the original exception.
					Throw New Exception(ex.Message)
				End Try
			End Try

			Return rowCount
		End Function

		''' <summary>
		''' Resolves FileName against the sync folder and rejects any result outside it. Example
		''' with base "C:\Prog\DataSync\": "a.zip" gives "C:\Prog\DataSync\a.zip", which is
		''' accepted. "..\a.zip" resolves to "C:\Prog\a.zip", and a rooted name such as "D:\a.zip"
		''' replaces the base in Path.Combine. Both fail the prefix test and throw
		''' UnauthorizedAccessException.
		''' </summary>
		Private Shared Function DataSyncFilePath(ByVal FileName As String) As String
			Dim baseFolder As String = Path.GetFullPath(FDataSyncFolder)
			Dim fullPath As String = Path.GetFullPath(Path.Combine(baseFolder, FileName))
			If Not fullPath.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase) Then
				Throw New UnauthorizedAccessException("File name is outside the data sync folder: " & FileName)
			End If
			Return fullPath
		End Function

		''' <summary>
		''' Runs SQL on the given connection string, writes the rows as XML with schema, and zips
		''' that XML into FileName.zip in the sync folder. Every failure propagates as an exception,
		''' so the method either returns True or throws.
		''' </summary>
		Public Function CompressDataToFile(ByVal SQL As String, ByVal FileName As String, ByVal ConnectionString As String) As Boolean Implements ISmartIMSClientSocketService.CompressDataToFile
			Dim result As Boolean = False

			Dim Con As New SqlConnection
			Con.ConnectionString = ConnectionString
			Dim da As New SqlDataAdapter(SQL, Con)

			Using ds As New DataSet("RemoteData")
				' The table is added before Fill so rows land in "UserData" inside a DataSet named
				' "RemoteData". Both names end up in the written XML.
				ds.Tables.Add("UserData")
				da.Fill(ds, "UserData")
				' Check is Directory Exists or not
				If Directory.Exists(FDataSyncFolder) = False Then
					Directory.CreateDirectory(FDataSyncFolder)
				End If
				' For FileName "Sales" this gives "...\DataSync\Sales.xml" and
				' "...\DataSync\Sales.zip". The path check runs after Fill, so the query has
				' already executed when a name is rejected.
				Dim s As String = DataSyncFilePath(FileName & ".xml")
				Dim zipPath As String = DataSyncFilePath(FileName & ".zip")
				ds.WriteXml(s, XmlWriteMode.WriteSchema)
				Using zFile As New Zip
					zFile.Create(zipPath)
					' Only the XML is archived.
					zFile.AddFile(s)
					zFile.Close()
				End Using
				' The XML is deleted once zipped, so the folder listed by GetFileList keeps only
				' the .zip.
				If File.Exists(s) = True Then
					File.Delete(s)
				End If
				result = True
			End Using

			Return result
		End Function

		''' <summary>
		''' Fills a DataSet and wraps it in a SerializeFileForm. It XML-serializes that, encodes it
		''' as UTF-8 and compresses it with SmartLib.Compress, then stores it as one new row in
		''' AcFileCompressed on the same connection string. Any exception is swallowed and reported
		''' only as a False result.
		''' </summary>
		Public Function CompressDataToRecord(ByVal SQL As String, ByVal FileName As String, ByVal FileSource As String, ByVal ConnectionString As String) As Boolean Implements ISmartIMSClientSocketService.CompressDataToRecord
			Dim result As Boolean = False

			Dim Con As New SqlConnection
			Con.ConnectionString = ConnectionString
			Dim da As New SqlDataAdapter(SQL, Con)

			Try
				Using ds As New DataSet("RemoteData")
					ds.Tables.Add("UserData")
					da.Fill(ds, "UserData")

					Dim serFileForm As New SerializeFileForm
					serFileForm.RemoteDataset = ds

					Dim sqlcmd As New SqlCommand("INSERT INTO AcFileCompressed (AcFileCompressedID, FileName, FileSource, FileCompressed, CreateDate) Values(@AcFileCompressedID, @FileName, @FileSource, @FileCompressed, @CreateDate)", Con)

					' A new GUID string per call, 36 characters, so it fits the 40-character
					' parameter and each stored row gets a distinct id.
					sqlcmd.Parameters.Add("@AcFileCompressedID", SqlDbType.NVarChar, 40).Value = Guid.NewGuid.ToString
					sqlcmd.Parameters.Add("@FileName", SqlDbType.NVarChar, 512).Value = FileName
					sqlcmd.Parameters.Add("@FileSource", SqlDbType.NVarChar, 100).Value = FileSource
					' Serialize, then encode as UTF-8, then compress. Reading the column back must
					' reverse these steps in the opposite order.
					sqlcmd.Parameters.Add("@FileCompressed", SqlDbType.Binary).Value = SmartLib.Compress(System.Text.Encoding.UTF8.GetBytes(GenericXmlSerializer.SerializeObject(Of SerializeFileForm)(serFileForm)))
					' Uses the local time of the machine running this service.
					sqlcmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Now

					' The adapter opened and closed the connection on its own during Fill. It has
					' to be opened explicitly here only for the insert.
					Con.Open()
					sqlcmd.ExecuteNonQuery()
				End Using
				result = True
			Catch ex As Exception
				' Exception details are dropped, so callers learn only that some step failed.
				result = False
			Finally
				' SqlConnection.Close is allowed on a connection that was never opened, so this
				' also runs when Fill itself failed.
				Con.Close()
			End Try

			Return result
		End Function

		''' <summary>
		''' Lists the files directly in the sync folder, without subfolders. Each entry carries the
		''' extension including its dot (such as ".zip"), the name, and the size in bytes. A missing
		''' folder makes GetFiles throw DirectoryNotFoundException.
		''' </summary>
		Public Overridable Function GetFileList() As TFileInfo() Implements ISmartIMSClientSocketService.GetFileList
			Dim dirinfo As DirectoryInfo = New DirectoryInfo(FDataSyncFolder)
			Dim files As FileInfo() = dirinfo.GetFiles("*.*")

			Dim filesLength As Integer = files.GetLength(0)
			' Visual Basic array bounds are inclusive, so the upper bound is count minus one. For
			' an empty folder the bound is -1, which gives a zero-length array.
			Dim result(filesLength - 1) As TFileInfo

			For i As Integer = 0 To filesLength - 1
				result(i) = New TFileInfo
				result(i).TypeName = files(i).Extension
				result(i).FileName = files(i).Name
				result(i).Size = files(i).Length
			Next

			Return result
		End Function

		''' <summary>
		''' PartNo counts from 1. Example: a 2500-byte file with PartSize 1000 gives part 1 as bytes
		''' 0–999, part 2 as 1000–1999, and part 3 as the remaining 500 bytes from 2000. Callers are
		''' expected to request parts 1 to Ceiling(length / PartSize) only.
		''' </summary>
		Public Overridable Function DownloadFilePart(FileName As String, PartNo As Integer, PartSize As Integer) As Binary Implements ISmartIMSClientSocketService.DownloadFilePart
			Dim result As New Binary
			Using fileStream As New FileStream(DataSyncFilePath(FileName), FileMode.Open, FileAccess.Read, FileShare.Read)
				' Defines first position and size of the stream source portion
				Dim begin As Integer = PartSize * (PartNo - 1)
				' Offsets and the length are Integer, so CInt throws OverflowException for files
				' larger than Integer.MaxValue bytes.
				Dim rest As Integer = CInt(fileStream.Length) - begin
				' The buffer holds the smaller of PartSize and the bytes left, so only the last
				' part is shorter. The size minus one is the upper bound because bounds are
				' inclusive.
				Dim myData(CInt(IIf(rest > PartSize, PartSize, rest)) - 1) As Byte
				fileStream.Position = begin ' Sets stream offset
				fileStream.Read(myData, 0, myData.Length) ' Reads stream portion
				result.Write(myData, myData.Length) ' Adds read portion into result binary
			End Using
			Return result
		End Function

		Public Overridable Function DownloadFile(FileName As String) As Binary Implements ISmartIMSClientSocketService.DownloadFile
			Dim result As New Binary
			' The whole file goes back in one Binary. DownloadFilePart serves the same files in
			' pieces when that is too large. FileShare.Read lets other readers open the file at
			' the same time.
			Using fileStream As New FileStream(DataSyncFilePath(FileName), FileMode.Open, FileAccess.Read, FileShare.Read)
				RemObjects.SDK.Helpers.StreamHelpers.CopyStreamToStream(fileStream, result)
			End Using
			Return result
		End Function

		''' <summary>
		''' A missing file is not an error. A name that resolves outside the sync folder throws from
		''' DataSyncFilePath before any deletion.
		''' </summary>
		Public Overridable Sub RemoveFile(FileName As String) Implements ISmartIMSClientSocketService.RemoveFile
			Dim filePath As String = DataSyncFilePath(FileName)
			If File.Exists(filePath) Then
				File.Delete(filePath)
			End If
		End Sub

		Public Function GetSystemVersion() As String Implements ISmartIMSClientSocketService.GetSystemVersion
			' Both parts are literals inserted into the "{0} Build {1}" pattern, so the reported
			' string changes only when these literals are edited.
			Return String.Format("{0} Build {1}", "2025.3", "0002")
		End Function

#Region "Database Backup"
		''' <summary>
		''' Backs up the database named by a configured connection to a .bak file through SQL Server
		''' Management Objects. The generated file name is returned through DatabaseFileName.
		''' Failures are reported as False plus ErrorMessage rather than as exceptions.
		''' </summary>
		Public Function BackupDatabase(ConnectionName As String, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean Implements ISmartIMSClientSocketService.BackupDatabase
			Dim result As Boolean = False
			Dim sqlConnectionString As String = String.Empty

			' When the name is unknown, the connection string stays empty and is passed to
			' SmartDBInfo as is.
			Dim connection As ConnectionDefinition = Engine.ConnectionManager.ConnectionDefinitions.FindItem(ConnectionName)
			If connection IsNot Nothing Then
				sqlConnectionString = connection.ConnectionString
			End If

			Dim sqlBackup As New Backup
			Try
				Dim dbInfo As New SmartDBInfo(sqlConnectionString)
				Dim sqlBackupPath As String = DatabaseBackupDirectory()
				' HH is 24-hour, so a backup of "Shop" started at 14:05:09 ends in "_140509.bak".
				' Names therefore differ only between backups started in different seconds.
				DatabaseFileName = String.Format("{0}_{1}.bak", dbInfo.DatabaseName, Now.ToString("yyyyMMdd_HHmmss"))
				Dim SqlBackupFileName As String = String.Format("{0}\{1}", sqlBackupPath, DatabaseFileName)
				Dim sqlServerConnection As Microsoft.SqlServer.Management.Common.ServerConnection
				' Integrated security connects with the service's own Windows account. Otherwise
				' the user name and password parsed from the connection string are used.
				If dbInfo.IsIntegratedSecurity Then
					sqlServerConnection = New Microsoft.SqlServer.Management.Common.ServerConnection(dbInfo.InstanceName)
				Else
					sqlServerConnection = New Microsoft.SqlServer.Management.Common.ServerConnection(dbInfo.InstanceName, dbInfo.UserName, dbInfo.Password)
				End If
				Dim sqlServer As Microsoft.SqlServer.Management.Smo.Server = New Microsoft.SqlServer.Management.Smo.Server(sqlServerConnection)

				' Reset before the run starts, so a client polling DatabaseBackupProgress does not
				' see the previous backup's final value.
				FDatabaseBackupProgress = 0
				sqlBackup.Action = BackupActionType.Database
				sqlBackup.BackupSetName = String.Format("{0} Backup", dbInfo.DatabaseName)
				sqlBackup.BackupSetDescription = String.Format("Full backup of {0}", dbInfo.DatabaseName)
				sqlBackup.Database = dbInfo.DatabaseName
				With sqlBackup
					.Devices.AddDevice(SqlBackupFileName, DeviceType.File)
					.Incremental = False
					.LogTruncation = BackupTruncateLogType.TruncateOnly
					' Asks for a progress event every 1 percent, each of which
					' ProgressEventHandler stores.
					.PercentCompleteNotification = 1
					' The handler is attached to this call's own Backup object, so it is not added
					' to the same object twice.
					AddHandler .PercentComplete, AddressOf ProgressEventHandler

					' A file of the same name can exist only if another backup of the same
					' database started in the same second. It is removed so the new backup writes
					' to a fresh file.
					If File.Exists(SqlBackupFileName) Then File.Delete(SqlBackupFileName)
					' Runs synchronously. The method returns only after the backup finishes, while
					' progress events arrive in the meantime.
					.SqlBackup(sqlServer)
				End With

				ErrorMessage = String.Empty
				result = True
			Catch ex As Exception
				ErrorMessage = ex.Message
				result = False
			End Try
			Return result
		End Function

		''' <summary>
		''' Pumps pending window messages on the thread raising the event, then records the
		''' percentage where DatabaseBackupProgress can read it.
		''' </summary>
		Public Sub ProgressEventHandler(sender As Object, e As PercentCompleteEventArgs)
			Application.DoEvents()
			FDatabaseBackupProgress = e.Percent
		End Sub

		''' <summary>
		''' Prefers the fixed folder on drive C: and tries to create it, ignoring any failure there.
		''' If that folder still does not exist, it falls back to a folder under the application's
		''' startup path. That folder is created if missing, and a failure there is not caught.
		''' </summary>
		Public Function DatabaseBackupDirectory() As String Implements ISmartIMSClientSocketService.DatabaseBackupDirectory
			Dim result As String = String.Empty
			Dim allowedInSmartAcc As Boolean = False
			Dim appSmartAccPath As String = "C:\SmartAcc\DynaMod Database Backup"

			' Checking SmartAcc directory is exists or not
			Try
				If Not Directory.Exists(appSmartAccPath) Then Directory.CreateDirectory(appSmartAccPath)
			Catch ex As Exception
				' Folder cannot be created here; the startup folder is used below
			End Try

			' Checked again rather than trusting the creation attempt, because the attempt above
			' may have thrown and been ignored.
			If Directory.Exists(appSmartAccPath) Then
				allowedInSmartAcc = True
			Else
				allowedInSmartAcc = False
			End If

			If allowedInSmartAcc Then
				result = appSmartAccPath
			Else
				' Checking DynaMod Database Backup directory is exists or not
				result = Application.StartupPath & "\DynaMod Database Backup"
				If Directory.Exists(result) = False Then Directory.CreateDirectory(result)
			End If

			Return result
		End Function

		Public Function DatabaseBackupProgress() As Integer Implements ISmartIMSClientSocketService.DatabaseBackupProgress
			' Reads 0 before any backup has started and keeps the last reported percentage after
			' one ends.
			Return FDatabaseBackupProgress
		End Function
#End Region
#End Region

#Region "Connection Instance"
		Public Overridable Function GetConnectionNames() As String() Implements ISmartIMSClientSocketService.GetConnectionNames
			' Names of every connection definition configured in the Data Abstract engine, the
			' same set BackupDatabase and GetConnectionString look names up in.
			Return Engine.ConnectionManager.ConnectionDefinitions.GetNames()
		End Function

		Public Overridable Function GetDefaultConnectionName() As String Implements ISmartIMSClientSocketService.GetDefaultConnectionName
			If Engine.ConnectionManager.ConnectionDefinitions.DefaultItem IsNot Nothing Then
				Return Engine.ConnectionManager.ConnectionDefinitions.DefaultItem.Name
			End If
			' An empty string signals that no default connection is configured.
			Return ""
		End Function

		Public Function GetConnectionString(ConnectionName As String) As String Implements ISmartIMSClientSocketService.GetConnectionString
			Dim result As String = String.Empty

			' Uses the same lookup as BackupDatabase, and an unknown name likewise yields an empty
			' string.
			Dim connection As ConnectionDefinition = Engine.ConnectionManager.ConnectionDefinitions.FindItem(ConnectionName)
			If connection IsNot Nothing Then
				result = connection.ConnectionString
			End If

			Return result
		End Function
#End Region

#Region "IMS Remote Control"
		Delegate Sub SetCheckedStateCallBack(ByVal paramIsChecked As Boolean, ByVal paramSyncControl As SmartSyncControlBase)
		''' <summary>
		''' Checks the checkbox's thread, then re-enters through Invoke on the sync control when
		''' marshalling is needed. Invoke waits, so the value is set before the caller continues.
		''' </summary>
		Private Sub SetCheckedState(ByVal paramIsChecked As Boolean, ByVal paramSyncControl As SmartSyncControlBase)
			If paramSyncControl.chkSyncAutoRunEnabled.InvokeRequired Then
				Dim d As New SetCheckedStateCallBack(AddressOf SetCheckedState)
				paramSyncControl.Invoke(d, New Object() {paramIsChecked, paramSyncControl})
			Else
				paramSyncControl.chkSyncAutoRunEnabled.Checked = paramIsChecked
			End If
		End Sub

		Delegate Sub SetValueIntegerCallBack(ByVal paramInteger As Integer, ByVal paramSyncControl As SmartSyncControlBase)
		''' <summary>
		''' Same marshalling pattern as SetCheckedState, applied to the minutes editor.
		''' </summary>
		Private Sub SetValueInteger(ByVal paramValue As Integer, ByVal paramSyncControl As SmartSyncControlBase)
			If paramSyncControl.txtSyncAutoRunInMinute.InvokeRequired Then
				Dim d As New SetValueIntegerCallBack(AddressOf SetValueInteger)
				paramSyncControl.Invoke(d, New Object() {paramValue, paramSyncControl})
			Else
				paramSyncControl.txtSyncAutoRunInMinute.EditValue = paramValue
			End If
		End Sub

		Delegate Sub SetButtonClickCallBack(ByVal paramButton As DevExpress.XtraEditors.SimpleButton)
		''' <summary>
		''' PerformClick raises the button's Click handler as if the user had clicked it. Because
		''' Invoke is synchronous, the remote call waits until that handler returns.
		''' </summary>
		Private Sub SetButtonClick(ByVal paramButton As DevExpress.XtraEditors.SimpleButton)
			If paramButton.InvokeRequired Then
				Dim d As New SetButtonClickCallBack(AddressOf SetButtonClick)
				paramButton.Invoke(d, New Object() {paramButton})
			Else
				paramButton.PerformClick()
			End If
		End Sub

		''' <summary>
		''' Looks for the open cli40040DownloadUpload form and maps the sync id to a task with
		''' SmartSync.GetSyncTaskByName. It then sets that task control's auto-run checkbox on the
		''' UI thread. The follow-up UpdateSynchronizeSettingsTriggerByCheckBox call is made
		''' directly from the calling thread.
		''' </summary>
		Public Sub SetSyncIsEnabledAutoRun(paramAcClientSocketSyncID As String, paramIsEnabledAutoRun As Boolean) Implements ISmartIMSClientSocketService.SetSyncIsEnabledAutoRun
			For Each mf As DevExpress.XtraEditors.XtraForm In My.Application.OpenForms
				If mf.Name = "cli40040DownloadUpload" Then
					Dim myCheckForm As cli40040DownloadUpload = CType(mf, cli40040DownloadUpload)
					' Exit Sub ends the whole call, so when the form reports it is not opened,
					' nothing is changed even if other forms follow.
					If myCheckForm.IsFormOpened = False Then Exit Sub
					' AcTax and any task without a case here fall through and change nothing.
					Select Case SmartSync.GetSyncTaskByName(paramAcClientSocketSyncID)
						Case SmartSync.SystemSyncTask.AcTax
							'Not Implement
						Case SmartSync.SystemSyncTask.CashCount
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90150SyncCashCount)
							myCheckForm.myCli90150SyncCashCount.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.CashInOut
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90160SyncCashInOut)
							myCheckForm.myCli90160SyncCashInOut.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.ClientSocketScript
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90210SyncClientSocketScript)
							myCheckForm.myCli90210SyncClientSocketScript.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.ConfirmSales
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90190SyncConfirmSales)
							myCheckForm.myCli90190SyncConfirmSales.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.INCardSetting
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90240SyncINCardSetting)
							myCheckForm.myCli90240SyncINCardSetting.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.MIFARESetting
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90250SyncMIFARESetting)
							myCheckForm.myCli90250SyncMIFARESetting.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.POSCashCountType
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90030SyncCashCountType)
							myCheckForm.myCli90030SyncCashCountType.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.POSConfiguration
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90220SyncPOSConfiguration)
							myCheckForm.myCli90220SyncPOSConfiguration.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.POSDiscountReason
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90040SyncDiscountReason)
							myCheckForm.myCli90040SyncDiscountReason.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.POSDiscountType
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90010SyncDiscountType)
							myCheckForm.myCli90010SyncDiscountType.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.POSGHLCardType
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90180SyncGHLCardType)
							myCheckForm.myCli90180SyncGHLCardType.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.POSMenu
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90060SyncPOSMenu)
							myCheckForm.myCli90060SyncPOSMenu.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.POSModifier
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90080SyncPOSModifier)
							myCheckForm.myCli90080SyncPOSModifier.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.POSNews
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90050SyncDRATAZONews)
							myCheckForm.myCli90050SyncDRATAZONews.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.Promotion
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90090SyncPromotion)
							myCheckForm.myCli90090SyncPromotion.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.Salesman
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90230SyncSalesman)
							myCheckForm.myCli90230SyncSalesman.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.StaffMeal
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90170SyncStaffMeal)
							myCheckForm.myCli90170SyncStaffMeal.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.Stock
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90070SyncStock)
							myCheckForm.myCli90070SyncStock.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.StockImage
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90120SyncStockImage)
							myCheckForm.myCli90120SyncStockImage.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.TimeAttendance
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90130SyncTimeAttendance)
							myCheckForm.myCli90130SyncTimeAttendance.UpdateSynchronizeSettingsTriggerByCheckBox()
						Case SmartSync.SystemSyncTask.Voucher
							SetCheckedState(paramIsEnabledAutoRun, myCheckForm.myCli90200SyncVoucher)
							myCheckForm.myCli90200SyncVoucher.UpdateSynchronizeSettingsTriggerByCheckBox()
					End Select
					' Only the first form with this name is handled.
					Exit For
				End If
			Next
		End Sub

		''' <summary>
		''' Mirrors SetSyncIsEnabledAutoRun but writes the auto-run interval in minutes, followed by
		''' UpdateSynchronizeSettings.
		''' </summary>
		Public Sub SetSyncAutoRunMinute(paramAcClientSocketSyncID As String, paramAutoRunMinute As Integer) Implements ISmartIMSClientSocketService.SetSyncAutoRunMinute
			For Each mf As DevExpress.XtraEditors.XtraForm In My.Application.OpenForms
				If mf.Name = "cli40040DownloadUpload" Then
					Dim myCheckForm As cli40040DownloadUpload = CType(mf, cli40040DownloadUpload)
					If myCheckForm.IsFormOpened = False Then Exit Sub
					Select Case SmartSync.GetSyncTaskByName(paramAcClientSocketSyncID)
						Case SmartSync.SystemSyncTask.AcTax
							'Not Implement
						Case SmartSync.SystemSyncTask.CashCount
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90150SyncCashCount)
							myCheckForm.myCli90150SyncCashCount.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.CashInOut
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90160SyncCashInOut)
							myCheckForm.myCli90160SyncCashInOut.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.ClientSocketScript
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90210SyncClientSocketScript)
							myCheckForm.myCli90210SyncClientSocketScript.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.ConfirmSales
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90190SyncConfirmSales)
							myCheckForm.myCli90190SyncConfirmSales.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.INCardSetting
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90240SyncINCardSetting)
							myCheckForm.myCli90240SyncINCardSetting.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.MIFARESetting
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90250SyncMIFARESetting)
							myCheckForm.myCli90250SyncMIFARESetting.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.POSCashCountType
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90030SyncCashCountType)
							myCheckForm.myCli90030SyncCashCountType.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.POSConfiguration
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90220SyncPOSConfiguration)
							myCheckForm.myCli90220SyncPOSConfiguration.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.POSDiscountReason
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90040SyncDiscountReason)
							myCheckForm.myCli90040SyncDiscountReason.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.POSDiscountType
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90010SyncDiscountType)
							myCheckForm.myCli90010SyncDiscountType.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.POSGHLCardType
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90180SyncGHLCardType)
							myCheckForm.myCli90180SyncGHLCardType.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.POSMenu
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90060SyncPOSMenu)
							myCheckForm.myCli90060SyncPOSMenu.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.POSModifier
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90080SyncPOSModifier)
							myCheckForm.myCli90080SyncPOSModifier.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.POSNews
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90050SyncDRATAZONews)
							myCheckForm.myCli90050SyncDRATAZONews.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.Promotion
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90090SyncPromotion)
							myCheckForm.myCli90090SyncPromotion.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.Salesman
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90230SyncSalesman)
							myCheckForm.myCli90230SyncSalesman.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.StaffMeal
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90170SyncStaffMeal)
							myCheckForm.myCli90170SyncStaffMeal.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.Stock
							' Stock is handled differently: its checkbox is set instead of a
							' minutes value. Zero unchecks it and any other number, including a
							' negative one, checks it.
							SetCheckedState(If(paramAutoRunMinute = 0, False, True), myCheckForm.myCli90070SyncStock)
							myCheckForm.myCli90070SyncStock.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.StockImage
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90120SyncStockImage)
							myCheckForm.myCli90120SyncStockImage.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.TimeAttendance
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90130SyncTimeAttendance)
							myCheckForm.myCli90130SyncTimeAttendance.UpdateSynchronizeSettings()
						Case SmartSync.SystemSyncTask.Voucher
							SetValueInteger(paramAutoRunMinute, myCheckForm.myCli90200SyncVoucher)
							myCheckForm.myCli90200SyncVoucher.UpdateSynchronizeSettings()
					End Select
					Exit For
				End If
			Next
		End Sub

		''' <summary>
		''' Simulates a button click on the sync control for the given task.
		''' </summary>
		Public Sub SetSyncPerformAction(paramAcClientSocketSyncID As String, paramAction As String) Implements ISmartIMSClientSocketService.SetSyncPerformAction
			For Each mf As DevExpress.XtraEditors.XtraForm In My.Application.OpenForms
				If mf.Name = "cli40040DownloadUpload" Then
					Dim myCheckForm As cli40040DownloadUpload = CType(mf, cli40040DownloadUpload)
					If myCheckForm.IsFormOpened = False Then Exit Sub
					Dim myNextSyncTask As SmartSync.SystemSyncTask = SmartSync.GetSyncTaskByName(paramAcClientSocketSyncID)
					' An exact, case-sensitive comparison with "Download All". Any other text,
					' including an empty string, selects btnUpdate for tasks that have both
					' buttons.
					Dim myIsDownloadMessageSend As Boolean = paramAction.Equals("Download All")

					Select Case myNextSyncTask
						Case SmartSync.SystemSyncTask.AcTax
							'Not Implement
						Case SmartSync.SystemSyncTask.CashCount
							SetButtonClick(myCheckForm.myCli90150SyncCashCount.btnUpload)
						Case SmartSync.SystemSyncTask.CashInOut
							SetButtonClick(myCheckForm.myCli90160SyncCashInOut.btnUpload)
						' CashSales is reachable only through this method, since the two auto-run
						' setters have no case for it.
						Case SmartSync.SystemSyncTask.CashSales
							SetButtonClick(myCheckForm.myCli90140SyncCashSales.btnUpload)
						Case SmartSync.SystemSyncTask.ClientSocketScript
							SetButtonClick(myCheckForm.myCli90210SyncClientSocketScript.btnDownloadAll)
						Case SmartSync.SystemSyncTask.ConfirmSales
							SetButtonClick(myCheckForm.myCli90190SyncConfirmSales.btnUpload)
						Case SmartSync.SystemSyncTask.INCardSetting
							SetButtonClick(myCheckForm.myCli90240SyncINCardSetting.btnSynchronize)
						' For tasks with both buttons, paramAction chooses between full download
						' and update. Tasks with a single upload or synchronize button ignore
						' paramAction.
						Case SmartSync.SystemSyncTask.Member
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90110SyncMember.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90110SyncMember.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.MIFARESetting
							SetButtonClick(myCheckForm.myCli90250SyncMIFARESetting.btnSynchronize)
						Case SmartSync.SystemSyncTask.POSCashCountType
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90030SyncCashCountType.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90030SyncCashCountType.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.POSConfiguration
							SetButtonClick(myCheckForm.myCli90220SyncPOSConfiguration.btnUpload)
						Case SmartSync.SystemSyncTask.POSDiscountReason
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90040SyncDiscountReason.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90040SyncDiscountReason.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.POSDiscountType
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90010SyncDiscountType.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90010SyncDiscountType.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.POSGHLCardType
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90180SyncGHLCardType.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90180SyncGHLCardType.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.POSMenu
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90060SyncPOSMenu.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90060SyncPOSMenu.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.POSModifier
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90080SyncPOSModifier.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90080SyncPOSModifier.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.POSNews
							SetButtonClick(myCheckForm.myCli90050SyncDRATAZONews.btnSynchronize)
						Case SmartSync.SystemSyncTask.Promotion
							SetButtonClick(myCheckForm.myCli90090SyncPromotion.btnUpload)
						Case SmartSync.SystemSyncTask.Salesman
							SetButtonClick(myCheckForm.myCli90230SyncSalesman.btnUpload)
						Case SmartSync.SystemSyncTask.StaffMeal
							SetButtonClick(myCheckForm.myCli90170SyncStaffMeal.btnUpload)
						Case SmartSync.SystemSyncTask.Stock
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90070SyncStock.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90070SyncStock.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.StockImage
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90120SyncStockImage.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90120SyncStockImage.btnUpdate)
							End If
						Case SmartSync.SystemSyncTask.TimeAttendance
							SetButtonClick(myCheckForm.myCli90130SyncTimeAttendance.btnUpload)
						Case SmartSync.SystemSyncTask.Voucher
							If myIsDownloadMessageSend Then
								SetButtonClick(myCheckForm.myCli90200SyncVoucher.btnDownloadAll)
							Else
								SetButtonClick(myCheckForm.myCli90200SyncVoucher.btnUpdate)
							End If
					End Select
					' As in the other remote-control methods, only the first matching form is
					' handled.
					Exit For
				End If
			Next
		End Sub
#End Region
	End Class

End Namespace
