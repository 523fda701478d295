Imports System.ComponentModel
Imports System.IO
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Schema
Imports RemObjects.DataAbstract.Server
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports RemObjects.SDK.Server
Imports SmartIMSClientSocket.SmartIMSClientSocketLibrary
Imports ComponentSoft.Compression

Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo
Namespace SmartIMSClientSocketLibrary
''' <summary>
''' Remote service class that RemObjects Data Abstract hosts through the generated invoker and
''' activator named in the attribute. Its calls run SQL text against the session's connection,
''' export query results as a zip file or as a compressed database row, and list, send and delete
''' files under the data sync folder. Others back up a SQL Server database with pollable progress,
''' report connection definitions, and drive controls on open desktop forms. The standard class
''' factory creates a new instance per call, so anything that must outlive one call is kept in
''' Shared fields.
''' </summary>
<RemObjects.SDK.Server.ClassFactories.StandardClassFactory()>
<RemObjects.SDK.Server.Service(Name:="SmartIMSClientSocketService", InvokerClass:=GetType(SmartIMSClientSocketService_Invoker), ActivatorClass:=GetType(SmartIMSClientSocketService_Activator))>
Public Class SmartIMSClientSocketService
    Inherits DataAbstractService
    Implements ISmartIMSClientSocketService

    'Required by the Component Designer 
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Backup percentage. BackupDatabase resets it to 0, ProgressEventHandler raises it as the
    ''' backup runs, and DatabaseBackupProgress returns it to a later, separate call. It is Shared
    ''' because each call gets its own service instance. All instances therefore see one value,
    ''' which reflects whichever backup reported last.
    ''' </summary>
    Private Shared FDatabaseBackupProgress As Integer

    ''' <summary>
    ''' Created in InitializeComponent inside the components container and set there as
    ''' ServiceDataStreamer. CustomSQLGetData reaches it only through that property when it encodes
    ''' result rows into the returned Binary.
    ''' </summary>
    Private WithEvents binDataStreamer As Bin2DataStreamer

    ''' <summary>
    ''' Root of every file that the file calls read, write or delete, built once from the
    ''' application directory. The trailing separator matters because DataSyncFilePath and
    ''' CompressDataToFile append file names straight onto it. For example, a folder of
    ''' "&lt;app&gt;\DataSync\" and a name of "a.zip" give "&lt;app&gt;\DataSync\a.zip".
    ''' </summary>
    Private Shared FDataSyncFolder As String = My.Application.Info.DirectoryPath & "\DataSync\"

    ''' <summary>
    ''' InitializeComponent must run here. It sets the streamer, the session requirement, the schema
    ''' name and the SQL permissions that the checks in the SQL methods read.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Component Designer generated code "

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.binDataStreamer = New RemObjects.DataAbstract.Bin2DataStreamer(Me.components)
        Me.binDataStreamer.SendReducedDelta = False
        Me.AcquireConnection = True
        Me.AllowExecuteCommands = True
        Me.AllowExecuteSQL = True
        Me.RequireSession = True
        Me.ServiceDataStreamer = Me.binDataStreamer
        Me.ServiceSchemaName = "SmartIMSClientSocket"

    End Sub

    ''' <summary>
    ''' Disposing the container also disposes binDataStreamer, because the streamer was created with
    ''' the container as its owner.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal aDisposing As Boolean)
        If aDisposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        ' The base call runs on both the disposing and the finalizing path, so the Data Abstract
        ' base class always gets to release its own resources.
        MyBase.Dispose(aDisposing)
    End Sub

