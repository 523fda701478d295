' Downloads stock master data and related tables from the server into the database reached through
' SmartSQLClient, and reports progress through DevExpress controls. SynchronizeData is the main
' entry point. For each data set it takes one of two paths. On the full path the server compresses
' a query result into a zip, the client downloads and unzips the XML, bulk-copies it into a
' staging table and moves it into the live table. On the incremental path changed rows are applied
' one at a time. Errors collect in the caller's eRscMaster list, and several later writes run only
' while that list is still empty. A separate chunked path (StartDownloadFile, ChunkCount,
' DownloadFilePart) fetches a server zip in fixed-size pieces on thread-pool workers, which share
' a static counter and lock.
Imports System.IO
Imports System.Threading
Imports ComponentSoft.Compression
Imports DevExpress.XtraEditors
Imports RemObjects.SDK
Imports SmartAccLibrary.SmartAccLib
Imports SmartIMSClientSocket.SmartIMSLibrary
''' <summary>
''' Holds the current download file ID and folder, the form used by the chunked download, and static
''' state shared by chunk workers. The inherited IsFreshDownloadAll flag decides between the full
''' and incremental paths in every step of SynchronizeData.
''' </summary>
Public Class SyncStock
    Inherits SmartSync

    ''' <summary>
    ''' Stores the full-download flag into the inherited IsFreshDownloadAll, which every branch of
    ''' SynchronizeData and the RFID sync reads. It also keeps the form so chunk workers can marshal
    ''' progress onto its thread. The ByRef parameter is only read, so the caller's variable is
    ''' never reassigned.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean, ByRef myUI As cli90070SyncStock)
        IsFreshDownloadAll = DownloadAll
        FMyUI = myUI
    End Sub
    ''' <summary>
    ''' Form whose pbarMaster is resized by ChunkCount and advanced by AddToLog. It must be set
    ''' before StartDownloadFile queues workers, because every worker calls its Invoke.
    ''' </summary>
    Private FMyUI As cli90070SyncStock

    ''' <summary>
    ''' Matches AddToLog's signature so worker threads can hand it to Control.Invoke together with
    ''' an Object array of exactly three values: message, part-done flag, all-done flag, in that
    ''' order.
    ''' </summary>
    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
    ''' <summary>
    ''' Shared across all instances, so two SyncStock objects downloading at once still serialize
    ''' their seek-and-write pairs on this single lock.
    ''' </summary>
    Private Shared MyLock As New Object()

    ''' <summary>
    ''' Count of chunk workers not yet finished. Because it is static, only one chunked download can
    ''' be in flight at a time; two would mix their counts. ChunkCount sets it and each worker
    ''' decrements it once.
    ''' </summary>
    Private Shared AsyncOpsCount As Integer = 0
    ''' <summary>
    ''' Signaled by whichever worker brings AsyncOpsCount to zero. As an AutoResetEvent it releases
    ''' one waiter and then returns to the unsignaled state.
    ''' </summary>
    Private Shared AsyncOpsAreDoneEvent As New AutoResetEvent(False)

    ''' <summary>
    ''' Base name, without extension, of the server zip and the local zip and XML. SynchronizeData
    ''' and the RFID sync overwrite it with a '&lt;socket&gt;-&lt;kind&gt;-&lt;guid&gt;' value
    ''' before each download. The chunked path therefore uses whatever value was assigned last.
    ''' </summary>
    Private FTargetDownloadFileID As String = "Stock-" & Guid.NewGuid.ToString
    ''' <summary>
    ''' Ends in a backslash so a file ID plus extension can be appended directly. StartDownloadFile
    ''' builds the same folder without the trailing slash and adds its own separator.
    ''' </summary>
    Private FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\Download\"

    ''' <summary>
    ''' Converts a size string into bytes: a number with an optional B, K or M suffix. With the
    ''' value '64K', the unit becomes 1024, the 'K' is stripped, and 64 * 1024 gives 65536. The
    ''' value is recomputed on every read, and ChunkCount reads it twice per call.
    ''' </summary>
    Public ReadOnly Property ChunkSize As Integer
        Get
            Dim xValue As String = "64K"
            If xValue.Trim.Length = 0 Then
                Throw New Exception("Chunk size should be specified.")
            End If

            Dim xUnit As Integer = 1
            ' Only the last character picks the multiplier. 'K' means 1024 and 'M' means 1048576;
            ' a 'B' suffix or a bare number keeps the multiplier at 1.
            If xValue.EndsWith("K") Then
                xUnit = 1024
            End If
            If xValue.EndsWith("M") Then
                xUnit = 1024 * 1024
            End If

            ' The suffix is removed only after the multiplier is chosen, so Convert.ToInt32
            ' receives digits only. Any other trailing character stays in the string and makes the
            ' conversion throw FormatException.
            Dim xUnitChar As String = xValue.Substring(xValue.Length - 1)
            If xUnitChar = "B" OrElse xUnitChar = "K" OrElse xUnitChar = "M" Then
                xValue = xValue.Remove(xValue.Length - 1)
            End If
            Return Convert.ToInt32(xValue) * xUnit
        End Get
    End Property
    ''' <summary>
    ''' Returns how many ChunkSize pieces are needed to cover the server zip named by
    ''' FTargetDownloadFileID, rounding up. It returns 0 when SelectedFile finds no such file.
    ''' Reading it also sets the progress bar maximum and overwrites the shared AsyncOpsCount. It
    ''' must therefore be read once, before workers are queued, and never while they run.
    ''' </summary>
    Public ReadOnly Property ChunkCount As Integer
        Get
            Dim xFileInfo As TFileInfo = SelectedFile(Me.FTargetDownloadFileID & ".zip")
            If xFileInfo Is Nothing Then
                Return 0
            End If
            ' Integer division plus the remainder test below give the ceiling. For example, 200000
            ' bytes gives 200000 \ 65536 = 3 with remainder 3392, so 4 chunks. An exact multiple
            ' such as 131072 gives 2 with no extra chunk.
            Dim xChunkCount As Integer = CInt(xFileInfo.Size \ Me.ChunkSize)
            If xFileInfo.Size Mod Me.ChunkSize <> 0 Then
                xChunkCount += 1
            End If
            ' The bar gets one step per chunk, and the pending-worker count is seeded with the
            ' same number the workers will count down from.
            FMyUI.pbarMaster.Properties.Maximum = xChunkCount
            AsyncOpsCount = xChunkCount

            Return xChunkCount
        End Get
    End Property
    ''' <summary>
    ''' Fetches the server file list and stops at the first entry whose FileName equals sFileName.
    ''' It builds a three-column ListViewItem for that entry (name, size, type) tagged with the
    ''' TFileInfo. Exceptions from the list call are shown in a message box instead of being thrown.
    ''' </summary>
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)
        Try
            Dim xFileInfo As TFileInfo
            Dim xValue() As TFileInfo = SmartConnectionLib.Instance().SmartDynamicSQL.GetFileList()
            For Each xFileInfo In xValue
                If xFileInfo.FileName = (sFileName) Then
                    Dim xFileName As String = xFileInfo.FileName
                    Dim xFileSize As String = xFileInfo.Size.ToString
                    Dim xFileType As String = xFileInfo.TypeName
                    Dim xListViewItem As New ListViewItem(New String() {xFileName, xFileSize, xFileType})
                    xListViewItem.Tag = xFileInfo
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("The following exception occured:" & ControlChars.Lf & ControlChars.Lf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Default indexed property, so obj(name) works. Every access calls GetFileList on the server
    ''' and returns the first TFileInfo whose FileName equals the argument. The entry travels
    ''' through a ListViewItem's Tag and is cast back. If the list call throws, a message box
    ''' appears and Nothing is returned.
    ''' </summary>
    Default Public ReadOnly Property SelectedFile(ByVal sFileName As String) As TFileInfo
        Get
            Dim xListViewItem As ListViewItem = Nothing
            Try
                Dim xValue() As TFileInfo = SmartConnectionLib.Instance().SmartDynamicSQL.GetFileList()
                For Each xFileInfo As TFileInfo In xValue
                    If xFileInfo.FileName = (sFileName) Then
                        Dim xFileName As String = xFileInfo.FileName
                        Dim xFileSize As String = xFileInfo.Size.ToString
                        Dim xFileType As String = xFileInfo.TypeName
                        xListViewItem = New ListViewItem(New String() {xFileName, xFileSize, xFileType})
                        xListViewItem.Tag = xFileInfo
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("The following exception occured:" & ControlChars.Lf & ControlChars.Lf & ex.Message)
            End Try
            ' Nothing here covers both a missing name and a caught exception. ChunkCount and
            ' StartDownloadFile treat both the same way, as no file to download.
            If xListViewItem Is Nothing Then
                Return Nothing
            Else
                Return CType(xListViewItem.Tag, TFileInfo)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Runs on the form's thread via Invoke from chunk workers. Only the part-done flag has an
    ''' effect: each successful chunk moves pbarMaster forward by one. With the maximum set by
    ''' ChunkCount, the bar reaches its end only when every chunk has succeeded.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
        If aIsPartJobDone = True Then
            FMyUI.pbarMaster.Position += 1
        End If
    End Sub
    ''' <summary>
    ''' Thread-pool worker for one 1-based chunk. It fetches the chunk from the server, writes it at
    ''' its offset in the shared FileStream, reports to the form, and decrements the shared pending
    ''' count. The decrement sits after the Try block, so failed chunks count down too. The worker
    ''' that reaches zero finishes the file whatever happened to the others.
    ''' </summary>
    Private Sub DownloadFilePart(ByVal aState As Object)
        Dim xState As DownloadThreadState = CType(aState, DownloadThreadState)
        Dim xBinaryServer As Types.Binary = Nothing
        Dim xStartTime As DateTime = DateTime.Now
        ' The timestamp format keeps fractions of a second so interleaved worker messages can be
        ' ordered.
        Dim xMsg As String = String.Format("{0}: Downloading chunk#{1} has been started...", xStartTime.ToString("HH:mm:ss:ffff"), xState.ChunkNo)
        ' Invoke blocks this worker until the form's thread has run AddToLog. Passing False, False
        ' records the start without touching the progress bar.
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {xMsg, False, False})

        Try
        'Load content of the chunk...
        xBinaryServer = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFilePart(xState.FileName, xState.ChunkNo, xState.ChunkSize)
        ' The array is declared with an upper index of Length - 1, which gives exactly Length
        ' bytes. Read then fills it from the server's binary result.
        Dim xContent(CInt(xBinaryServer.Length - 1)) As Byte
        xBinaryServer.Read(xContent, xContent.Length)

        'Save the chunk on the disk
        SyncLock MyLock
            ' Setting Position and calling Write must act as one unit, because every worker shares
            ' a single FileStream. The lock stops another worker from moving Position between the
            ' two calls. For example, chunk 3 with ChunkSize 65536 starts at 65536 * 2 = 131072.
            ' Chunks may finish in any order and still land at their own offsets.
            xState.FileStream.Position = xState.ChunkSize * (xState.ChunkNo - 1)
            xState.FileStream.Write(xContent, 0, xContent.Length)
        End SyncLock

        Dim xEndTime As DateTime = DateTime.Now
        Dim xDuration As TimeSpan = xEndTime - xStartTime
        ' CLng truncates the elapsed time to whole milliseconds before formatting.
        xMsg = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.", xEndTime.ToString("HH:mm:ss:ffff"), xState.ChunkNo, CLng(xDuration.TotalMilliseconds).ToString)
        ' True for the part-done flag is what moves the progress bar for this chunk.
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {xMsg, True, False})
        Catch ex As Exception
            ' A failed chunk is only logged, with no progress step. Its byte range in the file is
            ' never written, and the worker still falls through to the shared countdown.
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {String.Format("Chunk #{0} failed: {1}", xState.ChunkNo, ex.Message), False, False})
        End Try

        ' Interlocked.Decrement keeps the count correct across threads, so exactly one worker sees
        ' zero and does the cleanup. With 4 chunks, the fourth worker to finish sees 0, whatever
        ' order they finished in.
        If Interlocked.Decrement(AsyncOpsCount) <= 0 Then
            ' The event is set before the stream is flushed and closed. Anything released by it
            ' can run while the file is still being finished.
            AsyncOpsAreDoneEvent.Set()
            xState.FileStream.Flush()
            ' Closing here is the only close of the stream on the normal path. StartDownloadFile
            ' closes it itself only when there are no chunks.
            xState.FileStream.Close()
            ' The all-done flag is True here, but AddToLog acts only on the part-done flag, so
            ' this call changes nothing on the bar.
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {"Done.", False, True})
        End If
    End Sub
    ''' <summary>
    ''' Starts the chunked download of the server zip named FTargetDownloadFileID.zip into the
    ''' application's Download folder, keeping the same file name. It returns as soon as one work
    ''' item per chunk is queued. Completion shows up through AsyncOpsAreDoneEvent and the final
    ''' AddToLog call. When the server has no such file, nothing is created or queued.
    ''' </summary>
    Private Sub StartDownloadFile()
        ' This lookup and the ChunkCount read below each fetch the full server file list, so two
        ' round trips happen before any data moves.
        Dim xFileInfo As TFileInfo = SelectedFile(Me.FTargetDownloadFileID & ".zip")
        If xFileInfo IsNot Nothing Then
            Dim xFileName As String = xFileInfo.FileName
            Dim xFileLocalPath As String = My.Application.Info.DirectoryPath & "\Download"
            If Not Directory.Exists(xFileLocalPath) Then
                Directory.CreateDirectory(xFileLocalPath)
            End If

            'Load file with 64K chunk size...
            Dim xFileStream As New FileStream(xFileLocalPath & "\" & xFileName, FileMode.Create, FileAccess.Write)
            ' Caps the whole process's thread pool at 10 worker threads and 512 I/O completion
            ' threads, which affects every other pool user in the process. The call returns False
            ' and changes nothing if 10 is below the processor count.
            ThreadPool.SetMaxThreads(10, 512)
            Dim xChunkNo As Integer
            ' That single read of ChunkCount primes AsyncOpsCount before any worker is queued.
            ' With no chunks no worker closes the stream, so it is closed here.
            Dim xChunkCount As Integer = Me.ChunkCount
            If xChunkCount = 0 Then xFileStream.Close()
            ' With a count of 0 the loop body never runs, which is why the stream is closed on the
            ' line above.
            For xChunkNo = 1 To xChunkCount
                ' Each state object carries the shared stream, the chunk size and a 1-based chunk
                ' number. The first argument is an empty string, and xFileLocalPath is the folder,
                ' not the full file path.
                Dim xDownloadThreadState As New DownloadThreadState(String.Empty, xFileName, xFileLocalPath, xFileStream, Me.ChunkSize, xChunkNo)
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf DownloadFilePart), xDownloadThreadState)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the stock sync in a fixed order: stocks, categories, brands, colours, sizes,
    ''' full-download cleanup, remark templates, barcodes, serial-number balances, batch balances,
    ''' price books, then version-gated settings and RFID data. The labels GetStockCategory and
    ''' GetSerialNumberStock let the full-download branches jump past incremental code. Most
    ''' failures are appended to eRscMaster rather than thrown. Application.DoEvents runs
    ''' throughout, so UI events can fire between steps.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Location ID that filters most of the server queries below.
        Dim xPosLocationID As String = SmartSQLClient.Instance.GetPOSCounterDownload
        ' Base stock query. Each following If overwrites it, so the last condition that holds wins
        ' and the newest qualifying procedure runs. The comparisons are between strings, so they
        ' order correctly only while both sides keep the same fixed-width layout. Example: POS
        ' '2025.1 Build 0000' with DynaMod '2025.1 Build 0000 Hotfix 0000' passes the v02 to v05
        ' tests but fails v06 and v07, so _v05 runs.
        Dim xSQL As String = "Exec pfSyncAcStockCompanySelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        ' And, not AndAlso, is used, so both version properties are read even when the first test
        ' already fails.
        If SmartUpdaterInfo.Instance().POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then xSQL = "Exec pfSyncAcStockCompanySelect_v02 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then xSQL = "Exec pfSyncAcStockCompanySelect_v03 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then xSQL = "Exec pfSyncAcStockCompanySelect_v04 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        If SmartUpdaterInfo.Instance().POSVersion >= "2025.1 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then xSQL = "Exec pfSyncAcStockCompanySelect_v05 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        If SmartUpdaterInfo.Instance().POSVersion >= "2025.1 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then xSQL = "Exec pfSyncAcStockCompanySelect_v06 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then xSQL = "Exec pfSyncAcStockCompanySelect_v07 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"

        Dim xCmdGetItem As New SmartCommand(xSQL)
        xCmdGetItem.SetParameter("AcLocationID", xPosLocationID)
        xCmdGetItem.SetParameter("AcClientSocketID", Me.AcClientSocketID)
        ' IsUpdateOnly is 'N' for a full download and 'Y' otherwise. The same command object is
        ' later either turned into script text for the server-built zip or executed directly on
        ' the incremental path.
        If Me.IsFreshDownloadAll Then
            xCmdGetItem.SetParameter("IsUpdateOnly", "N")
        Else
            xCmdGetItem.SetParameter("IsUpdateOnly", "Y")
        End If

        'Get and prepare download file list.
        If Me.IsFreshDownloadAll Then
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", String.Format("{0} ({1})", "Stock Download", Me.SyncProcessBatchID), "", "")
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            ' The bulk copy uses SmartSQLClient's connection and is closed in Finally. The
            ' 18000-second timeout allows up to five hours for one WriteToServer call.
            Dim xBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            xBulkCopy.BulkCopyTimeout = 18000
            xBulkCopy.DestinationTableName = "DynaModAcStkAll"
            Try
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' A new GUID-based ID per run keeps different sockets and leftover files from
                ' colliding on the same server or local name. This value is used for every file
                ' name in the step.
                Me.FTargetDownloadFileID = String.Format("{0}-Stock-{1}", AcClientSocketID, Guid.NewGuid.ToString)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Compress Data To File..."))
                Application.DoEvents()
                ' The server runs the generated SQL text and stores the result as a zip named
                ' after the ID. The connection string from the login service is rewritten into
                ' SqlClient keywords (Data Source, Initial Catalog, User ID) by plain text
                ' replacement. Any other keyword passes through unchanged.
                SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(xCmdGetItem.GenerateScript(xCmdGetItem.SQL, False), Me.FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                ' The download folder is created on demand, before the first local file is written
                ' into it.
                If Not Directory.Exists(Me.FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(Me.FTargetDownloadDirectory)
                End If
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Download File..."))
                Application.DoEvents()
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim xBinaryServer As Types.Binary
                ' Here the whole zip is fetched in one call, not through the chunked path. When
                ' DownloadFile returns Nothing, no local zip is written.
                xBinaryServer = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(Me.FTargetDownloadFileID & ".zip")
                If xBinaryServer IsNot Nothing Then
                    Using xTargetStream As New FileStream(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        ' The Using block already disposes the stream. The explicit Flush and
                        ' Close make sure all bytes are on disk before the Zip reader opens the
                        ' same path.
                        xBinaryServer.SaveToStream(xTargetStream)
                        xTargetStream.Flush()
                        xTargetStream.Close()
                    End Using
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Rebuilds the staging table for the installed version's schema, testing the
                ' newest tier first so the first match wins. It runs after the download and before
                ' the XML load, so the bulk copy always starts from an empty table.
                If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
                    SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v06()
                Else
                    If SmartUpdaterInfo.Instance().POSVersion >= "2025.1 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
                        SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v05()
                    Else
                        If SmartUpdaterInfo.Instance().POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
                            SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v04()
                        Else
                            If SmartUpdaterInfo.Instance().POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
                                SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v03()
                            Else
                                If SmartUpdaterInfo.Instance().POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                                    SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v02()
                                Else
                                    SmartSQLClient.Instance.DropAndCreateTableAcStkAll()
                                End If
                            End If
                        End If
                    End If
                End If

                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Unzip File..."))
                Application.DoEvents()
                ' Only *.xml entries are extracted into the download folder. The archive is
                ' expected to contain '<ID>.xml', which the next step opens by that exact name.
                Using xZip As New Zip(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                    Dim xTransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
                    xZip.ExtractAll(Me.FTargetDownloadDirectory, xTransferOptions)
                    xZip.Close()
                End Using

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using xDataSet As New DataSet
                    ' The first table in the DataSet is taken as the data. With no column mappings
                    ' set, SqlBulkCopy matches columns by position, so the XML's column order must
                    ' line up with DynaModAcStkAll.
                    xDataSet.ReadXml(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                    Try
                        xBulkCopy.WriteToServer(xDataSet.Tables(0))
                    Catch exBulk As Exception
                        ' A bulk-copy failure on an empty table is reported as 'No stock to
                        ' download.' rather than the exception text. Either message lands in
                        ' eRscMaster, which then blocks the transfer below.
                        If xDataSet.Tables(0).Rows.Count = 0 Then
                            eRscMaster.Add("No stock to download.")
                        Else
                            eRscMaster.Add(exBulk.ToString)
                        End If
                    End Try
                End Using

                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Saving downloaded stocks..."))
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim xSQLX As String = "Exec pfSyncAcStkAllForDownloadAllDynaMod"
                ' The v02 transfer procedure applies from the same version tier that selects the
                ' v02 query.
                If SmartUpdaterInfo.Instance().POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then xSQLX = "Exec pfSyncAcStkAllForDownloadAllDynaMod_v02"
                Dim xCmdTransfer As New SmartSQLClientCommand(xSQLX)
                Dim eParamExe As New SmartAccErrMsgList
                ' The transfer runs only while eRscMaster is empty. eRscMaster is the caller's
                ' list, so an error added before this call, or by any earlier step, also keeps the
                ' staging rows out of the live table.
                If eRscMaster.Count = 0 Then
                    'Do transfer to permanent table.
                    xCmdTransfer.ExecuteNonQueryCommandAsync(eParamExe)
                End If
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Errors from the transfer are appended to the run's list as one text entry.
                If eParamExe.Count > 0 Then
                    eRscMaster.Add(eParamExe.Text)
                End If
            Catch ex As Exception
                ' Any exception elsewhere in the full path, including from download or unzip, ends
                ' up here as its full text. The Finally block still runs afterwards.
                eRscMaster.Add(ex.ToString)
            Finally
                ' Cleanup runs on success and on failure. It closes the bulk copy, deletes the
                ' local zip and XML if present, removes the server zip, and forces the bar to its
                ' maximum.
                xBulkCopy.Close()
                xBulkCopy = Nothing

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                End If

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                End If

                ' An exception from RemoveFile is not caught inside Finally and leaves
                ' SynchronizeData.
                SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile(Me.FTargetDownloadFileID & ".zip")
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
            ' Jumps past the deletion and per-row update code, which runs only for incremental
            ' syncs, to the category step.
            GoTo GetStockCategory
        End If

        ' Incremental path: first apply the deletions the server recorded for this socket, then
        ' upsert changed rows one at a time.
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get deleted stocks..."))
        Application.DoEvents()
        Dim eParamDel As New SmartAccErrMsgList
        Dim xCmdGetDel As New SmartCommand("Exec pfSyncAcClientSocketStockDeleteSelect @AcClientSocketID#s,  @AcLocationID#s")
        xCmdGetDel.SetParameter("AcLocationID", xPosLocationID)
        xCmdGetDel.SetParameter("AcClientSocketID", AcClientSocketID)
        ' If this query fails, its errors stay in eParamDel, are not copied to eRscMaster, and no
        ' deletions are applied.
        Dim dtGetDel As DataTable = xCmdGetDel.ExecuteDataTable(eParamDel)
        If eParamDel.Count = 0 Then
            For Each xRow As DataRow In dtGetDel.Rows
                ' A new error list per row stops one row's failure from blocking the
                ' acknowledgement of later rows.
                eParamDel = New SmartAccErrMsgList
                ' Removes the local item that matches both stock code and UOM, so other UOMs of
                ' the same stock stay.
                Dim xCmdDel As New SmartSQLClientCommand("DELETE AcStkAll WHERE Code = @AcStockID#s AND Uom = @AcStockUOMID#s ")
                xCmdDel.SetParameter("AcStockID", xRow("AcStockID").ToString)
                xCmdDel.SetParameter("AcStockUOMID", xRow("AcStockUOMID").ToString)
                xCmdDel.ExecuteNonQueryCommandAsync(eParamDel)
                ' The server record is marked IsSync = 'Y' with the current server time only after
                ' the local delete succeeded. A failed local delete leaves its record unmarked.
                If eParamDel.Count = 0 Then
                    Dim xCmdUpd As New SmartCommand("UPDATE AcClientSocketStockDelete SET IsSync = 'Y', SyncDate = GETDATE() WHERE AcClientSocketStockDeleteID = @AcClientSocketStockDeleteID#s ")
                    xCmdUpd.SetParameter("AcClientSocketStockDeleteID", xRow("AcClientSocketStockDeleteID").ToString)
                    xCmdUpd.ExecuteNonQueryCommand(eParamDel)
                End If
            Next
        End If

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get updated stocks..."))
        Application.DoEvents()
        ' Fills the inherited dtServerData, recording any error in eRscMaster. The bar is then
        ' rescaled to one step per row.
        dtServerData = xCmdGetItem.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        SmartFileLogger.Instance.WriteToLog("Start (" + dtServerData.Rows.Count.ToString + " records)", "Stock Download", "", "")

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying updated stocks..."))
        Application.DoEvents()
        ' Each changed row is applied through pfSyncAcStkAllAddNewUpdateExistsDynaMod. Columns the
        ' server supplies come from the row. The rest are sent as fixed values: zero amounts, 'N'
        ' flags, SmartMinDate dates, and DBNull for mix, counter and picture. A raw row value that
        ' is DBNull reaches SQL as NULL.
        For Each xRow As DataRow In dtServerData.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim xCmdTransfer As New SqlClient.SqlCommand
            xCmdTransfer.CommandType = CommandType.StoredProcedure
            xCmdTransfer.CommandText = "pfSyncAcStkAllAddNewUpdateExistsDynaMod"
            ' Each row gets up to 60 seconds, and the command is disposed by the Using block after
            ' it runs.
            xCmdTransfer.CommandTimeout = 60
            Using xCmdTransfer
                With xCmdTransfer
                    .Parameters.Add("@Code", SqlDbType.NVarChar).Value = xRow("AcStockID")
                    .Parameters.Add("@Uom", SqlDbType.NVarChar).Value = xRow("AcStockUOMID")
                    ' Every downloaded UOM is sent as its own base UOM with operator 'M', so
                    ' BaseUom always equals Uom here.
                    .Parameters.Add("@IsBaseUom", SqlDbType.NVarChar).Value = "Y"
                    .Parameters.Add("@BaseUom", SqlDbType.NVarChar).Value = xRow("AcStockUOMID")
                    .Parameters.Add("@Operator", SqlDbType.NVarChar).Value = "M"
                    .Parameters.Add("@Conversion_Rate", SqlDbType.Decimal).Value = xRow("StockUOMRate")
                    ' UomPrice and POSPrice both receive StockPOSPrice.
                    .Parameters.Add("@UomPrice", SqlDbType.Decimal).Value = xRow("StockPOSPrice")
                    .Parameters.Add("@BarCode", SqlDbType.NVarChar).Value = xRow("StockBarcode")
                    .Parameters.Add("@POSPrice", SqlDbType.Decimal).Value = xRow("StockPOSPrice")
                    .Parameters.Add("@Description", SqlDbType.NVarChar).Value = xRow("StockDescription1")
                    .Parameters.Add("@Description1", SqlDbType.NVarChar).Value = xRow("StockDescription2")
                    .Parameters.Add("@Category", SqlDbType.NVarChar).Value = xRow("AcStockCategoryID")
                    .Parameters.Add("@Cost", SqlDbType.Decimal).Value = xRow("StockCost")
                    .Parameters.Add("@Price1", SqlDbType.Decimal).Value = xRow("StockPrice1")
                    .Parameters.Add("@Price2", SqlDbType.Decimal).Value = xRow("StockPrice2")
                    .Parameters.Add("@Price3", SqlDbType.Decimal).Value = xRow("StockPrice3")
                    .Parameters.Add("@Price4", SqlDbType.Decimal).Value = xRow("StockPrice4")
                    .Parameters.Add("@Price5", SqlDbType.Decimal).Value = xRow("StockPrice5")
                    .Parameters.Add("@Margin", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@MinimumQty", SqlDbType.Decimal).Value = xRow("QuantityMinimumLevel")
                    .Parameters.Add("@ReOrderQty", SqlDbType.Decimal).Value = xRow("QuantityReorderLevel")
                    .Parameters.Add("@BalanceQty", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@Notes", SqlDbType.NVarChar).Value = xRow("StockNotes")
                    .Parameters.Add("@Grp", SqlDbType.NVarChar).Value = xRow("AcStockGroupID")
                    .Parameters.Add("@Brand", SqlDbType.NVarChar).Value = xRow("AcStockBrandID")
                    .Parameters.Add("@SalesAccount", SqlDbType.NVarChar).Value = String.Empty
                    .Parameters.Add("@SalesReturn", SqlDbType.NVarChar).Value = String.Empty
                    .Parameters.Add("@Colour", SqlDbType.NVarChar).Value = xRow("AcStockColorID")
                    .Parameters.Add("@Sizes", SqlDbType.NVarChar).Value = xRow("AcStockSizeID")
                    .Parameters.Add("@MinimumPrice", SqlDbType.Decimal).Value = xRow("PriceSellAlertLevelMinValue")

                    .Parameters.Add("@UomPoints", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@UomRedeemPoints", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@POSPoints", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@POSRedeemPoints", SqlDbType.Decimal).Value = 0
                    ' ToString turns a DBNull ISBN into an empty string, so this parameter is
                    ' never NULL, unlike the raw values around it.
                    .Parameters.Add("@ISBN", SqlDbType.NVarChar).Value = xRow("StockISBN").ToString
                    .Parameters.Add("@Pwp", SqlDbType.NVarChar).Value = "N"
                    ' The inherited SmartMinDate fills every PWP, promotion, free-item, mix and
                    ' range-discount date, so all those windows are sent with the same fixed
                    ' value.
                    .Parameters.Add("@PwpDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@UomPwpAmount", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@UomPwpPrice", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@POSPwpAmount", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@POSPwpPrice", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@MixID", SqlDbType.NVarChar).Value = DBNull.Value
                    .Parameters.Add("@DiscQty", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@Discount", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@DownloadBal", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@CalcBal", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@UomIsFreeOne", SqlDbType.NVarChar).Value = "N"
                    .Parameters.Add("@POSIsFreeOne", SqlDbType.NVarChar).Value = "N"
                    .Parameters.Add("@PromoPrice", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@PromoStaTime", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@IsSerial", SqlDbType.NVarChar).Value = "N"
                    .Parameters.Add("@IsWeightItem", SqlDbType.NVarChar).Value = xRow("StockIsWeightItem")
                    .Parameters.Add("@StkStaDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@PwpEndDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@FreeStaDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@FreeEndDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@ChPriceExc", SqlDbType.NVarChar).Value = xRow("StockIsOpenPrice")
                    .Parameters.Add("@Counter", SqlDbType.NVarChar).Value = DBNull.Value
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = xRow("EditDate")
                    .Parameters.Add("@MixStaDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@MixEndDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@MixNoOfItem", SqlDbType.Int).Value = 0
                    .Parameters.Add("@MixDiscount", SqlDbType.Decimal).Value = 0
                    .Parameters.Add("@PicturePath", SqlDbType.NVarChar).Value = DBNull.Value
                    .Parameters.Add("@Tax", SqlDbType.Decimal).Value = xRow("StockGovernmentTaxRate")
                    .Parameters.Add("@ArticleNo", SqlDbType.NVarChar).Value = xRow("StockArticleNo")
                    .Parameters.Add("@DiscQtyIsValue", SqlDbType.NVarChar).Value = "N"
                    .Parameters.Add("@Active", SqlDbType.NVarChar).Value = xRow("Active")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = xRow("CreateBy")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = xRow("EditBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = xRow("CreateDate")
                    ' IsFromICenter is always 'Y' for rows applied by this sync.
                    .Parameters.Add("@IsFromICenter", SqlDbType.NChar).Value = "Y"
                    .Parameters.Add("@IsStkGiveFreeDiffItem", SqlDbType.NVarChar).Value = "N"
                    .Parameters.Add("@IsFreeDiffItem", SqlDbType.NVarChar).Value = "N"
                    .Parameters.Add("@FreeDiffItemStaDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@FreeDiffItemEndDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@GiveFreeDiffItemStaDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@GiveFreeDiffItemEndDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@RangeDiscStaDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@RangeDiscEndDate", SqlDbType.DateTime).Value = SmartMinDate
                    .Parameters.Add("@IsRangeDisc", SqlDbType.NChar).Value = "N"
                    .Parameters.Add("@sIsGSTCom", SqlDbType.NChar).Value = xRow("StockIsGSTInclusive")
                    .Parameters.Add("@NotAllowDiscount", SqlDbType.NVarChar).Value = xRow("StockIsNotAllowDiscount")
                    .Parameters.Add("@AcGstTaxCodeSupply", SqlDbType.NVarChar).Value = xRow("AcTaxIDSupply")
                    .Parameters.Add("@IsEnableServiceCharge", SqlDbType.NVarChar).Value = xRow("IsEnableServiceCharge")
                    .Parameters.Add("@StockPrice2IsGSTInclusive", SqlDbType.NVarChar).Value = xRow("StockPrice2IsGSTInclusive")
                    .Parameters.Add("@StockPrice3IsGSTInclusive", SqlDbType.NVarChar).Value = xRow("StockPrice3IsGSTInclusive")
                    .Parameters.Add("@StockPrice4IsGSTInclusive", SqlDbType.NVarChar).Value = xRow("StockPrice4IsGSTInclusive")
                    .Parameters.Add("@StockPrice5IsGSTInclusive", SqlDbType.NVarChar).Value = xRow("StockPrice5IsGSTInclusive")
                    .Parameters.Add("@StockIsOpenQuantity", SqlDbType.NVarChar).Value = xRow("StockIsOpenQuantity")
                    .Parameters.Add("@StockIsSerialNumber", SqlDbType.NVarChar).Value = xRow("StockIsSerialNumber")
                    .Parameters.Add("@AcTaxIDSupplySST", SqlDbType.NVarChar).Value = xRow("AcTaxIDSupplySST")
                    ' Extra parameters are appended only for newer version tiers, so the procedure
                    ' in the target database must accept exactly the set sent. The blocks are
                    ' independent, so a newer installation receives every earlier block as well.
                    If SmartUpdaterInfo.Instance().POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                        .Parameters.Add("@IsEnableQuantityAlertLevelOnSell_Company", SqlDbType.NVarChar).Value = xRow("IsEnableQuantityAlertLevelOnSell_Company")
                        .Parameters.Add("@IsEnableQuantityAlertLevelOnSell_Location", SqlDbType.NVarChar).Value = xRow("IsEnableQuantityAlertLevelOnSell_Location")
                    End If
                    If SmartUpdaterInfo.Instance().POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
                        .Parameters.Add("@IsEnablePOSScan", SqlDbType.NVarChar).Value = xRow("IsEnablePOSScan").ToString
                        .Parameters.Add("@IsStockBindToSalesmanCustomer", SqlDbType.NVarChar).Value = xRow("IsStockBindToSalesmanCustomer").ToString
                        .Parameters.Add("@AcEInvoiceItemClassificationID", SqlDbType.NVarChar).Value = xRow("AcEInvoiceItemClassificationID").ToString
                        .Parameters.Add("@AcEInvoiceItemTaxTypeID", SqlDbType.NVarChar).Value = xRow("AcEInvoiceItemTaxTypeID").ToString
                        .Parameters.Add("@AcEInvoiceItemOriginCountryID", SqlDbType.NVarChar).Value = xRow("AcEInvoiceItemOriginCountryID").ToString
                        .Parameters.Add("@IsStockForceEInvoice", SqlDbType.NVarChar).Value = xRow("IsStockForceEInvoice").ToString
                    End If

                    If SmartUpdaterInfo.Instance().POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
                        .Parameters.Add("@StockTakeAwayCharge", SqlDbType.Decimal).Value = xRow("StockTakeAwayCharge")
                    End If
                    If SmartUpdaterInfo.Instance().POSVersion >= "2025.1 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
                        .Parameters.Add("@StockIsBatchControl", SqlDbType.NVarChar).Value = xRow("StockIsBatchControl")
                        .Parameters.Add("@AcStockBatchSellMethodID", SqlDbType.NVarChar).Value = xRow("AcStockBatchSellMethodID")
                    End If
                    If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
                        .Parameters.Add("@EInvoiceIsNotApplicable", SqlDbType.NVarChar).Value = xRow("EInvoiceIsNotApplicable")
                        .Parameters.Add("@OpticalLensType", SqlDbType.NVarChar).Value = xRow("OpticalLensType").ToString
                    End If
                End With
                'Do transfer to permanent table.
                Dim xErr As New SmartAccErrMsgList
                ' .Result blocks until the asynchronous call finishes, so rows are applied
                ' strictly one after another. A failure adds its text to eRscMaster and the loop
                ' moves on to the next row.
                xErr = SmartSQLClient.Instance.ExecuteNonQueryAsync(xCmdTransfer).Result
                If xErr.Count > 0 Then
                    eRscMaster.Add(xErr.Text)
                End If
            End Using
        Next

' Reached either by falling through from the incremental stock path or by GoTo from the full path.
' Everything from here on runs in both modes.
GetStockCategory:
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock category..."))
        Application.DoEvents()
        Dim CmdGetAcStockCategory As New SmartCommand("Exec pfSyncAcStockCategorySelect @AcLocationID#s")
        CmdGetAcStockCategory.SetParameter("AcLocationID", xPosLocationID)
        ' Categories for this location. Read errors go to eRscMaster; an empty result sets the bar
        ' to a maximum of 0 and skips the loop.
        Dim dtGetAcStockCategory As DataTable = CmdGetAcStockCategory.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtGetAcStockCategory.Rows.Count)

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock category..."))
        Application.DoEvents()
        For Each xRow As DataRow In dtGetAcStockCategory.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim xCmdTransfer As New SqlClient.SqlCommand
            xCmdTransfer.CommandType = CommandType.StoredProcedure
            ' Each category is upserted through pfSyncAcCatAddNewUpdateExists, with audit columns
            ' taken straight from the server row.
            xCmdTransfer.CommandText = "pfSyncAcCatAddNewUpdateExists"
            Using xCmdTransfer
                With xCmdTransfer
                    .Parameters.Add("@Code", SqlDbType.NVarChar).Value = xRow("AcStockCategoryID")
                    .Parameters.Add("@Description", SqlDbType.NVarChar).Value = xRow("AcStockCategoryDesc")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = xRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = xRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = xRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = xRow("EditDate")
                End With
                'Do transfer to permanent table.
                Dim xErr As New SmartAccErrMsgList
                xErr = SmartSQLClient.Instance.ExecuteNonQueryAsync(xCmdTransfer).Result
                If xErr.Count > 0 Then
                    eRscMaster.Add(xErr.Text)
                End If
            End Using
        Next

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock brand..."))
        Application.DoEvents()
        ' Reads all brands with no location filter and upserts each by code: insert when the code
        ' is absent, otherwise overwrite description and audit columns. Nothing is deleted, so
        ' brands removed on the server stay in AcBrand.
        Dim CmdAcBrand As New SmartCommand("Select * From AcStockBrand")
        Dim dtAcBrand As DataTable = CmdAcBrand.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcBrand.Rows.Count)

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock brand..."))
        Application.DoEvents()
        For Each xRow As DataRow In dtAcBrand.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim CmdAcBrandCmdWriteAcBrand As New SmartSQLClientCommand("If Not Exists (Select 1 From AcBrand Where Code = @AcStockBrandID#s) Begin Insert Into AcBrand(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockBrandID#s,@AcStockBrandDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd Else Begin Update AcBrand Set Description=@AcStockBrandDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t Where Code=@AcStockBrandID#s End")
            CmdAcBrandCmdWriteAcBrand.SetParameter("AcStockBrandID", xRow("AcStockBrandID").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("AcStockBrandDesc", xRow("AcStockBrandDesc").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("CreateBy", xRow("CreateBy").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("CreateDate", xRow("CreateDate").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("EditBy", xRow("EditBy").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("EditDate", xRow("EditDate").ToString)
            CmdAcBrandCmdWriteAcBrand.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock color..."))
        Application.DoEvents()
        ' Same upsert pattern as brands, from AcStockColor into AcColour, again with no deletion
        ' of local colours.
        Dim CmdAcColor As New SmartCommand("Select * From AcStockColor")
        Dim dtAcColor As DataTable = CmdAcColor.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcColor.Rows.Count)

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock color..."))
        Application.DoEvents()
        For Each xRow As DataRow In dtAcColor.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim CmdAcColorCmdWriteAcColour As New SmartSQLClientCommand("If Not Exists (Select 1 From AcColour Where Code = @AcStockColorID#s) Begin Insert Into AcColour(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockColorID#s,@AcStockColorDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd Else Begin Update AcColour Set Description=@AcStockColorDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t Where Code=@AcStockColorID#s End")
            CmdAcColorCmdWriteAcColour.SetParameter("AcStockColorID", xRow("AcStockColorID").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("AcStockColorDesc", xRow("AcStockColorDesc").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("CreateBy", xRow("CreateBy").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("CreateDate", xRow("CreateDate").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("EditBy", xRow("EditBy").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("EditDate", xRow("EditDate").ToString)
            CmdAcColorCmdWriteAcColour.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock size..."))
        Application.DoEvents()
        ' Same upsert pattern, from AcStockSize into AcSize.
        Dim CmdAcSize As New SmartCommand("Select * From AcStockSize")
        Dim dtAcSize As DataTable = CmdAcSize.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcSize.Rows.Count)

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock size..."))
        Application.DoEvents()
        For Each xRow As DataRow In dtAcSize.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim CmdAcSizeCmdWriteAcSize As New SmartSQLClientCommand("If Not Exists (Select 1 From AcSize Where Code = @AcStockSizeID#s) Begin Insert Into AcSize(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockSizeID#s,@AcStockSizeDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd Else Begin Update AcSize Set Description=@AcStockSizeDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t Where Code=@AcStockSizeID#s End")
            CmdAcSizeCmdWriteAcSize.SetParameter("AcStockSizeID", xRow("AcStockSizeID").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("AcStockSizeDesc", xRow("AcStockSizeDesc").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("CreateBy", xRow("CreateBy").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("CreateDate", xRow("CreateDate").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("EditBy", xRow("EditBy").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("EditDate", xRow("EditDate").ToString)
            CmdAcSizeCmdWriteAcSize.ExecuteNonQueryCommandAsync(eRscMaster)
        Next


        ' Full download only: removes rows in dependent tables that match no item in AcStkAll.
        ' Afterwards these tables refer only to items present after the stock step. Each statement
        ' is allowed 600 seconds.
        If Me.IsFreshDownloadAll Then
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock category..."))
            Application.DoEvents()
            Dim xCmdDeleteCat As New SqlClient.SqlCommand
            xCmdDeleteCat.CommandType = CommandType.Text
            xCmdDeleteCat.CommandTimeout = 600
            ' Removes categories that no AcStkAll item references, even if the server still lists
            ' them.
            xCmdDeleteCat.CommandText = "DELETE AcCat FROM AcCat a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Category = a.Code)"
            Using xCmdDeleteCat
                'Do transfer to permanent table.
                Dim xErr4CleanCatTable As New SmartAccErrMsgList
                xErr4CleanCatTable = SmartSQLClient.Instance.ExecuteNonQueryAsync(xCmdDeleteCat).Result
                If xErr4CleanCatTable.Count > 0 Then
                    eRscMaster.Add(xErr4CleanCatTable.Text)
                End If
            End Using

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock INCardStockAs..."))
            Application.DoEvents()
            Dim xCmdCleanInCardStockAsTable As New SqlClient.SqlCommand
            xCmdCleanInCardStockAsTable.CommandType = CommandType.Text
            xCmdCleanInCardStockAsTable.CommandTimeout = 600
            ' The card, stamp-card, prepaid and MIFARE cleanups match on the stock code plus UOM
            ' pair, so a row survives only if that exact UOM exists in AcStkAll.
            xCmdCleanInCardStockAsTable.CommandText = "DELETE AcInCardStockAs FROM AcInCardStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"
            Using xCmdCleanInCardStockAsTable
                'Do transfer to permanent table.
                Dim xErr4CleanInCardStockAsTable As New SmartAccErrMsgList
                xErr4CleanInCardStockAsTable = SmartSQLClient.Instance.ExecuteNonQueryAsync(xCmdCleanInCardStockAsTable).Result
                If xErr4CleanInCardStockAsTable.Count > 0 Then
                    eRscMaster.Add(xErr4CleanInCardStockAsTable.Text)
                End If
            End Using

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock INCardStampStockAs..."))
            Application.DoEvents()
            Dim xCmdCleanInCardStampStockAsTable As New SqlClient.SqlCommand
            xCmdCleanInCardStampStockAsTable.CommandType = CommandType.Text
            xCmdCleanInCardStampStockAsTable.CommandTimeout = 600
            xCmdCleanInCardStampStockAsTable.CommandText = "DELETE AcInCardStampStockAs FROM AcInCardStampStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"
            Using xCmdCleanInCardStampStockAsTable
                'Do transfer to permanent table.
                Dim xErr4CleanInCardStampStockAsTable As New SmartAccErrMsgList
                xErr4CleanInCardStampStockAsTable = SmartSQLClient.Instance.ExecuteNonQueryAsync(xCmdCleanInCardStampStockAsTable).Result
                If xErr4CleanInCardStampStockAsTable.Count > 0 Then
                    eRscMaster.Add(xErr4CleanInCardStampStockAsTable.Text)
                End If
            End Using

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock INCardPrepaidStockAs..."))
            Application.DoEvents()
            Dim xCmdCleanInCardPrepaidStockAsTable As New SqlClient.SqlCommand
            xCmdCleanInCardPrepaidStockAsTable.CommandType = CommandType.Text
            xCmdCleanInCardPrepaidStockAsTable.CommandTimeout = 600
            xCmdCleanInCardPrepaidStockAsTable.CommandText = "DELETE AcInCardPrepaidStockAs FROM AcInCardPrepaidStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"
            Using xCmdCleanInCardPrepaidStockAsTable
                'Do transfer to permanent table.
                Dim xErr4CleanInCardPrepaidStockAsTable As New SmartAccErrMsgList
                xErr4CleanInCardPrepaidStockAsTable = SmartSQLClient.Instance.ExecuteNonQueryAsync(xCmdCleanInCardPrepaidStockAsTable).Result
                If xErr4CleanInCardPrepaidStockAsTable.Count > 0 Then
                    eRscMaster.Add(xErr4CleanInCardPrepaidStockAsTable.Text)
                End If
            End Using

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock MIFAREStockAs..."))
            Application.DoEvents()
            Dim xCmdCleanMIFAREStockAs As New SqlClient.SqlCommand
            xCmdCleanMIFAREStockAs.CommandType = CommandType.Text
            xCmdCleanMIFAREStockAs.CommandTimeout = 600
            xCmdCleanMIFAREStockAs.CommandText = "DELETE AcMIFAREStockAs FROM AcMIFAREStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"
            Using xCmdCleanMIFAREStockAs
                'Do transfer to permanent table.
                Dim xErr4CleanMIFAREStockAs As New SmartAccErrMsgList
                xErr4CleanMIFAREStockAs = SmartSQLClient.Instance.ExecuteNonQueryAsync(xCmdCleanMIFAREStockAs).Result
                If xErr4CleanMIFAREStockAs.Count > 0 Then
                    eRscMaster.Add(xErr4CleanMIFAREStockAs.Text)
                End If
            End Using
        End If

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock remark template..."))
        Application.DoEvents()
        ' Template assignments for stocks active at POS in this location whose template header is
        ' active. This result is the complete wanted set for AcStockRemarkTemplateAs.
        Dim xCmdRemarkAs As New SmartCommand("Select tem.* From AcStockRemarkTemplateAs tem Join AcStockRemarkTemplateM a On a.AcStockRemarkTemplateMID=tem.AcStockRemarkTemplateMID Where a.IsActive='Y' And Exists (Select 1 From AcStockLocation stk Where stk.AcCompanyID=tem.AcCompanyID And stk.AcStockID=tem.AcStockID And stk.AcStockUOMID=tem.AcStockUOMID And stk.StockIsActiveAtPOS='Y' And stk.AcLocationID=@AcLocationID#s)")
        xCmdRemarkAs.SetParameter("AcLocationID", xPosLocationID)
        Dim xDTRemarkAs As DataTable = xCmdRemarkAs.ExecuteDataTable(eRscMaster)
        ' The whole remark-template step is skipped when eRscMaster already holds an error,
        ' including one from an earlier step or from the caller.
        If eRscMaster.Count = 0 Then
            ' With assignments, headers, details and assignments are synced in three bar steps.
            ' With none, the Else branch clears the local assignments but leaves headers and
            ' details untouched.
            If xDTRemarkAs.Rows.Count > 0 Then

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 3)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock remark template..."))
                Application.DoEvents()

                Dim xCmdM As New SmartCommand("Select * From AcStockRemarkTemplateM")
                Dim xDTM As DataTable = xCmdM.ExecuteDataTable(eRscMaster)

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim xCmdD As New SmartCommand("Select b.* From AcStockRemarkTemplateD b Join AcStockRemarkTemplateM a On a.AcStockRemarkTemplateMID=b.AcStockRemarkTemplateMID Where a.IsActive='Y'")
                Dim xDTD As DataTable = xCmdD.ExecuteDataTable(eRscMaster)

                ' On a full download the three local template tables are wiped before reloading.
                ' The wipe runs only if every server read so far succeeded, so a failed read never
                ' leaves them empty.
                If eRscMaster.Count = 0 And Me.IsFreshDownloadAll Then
                    Dim xCmdDeleteTable As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs; Delete AcStockRemarkTemplateD; Delete AcStockRemarkTemplateM")
                    xCmdDeleteTable.ExecuteNonQueryCommandAsync(eRscMaster)
                End If

                ' Active headers are inserted only when their ID is absent, and existing headers
                ' are never updated here. A changed description arrives only through a full
                ' download's wipe and reload.
                For Each xRow As DataRow In xDTM.Select("IsActive='Y'")
                    Dim xCmdIns As New SmartSQLClientCommand("Insert Into AcStockRemarkTemplateM(AcStockRemarkTemplateMID,AcStockRemarkTemplateMDesc,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcStockRemarkTemplateMID#s,@AcStockRemarkTemplateMDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s Where Not Exists (Select 1 From AcStockRemarkTemplateM Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s)")
                    xCmdIns.SetParameter("AcStockRemarkTemplateMID", xRow("AcStockRemarkTemplateMID").ToString)
                    xCmdIns.SetParameter("AcStockRemarkTemplateMDesc", xRow("AcStockRemarkTemplateMDesc").ToString)
                    xCmdIns.SetParameter("CreateBy", xRow("CreateBy").ToString)
                    xCmdIns.SetParameter("CreateDate", xRow("CreateDate").ToString)
                    xCmdIns.SetParameter("EditBy", xRow("EditBy").ToString)
                    xCmdIns.SetParameter("EditDate", xRow("EditDate").ToString)
                    xCmdIns.SetParameter("Stamp", xRow("Stamp").ToString)
                    xCmdIns.ExecuteNonQueryCommandAsync(eRscMaster)
                Next

                ' Inactive headers are removed locally together with their details and
                ' assignments.
                For Each xRow As DataRow In xDTM.Select("IsActive='N'")
                    Dim xCmdDel As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s ; Delete AcStockRemarkTemplateD Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s ;Delete AcStockRemarkTemplateM Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s")
                    xCmdDel.SetParameter("AcStockRemarkTemplateMID", xRow("AcStockRemarkTemplateMID").ToString)
                    xCmdDel.ExecuteNonQueryCommandAsync(eRscMaster)
                Next

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Details come only from active headers and, like headers, are inserted only when
                ' their ID is missing.
                For Each xRow As DataRow In xDTD.Rows
                    Dim xCmdIns As New SmartSQLClientCommand("Insert Into AcStockRemarkTemplateD(AcStockRemarkTemplateDID,AcStockRemarkTemplateMID,DisplaySeq,ParamLabelText,ParamType,IsRequire,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcStockRemarkTemplateDID#s,@AcStockRemarkTemplateMID#s,@DisplaySeq#s,@ParamLabelText#s,@ParamType#s,@IsRequire#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s Where Not Exists (Select 1 From AcStockRemarkTemplateD Where AcStockRemarkTemplateDID=@AcStockRemarkTemplateDID#s)")
                    xCmdIns.SetParameter("AcStockRemarkTemplateDID", xRow("AcStockRemarkTemplateDID").ToString)
                    xCmdIns.SetParameter("AcStockRemarkTemplateMID", xRow("AcStockRemarkTemplateMID").ToString)
                    xCmdIns.SetParameter("DisplaySeq", xRow("DisplaySeq").ToString)
                    xCmdIns.SetParameter("ParamLabelText", xRow("ParamLabelText").ToString)
                    xCmdIns.SetParameter("ParamType", xRow("ParamType").ToString)
                    xCmdIns.SetParameter("IsRequire", xRow("IsRequire").ToString)
                    xCmdIns.SetParameter("CreateBy", xRow("CreateBy").ToString)
                    xCmdIns.SetParameter("CreateDate", xRow("CreateDate").ToString)
                    xCmdIns.SetParameter("EditBy", xRow("EditBy").ToString)
                    xCmdIns.SetParameter("EditDate", xRow("EditDate").ToString)
                    xCmdIns.SetParameter("Stamp", xRow("Stamp").ToString)
                    xCmdIns.ExecuteNonQueryCommandAsync(eRscMaster)
                Next

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Removes each local assignment whose ID is missing from xDTRemarkAs. Assignments
                ' dropped on the server, or no longer active at this location, disappear locally.
                ' The Select filter wraps the ID in single quotes.
                Dim xCmdHas As New SmartSQLClientCommand("Select AcStockRemarkTemplateAsID From AcStockRemarkTemplateAs")
                Dim xDTHas As DataTable = xCmdHas.ExecuteDataTable
                For Each xRow As DataRow In xDTHas.Rows
                    If (xDTRemarkAs.Select("AcStockRemarkTemplateAsID='" + xRow("AcStockRemarkTemplateAsID").ToString + "'").Length = 0) Then
                        Dim xCmdDel As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs Where AcStockRemarkTemplateAsID=@AcStockRemarkTemplateAsID#s")
                        xCmdDel.SetParameter("AcStockRemarkTemplateAsID", xRow("AcStockRemarkTemplateAsID").ToString)
                        xCmdDel.ExecuteNonQueryCommandAsync(eRscMaster)
                    End If
                Next

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, xDTRemarkAs.Rows.Count)
                ' Inserts each wanted assignment that is not yet present. Together with the
                ' removals above, the local table ends with the same IDs as the server result.
                For Each xRow As DataRow In xDTRemarkAs.Rows
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim xCmdIns As New SmartSQLClientCommand("Insert Into AcStockRemarkTemplateAs (AcStockRemarkTemplateAsID,AcStockRemarkTemplateMID,AcCompanyID,AcStockID,AcStockUOMID,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcStockRemarkTemplateAsID#s,@AcStockRemarkTemplateMID#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s Where Not Exists (Select 1 From AcStockRemarkTemplateAs Where AcStockRemarkTemplateAsID=@AcStockRemarkTemplateAsID#s)")
                    xCmdIns.SetParameter("AcStockRemarkTemplateAsID", xRow("AcStockRemarkTemplateAsID").ToString)
                    xCmdIns.SetParameter("AcStockRemarkTemplateMID", xRow("AcStockRemarkTemplateMID").ToString)
                    xCmdIns.SetParameter("AcCompanyID", xRow("AcCompanyID").ToString)
                    xCmdIns.SetParameter("AcStockID", xRow("AcStockID").ToString)
                    xCmdIns.SetParameter("AcStockUOMID", xRow("AcStockUOMID").ToString)
                    xCmdIns.SetParameter("CreateBy", xRow("CreateBy").ToString)
                    xCmdIns.SetParameter("CreateDate", xRow("CreateDate").ToString)
                    xCmdIns.SetParameter("EditBy", xRow("EditBy").ToString)
                    xCmdIns.SetParameter("EditDate", xRow("EditDate").ToString)
                    xCmdIns.SetParameter("Stamp", xRow("Stamp").ToString)
                    xCmdIns.ExecuteNonQueryCommandAsync(eRscMaster)
                Next

            Else
                ' No assignment qualifies for this location, so every local assignment is removed.
                Dim xCmdDeleteTable As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs")
                xCmdDeleteTable.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
        End If

        ' Barcodes follow the same full/incremental split as stocks, driven by IsUpdateOnly.
        Dim CmdGetBarcode As New SmartCommand("Exec pfSyncAcStockBarcodeSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        CmdGetBarcode.SetParameter("AcLocationID", xPosLocationID)
        CmdGetBarcode.SetParameter("AcClientSocketID", AcClientSocketID)
        If Me.IsFreshDownloadAll Then
            CmdGetBarcode.SetParameter("IsUpdateOnly", "N")
        Else
            CmdGetBarcode.SetParameter("IsUpdateOnly", "Y")
        End If

        'Get and prepare download file list.
        If Me.IsFreshDownloadAll Then
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Stock Barcode Download", "", "")
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            ' Full path: all barcodes are loaded into the staging table iCenterAcStkMultiBarcode,
            ' then swapped into AcStkMultiBarcode inside one transaction.
            Dim xBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            xBulkCopy.BulkCopyTimeout = 18000
            xBulkCopy.DestinationTableName = "iCenterAcStkMultiBarcode"
            Try

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Me.FTargetDownloadFileID = String.Format("{0}-StockBarcode-{1}", AcClientSocketID, Guid.NewGuid.ToString)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get multi barcode file..."))
                Application.DoEvents()
                SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(CmdGetBarcode.GenerateScript(CmdGetBarcode.SQL, False), Me.FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not Directory.Exists(Me.FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(Me.FTargetDownloadDirectory)
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Download multi barcode file..."))
                Application.DoEvents()
                Dim xBinaryServer As Types.Binary
                xBinaryServer = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(Me.FTargetDownloadFileID & ".zip")
                If xBinaryServer IsNot Nothing Then
                    Using xTargetStream As New FileStream(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        xBinaryServer.SaveToStream(xTargetStream)
                        xTargetStream.Flush()
                        xTargetStream.Close()
                    End Using
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Create multi barcode table..."))
                Application.DoEvents()
                ' The staging table is rebuilt after the download and before extraction, so it
                ' holds only this run's rows.
                SmartSQLClient.Instance.DropAndCreateTableAcStkMultiBarcode()

                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Unzip multi barcode file..."))
                Application.DoEvents()
                Using xZip As New Zip(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                    Dim xTransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
                    xZip.ExtractAll(Me.FTargetDownloadDirectory, xTransferOptions)
                    xZip.Close()
                End Using

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Load unzipped multi barcode file..."))
                Application.DoEvents()
                Using xDataSet As New DataSet
                    xDataSet.ReadXml(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                    ' An empty file skips the bulk copy and leaves staging empty. The swap below
                    ' then truncates AcStkMultiBarcode and inserts nothing, so a full download
                    ' with no barcodes clears the live table.
                    If xDataSet.Tables(0).Rows.Count > 0 Then
                        Try
                            xBulkCopy.WriteToServer(xDataSet.Tables(0))
                        Catch ex As Exception
                            eRscMaster.Add(ex.Message)
                        End Try
                    End If
                End Using
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply multi barcode data..."))
                Application.DoEvents()
                ' SET XACT_ABORT ON makes any runtime error roll back the whole transaction. The
                ' live table is either fully replaced or left as it was.
                Dim xSB As New Text.StringBuilder
                xSB.AppendLine("SET XACT_ABORT ON")
                xSB.AppendLine("BEGIN TRAN")
                xSB.AppendLine("TRUNCATE TABLE AcStkMultiBarcode")
                xSB.AppendLine("INSERT INTO AcStkMultiBarcode (StockID,Uom,Barcode)")
                xSB.AppendLine("SELECT StockID,Uom,Barcode FROM iCenterAcStkMultiBarcode")
                xSB.AppendLine("COMMIT")

                Dim CmdStr As New SmartSQLClientCommand(xSB.ToString())
                Dim xErr As New SmartAccErrMsgList
                ' The swap runs only while eRscMaster is empty. Any earlier error in the run, even
                ' one from the stock step, keeps the existing barcodes.
                If eRscMaster.Count = 0 Then
                    CmdStr.ExecuteNonQueryCommandAsync(xErr)
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                If xErr.Count > 0 Then
                    eRscMaster.Add(xErr.Text)
                End If

            Catch ex As Exception
                eRscMaster.Add(ex.ToString)
            Finally
                xBulkCopy.Close()
                xBulkCopy = Nothing
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local barcode file..."))
                Application.DoEvents()
                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                End If

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                End If
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server barcode file..."))
                Application.DoEvents()
                SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile(String.Format("{0}.zip", Me.FTargetDownloadFileID))
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
            ' Jumps past the incremental per-barcode loop to the serial-number step.
            GoTo GetSerialNumberStock
        End If

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock barcodes..."))
        Application.DoEvents()
        Dim dtServerDataBarcode As DataTable = CmdGetBarcode.ExecuteDataTable(eRscMaster)
        SmartFileLogger.Instance.WriteToLog("Start (" + dtServerDataBarcode.Rows.Count.ToString + " records)", "StockBarcode Download", "", "")
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerDataBarcode.Rows.Count)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock barcodes..."))
        Application.DoEvents()
        ' Incremental: each row first deletes every existing row with its barcode, then inserts
        ' the new mapping. A barcode ends up pointing at one stock and UOM, and the last row
        ' processed for it wins.
        For Each xRow As DataRow In dtServerDataBarcode.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim xCmdTransfer As New SmartSQLClientCommand("Delete AcStkMultiBarcode Where Barcode=@Barcode#s" & _
                                                          "Insert Into AcStkMultiBarcode (StockID,Uom,Barcode)" & _
                                                          "Select @StockID#s,@Uom#s,@Barcode#s")
            xCmdTransfer.SetParameter("StockID", xRow("StockID").ToString)
            xCmdTransfer.SetParameter("Uom", xRow("Uom").ToString)
            xCmdTransfer.SetParameter("Barcode", xRow("Barcode").ToString)

            'Do transfer to permanent table.
            xCmdTransfer.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

' Serial-number balances are always downloaded in full, whatever IsFreshDownloadAll says. They are
' fetched only when at least one local item has StockIsSerialNumber = 'Y'.
GetSerialNumberStock:
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get serial number stock..."))
        Application.DoEvents()
        Dim eParamGetSerialNumberStock As New SmartAccErrMsgList
        Dim CmdIsSerialNumberStockExists As New SmartSQLClientCommand("Select Top 1 Code From AcStkAll (NOLOCK) Where StockIsSerialNumber ='Y'")
        ' TOP 1 with NOLOCK is an existence check that does not wait on locks. If the check fails,
        ' its error stays in eParamGetSerialNumberStock, the step is skipped, and nothing is added
        ' to eRscMaster.
        Dim dtIsSerialNumberStockExists As DataTable = CmdIsSerialNumberStockExists.ExecuteDataTable(eParamGetSerialNumberStock)
        If eParamGetSerialNumberStock.Count = 0 AndAlso dtIsSerialNumberStockExists.Rows.Count > 0 Then

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get serial number stocks..."))
            Application.DoEvents()
            Dim CmdGetSerialNumberStock As New SmartCommand("Exec pfSyncAcStockSerialNumberSelect @AcLocationID#s")
            CmdGetSerialNumberStock.SetParameter("AcLocationID", xPosLocationID)

            'Get and prepare download file list.
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Serial Number Download", "", "")
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            ' Same zip, unzip, bulk-load and transfer sequence as the stock step, with
            ' DynaModAcStockSerialBalanceLocation as staging.
            Dim xBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            xBulkCopy.BulkCopyTimeout = 18000
            xBulkCopy.DestinationTableName = "DynaModAcStockSerialBalanceLocation"
            Try

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Me.FTargetDownloadFileID = String.Format("{0}-SerialNumber-{1}", AcClientSocketID, Guid.NewGuid.ToString)
                SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(CmdGetSerialNumberStock.GenerateScript(False), Me.FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not Directory.Exists(Me.FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(Me.FTargetDownloadDirectory)
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim xBinaryServer As Types.Binary = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(Me.FTargetDownloadFileID & ".zip")
                If xBinaryServer IsNot Nothing Then
                    Using xTargetStream As New FileStream(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        xBinaryServer.SaveToStream(xTargetStream)
                        xTargetStream.Flush()
                        xTargetStream.Close()
                    End Using
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The staging table is truncated rather than recreated, so its existing columns
                ' must fit the XML. Errors go to the step's own list, which gates the transfer.
                Dim xCmdTruncate As New SmartSQLClientCommand("Truncate Table DynaModAcStockSerialBalanceLocation")
                xCmdTruncate.ExecuteNonQueryCommandAsync(eParamGetSerialNumberStock)
                Using xZip As New Zip(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                    Dim xTransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
                    xZip.ExtractAll(Me.FTargetDownloadDirectory, xTransferOptions)
                    xZip.Close()
                End Using

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using xDataSet As New DataSet
                    xDataSet.ReadXml(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                    If xDataSet.Tables(0).Rows.Count > 0 Then
                        Try
                            xBulkCopy.WriteToServer(xDataSet.Tables(0))
                        Catch ex As Exception
                            eParamGetSerialNumberStock.Add(ex.Message)
                        End Try
                    End If
                End Using
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim CmdTransferToPermTable As New SmartSQLClientCommand("Exec pfSyncAcStockSerialBalanceLocationForDownloadAll")

                'Do transfer to permanent table.
                If eParamGetSerialNumberStock.Count = 0 Then
                    ' This transfer is gated by the step's own error list, not eRscMaster, so
                    ' errors from earlier steps do not block it.
                    CmdTransferToPermTable.ExecuteNonQueryCommandAsync(eParamGetSerialNumberStock)
                End If
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Step errors are copied to the run's list only at the end, as one text entry.
                If eParamGetSerialNumberStock.Count > 0 Then
                    eRscMaster.Add(eParamGetSerialNumberStock.Text)
                End If

            Catch ex As Exception
                eRscMaster.Add(ex.ToString)
            Finally
                xBulkCopy.Close()
                xBulkCopy = Nothing
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local serial number stock file..."))
                Application.DoEvents()
                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                End If

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                End If
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server serial number stock file..."))
                Application.DoEvents()
                SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile(Me.FTargetDownloadFileID & ".zip")
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
        End If

' Same pattern as the serial-number step. It is triggered by any local item with
' StockIsBatchControl = 'Y' and loads DynaModAcStockBatchBalanceLocation before the transfer
' procedure.
GetBatchNumberStock:
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get batch number stock..."))
        Application.DoEvents()
        Dim eParamGetBatchNumberStock As New SmartAccErrMsgList
        Dim CmdIsBatchNumberStockExists As New SmartSQLClientCommand("Select Top 1 Code From AcStkAll (NOLOCK) Where StockIsBatchControl ='Y'")
        Dim dtIsBatchNumberStockExists As DataTable = CmdIsBatchNumberStockExists.ExecuteDataTable(eParamGetBatchNumberStock)
        If eParamGetBatchNumberStock.Count = 0 AndAlso dtIsBatchNumberStockExists.Rows.Count > 0 Then

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get batch number stocks..."))
            Application.DoEvents()
            Dim CmdGetBatchNumberStock As New SmartCommand("Exec pfSyncAcStockBatchNumberSelect @AcLocationID#s")
            CmdGetBatchNumberStock.SetParameter("AcLocationID", xPosLocationID)

            'Get and prepare download file list.
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Batch Number Download", "", "")
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            Dim xBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            xBulkCopy.BulkCopyTimeout = 18000
            xBulkCopy.DestinationTableName = "DynaModAcStockBatchBalanceLocation"
            Try

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Me.FTargetDownloadFileID = String.Format("{0}-BatchNumber-{1}", AcClientSocketID, Guid.NewGuid.ToString)
                SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(CmdGetBatchNumberStock.GenerateScript(False), Me.FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not Directory.Exists(Me.FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(Me.FTargetDownloadDirectory)
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim xBinaryServer As Types.Binary = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(Me.FTargetDownloadFileID & ".zip")
                If xBinaryServer IsNot Nothing Then
                    Using xTargetStream As New FileStream(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        xBinaryServer.SaveToStream(xTargetStream)
                        xTargetStream.Flush()
                        xTargetStream.Close()
                    End Using
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim xCmdTruncate As New SmartSQLClientCommand("Truncate Table DynaModAcStockBatchBalanceLocation")
                xCmdTruncate.ExecuteNonQueryCommandAsync(eParamGetBatchNumberStock)
                Using xZip As New Zip(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                    Dim xTransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
                    xZip.ExtractAll(Me.FTargetDownloadDirectory, xTransferOptions)
                    xZip.Close()
                End Using

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using xDataSet As New DataSet
                    xDataSet.ReadXml(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                    If xDataSet.Tables(0).Rows.Count > 0 Then
                        Try
                            xBulkCopy.WriteToServer(xDataSet.Tables(0))
                        Catch ex As Exception
                            eParamGetBatchNumberStock.Add(ex.Message)
                        End Try
                    End If
                End Using
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim CmdTransferToPermTable As New SmartSQLClientCommand("Exec pfSyncAcStockBatchBalanceLocationForDownloadAll")

                'Do transfer to permanent table.
                If eParamGetBatchNumberStock.Count = 0 Then
                    ' As with serial numbers, only this step's own errors can prevent the batch
                    ' transfer.
                    CmdTransferToPermTable.ExecuteNonQueryCommandAsync(eParamGetBatchNumberStock)
                End If
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                If eParamGetBatchNumberStock.Count > 0 Then
                    eRscMaster.Add(eParamGetBatchNumberStock.Text)
                End If

            Catch ex As Exception
                eRscMaster.Add(ex.ToString)
            Finally
                xBulkCopy.Close()
                xBulkCopy = Nothing
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local Batch number stock file..."))
                Application.DoEvents()
                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                End If

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                End If
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server Batch number stock file..."))
                Application.DoEvents()
                SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile(Me.FTargetDownloadFileID & ".zip")
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
        End If

        'SmartPriceBook
GetPriceBookHol:            'PriceBookHol
        ' Price-book headers are always requested in full (IsUpdateOnly 'N'), even on incremental
        ' syncs. eParamPriceBookHol holds read errors and eParamPriceBookHas holds write errors.
        Dim eParamPriceBookHol As New SmartAccErrMsgList
        Dim eParamPriceBookHas As New SmartAccErrMsgList
        Dim xCmdPriceBookHol As New SmartCommand("Exec pfSyncAcStockPriceBookMSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        xCmdPriceBookHol.SetParameter("AcLocationID", xPosLocationID)
        xCmdPriceBookHol.SetParameter("AcClientSocketID", AcClientSocketID)
        xCmdPriceBookHol.SetParameter("IsUpdateOnly", "N")
        Dim xDTPriceBookHol As DataTable = xCmdPriceBookHol.ExecuteDataTable(eParamPriceBookHol)
        If eParamPriceBookHol.Count = 0 Then
            ' Local header and detail tables are emptied on a full download, and also whenever the
            ' server returns no headers. Trace for an incremental run with zero headers: both
            ' tables are truncated, the upsert and stale-header loops do nothing, and the detail
            ' download is skipped.
            If Me.IsFreshDownloadAll Or xDTPriceBookHol.Rows.Count = 0 Then
                Dim xCmdEmptyTable As New SmartSQLClientCommand("Truncate Table AcStockPriceBookM; Truncate Table AcStockPriceBookD")
                xCmdEmptyTable.ExecuteNonQueryCommandAsync(eParamPriceBookHas)
            End If

            For Each xRowTemp In xDTPriceBookHol.Rows
                ' Upserts by header ID: insert when absent, otherwise update description and
                ' flags.
                Dim CmdTransPB As New SmartSQLClientCommand("If Not Exists(Select 1 From AcStockPriceBookM Where AcStockPRiceBookMID=@AcStockPriceBookMID#s)" & _
                                                            "Begin Insert Into AcStockPriceBookM (AcStockPriceBookMID,AcStockPriceBookMDesc,IsApplyToAllCustomer,IsActive,IsPriceExclusive) Select @AcStockPriceBookMID#s,@AcStockPriceBookMDesc#s,@IsApplyToAllCustomer#s,@IsActive#s,@IsPriceExclusive#s End Else " & _
                                                            "Begin Update AcStockPriceBookM Set AcStockPriceBookMDesc=@AcStockPriceBookMDesc#s,IsApplyToAllCustomer=@IsApplyToAllCustomer#s,IsActive=@IsActive#s,IsPriceExclusive=@IsPriceExclusive#s Where AcStockPriceBookMID = @AcStockPriceBookMID#s End")
                CmdTransPB.SetParameter("AcStockPriceBookMID", xRowTemp("AcStockPriceBookMID").ToString)
                CmdTransPB.SetParameter("AcStockPriceBookMDesc", xRowTemp("AcStockPriceBookMDesc").ToString)
                CmdTransPB.SetParameter("IsApplyToAllCustomer", xRowTemp("IsApplyToAllCustomer").ToString)
                CmdTransPB.SetParameter("IsActive", xRowTemp("IsActive").ToString)
                CmdTransPB.SetParameter("IsPriceExclusive", xRowTemp("IsPriceExclusive").ToString)
                CmdTransPB.ExecuteNonQueryCommandAsync(eParamPriceBookHas)
                ' Errors in this list are added to eRscMaster and then cleared, so each is
                ' reported once.
                If eParamPriceBookHas.Count > 0 Then
                    eRscMaster.Add(eParamPriceBookHas.Text)
                    eParamPriceBookHas.Clear()
                End If
            Next

            ' Incremental only: local headers missing from the server list are deleted together
            ' with their details, so the local header IDs end up matching the server's.
            If (Not Me.IsFreshDownloadAll) And xDTPriceBookHol.Rows.Count > 0 Then
                Dim CmdTransPB As New SmartSQLClientCommand("Select AcStockPriceBookMID From AcStockPriceBookM")
                Dim DTPriceBook As DataTable = CmdTransPB.ExecuteDataTable(eParamPriceBookHas)
                ' CmdPBD serves only as a text builder. GenerateScript turns the parameterized
                ' 'AcStockPriceBookMID=@...' into a literal filter for DataTable.Select. The
                ' command is reused on each pass, with its SQL reset before the new value is set.
                Dim CmdPBD As New SmartCommand("")
                For Each xRowPB As DataRow In DTPriceBook.Rows
                    CmdPBD.SQL = "AcStockPriceBookMID=@AcStockPriceBookMID#s"
                    CmdPBD.SetParameter("AcStockPriceBookMID", xRowPB("AcStockPriceBookMID").ToString)
                    If xDTPriceBookHol.Select(CmdPBD.GenerateScript(False)).Length = 0 Then
                        Dim xCmdSwapPB As New SmartSQLClientCommand("Delete AcStockPriceBookM Where AcStockPriceBookMID=@AcStockPriceBookMID#s ; Delete AcStockPriceBookD Where AcStockPriceBookMID=@AcStockPriceBookMID#s")
                        xCmdSwapPB.SetParameter("AcStockPriceBookMID", xRowPB("AcStockPriceBookMID").ToString)
                        xCmdSwapPB.ExecuteNonQueryCommandAsync(eParamPriceBookHas)
                    End If
                Next
            End If
            ' Any write errors still in the list, such as from the truncate or the deletions, are
            ' reported here.
            If eParamPriceBookHas.Count > 0 Then
                eRscMaster.Add(eParamPriceBookHas.Text)
            End If
        Else
            eRscMaster.Add(eParamPriceBookHol.Text)
        End If

        ' Details are fetched only when headers exist and were read without error. Both lists are
        ' cleared so this stage's gating starts from nothing.
        If eParamPriceBookHol.Count = 0 AndAlso xDTPriceBookHol.Rows.Count > 0 Then
            eParamPriceBookHol.Clear()
            eParamPriceBookHas.Clear()

            Dim xCmdPriceBookDtl As New SmartCommand("Exec pfSyncAcStockPriceBookDSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
            xCmdPriceBookDtl.SetParameter("AcLocationID", xPosLocationID)
            xCmdPriceBookDtl.SetParameter("AcClientSocketID", AcClientSocketID)
            xCmdPriceBookDtl.SetParameter("IsUpdateOnly", "N")

            'Get and prepare download file list.
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Price Book Download", "", "")
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)
            Dim xBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            xBulkCopy.BulkCopyTimeout = 18000
            xBulkCopy.DestinationTableName = "DynaModAcStockPriceBookD"
            Try
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Me.FTargetDownloadFileID = String.Format("{0}-PriceBook-{1}", AcClientSocketID, Guid.NewGuid.ToString)
                SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(xCmdPriceBookDtl.GenerateScript(False), Me.FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not Directory.Exists(Me.FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(Me.FTargetDownloadDirectory)
                End If
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim xBinaryServer As Types.Binary
                xBinaryServer = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(Me.FTargetDownloadFileID & ".zip")
                If xBinaryServer IsNot Nothing Then
                    Using xTargetStream As New FileStream(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        xBinaryServer.SaveToStream(xTargetStream)
                        xTargetStream.Flush()
                        xTargetStream.Close()
                    End Using
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The staging table DynaModAcStockPriceBookD is rebuilt before extraction.
                SmartSQLClient.Instance.DropAndCreateTableDynaModAcStockPriceBookD()
                Using xZip As New Zip(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                    Dim xTransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
                    xZip.ExtractAll(Me.FTargetDownloadDirectory, xTransferOptions)
                    xZip.Close()
                End Using

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using xDataSet As New DataSet
                    xDataSet.ReadXml(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                    If xDataSet.Tables(0).Rows.Count > 0 Then
                        Try
                            xBulkCopy.WriteToServer(xDataSet.Tables(0))
                        Catch ex As Exception
                            eParamPriceBookHas.Add(ex.Message)
                        End Try
                    End If
                End Using

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The XACT_ABORT swap replaces AcStockPriceBookD completely from staging. It runs
                ' only when this stage recorded no error.
                Dim xSB As New Text.StringBuilder
                xSB.AppendLine("SET XACT_ABORT ON")
                xSB.AppendLine("BEGIN TRAN")
                xSB.AppendLine("TRUNCATE TABLE AcStockPriceBookD")
                xSB.AppendLine("INSERT INTO AcStockPriceBookD (AcStockPriceBookDID,AcStockPriceBookMID,AcCompanyID,AcStockID,AcStockUOMID,PriceBookPrice,PriceBookIsTaxInclusive)")
                xSB.AppendLine("SELECT AcStockPriceBookDID,AcStockPriceBookMID,AcCompanyID,AcStockID,AcStockUOMID,PriceBookPrice,PriceBookIsTaxInclusive FROM DynaModAcStockPriceBookD")
                xSB.AppendLine("COMMIT")

                Dim CmdStr As New SmartSQLClientCommand(xSB.ToString())
                If eParamPriceBookHas.Count = 0 Then
                    CmdStr.ExecuteNonQueryCommandAsync(eParamPriceBookHas)
                End If
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                If eParamPriceBookHas.Count > 0 Then
                    eRscMaster.Add(eParamPriceBookHas.Text)
                End If

            Catch ex As Exception
                eRscMaster.Add(ex.ToString())
            Finally
                xBulkCopy.Close()
                xBulkCopy = Nothing
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local stock price book file..."))
                Application.DoEvents()

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                End If

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                End If
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server stock price book file..."))
                Application.DoEvents()
                SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile(Me.FTargetDownloadFileID & ".zip")
                ' Unlike the other Finally blocks, this one advances the bar by one step instead
                ' of setting it to its maximum.
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            End Try
        End If

        ' Copies the POS company's quantity-alert settings into SysSetting. The UPDATE has no
        ' WHERE clause, so every SysSetting row receives the values. If there are several company
        ' rows, the last one applied wins.
        If SmartUpdaterInfo.Instance().POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
            Dim eParamPosQty As New SmartAccErrMsgList
            Dim ePosQty As New SmartAccErrMsgList
            Dim xCmdPosQty2 As New SmartCommand("SELECT IsEnableQuantityAlertLevelOnSellForPOS, QuantityAlertLevelOnSellMethodForPOS From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            xCmdPosQty2.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload())
            Dim xDTPosQty2 As DataTable = xCmdPosQty2.ExecuteDataTable(eParamPosQty)
            If eParamPosQty.Count = 0 Then
                For Each xRowPosQty2 As DataRow In xDTPosQty2.Rows
                    Dim xCmdUpdPosQty2 As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableQuantityAlertLevelOnSellForPOS = @IsEnableQuantityAlertLevelOnSellForPOS#s, QuantityAlertLevelOnSellMethodForPOS = @QuantityAlertLevelOnSellMethodForPOS#s")
                    xCmdUpdPosQty2.SetParameter("IsEnableQuantityAlertLevelOnSellForPOS", xRowPosQty2("IsEnableQuantityAlertLevelOnSellForPOS").ToString)
                    xCmdUpdPosQty2.SetParameter("QuantityAlertLevelOnSellMethodForPOS", xRowPosQty2("QuantityAlertLevelOnSellMethodForPOS").ToString)
                    xCmdUpdPosQty2.ExecuteNonQueryCommandAsync(ePosQty)

                    If ePosQty.Count > 0 Then
                        eRscMaster.Add(ePosQty.Text)
                    End If
                Next
            Else
                eRscMaster.Add(eParamPosQty.Text)
            End If
        End If

        ' Same copy pattern for the offline-sales flag. The source column IsEnable...ForPOS feeds
        ' the target column Is...ForPOS, and errors go straight to eRscMaster.
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.3 Build 0000 Hotfix 0000" Then
            Dim xCmdQuantityAlertLv As New SmartCommand("Select IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS From AcCompanySystemSetting Where AcCompanyID=@AcCompanyID#s")
            xCmdQuantityAlertLv.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim xDTGetQuantityAlertLv As DataTable = xCmdQuantityAlertLv.ExecuteDataTable(eRscMaster)
            For Each xRowQuantityAlertLv As DataRow In xDTGetQuantityAlertLv.Rows
                Dim xCmdUpdQuantityAlertLv As New SmartSQLClientCommand("Update SysSetting Set IsQuantityAlertLevelOnSellOfflineAllowSalesForPOS=@IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS#s")
                xCmdUpdQuantityAlertLv.SetParameter("IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS", xRowQuantityAlertLv("IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS").ToString)
                xCmdUpdQuantityAlertLv.ExecuteNonQueryCommandAsync(eRscMaster)
            Next
        End If

        ' Each remaining setting sync is gated by its own version tier. The item-accumulation,
        ' take-away and batch-barcode methods also re-check their tier, so calling them below it
        ' does nothing.
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0005" Then
            Sync_AcCompanySystemSetting_IsEnableItemAccumulationForPOS(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        If SmartUpdaterInfo.Instance().POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0007" Then
            Sync_AcCompanySystemSetting_IsEnableRFIDModuleForPOS_RFIDModuleType(pbarMaster, lblProgressStatus, eRscMaster)

            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get RFID Serial stock..."))
            Application.DoEvents()
            ' RFID stock data follows the run's full or incremental mode.
            Sync_AcRFIDAntzStockCompany(Me.IsFreshDownloadAll, pbarMaster, lblProgressStatus, eRscMaster)
        End If

        If SmartUpdaterInfo.Instance().POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
            Sync_AcCompanySystemSetting_AcStockIDTakeAwayCharge_AcStockUOMIDTakeAwayCharge(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
            Sync_AcCompanySystemSetting_IsEnableBatchBarcodeSeparate_BatchBarcodeSeparator(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()

        ' When any step failed, the closing log line includes all collected error text.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" & vbCrLf & eRscMaster.Text, "Stock Download", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", "Stock Download", "", "")
        End If
    End Sub
    ''' <summary>
    ''' Syncs RFID serial stock rows for this socket in the same two modes as stocks. The full path
    ''' bulk-loads DynaModAcRFIDAntzStockCompany and swaps it into AcRFIDAntzStockCompany in one
    ''' transaction; otherwise rows are upserted one at a time through a stored procedure. The
    ''' IsFreshDownloadAll parameter hides the inherited property, so the mode comes from the
    ''' argument.
    ''' </summary>
    Private Sub Sync_AcRFIDAntzStockCompany(ByVal IsFreshDownloadAll As Boolean, ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim xSQL As String = "Exec pfSyncAcRFIDAntzStockCompanySelect @AcClientSocketID#s, @IsUpdateOnly#s"
        Dim xCmdGetItem As New SmartCommand(xSQL)
        xCmdGetItem.SetParameter("AcClientSocketID", AcClientSocketID)
        If IsFreshDownloadAll Then
            xCmdGetItem.SetParameter("IsUpdateOnly", "N")
        Else
            xCmdGetItem.SetParameter("IsUpdateOnly", "Y")
        End If

        'Get and prepare download file list.
        If IsFreshDownloadAll Then
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", String.Format("{0} ({1})", "Stock Download", Me.SyncProcessBatchID), "", "")
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            Dim xBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            xBulkCopy.BulkCopyTimeout = 18000
            xBulkCopy.DestinationTableName = "DynaModAcRFIDAntzStockCompany"
            Try
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The file ID reuses the '-Stock-' tag of the main stock download, but a new GUID
                ' keeps the names distinct.
                Me.FTargetDownloadFileID = String.Format("{0}-Stock-{1}", AcClientSocketID, Guid.NewGuid.ToString)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Compress Data To File..."))
                Application.DoEvents()
                SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(xCmdGetItem.GenerateScript(xCmdGetItem.SQL, False), Me.FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not Directory.Exists(Me.FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(Me.FTargetDownloadDirectory)
                End If
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Download File..."))
                Application.DoEvents()
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim xBinaryServer As Types.Binary
                xBinaryServer = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(Me.FTargetDownloadFileID & ".zip")
                If xBinaryServer IsNot Nothing Then
                    Using xTargetStream As New FileStream(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        xBinaryServer.SaveToStream(xTargetStream)
                        xTargetStream.Flush()
                        xTargetStream.Close()
                    End Using
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Unzip File..."))
                Application.DoEvents()
                Using xZip As New Zip(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                    Dim xTransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
                    xZip.ExtractAll(Me.FTargetDownloadDirectory, xTransferOptions)
                    xZip.Close()
                End Using

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The staging table is rebuilt after extraction and just before the bulk load.
                SmartSQLClient.Instance.DropAndCreateTableAcRFIDAntzStockCompany()

                Using xDataSet As New DataSet
                    xDataSet.ReadXml(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                    Try
                        xBulkCopy.WriteToServer(xDataSet.Tables(0))
                    Catch exBulk As Exception
                        ' As in the stock step, a failure on an empty table is reported as 'No
                        ' stock to download.'
                        If xDataSet.Tables(0).Rows.Count = 0 Then
                            erscMaster.Add("No stock to download.")
                        Else
                            erscMaster.Add(exBulk.ToString)
                        End If
                    End Try
                End Using

                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Saving downloaded stocks..."))
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim xSB As New Text.StringBuilder
                xSB.AppendLine("SET XACT_ABORT ON")
                xSB.AppendLine("BEGIN TRAN")
                xSB.AppendLine("TRUNCATE TABLE AcRFIDAntzStockCompany")
                xSB.AppendLine("INSERT INTO AcRFIDAntzStockCompany (AcRFIDAntzStockCompanyID, AcStockID, AcStockUOMID, RFIDSerialNumber, RFIDStatus, RFIDQuantityBalance, IsPosSellable, CreateBy, CreateDate, EditBy, EditDate, Stamp)")
                xSB.AppendLine("SELECT AcRFIDAntzStockCompanyID, AcStockID, AcStockUOMID, RFIDSerialNumber, RFIDStatus, RFIDQuantityBalance, IsPosSellable, CreateBy, CreateDate, EditBy, EditDate, Stamp FROM DynaModAcRFIDAntzStockCompany")
                xSB.AppendLine("COMMIT")

                Dim CmdStr As New SmartSQLClientCommand(xSB.ToString())
                Dim xErr As New SmartAccErrMsgList
                ' The swap is gated on erscMaster, which is SynchronizeData's run-wide list, so
                ' any earlier error in the whole run prevents it.
                If erscMaster.Count = 0 Then
                    CmdStr.ExecuteNonQueryCommandAsync(xErr)
                End If

                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                If xErr.Count > 0 Then
                    erscMaster.Add(xErr.Text)
                End If
            Catch ex As Exception
                erscMaster.Add(ex.ToString)
            Finally
                xBulkCopy.Close()
                xBulkCopy = Nothing

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                End If

                If File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml") Then
                    File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")
                End If

                SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile(Me.FTargetDownloadFileID & ".zip")
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
            ' Return skips the incremental loop, in the same way the GoTo jumps do in
            ' SynchronizeData.
            Return
        End If

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get updated stocks..."))
        Application.DoEvents()
        ' Reuses the inherited dtServerData, replacing the stock rows SynchronizeData loaded into
        ' it earlier.
        dtServerData = xCmdGetItem.ExecuteDataTable(erscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        SmartFileLogger.Instance.WriteToLog("Start (" + dtServerData.Rows.Count.ToString + " records)", "Stock Download", "", "")

        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying updated stocks..."))
        Application.DoEvents()
        For Each xRow As DataRow In dtServerData.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim xCmdTransfer As New SqlClient.SqlCommand
            xCmdTransfer.CommandType = CommandType.StoredProcedure
            xCmdTransfer.CommandText = "pfSyncAcRFIDAntzStockCompanyAddNewUpdateExistsDynaMod"
            xCmdTransfer.CommandTimeout = 60
            Using xCmdTransfer
                With xCmdTransfer
                    ' These parameters declare explicit sizes. SqlClient sends at most that many
                    ' characters of a longer string value.
                    .Parameters.Add("@AcRFIDAntzStockCompanyID", SqlDbType.NVarChar, 40).Value = xRow("AcRFIDAntzStockCompanyID")
                    .Parameters.Add("@AcStockID", SqlDbType.NVarChar, 40).Value = xRow("AcStockID")
                    .Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar, 20).Value = xRow("AcStockUOMID")
                    .Parameters.Add("@RFIDSerialNumber", SqlDbType.NVarChar, 60).Value = xRow("RFIDSerialNumber")
                    .Parameters.Add("@RFIDStatus", SqlDbType.NVarChar, 40).Value = xRow("RFIDStatus")
                    .Parameters.Add("@RFIDQuantityBalance", SqlDbType.Int).Value = xRow("RFIDQuantityBalance")
                    .Parameters.Add("@IsPosSellable", SqlDbType.NVarChar, 1).Value = xRow("IsPosSellable")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar, 20).Value = xRow("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = xRow("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar, 20).Value = xRow("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = xRow("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = xRow("Stamp")
                End With
                'Do transfer to permanent table.
                Dim xErr As New SmartAccErrMsgList
                ' Each row blocks on .Result before the next one starts. A failure adds its text
                ' to the run's list and the loop continues.
                xErr = SmartSQLClient.Instance.ExecuteNonQueryAsync(xCmdTransfer).Result
                If xErr.Count > 0 Then
                    erscMaster.Add(xErr.Text)
                End If
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Copies IsEnableRFIDModuleForPOS and RFIDModuleType from the POS company's
    ''' AcCompanySystemSetting into every SysSetting row. A read error is added to erscMaster and
    ''' nothing is written. This method has no version check of its own; SynchronizeData gates the
    ''' call.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableRFIDModuleForPOS_RFIDModuleType(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting system default value (IsEnableRFIDModuleForPOS & RFIDModuleType)...")
        Dim eParamCmpSysSetting As New SmartAccErrMsgList
        Dim eCmpSysSetting As New SmartAccErrMsgList
        Dim xCmdGetCmpSysSetting As New SmartCommand("SELECT IsEnableRFIDModuleForPOS,RFIDModuleType  From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
        xCmdGetCmpSysSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload())
        Dim xDTGetCmpSysSetting As DataTable = xCmdGetCmpSysSetting.ExecuteDataTable(eParamCmpSysSetting)
        If eParamCmpSysSetting.Count = 0 Then
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying system default value (IsEnableRFIDModuleForPOS & RFIDModuleType)...")
            For Each xRowGetCmpSysSetting As DataRow In xDTGetCmpSysSetting.Rows
                ' UPDATE without WHERE: all SysSetting rows take the values, and with several
                ' source rows the last one wins.
                Dim xCmdUpdCmpSysSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableRFIDModuleForPOS = @IsEnableRFIDModuleForPOS#s, RFIDModuleType = @RFIDModuleType#s ")
                xCmdUpdCmpSysSetting.SetParameter("IsEnableRFIDModuleForPOS", xRowGetCmpSysSetting("IsEnableRFIDModuleForPOS").ToString)
                xCmdUpdCmpSysSetting.SetParameter("RFIDModuleType", xRowGetCmpSysSetting("RFIDModuleType").ToString)
                xCmdUpdCmpSysSetting.ExecuteNonQueryCommandAsync(eCmpSysSetting)

                If eCmpSysSetting.Count > 0 Then
                    erscMaster.Add(eCmpSysSetting.Text)
                End If
            Next
        Else
            erscMaster.Add(eParamCmpSysSetting.Text)
        End If
    End Sub
    ''' <summary>
    ''' Copies IsEnableItemAccumulationForPOS into every SysSetting row the same way, after
    ''' re-checking the version tier so a call below it does nothing.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableItemAccumulationForPOS(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0005" Then
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting system default value (IsEnableItemAccumulationForPOS)...")
            Dim eParamCmpSysSetting As New SmartAccErrMsgList
            Dim eCmpSysSetting As New SmartAccErrMsgList
            Dim xCmdGetCmpSysSetting As New SmartCommand("SELECT IsEnableItemAccumulationForPOS From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            xCmdGetCmpSysSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload())
            Dim xDTGetCmpSysSetting As DataTable = xCmdGetCmpSysSetting.ExecuteDataTable(eParamCmpSysSetting)
            If eParamCmpSysSetting.Count = 0 Then
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying system default value (IsEnableItemAccumulationForPOS)...")
                For Each xRowGetCmpSysSetting As DataRow In xDTGetCmpSysSetting.Rows
                    Dim xCmdUpdCmpSysSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableItemAccumulationForPOS = @IsEnableItemAccumulationForPOS#s")
                    xCmdUpdCmpSysSetting.SetParameter("IsEnableItemAccumulationForPOS", xRowGetCmpSysSetting("IsEnableItemAccumulationForPOS").ToString)
                    xCmdUpdCmpSysSetting.ExecuteNonQueryCommandAsync(eCmpSysSetting)

                    If eCmpSysSetting.Count > 0 Then
                        erscMaster.Add(eCmpSysSetting.Text)
                    End If
                Next
            Else
                erscMaster.Add(eParamCmpSysSetting.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the take-away charge stock ID and UOM into every SysSetting row, after re-checking
    ''' the version tier. A read error is reported once and skips the writes.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_AcStockIDTakeAwayCharge_AcStockUOMIDTakeAwayCharge(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Take Away Charge Stock (AcStockIDTakeAwayCharge & AcStockUOMIDTakeAwayCharge)...")
            Dim eParamCmpSysSetting As New SmartAccErrMsgList
            Dim eCmpSysSetting As New SmartAccErrMsgList
            Dim xCmdGetCmpSysSetting As New SmartCommand("SELECT AcStockIDTakeAwayCharge, AcStockUOMIDTakeAwayCharge From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            xCmdGetCmpSysSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload())
            Dim xDTGetCmpSysSetting As DataTable = xCmdGetCmpSysSetting.ExecuteDataTable(eParamCmpSysSetting)
            If eParamCmpSysSetting.Count = 0 Then
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Take Away Charge Stock (AcStockIDTakeAwayCharge & AcStockUOMIDTakeAwayCharge)...")
                For Each xRowGetCmpSysSetting As DataRow In xDTGetCmpSysSetting.Rows
                    Dim xCmdUpdCmpSysSetting As New SmartSQLClientCommand("UPDATE SysSetting SET AcStockIDTakeAwayCharge = @AcStockIDTakeAwayCharge#s, AcStockUOMIDTakeAwayCharge = @AcStockUOMIDTakeAwayCharge#s ")
                    xCmdUpdCmpSysSetting.SetParameter("AcStockIDTakeAwayCharge", xRowGetCmpSysSetting("AcStockIDTakeAwayCharge").ToString)
                    xCmdUpdCmpSysSetting.SetParameter("AcStockUOMIDTakeAwayCharge", xRowGetCmpSysSetting("AcStockUOMIDTakeAwayCharge").ToString)
                    xCmdUpdCmpSysSetting.ExecuteNonQueryCommandAsync(eCmpSysSetting)

                    If eCmpSysSetting.Count > 0 Then
                        erscMaster.Add(eCmpSysSetting.Text)
                    End If
                Next
            Else
                erscMaster.Add(eParamCmpSysSetting.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the batch-barcode separator flag and character into every SysSetting row, after
    ''' re-checking the version tier. Read errors go to erscMaster.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableBatchBarcodeSeparate_BatchBarcodeSeparator(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Batch Barcode Separator (IsEnableBatchBarcodeSeparate, BatchBarcodeSeparator)...")
            Dim eParamCmpSysSetting As New SmartAccErrMsgList
            Dim eCmpSysSetting As New SmartAccErrMsgList
            Dim xCmdGetCmpSysSetting As New SmartCommand("SELECT IsEnableBatchBarcodeSeparate, BatchBarcodeSeparator From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            xCmdGetCmpSysSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload())
            Dim xDTGetCmpSysSetting As DataTable = xCmdGetCmpSysSetting.ExecuteDataTable(eParamCmpSysSetting)
            If eParamCmpSysSetting.Count = 0 Then
                Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Batch Barcode Separator (BatchBarcodeSeparator)...")
                For Each xRowGetCmpSysSetting As DataRow In xDTGetCmpSysSetting.Rows
                    Dim xCmdUpdCmpSysSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableBatchBarcodeSeparate = @IsEnableBatchBarcodeSeparate#s, BatchBarcodeSeparator = @BatchBarcodeSeparator#s ")
                    xCmdUpdCmpSysSetting.SetParameter("IsEnableBatchBarcodeSeparate", xRowGetCmpSysSetting("IsEnableBatchBarcodeSeparate").ToString)
                    xCmdUpdCmpSysSetting.SetParameter("BatchBarcodeSeparator", xRowGetCmpSysSetting("BatchBarcodeSeparator").ToString)
                    xCmdUpdCmpSysSetting.ExecuteNonQueryCommandAsync(eCmpSysSetting)

                    If eCmpSysSetting.Count > 0 Then
                        erscMaster.Add(eCmpSysSetting.Text)
                    End If
                Next
            Else
                erscMaster.Add(eParamCmpSysSetting.Text)
            End If
        End If
    End Sub

End Class
