' Synchronizes voucher data from the server into the local database. SynchronizeData first upserts
' every master row. It then either replaces all detail rows in bulk or upserts only the details
' changed since the last sync. In the bulk case the server compresses a query to a zip, and the
' client downloads it, extracts the XML, bulk-copies it into a staging table and swaps it into
' AcVoucherD in one transaction. Finally, local masters the server no longer returns are deleted.
' A separate chunked path downloads the same zip as parallel thread-pool parts, writing each at
' its offset in one shared stream and closing it when a shared counter reaches zero.
Imports System.Threading
Imports System.IO
Imports Atp.Ftp
Imports ComponentSoft.Compression
Imports SmartIMSClientSocket.SmartIMSClientSocketLibrary
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports SmartAccLibrary

Public Class SyncVoucher
    Inherits SmartSync
    ''' <summary>
    ''' GUID-based name for the server-side export, reused as the local .zip and .xml file names so
    ''' repeated runs do not collide. SynchronizeData assigns a fresh one before each export.
    ''' </summary>
    Dim FTargetDownloadFileID As String = "Voucher-" & Guid.NewGuid.ToString
    ''' <summary>
    ''' Application folder plus Download\. The trailing backslash lets file names be appended
    ''' directly.
    ''' </summary>
    Dim FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\" & "Download\"
    Dim FMyUI As cli90120SyncStockImage

    ''' <summary>
    ''' DownloadAll chooses the path in SynchronizeData. True replaces all detail rows via bulk
    ''' copy; False upserts only details edited since the last recorded sync.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Parses a size text with an optional B, K or M suffix into bytes. "64K" gets multiplier 1024,
    ''' loses its last character to become "64", and returns 64 * 1024 = 65536. A bare number is
    ''' taken as bytes, and empty text throws.
    ''' </summary>
    ReadOnly Property ChunkSize As Integer
        Get
            Dim FChunkSize As String = "64K"
            If FChunkSize.Trim.Length = 0 Then Throw New Exception("Chunk size should be specified.")
            Dim vMultiplyValue As Integer = 1
            If FChunkSize.EndsWith("K") Then vMultiplyValue = 1024
            If FChunkSize.EndsWith("M") Then vMultiplyValue = 1024 * 1024
            Dim CheckChar As String = FChunkSize.Substring(FChunkSize.Length - 1)
            If CheckChar = "B" OrElse CheckChar = "K" OrElse CheckChar = "M" Then FChunkSize = FChunkSize.Remove(FChunkSize.Length - 1)
            Return Convert.ToInt32(FChunkSize) * vMultiplyValue
        End Get
    End Property

    ''' <summary>
    ''' Number of ChunkSize parts needed for the exported zip, counting a partial last part; for
    ''' example, 131072 bytes / 65536 gives 2 with no remainder, so 2. Reading it has side effects:
    ''' it sets the progress bar maximum and the shared AsyncOpsCount. It returns 0 when the server
    ''' lists no such file.
    ''' </summary>
    ReadOnly Property ChunkCount As Integer
        Get
            Dim vFile As TFileInfo = Me(FTargetDownloadFileID & ".zip")
            If vFile Is Nothing Then
                Return 0
            Else
                Dim vChunkCount As Integer = CType(vFile.Size / ChunkSize, Integer)
                If vFile.Size Mod ChunkSize <> 0 Then vChunkCount += 1
                Me.FMyUI.pbarMaster.Properties.Maximum = vChunkCount
                AsyncOpsCount = vChunkCount
                Return vChunkCount
            End If
        End Get
    End Property
    ''' <summary>
    ''' Looks up sFileName in the server file list and builds a list item for it. Exceptions are
    ''' reported in a message box rather than thrown.
    ''' </summary>
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)
        Try
            Dim vSels As TFileInfo()
            vSels = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList
            For Each vFile In vSels
                If vFile.FileName = sFileName Then
                    Dim vItem As ListViewItem
                    Dim field0, field1, field2 As String
                    field0 = vFile.FileName
                    field1 = vFile.Size.ToString
                    field2 = vFile.TypeName
                    vItem = New ListViewItem(New String() {field0, field1, field2})
                    vItem.Tag = vFile
                    Exit For
                End If
            Next
        Catch Ex As Exception
            MessageBox.Show("The following exception occured:" & vbLf & vbLf & Ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Default indexer, so Me(name) fetches the server file list and returns the TFileInfo whose
    ''' FileName matches exactly, taken back from the list item's Tag. It returns Nothing when no
    ''' file matches or the list call fails; the failure is shown in a message box, not thrown.
    ''' </summary>
    Default ReadOnly Property SelectedFile(ByVal sFileName As String) As TFileInfo
        Get
            Dim vItem As ListViewItem = Nothing
            Try
                Dim vSels As TFileInfo()
                vSels = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
                For Each vFile In vSels
                    If vFile.FileName = sFileName Then
                        Dim field0, field1, field2 As String
                        field0 = vFile.FileName
                        field1 = vFile.Size.ToString
                        field2 = vFile.TypeName
                        vItem = New ListViewItem(New String() {field0, field1, field2})
                        vItem.Tag = vFile
                        Exit For
                    End If
                Next
            Catch Ex As Exception
                MessageBox.Show("The following exception occured:" & vbLf & vbLf & Ex.Message)
            End Try
            If vItem Is Nothing Then
                Return Nothing
            Else
                Return vItem.Tag
            End If
        End Get
    End Property

    ''' <summary>
    ''' Runs on the UI thread through Invoke. Only part-done calls advance the master progress bar,
    ''' one step per finished chunk.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
        If aIsPartJobDone Then
            Me.FMyUI.pbarMaster.Position += 1
        End If
    End Sub
    ''' <summary>
    ''' Thread-pool worker for one chunk. It fetches part ChunkNo from the server, writes it at its
    ''' offset in the shared output stream, and decrements the shared counter whether or not the
    ''' download succeeded, so a failed chunk still lets the run finish.
    ''' </summary>
    Private Sub DownloadFilePart(aState As Object)
        Dim vPartStream As RemObjects.SDK.Types.Binary
        Dim vState As DownloadThreadState = aState
        vPartStream = Nothing
        Dim vStartTime As Date = DateTime.Now
        Dim vMsg As String = $"{vStartTime.ToString("HH:mm:ss:ffff")}: Downloading chunk#{vState.ChunkNo} has been started..."
        Me.FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {vMsg, False, False}) 'Sharing Form Control to thread main form
        Try
        vPartStream = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFilePart(vState.FileName, vState.ChunkNo, vState.ChunkSize)
        Dim FBuffer() As Byte
        ' The buffer is sized to the returned part, so a shorter final chunk writes only its real
        ' bytes.
        ReDim FBuffer(vPartStream.Length - 1)
        vPartStream.Read(FBuffer, FBuffer.Length)
        ' Seek and write must stay together under the lock because all workers share one
        ' FileStream position. Chunk numbers are 1-based: chunk 1 goes to offset 0, and chunk 3
        ' with 65536-byte chunks goes to 131072.
        SyncLock MyLock
            vState.FileStream.Position = vState.ChunkSize * (vState.ChunkNo - 1)
            vState.FileStream.Write(FBuffer, 0, FBuffer.Length)
        End SyncLock
        Dim vEndTime As Date = DateTime.Now
        Dim vDiffTime As TimeSpan = vEndTime - vStartTime
        vMsg = $"{vEndTime.ToString("HH:mm:ss:ffff")}: Chunk #{vState.ChunkNo} was downloaded successfully, download takes {CLng(vDiffTime.TotalMilliseconds).ToString} ms."
        Me.FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {vMsg, True, False}) 'Sharing Form Control to thread main form
        Catch ex As Exception
            ' A failure is logged as not done, so the progress bar does not advance for that
            ' chunk.
            Me.FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {$"Chunk #{vState.ChunkNo} failed: {ex.Message}", False, False})
        End Try
        ' The worker that takes the counter to zero is the last one, so only it signals completion
        ' and flushes and closes the stream the others wrote to.
        If Interlocked.Decrement(AsyncOpsCount) <= 0 Then
            AsyncOpsAreDoneEvent.Set()
            vState.FileStream.Flush()
            vState.FileStream.Close()
            Me.FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {"Done.", False, True}) 'Sharing Form Control to thread main form
        End If
    End Sub

    ''' <summary>
    ''' Creates the Download folder and output file, then queues one worker per chunk, each carrying
    ''' the shared stream, the chunk size and its 1-based chunk number. It does nothing when the
    ''' server lists no zip under the current file ID.
    ''' </summary>
    Private Sub StartDownloadFile()
        Dim vFile As TFileInfo = Me($"{FTargetDownloadFileID}.zip")
        If Not (vFile Is Nothing) Then
            Dim vFilename As String = $"{vFile.FileName}"
            Dim vDestinationPath As String = $"{My.Application.Info.DirectoryPath}\Download"
            If Not Directory.Exists(vDestinationPath) Then
                Directory.CreateDirectory(vDestinationPath)
            End If
            Dim vStream As New System.IO.FileStream($"{vDestinationPath}\{vFilename}", IO.FileMode.Create, IO.FileAccess.Write)
            ' Caps the pool at 10 worker threads and 512 completion-port threads, limiting how
            ' many chunks download at once.
            ThreadPool.SetMaxThreads(10, 512)
            ' The counter is reset before any chunk is queued. With no chunks no worker closes
            ' the stream, so it is closed here.
            Dim vChunkCount As Integer = ChunkCount
            If vChunkCount = 0 Then vStream.Close()
            For i As Integer = 1 To vChunkCount
                Dim vState As New DownloadThreadState(String.Empty, vFilename, vDestinationPath, vStream, ChunkSize, i)
                ThreadPool.QueueUserWorkItem(AddressOf DownloadFilePart, vState)
            Next
        End If
    End Sub
    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
    ''' <summary>
    ''' Shared across all SyncVoucher instances: the lock guarding the output stream, the count of
    ''' chunks still pending, and the event set when that count reaches zero.
    ''' </summary>
    Private Shared MyLock As New Object
    Private Shared AsyncOpsCount As Integer = 0
    Private Shared AsyncOpsAreDoneEvent As New AutoResetEvent(False)

    ''' <summary>
    ''' Runs the voucher sync on the caller's thread, pumping messages with Application.DoEvents
    ''' between steps. Errors from each step are appended to eRscMaster rather than thrown. Later
    ''' steps check it: the AcVoucherD swap and the deletion pass run only while it is still empty.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"Voucher Download ({SyncProcessBatchID})", "", "")
        Dim _SmartCommand As SmartCommand
        _SmartCommand = New SmartCommand(String.Empty)
        _SmartCommand.SQL = "Exec pfSyncAcVoucherMSelect "
        Dim vDataTable As DataTable
        Dim vDataTableClient As DataTable
        ' Server master rows. The same table is kept as vDataTableClient and later decides which
        ' local masters still exist on the server.
        vDataTable = _SmartCommand.ExecuteDataTable(eRscMaster)
        vDataTableClient = vDataTable
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, vDataTable.Rows.Count)
        For Each vDataRow As DataRow In vDataTable.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcVoucherMAddNewUpdateExists"
            ' Each master row is upserted through its own stored-procedure call. A failed row adds
            ' its error text and the loop moves on.
            Using (cmd)
                cmd.Parameters.Add("@AcVoucherMID", SqlDbType.NVarChar).Value = vDataRow("AcVoucherMID")
                cmd.Parameters.Add("@AcVoucherMDocNo", SqlDbType.NVarChar).Value = vDataRow("AcVoucherMDocNo")
                cmd.Parameters.Add("@DocumentDate", SqlDbType.DateTime).Value = vDataRow("DocumentDate")
                cmd.Parameters.Add("@Remark1", SqlDbType.NVarChar).Value = vDataRow("Remark1")
                cmd.Parameters.Add("@EffectiveFromDate", SqlDbType.DateTime).Value = vDataRow("EffectiveFromDate")
                cmd.Parameters.Add("@EffectiveToDate", SqlDbType.DateTime).Value = vDataRow("EffectiveToDate")
                cmd.Parameters.Add("@VoucherType", SqlDbType.NVarChar).Value = vDataRow("VoucherType")
                cmd.Parameters.Add("@DiscountPercent", SqlDbType.Decimal).Value = vDataRow("DiscountPercent")
                cmd.Parameters.Add("@DiscountAmount", SqlDbType.Decimal).Value = vDataRow("DiscountAmount")
                cmd.Parameters.Add("@IsVoucherReusable", SqlDbType.NVarChar).Value = vDataRow("IsVoucherReusable")
                cmd.Parameters.Add("@MinimumBillAmount", SqlDbType.Decimal).Value = vDataRow("MinimumBillAmount")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = vDataRow("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = vDataRow("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = vDataRow("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = vDataRow("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = vDataRow("Stamp")
                ' Versions are compared as strings. The extra parameter is added only when both
                ' the POS and the module versions reach the named release; otherwise the procedure
                ' is called without it.
                If (SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000") Then
                    cmd.Parameters.Add("@IsCalculateOtherBalance", SqlDbType.NVarChar).Value = vDataRow("IsCalculateOtherBalance")
                End If
                If (SmartUpdaterInfo.Instance.POSVersion >= "2025.3 Build 0000") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000") Then
                    cmd.Parameters.Add("@IsApplyDetailDiscount", SqlDbType.NVarChar).Value = vDataRow("IsApplyDetailDiscount").ToString
                End If
                Dim eRsc As New SmartAccErrMsgList
                eRsc = New SmartAccErrMsgList
                ' .Result blocks this thread until the asynchronous call completes.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If
            End Using
        Next

        ' Chooses the detail query. A fresh run takes everything. Otherwise it takes details
        ' edited on or after the last sync date recorded for this client socket and the Voucher
        ' sync ID, falling back to everything when no sync date exists yet.
        If Me.FIsFreshDownloadAll = True Then
            _SmartCommand.SQL = "Exec pfSyncAcVoucherDSelect "
        Else
            Dim vDtLastSyncDate As DataTable
            Dim _SmartCommandGetSyncDate As SmartCommand = New SmartCommand($"SELECT TOP 1 SyncDate FROM AcClientSocketSyncAs WHERE AcClientSocketID=@AcClientSocketID#s AND AcClientSocketSyncID=@AcClientSocketSyncID#s")
            _SmartCommandGetSyncDate.SetParameter("AcClientSocketID", Me.AcClientSocketID)
            _SmartCommandGetSyncDate.SetParameter("AcClientSocketSyncID", SmartSyncControl.AcClientSocketSyncIDEnum.Voucher.ToString)
            vDtLastSyncDate = _SmartCommandGetSyncDate.ExecuteDataTable(eRscMaster)
            If vDtLastSyncDate IsNot Nothing AndAlso vDtLastSyncDate.Rows.Count > 0 Then
                Dim vSmartCommand As New SmartCommand("Select * From AcVoucherD Where EditDate>=@LastSyncDate#t")
                vSmartCommand.SetParameter("LastSyncDate", vDtLastSyncDate.Rows(0).Item(0).ToString)
                ' GenerateScript renders the parameterized query as SQL text, which replaces the
                ' procedure call in _SmartCommand.
                _SmartCommand.SQL = vSmartCommand.GenerateScript(vSmartCommand.SQL)
            Else
                _SmartCommand.SQL = "Exec pfSyncAcVoucherDSelect "
            End If
        End If

        ' Fresh path, in seven progress steps: export on the server, download the zip, recreate
        ' the staging table, extract, bulk copy, then swap the staging rows into AcVoucherD.
        If Me.FIsFreshDownloadAll = True Then

            SmartFileLogger.Instance.WriteToLog("Start (Download)", $"Voucher Download", "", "")

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)
            ' Bulk copy into the staging table over the local connection, with an 18000-second
            ' timeout for large detail sets.
            Dim FSQLBCPBarangH As New System.Data.SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            FSQLBCPBarangH.BulkCopyTimeout = 18000
            FSQLBCPBarangH.DestinationTableName = "iCenterAcVoucherD"
            Try

                'server to client main data
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Me.FTargetDownloadFileID = $"Voucher-{Guid.NewGuid.ToString}"
                ' The server runs the query and writes the result compressed under
                ' FTargetDownloadFileID. The connection string from the login service is rewritten
                ' from its MSSQL.NET?Server=, Database= and UserID= form to the Data Source,
                ' Initial Catalog and User ID keywords.
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(_SmartCommand.GenerateScript(_SmartCommand.SQL), Me.FTargetDownloadFileID,
                                                                               SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not Directory.Exists(FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(FTargetDownloadDirectory)
                End If
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The whole zip is fetched in one call. When nothing comes back, no local file is
                ' written.
                Dim vBinary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile($"{Me.FTargetDownloadFileID}.zip")
                If Not vBinary Is Nothing Then

                    Using vFs As New FileStream($"{FTargetDownloadDirectory}{Me.FTargetDownloadFileID}.zip", IO.FileMode.Create, IO.FileAccess.Write)
                        vBinary.SaveToStream(vFs)
                        vFs.Flush()
                        vFs.Close()
                    End Using
                End If
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The staging table is dropped and recreated before the bulk copy so it holds only
                ' this run's rows.
                SmartSQLClient.Instance.DropAndCreateTableAcVoucherD()
                Using vZip As New ComponentSoft.Compression.Zip($"{FTargetDownloadDirectory}{Me.FTargetDownloadFileID}.zip")
                    ' Extracts only *.xml entries, overwriting older files. The XML read next is
                    ' expected under the same file ID.
                    Dim vExtractAllOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.OverwriteOlder, ComponentSoft.IO.SymlinksResolveAction.SkipPromptFromFolder, True)
                    vZip.ExtractAll(FTargetDownloadDirectory, vExtractAllOptions)
                    vZip.Close()
                End Using
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using vDsClient As New DataSet()
                    vDsClient.ReadXml($"{FTargetDownloadDirectory}{Me.FTargetDownloadFileID}.xml")
                    Try
                        ' Only the first table of the XML data set is copied. A failure here is
                        ' recorded, which later stops the swap into AcVoucherD.
                        FSQLBCPBarangH.WriteToServer(vDsClient.Tables(0))
                    Catch ex As Exception
                        eRscMaster.Add(ex.ToString)
                    End Try
                End Using
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Replaces AcVoucherD from the staging table in one transaction. With XACT_ABORT
                ' ON, any error rolls the whole batch back, so AcVoucherD is not left truncated.
                Dim vSBuilder As New Text.StringBuilder
                vSBuilder.AppendLine("SET NOCOUNT ON")
                vSBuilder.AppendLine("SET XACT_ABORT ON")
                vSBuilder.AppendLine("BEGIN TRAN")
                vSBuilder.AppendLine("TRUNCATE Table AcVoucherD")
                vSBuilder.AppendLine("Insert Into AcVoucherD")
                vSBuilder.AppendLine("(AcVoucherDID,AcVoucherMID,VoucherNo,VoucherUsedCount,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                vSBuilder.AppendLine("Select AcVoucherDID,AcVoucherMID,VoucherNo,VoucherUsedCount,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                vSBuilder.AppendLine("From iCenterAcVoucherD")
                vSBuilder.AppendLine("COMMIT")
                Dim vSmartSQLClientCommand As New SmartSQLClientCommand(vSBuilder.ToString)
                Dim vErrMsg As New SmartAccErrMsgList
                ' Any error recorded so far, including from the master upserts, skips the swap and
                ' leaves AcVoucherD as it was.
                If eRscMaster.Count = 0 Then
                    vSmartSQLClientCommand.ExecuteNonQueryCommandAsync(vErrMsg)
                End If
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                If vErrMsg.Count > 0 Then
                    eRscMaster.Add(vErrMsg.Text)
                End If
            Catch ex As Exception
                eRscMaster.Add(ex.ToString)
            Finally
                FSQLBCPBarangH.Close()
                FSQLBCPBarangH = Nothing
                If File.Exists($"{FTargetDownloadDirectory}{Me.FTargetDownloadFileID}.zip") Then
                    File.Delete($"{FTargetDownloadDirectory}{Me.FTargetDownloadFileID}.zip")
                End If
                If File.Exists($"{FTargetDownloadDirectory}{Me.FTargetDownloadFileID}.xml") Then
                    File.Delete($"{FTargetDownloadDirectory}{Me.FTargetDownloadFileID}.xml")
                End If
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile($"{Me.FTargetDownloadFileID}.zip")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
        Else
            ' Incremental path: each selected detail row is upserted one by one through
            ' pfSyncAcVoucherDAddNewUpdateExists, collecting errors per row.
            Dim vDataTableS As DataTable = _SmartCommand.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, vDataTableS.Rows.Count)
            For Each vDataRow As DataRow In vDataTableS.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "pfSyncAcVoucherDAddNewUpdateExists"
                Using (cmd)
                    cmd.Parameters.Add("@AcVoucherDID", SqlDbType.NVarChar).Value = vDataRow("AcVoucherDID")
                    cmd.Parameters.Add("@AcVoucherMID", SqlDbType.NVarChar).Value = vDataRow("AcVoucherMID")
                    cmd.Parameters.Add("@VoucherNo", SqlDbType.NVarChar).Value = vDataRow("VoucherNo")
                    cmd.Parameters.Add("@VoucherUsedCount", SqlDbType.Int).Value = vDataRow("VoucherUsedCount")
                    cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = vDataRow("CreateBy")
                    cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = vDataRow("CreateDate")
                    cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = vDataRow("EditBy")
                    cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = vDataRow("EditDate")
                    cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = vDataRow("Stamp")
                    Dim eRsc As New SmartAccErrMsgList
                    eRsc = New SmartAccErrMsgList
                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                    If eRsc.Count > 0 Then
                        eRscMaster.Add(eRsc.Text)
                    End If
                End Using
            Next
        End If
        ' Deletion pass: reads the local master IDs and removes any the server no longer returned.
        ' It is skipped entirely if any error has been recorded.
        Dim _DataTable As DataTable
        Dim _SmartSQLClientCommandM As New SmartSQLClientCommand("Select AcVoucherMID From AcVoucherM")
        _DataTable = _SmartSQLClientCommandM.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            If _DataTable.Rows.Count > 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, _DataTable.Rows.Count)
                For Each vDataRow As DataRow In _DataTable.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Builds a DataTable.Select filter on AcVoucherMID to search the server master
                    ' rows. Example: with server rows A and B and local rows A, B and C, only C
                    ' finds no match and is deleted.
                    Dim _SmartCommandM As New SmartCommand($"AcVoucherMID=@AcVoucherMID#s")
                    _SmartCommandM.SetParameter("AcVoucherMID", vDataRow("AcVoucherMID").ToString)
                    Dim vSels() As DataRow
                    vSels = vDataTableClient.Select(_SmartCommandM.GenerateScript(_SmartCommandM.SQL))
                    If vSels.Length = 0 Then
                        ' Details are deleted before their master in one batch, so no detail rows
                        ' are left for a removed master.
                        Dim _SmartSQLClientCommandD As New SmartSQLClientCommand($"Delete From AcVoucherD Where AcVoucherMID=@AcVoucherMID#s ; Delete From AcVoucherM Where AcVoucherMID=@AcVoucherMID#s")
                        _SmartSQLClientCommandD.SetParameter("AcVoucherMID", vDataRow("AcVoucherMID").ToString)
                        Dim eRscD As New SmartAccErrMsgList
                        eRscD = SmartSQLClient.Instance.ExecuteNonQueryAsync(_SmartSQLClientCommandD.GenerateScript(_SmartSQLClientCommandD.SQL)).Result
                        If eRscD.Count > 0 Then
                            eRscMaster.Add(eRscD.Text)
                        End If
                    End If
                Next
            Else
                ' With no local masters, both tables are still emptied, clearing any details left
                ' without a master.
                Dim _SmartSQLClientCommandD As New SmartSQLClientCommand($"Delete AcVoucherD ; Delete AcVoucherM")
                Dim eRscD As New SmartAccErrMsgList
                eRscD = SmartSQLClient.Instance.ExecuteNonQueryAsync(_SmartSQLClientCommandD.GenerateScript(_SmartSQLClientCommandD.SQL)).Result
                If eRscD.Count > 0 Then
                    eRscMaster.Add(eRscD.Text)
                End If
            End If
        End If
        ' The end log entry carries the collected error text when any step failed.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"Voucher Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog($"End", $"Voucher Download ({SyncProcessBatchID})", "", "")
        End If

    End Sub
End Class