#End Region

    ''' <summary>
    ''' Chooses the connection to acquire for this call from the "DAConnectionName" value in the
    ''' session. RequireSession means a session always exists here, but the value must have been
    ''' stored by an earlier call, because this handler neither sets it nor checks it.
    ''' </summary>
    Private Sub SmartIMSClientSocketService_BeforeAcquireConnection(sender As DataAbstractService, e As BeforeAcquireConnectionEventArgs) Handles Me.BeforeAcquireConnection
        e.ConnectionName = Session("DAConnectionName")
    End Sub

    ''' <summary>
    ''' Signature that lets Control.Invoke call SetShowDialog again, this time on the thread that
    ''' owns the parent form.
    ''' </summary>
    Public Delegate Sub SetShowDialogCallBack(ByVal paramUploadForm As cli40050UploadOnly, ByVal paramParentForm As cli00000)
    ''' <summary>
    ''' Shows the upload dialog modally over the given parent, on the parent's UI thread. The first
    ''' parameter is replaced by a fresh form on every call, so the caller's value never reaches the
    ''' screen.
    ''' </summary>
    Private Sub SetShowDialog(ByVal paramUploadForm As cli40050UploadOnly, ByVal paramParentForm As cli00000)
        ' Service calls arrive on server worker threads, not the form's thread, so this is
        ' normally true on the first pass and false on the re-entered pass.
        If paramParentForm.InvokeRequired Then
            Dim d As New SetShowDialogCallBack(AddressOf SetShowDialog)
            ' Invoke is synchronous. The remote call therefore stays blocked here until the modal
            ' dialog on the UI thread has been closed.
            paramParentForm.Invoke(d, New Object() {paramUploadForm, paramParentForm})
        Else
            paramUploadForm = New cli40050UploadOnly
            paramUploadForm.WindowState = FormWindowState.Normal
            ' ShowDialog returns only when the user closes the dialog, and it is owned by the
            ' parent so it stays in front of it.
            paramUploadForm.ShowDialog(paramParentForm)
            ' A form shown with ShowDialog is hidden rather than disposed when it closes, so it is
            ' released explicitly here.
            paramUploadForm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Lets a remote caller open the upload dialog on the machine that runs this service. The
    ''' method looks for an open form named "cli00000" and shows the dialog over it. It returns "OK"
    ''' in every case, even when no such form is open or an error was shown, so the caller cannot
    ''' tell whether a dialog appeared.
    ''' </summary>
    Public Overridable Function UploadDataToServer() As String Implements ISmartIMSClientSocketService.UploadDataToServer
        Dim _cli00000 As cli00000 = Nothing
        Dim _cli40050UploadOnly As cli40050UploadOnly = Nothing
        Try

            ' The loop variable is typed as XtraForm, so each open form is converted to that type.
            ' An open form of any other type raises an exception here, and the Catch below handles
            ' it.
            For Each form As DevExpress.XtraEditors.XtraForm In My.Application.OpenForms
                ' When more than one open form has this name, the last one found becomes the
                ' parent.
                If form.Name = "cli00000" Then
                    _cli00000 = form
                End If
            Next
            If _cli00000 IsNot Nothing Then
                SetShowDialog(_cli40050UploadOnly, _cli00000)
            End If
        Catch ex As Exception
            ' The message box appears on the service machine's desktop and holds up the call until
            ' someone dismisses it. The remote caller still receives "OK".
            MessageBox.Show(ex.Message, "Error on UploadDataToServer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

        Return "OK"
    End Function

    ''' <summary>
    ''' Runs a caller-supplied SELECT on the acquired connection and returns the rows, encoded by
    ''' the service streamer, as a Binary. It follows the same checks and events as the standard
    ''' Data Abstract SQL call, but uses a long command timeout. aMaxRecords is passed to the
    ''' streamer to cap the rows written, and aIncludeSchema decides whether the derived schema
    ''' travels with the data.
    ''' </summary>
    Public Function CustomSQLGetData(aSQLText As String, aIncludeSchema As Boolean, aMaxRecords As Integer) As Binary Implements ISmartIMSClientSocketService.CustomSQLGetData
        Dim res As New Binary()

        ' The three checks run in this order, so a disabled service is refused before anything
        ' touches the connection.
        If Not AllowDataAccess Then
            Throw New DAException("Data access has been disabled (SQLGetData)")
        End If

        If Not AllowExecuteSQL Then
            Throw New DAException("Execution of SQL has been disabled (SQLGetData)")
        End If

        If (Connection Is Nothing) Then
            Throw New DAException("No connection was acquired by " + Me.GetType().Name)
        End If

        ' Handlers of the validation event see the raw SQL text, with empty parameter name and
        ' value arrays, and can throw to refuse it before it is executed.
        TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Connection, aSQLText, New String(-1) {}, New Object(-1) {}, True))
        TriggerBeforeGetData(New DataAbstractServiceGetDataEventArgs(Me, Nothing, Nothing))

        ' The method only begins and commits a transaction when none is active. If the connection
        ' is already inside a transaction owned by someone else, that transaction is left for its
        ' owner to finish.
        Dim doCommit As Boolean = Not Connection.InTransaction

        Try
            If doCommit Then
                BeginTransaction(Connection)
            End If
            Using cmd As IDbCommand = Connection.NewCommand(aSQLText, CommandType.Text)
                ' CommandTimeout is measured in seconds, so 6000 allows a query to run for up to
                ' 100 minutes before the provider aborts it.
                cmd.CommandTimeout = 6000

                Using rd As IDataReader = cmd.ExecuteReader()
                    res = New Binary()
                    ' The streamer is opened for writing into res. The Specialized flag is part of
                    ' the setup the library expects before WriteDataReader can be called.
                    ServiceDataStreamer.InitializeStreamer(res, StreamerInitialization.Write Or StreamerInitialization.Specialized)
                    Try
                        ' The schema is derived from the reader's columns and the table is named
                        ' "SQLResult", so clients must read the result table under that name.
                        ServiceDataStreamer.WriteDataReader(rd, RemObjects.DataAbstract.Schema.Schema.DeriveDataReaderSchema(rd, "SQLResult"), aMaxRecords, aIncludeSchema)
                    Finally
                        ' Finalizing in the Finally closes the streamer even when writing fails,
                        ' before the exception moves on to the rollback path below.
                        ServiceDataStreamer.FinalizeStreamer()
                    End Try
                    ' The after-event fires only when the rows were fully written, while the
                    ' reader is still open.
                    TriggerAfterGetData(New DataAbstractServiceGetDataEventArgs(Me, Nothing, Nothing))
                End Using
            End Using
            If doCommit Then
                ' The commit runs after the reader and command have been disposed, so the
                ' connection is free to commit.
                CommitTransaction(Connection)
            End If
        Catch ex As Exception
            ' The rollback is attempted only for a transaction this method began. The new
            ' exception is thrown from the Finally, so it is raised even when the rollback itself
            ' fails, and in that case it replaces the rollback's exception.
            Try
                If doCommit Then
                    RollbackTransaction(Connection)
                End If
            Finally
                ' Clients receive a plain Exception that carries only the original message. The
                ' original exception type and stack trace are not passed on.
                Throw New Exception(ex.Message)
            End Try
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Runs caller-supplied SQL that returns no rows and gives back ExecuteNonQuery's count of
    ''' affected rows. For statements other than INSERT, UPDATE and DELETE, ADO.NET reports -1. The
    ''' permission checks, validation event, own-transaction rule, 6000-second timeout and
    ''' rollback-then-rethrow handling all match CustomSQLGetData.
    ''' </summary>
    Public Function CustomSQLExecuteCommand(aSQLText As String) As Integer Implements ISmartIMSClientSocketService.CustomSQLExecuteCommand
        Dim res As Integer

        If Not AllowDataAccess Then
            Throw New DAException("Data access has been disabled (SQLExecuteCommand)")
        End If

        If Not AllowExecuteSQL Then
            Throw New DAException("Execution of SQL has been disabled (SQLExecuteCommand)")
        End If

        If (Connection Is Nothing) Then
            Throw New DAException("No connection was acquired by " + Me.GetType().Name)
        End If

        TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Connection, aSQLText, New String(-1) {}, New Object(-1) {}, True))
        TriggerBeforeExecuteCommand(New DataAbstractServiceExecuteCommandEventArgs(Me, Nothing, Nothing, Nothing))

        ' As in CustomSQLGetData, a transaction is opened and committed here only when the caller
        ' has not already started one.
        Dim doCommit As Boolean = Not Connection.InTransaction
        Try
            If doCommit Then
                BeginTransaction(Connection)
            End If


            Using cmd As IDbCommand = Connection.NewCommand(aSQLText, CommandType.Text)
                cmd.CommandTimeout = 6000
                res = cmd.ExecuteNonQuery()
                ' The after-event fires only once ExecuteNonQuery has succeeded. A failure skips
                ' it and goes straight to the rollback.
                TriggerAfterExecuteCommand(New DataAbstractServiceExecuteCommandEventArgs(Me, Nothing, Nothing, Nothing))
            End Using
            If doCommit Then
                CommitTransaction(Connection)
            End If
        Catch ex As Exception
            Try
                If doCommit Then
                    RollbackTransaction(Connection)
                End If
            Finally
                ' The rethrow sits in the Finally, so a failing rollback is replaced by this
                ' exception, which carries only the original message.
                Throw New Exception(ex.Message)
            End Try
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Runs a query against a database named by the caller's connection string and saves the rows
    ''' as an XML file with schema. That XML is zipped into "&lt;FileName&gt;.zip" in the data sync
    ''' folder, and the XML is then deleted. Only AllowExecuteSQL is checked. There is no Catch, so
    ''' any failure reaches the caller as an exception, and a returned value is always True.
    ''' </summary>
    Public Function CompressDataToFile(SQL As String, FileName As String, ConnectionString As String) As Boolean Implements ISmartIMSClientSocketService.CompressDataToFile
        If Not AllowExecuteSQL Then
            Throw New DAException("Execution of SQL has been disabled (CompressDataToFile)")
        End If
        ' The validation event receives the service's acquired connection, even though the query
        ' itself runs on the separate connection built below.
        TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Me.Connection, SQL, New String(-1) {}, New Object(-1) {}, True))
        Dim Result As Boolean = False
        ' This local variable shadows the service's Connection property. From here to the end of
        ' the method, "Connection" means this SqlClient connection.
        Dim Connection As New SqlClient.SqlConnection
        Connection.ConnectionString = ConnectionString
        ' Fill opens the connection itself when it is closed and closes it again afterwards, so no
        ' explicit Open or Close is needed.
        Dim Adapter As New SqlClient.SqlDataAdapter(SQL, Connection)
        Using RemoteData As New DataSet("RemoteData")
            ' Adding "UserData" first makes Fill load the rows into that named table, which is the
            ' name the XML file will carry.
            RemoteData.Tables.Add("UserData")
            Adapter.Fill(RemoteData, "UserData")
            'Write to xml file
            If Not Directory.Exists(FDataSyncFolder) Then
                Directory.CreateDirectory(FDataSyncFolder)
            End If
            ' Both names pass through DataSyncFilePath, so a FileName that climbs out of the
            ' folder, such as "..\x", throws before anything is written. For example, "Sales"
            ' becomes "<folder>\Sales.xml" and "<folder>\Sales.zip".
            Dim FN As String = DataSyncFilePath(String.Format("{0}{1}", FileName, ".xml"))
            Dim ZipFN As String = DataSyncFilePath(String.Format("{0}{1}", FileName, ".zip"))
            ' WriteSchema stores column names and types alongside the rows, so a reader can
            ' rebuild a typed DataSet from the file.
            RemoteData.WriteXml(FN, XmlWriteMode.WriteSchema)
            'Compress and add to zip file
            Using fZipper As New ComponentSoft.Compression.Zip()
                fZipper.Create(ZipFN)
                fZipper.AddFile(FN)
                ' The zip is closed before the XML is deleted, so the archive is complete while
                ' its source file still exists.
                fZipper.Close()
            End Using
            'Delete xml file 
            If File.Exists(FN) Then
                File.Delete(FN)
            End If
            Result = True
        End Using
        Return Result
    End Function
    ''' <summary>
    ''' Runs a query on the caller's connection string and wraps the resulting DataSet in a
    ''' SerializeFileForm. That object is XML-serialized, the UTF-8 bytes are compressed with
    ''' SmartLib.Compress, and the result is inserted as one new AcFileCompressed row together with
    ''' the name, source and creation time. Unlike CompressDataToFile, every failure is caught and
    ''' reported only as False.
    ''' </summary>
    Public Function CompressDataToRecord(SQL As String, FileName As String, FileSource As String, ConnectionString As String) As Boolean Implements ISmartIMSClientSocketService.CompressDataToRecord
        If Not AllowExecuteSQL Then
            Throw New DAException("Execution of SQL has been disabled (CompressDataToRecord)")
        End If
        TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Me.Connection, SQL, New String(-1) {}, New Object(-1) {}, True))
        Dim Result As Boolean = False
        ' As in CompressDataToFile, this local variable shadows the service's Connection property
        ' for the rest of the method.
        Dim Connection As New SqlClient.SqlConnection
        Connection.ConnectionString = ConnectionString
        Dim Adapter As New SqlClient.SqlDataAdapter(SQL, Connection)

        Try
            Using RemoteData As New DataSet("RemoteData")
                RemoteData.Tables.Add("UserData")
                ' Fill leaves the connection closed again, which is why the insert below opens it
                ' explicitly.
                Adapter.Fill(RemoteData, "UserData")
                Dim fInstance As New SerializeFileForm
                fInstance.RemoteDataset = RemoteData
                Dim insertCmd As New SqlClient.SqlCommand("INSERT INTO AcFileCompressed (AcFileCompressedID, FileName, FileSource, FileCompressed, CreateDate) " & _
                                                          "Values(@AcFileCompressedID, @FileName, @FileSource, @FileCompressed, @CreateDate)", Connection)
                ' Each call gets a new GUID string as the row key. Its 36 characters fit within
                ' the 40 declared for the parameter.
                insertCmd.Parameters.Add("@AcFileCompressedID", SqlDbType.NVarChar, 40).Value = Guid.NewGuid.ToString
                insertCmd.Parameters.Add("@FileName", SqlDbType.NVarChar, 512).Value = FileName
                insertCmd.Parameters.Add("@FileSource", SqlDbType.NVarChar, 100).Value = FileSource
                ' The pipeline runs from the inside out: the object is serialized to XML text, the
                ' text is encoded as UTF-8, and the bytes are compressed. Reading the row back
                ' needs the reverse order: decompress, decode UTF-8, then deserialize.
                insertCmd.Parameters.Add("@FileCompressed", SqlDbType.Binary).Value = SmartLib.Compress(System.Text.Encoding.UTF8.GetBytes(GenericXmlSerializer.SerializeObject(Of SerializeFileForm)(fInstance)))
                ' Now is the local time of the machine running the service, not the database
                ' server's clock.
                insertCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Now
                Connection.Open()
                insertCmd.ExecuteNonQuery()
            End Using
            Result = True
        Catch ex As Exception
            ' The exception is discarded, so the caller learns nothing about what failed.
            Result = False
        Finally
            ' Close also runs when the failure happened before Open, and closing an already-closed
            ' SqlConnection does nothing.
            Connection.Close()
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Turns a caller-supplied name into a full path and refuses it unless it resolves inside the
    ''' data sync folder. For example, with a folder of "C:\App\DataSync\", the name "sub\a.zip" is
    ''' accepted. The name "..\a.zip" resolves to "C:\App\a.zip" and throws
    ''' UnauthorizedAccessException.
    ''' </summary>
    Private Shared Function DataSyncFilePath(FileName As String) As String
        Dim baseFolder As String = Path.GetFullPath(FDataSyncFolder)
        ' The base must end with a separator. Without it, a sibling folder such as
        ' "C:\App\DataSync2\x" would still begin with "C:\App\DataSync" and pass the check.
        If Not baseFolder.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseFolder &= Path.DirectorySeparatorChar
        End If
        Dim fullPath As String = Path.GetFullPath(FDataSyncFolder & FileName)
        ' The comparison ignores case because Windows paths do, so "DATASYNC\a.zip" is treated as
        ' the same folder.
        If Not fullPath.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase) Then
            Throw New UnauthorizedAccessException("File name is outside the data sync folder.")
        End If
        Return fullPath
    End Function

    ''' <summary>
    ''' Lists the files directly inside the data sync folder, without subfolders, giving each file's
    ''' extension, name and byte length. It returns an empty array when the folder does not exist
    ''' yet. The names returned are the ones the download and remove calls accept.
    ''' </summary>
    Public Overridable Function GetFileList() As SmartIMSLibrary.TFileInfo() Implements ISmartIMSClientSocketService.GetFileList
        If Not Directory.Exists(FDataSyncFolder) Then
            Return New SmartIMSLibrary.TFileInfo() {}
        End If
        Dim di As New DirectoryInfo(FDataSyncFolder)
        Dim fileList As FileInfo() = di.GetFiles("*.*")
        Dim aryCount As Integer = fileList.GetLength(0)
        ' With zero files, the upper bound is -1, which yields an empty array.
        Dim result(aryCount - 1) As SmartIMSLibrary.TFileInfo
        For i As Integer = 0 To aryCount - 1
            result(i) = New SmartIMSLibrary.TFileInfo
            ' Extension includes the leading dot, for example ".zip".
            result(i).TypeName = fileList(i).Extension
            result(i).FileName = fileList(i).Name
            result(i).Size = fileList(i).Length
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns one 1-based slice of a data sync file so that large files can travel in several
    ''' calls. For example, a 2500-byte file with PartSize 1000 gives parts of 1000, 1000 and 500
    ''' bytes for PartNo 1, 2 and 3. A client can work out the part count as Size from GetFileList
    ''' divided by PartSize, rounded up.
    ''' </summary>
    Public Overridable Function DownloadFilePart(FileName As String, PartNo As Integer, PartSize As Integer) As Binary Implements ISmartIMSClientSocketService.DownloadFilePart
        Dim res As New RemObjects.SDK.Types.Binary()
        Using fs As New System.IO.FileStream(DataSyncFilePath(FileName), System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            ' Offsets are Integer values and the length goes through CInt, so files must stay
            ' below 2 GB. A PartNo past the last part gives a negative remaining length, and
            ' creating the buffer then fails.
            Dim startByte As Integer = PartSize * (PartNo - 1)
            Dim leftByte As Integer = CInt(fs.Length) - startByte
            ' The last part is cut to the bytes that remain. In the 2500-byte example, part 3
            ' starts at 2000 with 500 bytes left, so 500 bytes are read.
            Dim endByte As Integer = CInt(IIf(leftByte > PartSize, PartSize, leftByte))
            Dim buffer As Byte() = New Byte(endByte - 1) {}
            fs.Position = startByte
            ' The buffer is written in full, using the size worked out above rather than the count
            ' that Read returns.
            fs.Read(buffer, 0, buffer.Length)
            res.Write(buffer, buffer.Length)
        End Using
        Return res
    End Function
    ''' <summary>
    ''' Sends the whole file in one Binary, held in memory. DownloadFilePart is the alternative for
    ''' files too large for one call.
    ''' </summary>
    Public Overridable Function DownloadFile(FileName As String) As Binary Implements ISmartIMSClientSocketService.DownloadFile
        Dim res As New RemObjects.SDK.Types.Binary()
        ' The file is opened read-only with FileShare.Read, so other readers can have it open at
        ' the same time, but a writer cannot.
        Using fs As New System.IO.FileStream(DataSyncFilePath(FileName), System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            Helpers.StreamHelpers.CopyStreamToStream(fs, res)
        End Using
        Return res
    End Function
    ''' <summary>
    ''' Deletes one file from the data sync folder. The name is checked by DataSyncFilePath first,
    ''' and a file that does not exist is silently ignored.
    ''' </summary>
    Public Overridable Sub RemoveFile(FileName As String) Implements ISmartIMSClientSocketService.RemoveFile
        Dim FullFileName As String = DataSyncFilePath(FileName)
        If System.IO.File.Exists(FullFileName) Then
            System.IO.File.Delete(FullFileName)
        End If
    End Sub

    ''' <summary>
    ''' Returns a version label built from two fixed strings, so it changes only when this code is
    ''' rebuilt with new values.
    ''' </summary>
    Public Function GetSystemVersion() As String Implements ISmartIMSClientSocketService.GetSystemVersion
        Return String.Format("{0} Build {1}", "2024.3", "0008")
    End Function

    ''' <summary>
    ''' Makes a full SQL Server backup through SMO of the database named in the connection
    ''' definition ConnectionName. It writes the file into DatabaseBackupDirectory under the name
    ''' "&lt;database&gt;_&lt;yyyyMMdd&gt;_&lt;HHmmss&gt;.bak". The bare file name is returned in
    ''' DatabaseFileName. Failures do not throw: they return False with the message in ErrorMessage.
    ''' Progress can be read meanwhile through DatabaseBackupProgress.
    ''' </summary>
    Public Function BackupDatabase(ConnectionName As String, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean Implements ISmartIMSClientSocketService.BackupDatabase
        Dim Result As Boolean = False
        Dim ConnectionString As String = String.Empty

        Dim conDefs As ConnectionDefinitionCollection = Engine.ConnectionManager.ConnectionDefinitions
        Dim conDef As ConnectionDefinition = conDefs.FindItem(ConnectionName)

        ' An unknown connection name leaves the connection string empty. Whatever that causes in
        ' SmartDBInfo or later is caught below and reported through ErrorMessage.
        If Not (conDef Is Nothing) Then
            ConnectionString = conDef.ConnectionString
        End If

        Dim db As New Backup

        Try
            Dim dbInfo As New SmartDBInfo(ConnectionString)
            Dim BackupDirectory As String = DatabaseBackupDirectory()
            ' The name is assigned before the backup starts, so a caller may receive it even when
            ' the backup later fails.
            DatabaseFileName = String.Format("{0}_{1}.bak", dbInfo.DatabaseName, Now.ToString("yyyyMMdd_HHmmss"))
            Dim FullBackupFile As String = String.Format("{0}\{1}", BackupDirectory, DatabaseFileName)

            Dim svrConn As ServerConnection
            ' Integrated security connects to the instance as the Windows account running the
            ' service. Otherwise the user name and password taken from the connection string are
            ' used.
            If dbInfo.IsIntegratedSecurity = True Then
                svrConn = New ServerConnection(dbInfo.InstanceName)
            Else
                svrConn = New ServerConnection(dbInfo.InstanceName, dbInfo.UserName, dbInfo.Password)
            End If
            Dim svr As New Microsoft.SqlServer.Management.Smo.Server(svrConn)

            ' Resetting to 0 before starting keeps a poller from reading the previous backup's
            ' final 100 as this run's progress.
            FDatabaseBackupProgress = 0
            With db
                ' Specify whether you want to back up database or files
                .Action = BackupActionType.Database
                .BackupSetName = String.Format("{0} Backup", dbInfo.DatabaseName)
                .BackupSetDescription = String.Format("Full backup of {0}", dbInfo.DatabaseName)

                'Declare the database name
                .Database = dbInfo.DatabaseName
                'Declare the disk where the file will be backed up to
                .Devices.AddDevice(FullBackupFile, DeviceType.File)
                ' A full backup, not a differential one, so the file can be restored on its own.
                .Incremental = False
                .LogTruncation = BackupTruncateLogType.TruncateOnly
                ' SMO raises PercentComplete at every 1 percent, so ProgressEventHandler runs
                ' about 100 times per backup.
                .PercentCompleteNotification = 1
                ' The handler is attached to this call's own Backup object, so handlers do not
                ' pile up from one call to the next.
                AddHandler .PercentComplete, AddressOf ProgressEventHandler
                ' SQL Server appends a new backup set to an existing backup file by default.
                ' Deleting any file with the same name, which only happens when two backups start
                ' in the same second, keeps exactly one backup set per file.
                If System.IO.File.Exists(FullBackupFile) Then
                    System.IO.File.Delete(FullBackupFile)
                End If
                ' SqlBackup blocks until the backup finishes and raises the progress events on
                ' this thread. The file path is used by the SQL Server service on its own machine.
                ' The folder created locally by DatabaseBackupDirectory is therefore the target
                ' only when SQL Server runs on this same machine.
                .SqlBackup(svr)
            End With
            ErrorMessage = String.Empty
            Result = True
        Catch ex As Exception
            ErrorMessage = ex.Message
            Result = False
        Finally

        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Runs on the thread executing SqlBackup. DoEvents lets any window on that thread handle
    ''' waiting messages during the long, blocking backup, and the percentage is then stored for
    ''' DatabaseBackupProgress to return.
    ''' </summary>
    Public Sub ProgressEventHandler(ByVal sender As Object, ByVal e As PercentCompleteEventArgs)
        System.Windows.Forms.Application.DoEvents()
        FDatabaseBackupProgress = e.Percent
    End Sub

    ''' <summary>
    ''' Picks the folder for backup files, creating it if needed. It tries a fixed folder on the C:
    ''' drive and falls back to a folder under the application's startup path. The returned path has
    ''' no trailing separator, so BackupDatabase adds one.
    ''' </summary>
    Public Function DatabaseBackupDirectory() As String Implements ISmartIMSClientSocketService.DatabaseBackupDirectory
        Dim BackupDirectory As String = String.Empty
        Dim BackupDirectoryOk As Boolean = False
        Dim BackupDirectory1 As String = "C:\SmartAcc\GalsaRo Database Backup"
        ' A failure to create the first choice is ignored on purpose. The Exists check below
        ' decides whether to use it or fall back.
        Try
            If Not Directory.Exists(BackupDirectory1) Then
                Directory.CreateDirectory(BackupDirectory1)
            End If
        Catch ex As Exception
        End Try
        If Directory.Exists(BackupDirectory1) Then
            BackupDirectoryOk = True
        Else
            BackupDirectoryOk = False
        End If
        If BackupDirectoryOk Then
            BackupDirectory = BackupDirectory1
        Else
            ' Unlike the first choice, creating the fallback folder is not guarded. A failure here
            ' throws, and when called from BackupDatabase it lands in that method's error message.
            BackupDirectory = System.Windows.Forms.Application.StartupPath & "\GalsaRo Database Backup"
            If Not Directory.Exists(BackupDirectory) Then
                Directory.CreateDirectory(BackupDirectory)
            End If
        End If
        Return BackupDirectory
    End Function

    ''' <summary>
    ''' A later call can poll this while BackupDatabase runs. The value lies between 0 and 100 and
    ''' keeps its last value after the backup ends.
    ''' </summary>
    Function DatabaseBackupProgress() As Integer Implements ISmartIMSClientSocketService.DatabaseBackupProgress
        Return FDatabaseBackupProgress
    End Function

    ''' <summary>
    ''' Returns every configured connection definition name. Any of them is valid for BackupDatabase
    ''' and GetConnectionString.
    ''' </summary>
    Public Overridable Function GetConnectionNames() As String() Implements ISmartIMSClientSocketService.GetConnectionNames
        Return Engine.ConnectionManager.ConnectionDefinitions.GetNames()
    End Function

    Public Overridable Function GetDefaultConnectionName() As String Implements ISmartIMSClientSocketService.GetDefaultConnectionName
        Dim conDefs As ConnectionDefinitionCollection = Engine.ConnectionManager.ConnectionDefinitions
        ' Returns the empty string when no default connection is configured, rather than Nothing.
        If conDefs.DefaultItem IsNot Nothing Then
            Return DirectCast(conDefs.DefaultItem, RemObjects.Common.Collections.NamedObject).Name
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Returns the empty string for an unknown name, using the same lookup that BackupDatabase
    ''' relies on.
    ''' </summary>
    Public Function GetConnectionString(ConnectionName As String) As String Implements ISmartIMSClientSocketService.GetConnectionString
        Dim ConnectionString As String = String.Empty
        Dim conDefs As ConnectionDefinitionCollection = Engine.ConnectionManager.ConnectionDefinitions
        Dim conDef As ConnectionDefinition = conDefs.FindItem(ConnectionName)
        If Not (conDef Is Nothing) Then
            ConnectionString = conDef.ConnectionString
        End If
        Return ConnectionString
    End Function

    ''' <summary>
    ''' Lets SetCheckedState call itself again through Control.Invoke on the sync control's UI
    ''' thread.
    ''' </summary>
    Public Delegate Sub SetCheckedStateCallBack(ByVal paramIsChecked As Boolean, ByVal paramSyncControl As SmartSyncControlBase)
    ''' <summary>
    ''' Sets the auto-run checkbox of one sync control on its UI thread. When called from a service
    ''' thread, it re-enters itself through a blocking Invoke, so the value has been set by the time
    ''' it returns.
    ''' </summary>
    Private Sub SetCheckedState(ByVal paramIsChecked As Boolean, ByVal paramSyncControl As SmartSyncControlBase)
        If paramSyncControl.chkSyncAutoRunEnabled.InvokeRequired Then
            Dim d As New SetCheckedStateCallBack(AddressOf SetCheckedState)
            paramSyncControl.Invoke(d, New Object() {paramIsChecked, paramSyncControl})
        Else
            paramSyncControl.chkSyncAutoRunEnabled.Checked = paramIsChecked
        End If
    End Sub

    Public Delegate Sub SetValueIntegerCallBack(ByVal paramInteger As Integer, ByVal paramSyncControl As SmartSyncControlBase)
    ''' <summary>
    ''' Writes the auto-run minute value into the sync control's text editor on its UI thread, using
    ''' the same re-entry through Invoke as SetCheckedState.
    ''' </summary>
    Private Sub SetValueInteger(ByVal paramValue As Integer, ByVal paramSyncControl As SmartSyncControlBase)
        If paramSyncControl.txtSyncAutoRunInMinute.InvokeRequired Then
            Dim d As New SetValueIntegerCallBack(AddressOf SetValueInteger)
            paramSyncControl.Invoke(d, New Object() {paramValue, paramSyncControl})
        Else
            paramSyncControl.txtSyncAutoRunInMinute.EditValue = paramValue
        End If
    End Sub
    Public Delegate Sub SetButtonClickCallBack(ByVal paramButton As DevExpress.XtraEditors.SimpleButton)
    ''' <summary>
    ''' Clicks a button on its UI thread. PerformClick raises the button's Click event as a user
    ''' click would, and because Invoke blocks, the remote call waits until the click handler has
    ''' finished.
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
    ''' Turns auto-run on or off for one sync task on the open form named "cli40040DownloadUpload".
    ''' It does nothing when that form is missing or its IsFormOpened flag is false. Task names that
    ''' map to no Case below, such as CashSales, Member, POSUpdate and POSTerminalShift, are ignored
    ''' without error.
    ''' </summary>
    Public Sub SetSyncIsEnabledAutoRun(paramAcClientSocketSyncID As String, paramIsEnabledAutoRun As Boolean) Implements ISmartIMSClientSocketService.SetSyncIsEnabledAutoRun

        For Each form As DevExpress.XtraEditors.XtraForm In My.Application.OpenForms
            If form.Name = "cli40040DownloadUpload" Then
                Dim _cli40040Freq As cli40040DownloadUpload = form
                ' The Exit Sub here, and the one after the Select, mean that only the first form
                ' with this name is ever handled.
                If Not _cli40040Freq.IsFormOpened Then
                    Exit Sub
                End If
                ' The incoming name is mapped to a SystemSyncTask value, and each Case pairs that
                ' task with its sync control on the form.
                Select Case SmartSync.GetSyncTaskByName(paramAcClientSocketSyncID)
                    Case SmartSync.SystemSyncTask.AcTax
                        ' The checkbox is set on the UI thread first. The control's update method
                        ' on the next line then runs on the calling service thread and reads the
                        ' state that was just set.
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90410SyncAcTax)
                        _cli40040Freq.myCli90410SyncAcTax.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.CashCount
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90150SyncCashCount)
                        _cli40040Freq.myCli90150SyncCashCount.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.CashInOut
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90160SyncCashInOut)
                        _cli40040Freq.myCli90160SyncCashInOut.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.ClientSocketScript
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90210SyncClientSocketScript)
                        _cli40040Freq.myCli90210SyncClientSocketScript.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.ConfirmSales
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90190SyncConfirmSales)
                        _cli40040Freq.myCli90190SyncConfirmSales.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.INCardSetting
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90240SyncINCardSetting)
                        _cli40040Freq.myCli90240SyncINCardSetting.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.MIFARESetting
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90250SyncMIFARESetting)
                        _cli40040Freq.myCli90250SyncMIFARESetting.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSCashCountType
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90030SyncCashCountType)
                        _cli40040Freq.myCli90030SyncCashCountType.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSConfiguration
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90220SyncPOSConfiguration)
                        _cli40040Freq.myCli90220SyncPOSConfiguration.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSDiscountReason
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90040SyncDiscountReason)
                        _cli40040Freq.myCli90040SyncDiscountReason.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSDiscountType
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90010SyncDiscountType)
                        _cli40040Freq.myCli90010SyncDiscountType.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSGHLCardType
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90180SyncGHLCardType)
                        _cli40040Freq.myCli90180SyncGHLCardType.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSMenu
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90060SyncPOSMenu)
                        _cli40040Freq.myCli90060SyncPOSMenu.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSModifier
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90080SyncPOSModifier)
                        _cli40040Freq.myCli90080SyncPOSModifier.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSNews
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90050SyncDRATAZONews)
                        _cli40040Freq.myCli90050SyncDRATAZONews.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.Promotion
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90090SyncPromotion)
                        _cli40040Freq.myCli90090SyncPromotion.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.Salesman
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90230SyncSalesman)
                        _cli40040Freq.myCli90230SyncSalesman.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.StaffMeal
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90170SyncStaffMeal)
                        _cli40040Freq.myCli90170SyncStaffMeal.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.Stock
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90070SyncStock)
                        _cli40040Freq.myCli90070SyncStock.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.StockImage
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90120SyncStockImage)
                        _cli40040Freq.myCli90120SyncStockImage.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.TimeAttendance
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90130SyncTimeAttendance)
                        _cli40040Freq.myCli90130SyncTimeAttendance.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.Voucher
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90200SyncVoucher)
                        _cli40040Freq.myCli90200SyncVoucher.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.Shoppe2GoStore
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90260SyncShoppe2GoStore)
                        _cli40040Freq.myCli90260SyncShoppe2GoStore.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSSetting
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90280SyncPOSSetting)
                        _cli40040Freq.myCli90280SyncPOSSetting.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSReportFormat
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90290SyncPOSReportFormat)
                        _cli40040Freq.myCli90290SyncPOSReportFormat.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.Survey
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90300SyncSurvey)
                        _cli40040Freq.myCli90300SyncSurvey.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.Referral
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90310SyncReferral)
                        _cli40040Freq.myCli90310SyncReferral.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.Lalamove
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90330SyncLalamove)
                        _cli40040Freq.myCli90330SyncLalamove.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.RazerEWallet
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90340SyncRazerEWallet)
                        _cli40040Freq.myCli90340SyncRazerEWallet.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.RazerInvoice
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90350SyncRazerInvoice)
                        _cli40040Freq.myCli90350SyncRazerInvoice.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.RazerRMS
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90360SyncRazerRMS)
                        _cli40040Freq.myCli90360SyncRazerRMS.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSReceiptEmail
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90370SyncPOSReceiptEmail)
                        _cli40040Freq.myCli90370SyncPOSReceiptEmail.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSLogCreditCard
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90380SyncPOSLogCreditCard)
                        _cli40040Freq.myCli90380SyncPOSLogCreditCard.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.POSLogRazerRMS
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90390SyncPOSLogRazerRMS)
                        _cli40040Freq.myCli90390SyncPOSLogRazerRMS.UpdateSynchronizeSettingsTriggerByCheckBox()
                    Case SmartSync.SystemSyncTask.INCardCouponBatch
                        SetCheckedState(paramIsEnabledAutoRun, _cli40040Freq.myCli90400SyncINCardCouponBatch)
                        _cli40040Freq.myCli90400SyncINCardCouponBatch.UpdateSynchronizeSettingsTriggerByCheckBox()

                End Select
                ' The method stops after handling the first matching form, even when the task
                ' matched no Case.
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the auto-run interval in minutes for one sync task on the open "cli40040DownloadUpload"
    ''' form, then asks that task's control to apply its settings. The guards, the name mapping and
    ''' the set of handled tasks match SetSyncIsEnabledAutoRun. No range check is made on the minute
    ''' value here.
    ''' </summary>
    Public Sub SetSyncAutoRunMinute(paramAcClientSocketSyncID As String, paramAutoRunMinute As Integer) Implements ISmartIMSClientSocketService.SetSyncAutoRunMinute
        For Each form As DevExpress.XtraEditors.XtraForm In My.Application.OpenForms
            If form.Name = "cli40040DownloadUpload" Then
                Dim _cli40040Freq As cli40040DownloadUpload = form

                If Not _cli40040Freq.IsFormOpened Then
                    Exit Sub
                End If
                Select Case SmartSync.GetSyncTaskByName(paramAcClientSocketSyncID)
                    Case SmartSync.SystemSyncTask.AcTax
                        ' This method calls UpdateSynchronizeSettings, not the checkbox-triggered
                        ' variant, because the change came from the minute value rather than from
                        ' the checkbox. As with the checkbox, the call runs on the service thread
                        ' after the value is set through Invoke.
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90410SyncAcTax)
                        _cli40040Freq.myCli90410SyncAcTax.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.CashCount
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90150SyncCashCount)
                        _cli40040Freq.myCli90150SyncCashCount.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.CashInOut
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90160SyncCashInOut)
                        _cli40040Freq.myCli90160SyncCashInOut.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.ClientSocketScript
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90210SyncClientSocketScript)
                        _cli40040Freq.myCli90210SyncClientSocketScript.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.ConfirmSales
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90190SyncConfirmSales)
                        _cli40040Freq.myCli90190SyncConfirmSales.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.INCardSetting
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90240SyncINCardSetting)
                        _cli40040Freq.myCli90240SyncINCardSetting.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.MIFARESetting
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90250SyncMIFARESetting)
                        _cli40040Freq.myCli90250SyncMIFARESetting.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSCashCountType
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90030SyncCashCountType)
                        _cli40040Freq.myCli90030SyncCashCountType.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSConfiguration
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90220SyncPOSConfiguration)
                        _cli40040Freq.myCli90220SyncPOSConfiguration.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSDiscountReason
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90040SyncDiscountReason)
                        _cli40040Freq.myCli90040SyncDiscountReason.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSDiscountType
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90010SyncDiscountType)
                        _cli40040Freq.myCli90010SyncDiscountType.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSGHLCardType
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90180SyncGHLCardType)
                        _cli40040Freq.myCli90180SyncGHLCardType.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSMenu
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90060SyncPOSMenu)
                        _cli40040Freq.myCli90060SyncPOSMenu.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSModifier
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90080SyncPOSModifier)
                        _cli40040Freq.myCli90080SyncPOSModifier.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSNews
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90050SyncDRATAZONews)
                        _cli40040Freq.myCli90050SyncDRATAZONews.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.Promotion
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90090SyncPromotion)
                        _cli40040Freq.myCli90090SyncPromotion.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.Salesman
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90230SyncSalesman)
                        _cli40040Freq.myCli90230SyncSalesman.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.StaffMeal
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90170SyncStaffMeal)
                        _cli40040Freq.myCli90170SyncStaffMeal.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.Stock
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90070SyncStock)
                        _cli40040Freq.myCli90070SyncStock.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.StockImage
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90120SyncStockImage)
                        _cli40040Freq.myCli90120SyncStockImage.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.TimeAttendance
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90130SyncTimeAttendance)
                        _cli40040Freq.myCli90130SyncTimeAttendance.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.Voucher
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90200SyncVoucher)
                        _cli40040Freq.myCli90200SyncVoucher.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.Shoppe2GoStore
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90260SyncShoppe2GoStore)
                        _cli40040Freq.myCli90260SyncShoppe2GoStore.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSSetting
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90280SyncPOSSetting)
                        _cli40040Freq.myCli90280SyncPOSSetting.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSReportFormat
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90290SyncPOSReportFormat)
                        _cli40040Freq.myCli90290SyncPOSReportFormat.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.Survey
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90300SyncSurvey)
                        _cli40040Freq.myCli90300SyncSurvey.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.Referral
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90310SyncReferral)
                        _cli40040Freq.myCli90310SyncReferral.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.Lalamove
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90330SyncLalamove)
                        _cli40040Freq.myCli90330SyncLalamove.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.RazerEWallet
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90340SyncRazerEWallet)
                        _cli40040Freq.myCli90340SyncRazerEWallet.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.RazerInvoice
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90350SyncRazerInvoice)
                        _cli40040Freq.myCli90350SyncRazerInvoice.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.RazerRMS
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90360SyncRazerRMS)
                        _cli40040Freq.myCli90360SyncRazerRMS.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSReceiptEmail
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90370SyncPOSReceiptEmail)
                        _cli40040Freq.myCli90370SyncPOSReceiptEmail.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSLogCreditCard
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90380SyncPOSLogCreditCard)
                        _cli40040Freq.myCli90380SyncPOSLogCreditCard.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.POSLogRazerRMS
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90390SyncPOSLogRazerRMS)
                        _cli40040Freq.myCli90390SyncPOSLogRazerRMS.UpdateSynchronizeSettings()
                    Case SmartSync.SystemSyncTask.INCardCouponBatch
                        SetValueInteger(paramAutoRunMinute, _cli40040Freq.myCli90400SyncINCardCouponBatch)
                        _cli40040Freq.myCli90400SyncINCardCouponBatch.UpdateSynchronizeSettings()

                End Select
                ' Only the first matching form is handled, whether or not the task matched a Case.
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starts a sync action remotely by clicking the matching button on the open
    ''' "cli40040DownloadUpload" form, as a user would. It covers more tasks than the two setter
    ''' methods, including CashSales, Member, POSUpdate and POSTerminalShift. A name that maps to no
    ''' Case does nothing.
    ''' </summary>
    Public Sub SetSyncPerformAction(paramAcClientSocketSyncID As String, paramAction As String) Implements ISmartIMSClientSocketService.SetSyncPerformAction
        For Each form As DevExpress.XtraEditors.XtraForm In My.Application.OpenForms
            If form.Name = "cli40040DownloadUpload" Then
                Dim _cli40040Freq As cli40040DownloadUpload = form

                If Not _cli40040Freq.IsFormOpened Then
                    Exit Sub
                End If

                Dim syncTask As SmartSync.SystemSyncTask = SmartSync.GetSyncTaskByName(paramAcClientSocketSyncID)
                ' The comparison is exact and case-sensitive, so any other text, including
                ' "download all", takes the non-Download-All branch. A paramAction of Nothing
                ' throws here.
                Dim isDownloadAll As Boolean = paramAction.Equals("Download All")
                Select Case syncTask
                    Case SmartSync.SystemSyncTask.AcTax
                        ' For tasks with both kinds of button, "Download All" clicks
                        ' btnDownloadAll and anything else clicks btnUpdate.
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90410SyncAcTax.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90410SyncAcTax.btnUpdate)
                        End If

                    ' Tasks that only send data always click btnUpload and ignore paramAction.
                    Case SmartSync.SystemSyncTask.CashCount
                        SetButtonClick(_cli40040Freq.myCli90150SyncCashCount.btnUpload)
                    Case SmartSync.SystemSyncTask.CashInOut
                        SetButtonClick(_cli40040Freq.myCli90160SyncCashInOut.btnUpload)
                    Case SmartSync.SystemSyncTask.CashSales
                        SetButtonClick(_cli40040Freq.myCli90140SyncCashSales.btnUpload)
                    Case SmartSync.SystemSyncTask.ClientSocketScript
                        SetButtonClick(_cli40040Freq.myCli90210SyncClientSocketScript.btnDownloadAll)
                    Case SmartSync.SystemSyncTask.ConfirmSales
                        SetButtonClick(_cli40040Freq.myCli90190SyncConfirmSales.btnUpload)
                    Case SmartSync.SystemSyncTask.INCardSetting
                        ' Tasks with a single synchronize button click btnSynchronize whatever
                        ' paramAction holds.
                        SetButtonClick(_cli40040Freq.myCli90240SyncINCardSetting.btnSynchronize)
                    Case SmartSync.SystemSyncTask.Member
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90110SyncMember.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90110SyncMember.btnUpdate)
                        End If

                    Case SmartSync.SystemSyncTask.MIFARESetting
                        SetButtonClick(_cli40040Freq.myCli90250SyncMIFARESetting.btnSynchronize)
                    Case SmartSync.SystemSyncTask.POSCashCountType
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90030SyncCashCountType.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90030SyncCashCountType.btnUpdate)
                        End If

                    Case SmartSync.SystemSyncTask.POSConfiguration
                        SetButtonClick(_cli40040Freq.myCli90220SyncPOSConfiguration.btnUpload)

                    Case SmartSync.SystemSyncTask.POSDiscountReason
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90040SyncDiscountReason.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90040SyncDiscountReason.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.POSDiscountType
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90010SyncDiscountType.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90010SyncDiscountType.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.POSGHLCardType
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90180SyncGHLCardType.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90180SyncGHLCardType.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.POSMenu
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90060SyncPOSMenu.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90060SyncPOSMenu.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.POSModifier
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90080SyncPOSModifier.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90080SyncPOSModifier.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.POSNews
                        SetButtonClick(_cli40040Freq.myCli90050SyncDRATAZONews.btnSynchronize)
                    Case SmartSync.SystemSyncTask.Promotion
                        SetButtonClick(_cli40040Freq.myCli90090SyncPromotion.btnUpload)
                    Case SmartSync.SystemSyncTask.Salesman
                        SetButtonClick(_cli40040Freq.myCli90230SyncSalesman.btnUpload)
                    Case SmartSync.SystemSyncTask.StaffMeal
                        SetButtonClick(_cli40040Freq.myCli90170SyncStaffMeal.btnUpload)
                    Case SmartSync.SystemSyncTask.Stock
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90070SyncStock.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90070SyncStock.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.StockImage
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90120SyncStockImage.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90120SyncStockImage.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.TimeAttendance
                        SetButtonClick(_cli40040Freq.myCli90130SyncTimeAttendance.btnUpload)
                    Case SmartSync.SystemSyncTask.Voucher
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90200SyncVoucher.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90200SyncVoucher.btnUpdate)
                        End If
                    ' For this task both branches click btnSynchronize, so paramAction makes no
                    ' difference.
                    Case SmartSync.SystemSyncTask.Shoppe2GoStore
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90260SyncShoppe2GoStore.btnSynchronize)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90260SyncShoppe2GoStore.btnSynchronize)
                        End If
                    ' Both branches click btnDownloadAll, so this task always runs its full
                    ' download.
                    Case SmartSync.SystemSyncTask.POSUpdate
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90270SyncPOSUpdate.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90270SyncPOSUpdate.btnDownloadAll)
                        End If
                    Case SmartSync.SystemSyncTask.POSSetting
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90280SyncPOSSetting.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90280SyncPOSSetting.btnUpdate)
                        End If
                    ' Both branches click btnDownloadAll here as well, so paramAction has no
                    ' effect on this task.
                    Case SmartSync.SystemSyncTask.POSReportFormat
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90290SyncPOSReportFormat.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90290SyncPOSReportFormat.btnDownloadAll)
                        End If
                    Case SmartSync.SystemSyncTask.Survey
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90300SyncSurvey.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90300SyncSurvey.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.Referral
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90310SyncReferral.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90310SyncReferral.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.Lalamove
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90330SyncLalamove.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90330SyncLalamove.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.RazerEWallet
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90340SyncRazerEWallet.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90340SyncRazerEWallet.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.RazerInvoice
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90350SyncRazerInvoice.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90350SyncRazerInvoice.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.RazerRMS
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90360SyncRazerRMS.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90360SyncRazerRMS.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.POSReceiptEmail
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90370SyncPOSReceiptEmail.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90370SyncPOSReceiptEmail.btnUpdate)
                        End If
                    Case SmartSync.SystemSyncTask.POSLogCreditCard
                        SetButtonClick(_cli40040Freq.myCli90380SyncPOSLogCreditCard.btnUpload)
                    Case SmartSync.SystemSyncTask.POSLogRazerRMS
                        SetButtonClick(_cli40040Freq.myCli90390SyncPOSLogRazerRMS.btnUpload)
                    Case SmartSync.SystemSyncTask.INCardCouponBatch
                        If isDownloadAll Then
                            SetButtonClick(_cli40040Freq.myCli90400SyncINCardCouponBatch.btnDownloadAll)
                        Else
                            SetButtonClick(_cli40040Freq.myCli90400SyncINCardCouponBatch.btnUpdate)
                        End If
                    ' This task appears only in this method, so it can be started remotely but has
                    ' no remote auto-run setting.
                    Case SmartSync.SystemSyncTask.POSTerminalShift
                        SetButtonClick(_cli40040Freq.myCli90420SyncPOSTerminalShift.btnUpload)
                End Select
                ' As in the other two methods, only the first form with this name is acted on.
                Exit Sub
            End If
        Next
    End Sub

End Class
End Namespace
