' Copies voucher master and detail rows from the source side into the local client database,
' collecting every error in eRscMaster instead of throwing. SynchronizeData first passes each
' master row to a stored procedure. It then fills the detail table in one of two ways. The bulk
' way has the server compress a query result to a zip, downloads it, extracts the XML, bulk copies
' it into a staging table and then copies it into AcVoucherD. The row-by-row way handles only rows
' edited since the last recorded sync. Finally it deletes local masters that the source no longer
' lists. The chunked download helpers share a static lock and countdown so that worker threads can
' write parts of one file into a single stream, and ChunkCount must be read before any part is
' queued.
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.Threading
Imports ComponentSoft.Compression
Imports ComponentSoft.IO
Imports DevExpress.XtraEditors

Public Class SyncVoucher
    Inherits SmartSync

    ''' <summary>
    ''' DownloadAll selects the detail path in SynchronizeData: True takes the zip and bulk-copy
    ''' reload, and False takes the incremental row-by-row upsert.
    ''' </summary>
    Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' This one ID names the server-side zip and the local .zip and .xml files. SynchronizeData
    ''' replaces it with a fresh GUID before each compress, so every run works on file names that no
    ''' earlier run used.
    ''' </summary>
    Private FTargetDownloadFileID As String = "Voucher-" & Guid.NewGuid.ToString
    ''' <summary>
    ''' The trailing backslash lets file names be appended directly, as in FTargetDownloadDirectory
    ''' &amp; FTargetDownloadFileID &amp; ".zip".
    ''' </summary>
    Private FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\Download\"

    Dim FMyUI As cli90120SyncStockImage
    ''' <summary>
    ''' Its signature matches AddToLog, so pool threads in DownloadFilePart can hand AddToLog calls
    ''' to the UI thread through FMyUI.Invoke.
    ''' </summary>
    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)


    ''' <summary>
    ''' Parses a size string with an optional B, K or M suffix. With the fixed "64K" the multiplier
    ''' becomes 1024, the suffix is removed to leave "64", and the result is 64 * 1024 = 65536
    ''' bytes. A trailing "B" keeps the multiplier at 1, and text that is not numeric once the
    ''' suffix is removed makes Convert.ToInt32 throw.
    ''' </summary>
    Public ReadOnly Property ChunkSize As Integer
        Get
            Dim loStringValue As String = "64K"
            If loStringValue.Trim.Length = 0 Then
                Throw New Exception("Chunk size should be specified.")
            End If

            Dim liValue As Integer = 1
            If loStringValue.EndsWith("K") Then liValue = 1024
            If loStringValue.EndsWith("M") Then liValue = 1048576

            Dim lsFlag As String = loStringValue.Substring(loStringValue.Length - 1)
            If lsFlag = "B" OrElse lsFlag = "K" OrElse lsFlag = "M" Then
                loStringValue = loStringValue.Remove(loStringValue.Length - 1)
            End If
            Return Convert.ToInt32(loStringValue) * liValue
        End Get
    End Property

    ''' <summary>
    ''' Ceiling division of the server file size by ChunkSize. For example, 150000 bytes gives
    ''' 150000 \ 65536 = 2 with remainder 18928, so the result is 3. Returns 0 when the server lists
    ''' no file with the current ID.
    ''' </summary>
    Public ReadOnly Property ChunkCount As Integer
        Get
            Dim lFileInfo As SmartIMSLibrary.TFileInfo = Me(FTargetDownloadFileID & ".zip")
            If lFileInfo Is Nothing Then
                Return 0
            End If
            Dim liResult As Integer = lFileInfo.Size \ ChunkSize
            If lFileInfo.Size Mod ChunkSize <> 0 Then
                liResult += 1
            End If

            ' Reading the property has side effects: it sets the progress maximum to one step per
            ' chunk and primes the shared countdown. StartDownloadFile therefore reads it once,
            ' before queuing any work item.
            FMyUI.pbarMaster.Properties.Maximum = liResult
            AsyncOpsCount = liResult

            Return liResult
        End Get
    End Property

    ''' <summary>
    ''' Searches the server file list for an exact name match and builds a list item that carries
    ''' the matching file info in its Tag, stopping at the first match. A failed listing is reported
    ''' in a message box and is not rethrown.
    ''' </summary>
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)
        Try
            Dim lFileInfoList() As SmartIMSLibrary.TFileInfo = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
            For Each fileinfo As SmartIMSLibrary.TFileInfo In lFileInfoList
                If fileinfo.FileName = sFileName Then
                    Dim item As New ListViewItem(New String() {fileinfo.FileName, fileinfo.Size.ToString, fileinfo.TypeName})
                    item.Tag = fileinfo
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("The following exception occured:" & vbLf & vbLf & ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Because this is the default property, Me(name) looks up a server file by name. It returns
    ''' Nothing both when no entry matches and when the listing throws, after showing the message.
    ''' The ListViewItem only carries the match, and the result is its Tag cast back to TFileInfo.
    ''' </summary>
    Default Public ReadOnly Property SelectedFile(ByVal sFileName As String) As SmartIMSLibrary.TFileInfo
        Get
            Dim lSelectedItem As ListViewItem = Nothing
            Try
                Dim lFileInfoList() As SmartIMSLibrary.TFileInfo = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
                For Each fileinfo As SmartIMSLibrary.TFileInfo In lFileInfoList
                    If fileinfo.FileName = sFileName Then
                        lSelectedItem = New ListViewItem(New String() {fileinfo.FileName, fileinfo.Size.ToString, fileinfo.TypeName})
                        lSelectedItem.Tag = fileinfo
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("The following exception occured:" & vbLf & vbLf & ex.Message)
            End Try

            If lSelectedItem Is Nothing Then
                Return Nothing
            End If
            Return CType(lSelectedItem.Tag, SmartIMSLibrary.TFileInfo)
        End Get
    End Property


    ''' <summary>
    ''' Runs on the UI thread via Invoke. A finished chunk (aIsPartJobDone) advances pbarMaster by
    ''' one, so the bar reaches the maximum that ChunkCount set only if every chunk succeeds.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
        If aIsPartJobDone Then FMyUI.pbarMaster.Position += 1

        If aIsAllJobDone Then
        End If
    End Sub

    ''' <summary>
    ''' Guards each Position-then-Write pair on the shared FileStream. Without the lock, one thread
    ''' could seek and another could write before it, placing bytes at the wrong offset.
    ''' </summary>
    Private Shared MyLock As New Object
    ''' <summary>
    ''' Count of chunks still outstanding. It is Shared, so all instances use one counter.
    ''' ChunkCount sets it, and every worker decrements it once whether its chunk succeeded or
    ''' failed.
    ''' </summary>
    Private Shared AsyncOpsCount As Integer = 0
    ''' <summary>
    ''' Set by the worker that brings the countdown to zero.
    ''' </summary>
    Private Shared AsyncOpsAreDoneEvent As New AutoResetEvent(False)
    ''' <summary>
    ''' Thread-pool callback for one chunk. The state carries the server file name, the 1-based
    ''' chunk number, the chunk size and the shared output stream. It fetches that chunk from the
    ''' server, writes it at its own offset and reports start and end through the UI thread.
    ''' </summary>
    Private Sub DownloadFilePart(ByVal aState As Object)
        Dim lDownloadThreadState As DownloadThreadState = CType(aState, DownloadThreadState)
        Dim lData As RemObjects.SDK.Types.Binary = Nothing
        Dim loStartDate As Date = Date.Now
        Dim lsStartInfo As String = String.Format("{0}: Downloading chunk#{1} has been started...", loStartDate.ToString("HH:mm:ss:ffff"), lDownloadThreadState.ChunkNo)
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), lsStartInfo, False, False)

        Try
        lData = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFilePart(lDownloadThreadState.FileName, lDownloadThreadState.ChunkNo, lDownloadThreadState.ChunkSize)
        ' VB declares arrays by their upper bound, so Length - 1 yields a buffer of exactly Length
        ' bytes. The last chunk may be shorter than ChunkSize.
        Dim lbytes(CType(lData.Length - 1, Integer)) As Byte
        lData.Read(lbytes, lbytes.Length)

        SyncLock MyLock
            ' The offset is ChunkSize * (ChunkNo - 1): chunk 1 lands at 0 and chunk 3 at 131072.
            ' Because each write seeks first, chunks can finish in any order and still land in the
            ' right place.
            lDownloadThreadState.FileStream.Position = lDownloadThreadState.ChunkSize * (lDownloadThreadState.ChunkNo - 1)
            lDownloadThreadState.FileStream.Write(lbytes, 0, lbytes.Length)
        End SyncLock

        Dim loEndDate As Date = Date.Now
        Dim loExecutionTime As TimeSpan = loEndDate - loStartDate
        Dim lsEndInfo As String = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.", loEndDate.ToString("HH:mm:ss:ffff"), lDownloadThreadState.ChunkNo, CLng(loExecutionTime.TotalMilliseconds).ToString)
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), lsEndInfo, True, False)
        Catch ex As Exception
            ' A failed chunk is logged with aIsPartJobDone False, so the bar does not advance.
            ' Execution still falls through to the decrement, so the stream is closed even after
            ' failures.
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), String.Format("Chunk #{0} failed: {1}", lDownloadThreadState.ChunkNo, ex.Message), False, False)
        End Try

        ' Interlocked.Decrement is atomic, so only the thread that takes the count to zero runs
        ' the Else branch. With 3 chunks, two workers see 2 and 1 and return, and the third sees 0
        ' and flushes and closes the stream.
        If Interlocked.Decrement(AsyncOpsCount) > 0 Then
            Return
        Else
            ' Finish processing
            AsyncOpsAreDoneEvent.Set()
            lDownloadThreadState.FileStream.Flush()
            lDownloadThreadState.FileStream.Close()
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), "Done.", False, True)
        End If
    End Sub
    ''' <summary>
    ''' Resolves the target zip through the default property and returns quietly if the server does
    ''' not list it. Otherwise it creates the Download folder, opens the local file and queues one
    ''' work item per chunk. It returns without waiting for the workers.
    ''' </summary>
    Private Sub StartDownloadFile()
        Dim lFileInfo As SmartIMSLibrary.TFileInfo = Me(FTargetDownloadFileID & ".zip")
        If lFileInfo Is Nothing Then
            Return
        End If

        Dim lFileName As String = lFileInfo.FileName
        Dim lDirectoryName As String = My.Application.Info.DirectoryPath & "\Download"
        If Not Directory.Exists(lDirectoryName) Then
            Directory.CreateDirectory(lDirectoryName)
        End If

        ' FileMode.Create truncates any existing local file of the same name, so stale bytes
        ' beyond the new length cannot remain.
        Dim lFileStream As New IO.FileStream(lDirectoryName & "\" & lFileName, IO.FileMode.Create, IO.FileAccess.Write)
        ' This caps the process-wide pool at 10 worker threads and 512 I/O threads, which affects
        ' every other user of the ThreadPool as well.
        ThreadPool.SetMaxThreads(10, 512)
        ' ChunkCount primes the countdown before any chunk is queued. With no chunks no worker
        ' closes the stream, so it is closed here.
        Dim lChunkCount As Integer = Me.ChunkCount
        If lChunkCount = 0 Then lFileStream.Close()
        For i As Integer = 1 To lChunkCount 'Loop though how many file blocks we need to get for a complete file
            ' The loop counter i is used as the 1-based chunk number that the offset formula in
            ' DownloadFilePart expects.
            Dim lDownloadThreadState = New DownloadThreadState(String.Empty, lFileName, lDirectoryName, lFileStream, Me.ChunkSize, i)
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf DownloadFilePart), lDownloadThreadState)
        Next
    End Sub

    ''' <summary>
    ''' Main entry point. pbarMaster is reset for each phase, and eRscMaster accumulates error text
    ''' from every step. Masters are written first, then details, and deletion runs last only if no
    ''' error was recorded.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl,
                               ByRef eRscMaster As SmartAccErrMsgList)

        '>> Log Info
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Voucher Download", SyncProcessBatchID), "", "")


        '*************************************************************
        '   Mengambil Data Dari Supplier
        '*************************************************************
        '> Select To DataTable 
        Dim lvCommand As New SmartCommand(String.Empty)
        ' The master list is read through SmartCommand, while the writes below go through
        ' SmartSQLClient and SqlCommand.
        lvCommand.SQL = "Exec pfSyncAcVoucherMSelect "
        Dim loDataTable As DataTable = lvCommand.ExecuteDataTable(eRscMaster)
        ' Keeps the master list under its own name because loDataTable is reassigned in the
        ' incremental branch. The deletion phase compares local IDs against this table.
        Dim loDataTableSupplier As DataTable = loDataTable

        '> Insert Data To Client
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, loDataTable.Rows.Count)
        For Each loDataRow As DataRow In loDataTable.Rows
            ' DoEvents lets pending window messages run between rows so the progress bar repaints
            ' during the loop.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
            Dim loSQLCommand As New SqlCommand

            loSQLCommand.CommandType = CommandType.StoredProcedure
            ' Each source row is passed column by column to pfSyncAcVoucherMAddNewUpdateExists.
            ' DBNull column values go through as SQL NULL.
            loSQLCommand.CommandText = "pfSyncAcVoucherMAddNewUpdateExists"
            Using loSQLCommand
                With loSQLCommand
                    .Parameters.Add("@AcVoucherMID", SqlDbType.NVarChar).Value = loDataRow("AcVoucherMID")
                    .Parameters.Add("@AcVoucherMDocNo", SqlDbType.NVarChar).Value = loDataRow("AcVoucherMDocNo")
                    .Parameters.Add("@DocumentDate", SqlDbType.DateTime).Value = loDataRow("DocumentDate")
                    .Parameters.Add("@Remark1", SqlDbType.NVarChar).Value = loDataRow("Remark1")
                    .Parameters.Add("@EffectiveFromDate", SqlDbType.DateTime).Value = loDataRow("EffectiveFromDate")
                    .Parameters.Add("@EffectiveToDate", SqlDbType.DateTime).Value = loDataRow("EffectiveToDate")
                    .Parameters.Add("@VoucherType", SqlDbType.NVarChar).Value = loDataRow("VoucherType")
                    .Parameters.Add("@DiscountPercent", SqlDbType.Decimal).Value = loDataRow("DiscountPercent")
                    .Parameters.Add("@DiscountAmount", SqlDbType.Decimal).Value = loDataRow("DiscountAmount")
                    .Parameters.Add("@IsVoucherReusable", SqlDbType.NVarChar).Value = loDataRow("IsVoucherReusable")
                    .Parameters.Add("@MinimumBillAmount", SqlDbType.Decimal).Value = loDataRow("MinimumBillAmount")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = loDataRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = loDataRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = loDataRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = loDataRow("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = loDataRow("Stamp")

                    Dim leResult As New SmartAccErrMsgList
                    leResult = New SmartAccErrMsgList
                    ' .Result blocks until the call completes, so rows are written one at a time,
                    ' in order. Failures are appended to eRscMaster rather than thrown, so one bad
                    ' row does not stop the loop.
                    leResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(loSQLCommand).Result
                    If leResult.Count > 0 Then
                        eRscMaster.Add(leResult.Text)
                    End If
                End With
            End Using
        Next

        ' Chooses the detail query. A fresh download reads all detail rows. Otherwise it reads
        ' only rows edited since the recorded sync date for this client and the Voucher sync kind.
        If FIsFreshDownloadAll Then
            lvCommand.SQL = "Exec pfSyncAcVoucherDSelect "
        Else
            Dim lvCommandLastSyncDate As SmartCommand = New SmartCommand("SELECT TOP 1 SyncDate FROM AcClientSocketSyncAs " _
                                                                         + "WHERE AcClientSocketID=@AcClientSocketID#s " _
                                                                         + "AND AcClientSocketSyncID=@AcClientSocketSyncID#s")

            lvCommandLastSyncDate.SetParameter("AcClientSocketID", AcClientSocketID)
            lvCommandLastSyncDate.SetParameter("AcClientSocketSyncID", SmartSyncControl.AcClientSocketSyncIDEnum.Voucher.ToString)

            Dim ldtTable As DataTable = lvCommandLastSyncDate.ExecuteDataTable(eRscMaster)

            ' With no recorded date, for example on a client's first sync, the full select is
            ' used, so the incremental path still fetches everything the first time.
            If ldtTable IsNot Nothing AndAlso ldtTable.Rows.Count > 0 Then
                Dim lvCommand2 As SmartCommand = New SmartCommand("Select * From AcVoucherD Where EditDate>=@LastSyncDate#t")
                ' The comparison is >=, so rows edited at exactly the last sync time are fetched
                ' again rather than missed. GenerateScript puts the value into the SQL text,
                ' because lvCommand later runs it as plain script.
                lvCommand2.SetParameter("LastSyncDate", ldtTable.Rows(0).Item(0).ToString)
                lvCommand.SQL = lvCommand2.GenerateScript(lvCommand2.SQL, False)
            Else
                lvCommand.SQL = "Exec pfSyncAcVoucherDSelect "
            End If
        End If


        '*********************************************************************************************
        '  Download File first, then BulkCopy iCenterAcVoucherD, then convert to AcVoucherD
        '*********************************************************************************************
        If FIsFreshDownloadAll Then
            SmartFileLogger.Instance.WriteToLog("Start (Download)", "Voucher Download", "", "")

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The fresh path counts seven steps, one per bar increment below. Finally then moves
            ' the bar to its maximum on both success and failure.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)   '  Ada 7 langkah

            ' Membuat & Copy Bulk ke Table iCenterAcVoucherD
            Dim loSQLBulkCopyICenterAcVoucherD As New SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            ' 18000 seconds, which is 5 hours, for a single WriteToServer call on a large detail
            ' table.
            loSQLBulkCopyICenterAcVoucherD.BulkCopyTimeout = 18000
            loSQLBulkCopyICenterAcVoucherD.DestinationTableName = "iCenterAcVoucherD"

            Try
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)  '   Step 1
                Application.DoEvents()
                ' A new GUID per run keeps the server zip and the local .zip and .xml names
                ' unique. ChunkCount and StartDownloadFile read this same field.
                FTargetDownloadFileID = "Voucher-" & Guid.NewGuid.ToString()
                ' The server runs the detail query and writes the compressed result to a file
                ' named by the ID. The connection string is rewritten into ADO.NET keywords:
                ' "MSSQL.NET?Server=A;Database=B;UserID=C" becomes "Data Source=A;Initial
                ' Catalog=B;User ID=C".
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(lvCommand.GenerateScript(lvCommand.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
                If Not System.IO.Directory.Exists(FTargetDownloadDirectory) Then
                    System.IO.Directory.CreateDirectory(FTargetDownloadDirectory)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)  '   Step 2
                Application.DoEvents()

                Dim lData As RemObjects.SDK.Types.Binary = Nothing
                ' The zip is downloaded in one piece here. When the server returns Nothing, no
                ' local zip is written.
                lData = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                If lData IsNot Nothing Then
                    Using lResultFileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        lData.SaveToStream(lResultFileStream)
                        lResultFileStream.Flush()
                        lResultFileStream.Close()
                    End Using
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)  '   Step 3
                Application.DoEvents()

                ' The staging table is dropped and recreated before loading, so it holds only this
                ' run's rows when the copy into AcVoucherD reads it.
                SmartSQLClient.Instance.DropAndCreateTableAcVoucherD()

                Using lZipFile As New Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    Dim loTransferOptions As New TransferOptions(
                             False,
                             True,
                             True,
                             "*.xml",
                             FileExistsResolveAction.Overwrite,
                             SymlinksResolveAction.CreateLink,
                             True
                             )
                    ' The transfer options extract only *.xml entries and overwrite existing
                    ' files. The XML read next must be named after the same ID.
                    lZipFile.ExtractAll(FTargetDownloadDirectory, loTransferOptions)
                    lZipFile.Close()
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)  '   Step 4
                Application.DoEvents()

                Using loDataSet As New DataSet
                    ' Only the first table in the XML is bulk copied into iCenterAcVoucherD.
                    loDataSet.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    Try
                        loSQLBulkCopyICenterAcVoucherD.WriteToServer(loDataSet.Tables(0))
                    Catch
                        ' Rethrows unchanged, so the outer Catch records it in eRscMaster and
                        ' Finally still cleans up.
                        Throw
                    End Try
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)  '   Step 5
                Application.DoEvents()

                ' Copy From iCenterAcVoucherD to AcVoucherD
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)  '   Step 6
                Application.DoEvents()

                ' This script truncates AcVoucherD and refills it from staging in one transaction.
                ' With XACT_ABORT ON, a runtime error rolls back the whole transaction, including
                ' the truncate, so a failed insert does not leave AcVoucherD empty. NOCOUNT
                ' suppresses row-count messages.
                Dim lsSQL As New StringBuilder
                lsSQL.AppendLine("SET NOCOUNT ON")
                lsSQL.AppendLine("SET XACT_ABORT ON")
                lsSQL.AppendLine("BEGIN TRAN")
                lsSQL.AppendLine("TRUNCATE Table AcVoucherD")

                lsSQL.AppendLine("Insert Into AcVoucherD")
                lsSQL.AppendLine("(AcVoucherDID,AcVoucherMID,VoucherNo,VoucherUsedCount,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                lsSQL.AppendLine("Select AcVoucherDID,AcVoucherMID,VoucherNo,VoucherUsedCount,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                lsSQL.AppendLine("From iCenterAcVoucherD")

                lsSQL.AppendLine("COMMIT")
                Dim loCommand As New SmartSQLClientCommand(lsSQL.ToString)
                Dim leResult As New SmartAccErrMsgList

                ' Errors from the script are returned in leResult and copied into eRscMaster after
                ' step 7.
                loCommand.ExecuteNonQueryCommandAsync(leResult)

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)  '   Step 7
                Application.DoEvents()
                If leResult.Count > 0 Then
                    eRscMaster.Add(leResult.Text)
                End If

            Catch ex As Exception
                ' ex.ToString records the exception type and stack trace, not only its message.
                eRscMaster.Add(ex.ToString)
            Finally
                ' Finally runs whether or not the steps succeeded. It closes the bulk copy,
                ' deletes the local zip and XML if present, asks the server to remove its zip, and
                ' fills the bar.
                loSQLBulkCopyICenterAcVoucherD.Close()
                loSQLBulkCopyICenterAcVoucherD = Nothing

                ' Delete zip file
                If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                    System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                End If

                ' Delete xml file
                If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                    System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                End If


                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try

        Else
            '>> Select To DataTable 
            loDataTable = lvCommand.ExecuteDataTable(eRscMaster)

            '> Insert Data To Client
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, loDataTable.Rows.Count)
            For Each loDataRow As DataRow In loDataTable.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
                Dim loSQLCommand As New SqlCommand

                loSQLCommand.CommandType = CommandType.StoredProcedure
                loSQLCommand.CommandText = "pfSyncAcVoucherDAddNewUpdateExists"
                Using loSQLCommand
                    With loSQLCommand
                        .Parameters.Add("@AcVoucherDID", SqlDbType.NVarChar).Value = loDataRow("AcVoucherDID")
                        .Parameters.Add("@AcVoucherMID", SqlDbType.NVarChar).Value = loDataRow("AcVoucherMID")
                        .Parameters.Add("@VoucherNo", SqlDbType.NVarChar).Value = loDataRow("VoucherNo")
                        .Parameters.Add("@VoucherUsedCount", SqlDbType.Int).Value = loDataRow("VoucherUsedCount")
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = loDataRow("CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = loDataRow("CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = loDataRow("EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = loDataRow("EditDate")
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = loDataRow("Stamp")

                        Dim leResult As New SmartAccErrMsgList
                        leResult = New SmartAccErrMsgList
                        ' The call blocks per row as in the master loop, and errors are collected
                        ' so that later rows still run.
                        leResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(loSQLCommand).Result
                        If leResult.Count > 0 Then
                            eRscMaster.Add(leResult.Text)
                        End If
                    End With
                End Using
            Next
        End If

        ' Local master IDs are read after the upserts. Deletion runs only when eRscMaster is still
        ' empty, so an incomplete source list from an earlier failure cannot cause local
        ' deletions.
        Dim lvCommand5 As New SmartSQLClientCommand("Select AcVoucherMID From AcVoucherM")
        Dim loDataTable2 As DataTable = lvCommand5.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then    '   Error Handling
            '*************************************************************
            '   Menghapus Data Yang Sudah Dihapus Dari Supplier
            '*************************************************************

            If loDataTable2.Rows.Count > 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, loDataTable2.Rows.Count)
                '   Delete Yang Sudah Dihapus Dari Supplier
                For Each loDataRow As DataRow In loDataTable2.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1) : Application.DoEvents()
                    ' Builds a DataTable.Select filter with the ID inlined by GenerateScript. An
                    ' empty match means the source master list no longer holds that ID.
                    Dim lvCommand6 As New SmartCommand("AcVoucherMID=@AcVoucherMID#s")
                    lvCommand6.SetParameter("AcVoucherMID", loDataRow("AcVoucherMID").ToString)
                    Dim lcFilter As System.String = lvCommand6.GenerateScript(lvCommand6.SQL, False)
                    Dim loFilteredDivision() As DataRow = loDataTableSupplier.Select(lcFilter)

                    If loFilteredDivision.Length = 0 Then
                        ' Deletes the details before the master for that ID, in one script.
                        Dim lvCommandDeleted As New SmartSQLClientCommand("Delete From AcVoucherD Where AcVoucherMID=@AcVoucherMID#s ; Delete From AcVoucherM Where AcVoucherMID=@AcVoucherMID#s")
                        lvCommandDeleted.SetParameter("AcVoucherMID", loDataRow("AcVoucherMID").ToString)
                        Dim leResult As New SmartAccErrMsgList
                        leResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvCommandDeleted.GenerateScript(lvCommandDeleted.SQL)).Result
                        If leResult.Count > 0 Then
                            eRscMaster.Add(leResult.Text)
                        End If
                    End If
                Next
            Else
                ' When the local master table has no rows, both tables are cleared. This also
                ' removes any detail rows loaded earlier in this run.
                Dim lvSQLClientCommandDeleteAll As New SmartSQLClientCommand("Delete AcVoucherD ; Delete AcVoucherM")
                Dim leResult As New SmartAccErrMsgList
                leResult = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSQLClientCommandDeleteAll.GenerateScript(lvSQLClientCommandDeleteAll.SQL)).Result
                If leResult.Count > 0 Then
                    eRscMaster.Add(leResult.Text)
                End If
            End If
        End If

        ' The end entry carries the accumulated error text, so the log shows what failed in this
        ' batch.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Voucher Download", SyncProcessBatchID), "", "")

        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Voucher Download", SyncProcessBatchID), "", "")

        End If
    End Sub
End Class
