Imports System.Data.SqlClient
Imports System.Threading
Imports ComponentSoft.IO
Imports DevExpress.XtraEditors
Imports RemObjects.SDK
Imports SmartAccLibrary
Imports System.Text
Imports System.IO

''' <summary>
''' Pulls stock master data from the central server into the local shop database for one client
''' socket. A full download goes through zipped XML files bulk copied into staging tables; an
''' incremental sync upserts row by row. Progress goes to the passed controls, and most errors are
''' collected in the caller's SmartAccErrMsgList rather than thrown.
''' </summary>
Public Class SyncStock
Inherits SmartSync
#Region "Field"
    ''' <summary>
    ''' Base name, without extension, of the file pair currently being transferred: the server zip
    ''' is this name plus ".zip", and the XML extracted from it locally is this name plus ".xml".
    ''' The constructor's "Stock-" name is the one ChunkCount looks up. SynchronizeData and
    ''' Sync_AcRFIDAntzStockCompany overwrite it with a "{socket}-{tag}-{GUID}" name for each
    ''' section, and each section's cleanup deletes files by whatever value the field holds at that
    ''' moment.
    ''' </summary>
    Private FTargetDownloadFileID As String
    ''' <summary>
    ''' Local folder for every zip and XML handled by this class. Each section creates it on demand
    ''' before writing and deletes its own two files from it in a Finally block.
    ''' Sync_AcStockUomUpdaterM builds the same path in a local variable, and it also extracts into
    ''' this field's folder.
    ''' </summary>
    Private FTargetDownloadDirectory As String
    ''' <summary>
    ''' The form passed to the constructor. ChunkCount sets its progress bar maximum and AddToLog
    ''' advances that bar, always through this reference. SynchronizeData instead drives the
    ''' progress bar and label that are passed to it.
    ''' </summary>
    Private FMyUI As cli90070SyncStock

    ''' <summary>
    ''' These are Shared, so every SyncStock instance uses the same lock, the same outstanding-chunk
    ''' counter and the same completion event. Only one chunked download can be in progress per
    ''' process.
    ''' </summary>
    Private Shared MyLock As New Object
    Private Shared AsyncOpsCount As Integer = 0
    Private Shared AsyncOpsAreDoneEvent As New AutoResetEvent(False)
    Private Delegate Sub AddToLogCallback(aValue As String, aIsPartJobDone As Boolean, aIsAllJobDone As Boolean)

#End Region

#Region "Constructor"

    ''' <summary>
    ''' DownloadAll picks full or incremental mode. SynchronizeData replaces the initial file ID in
    ''' each of its sections.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean, ByRef myUI As cli90070SyncStock)
        ' A new GUID for each instance, so two SyncStock objects never look for the same server
        ' file name. Only ChunkCount and StartDownloadFile read this initial name; SynchronizeData
        ' assigns its own names before each server call.
        FTargetDownloadFileID = "Stock-" & System.Guid.NewGuid.ToString
        ' Ends with a backslash, so callers append file names directly.
        FTargetDownloadDirectory = My.Application.Info.DirectoryPath & "\Download\"
        ' IsFreshDownloadAll belongs to SmartSync and stays fixed for the life of the instance. It
        ' picks the branch in every section of SynchronizeData that has one: stock, barcodes, the
        ' clearing of remark templates, the price book truncation, the category and card cleanup,
        ' and RFID stock.
        IsFreshDownloadAll = DownloadAll
        FMyUI = myUI
    End Sub

#End Region

#Region "Property"

    ''' <summary>
    ''' Parses the fixed chunk-size text. A trailing K multiplies by 1024, M by 1048576, and B or no
    ''' suffix by 1; "64K" gives 64 * 1024 = 65536 bytes. If the text left after removing the suffix
    ''' is not a whole number, Convert.ToInt32 throws.
    ''' </summary>
    Public ReadOnly Property ChunkSize As Integer
        Get
            ' The size is a literal, so the parsing below always gives the same result. "64K" ends
            ' with K, so the multiplier becomes 1024; the K is stripped to leave "64", and 64 *
            ' 1024 = 65536 bytes. ChunkCount and StartDownloadFile read the property again each
            ' time rather than caching it.
            Dim MyValue As String = "64K"
            If MyValue.Trim.Length = 0 Then Throw New Exception("Chunk size should be specified.")
            Dim Multiplier As Integer = 1
            If MyValue.EndsWith("K") Then Multiplier = 1024
            If MyValue.EndsWith("M") Then Multiplier = 1024 * 1024
            ' Only the last character is checked. A value such as "64KB" keeps its K after the B
            ' is removed, so Convert.ToInt32 throws. A value ending in B alone keeps a multiplier
            ' of 1.
            Dim Suffix As String = MyValue.Substring(MyValue.Length - 1)
            If Suffix = "B" OrElse Suffix = "K" OrElse Suffix = "M" Then
                MyValue = MyValue.Remove(MyValue.Length - 1)
            End If

            Return Convert.ToInt32(MyValue) * Multiplier
        End Get
    End Property

    ''' <summary>
    ''' Number of chunks needed to cover the server file, rounding up. A 150000-byte file at 65536
    ''' bytes per chunk gives 2 full chunks plus an 18928-byte remainder, so 3. Returns 0 when the
    ''' file is not on the server. Every read also fetches the server file list, sets the progress
    ''' bar maximum and resets AsyncOpsCount.
    ''' </summary>
    Public ReadOnly Property ChunkCount As Integer
        Get
            Dim fileInfo As SmartIMSLibrary.TFileInfo = Me(FTargetDownloadFileID + ".zip")
            If fileInfo Is Nothing Then Return 0
            Dim chunkTotal As Integer = fileInfo.Size \ Me.ChunkSize
            If fileInfo.Size Mod Me.ChunkSize <> 0 Then
                chunkTotal = chunkTotal + 1
            End If
            ' The form's bar gets one step per chunk. AddToLog adds one step each time a chunk is
            ' written, so a run in which every chunk succeeds ends exactly at this maximum. A
            ' failed chunk reports with the part-done flag False, so it leaves the bar short.
            FMyUI.pbarMaster.Properties.Maximum = chunkTotal
            ' The shared counter starts at the chunk total. Each DownloadFilePart call decrements
            ' it once, whether its chunk succeeded or failed, and the call that takes it to zero
            ' sets the event and closes the shared stream. Reading this property while chunks are
            ' still running resets the counter.
            AsyncOpsCount = chunkTotal
            Return chunkTotal
        End Get
    End Property

#End Region

#Region "Methods"
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)
        Try
            Dim fileInfo As SmartIMSLibrary.TFileInfo
            For Each fileInfo In SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
                If fileInfo.FileName = sFileName Then
                    Dim myNewItem As New ListViewItem(New String() {fileInfo.FileName, fileInfo.Size.ToString, fileInfo.TypeName})
                    myNewItem.Tag = fileInfo
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("The following exception occured:" + vbLf + vbLf + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Default property: Me(name) looks the name up in the server's file list on every call.
    ''' Returns Nothing when no file matches, or when the listing throws after a message box has
    ''' shown the error. Callers must handle Nothing.
    ''' </summary>
    Default Public ReadOnly Property SelectedFile(ByVal sFileName As String) As SmartIMSLibrary.TFileInfo
        Get
            Dim myNewItem As ListViewItem = Nothing
            Try
                Dim fileInfo As SmartIMSLibrary.TFileInfo
                ' Scans the whole list and stops at the first entry whose FileName equals the
                ' argument, so later entries with the same name are never returned. An exception
                ' from the listing is shown in a message box on the calling thread instead of
                ' being thrown.
                For Each fileInfo In SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
                    If fileInfo.FileName = sFileName Then
                        ' The ListViewItem is built only to carry the matching TFileInfo in its
                        ' Tag. That Tag is read back and returned after the loop.
                        myNewItem = New ListViewItem(New String() {fileInfo.FileName, fileInfo.Size.ToString, fileInfo.TypeName})
                        myNewItem.Tag = fileInfo
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("The following exception occured:" + vbLf + vbLf + ex.Message)
            End Try
            If myNewItem Is Nothing Then Return Nothing

            Return DirectCast(myNewItem.Tag, SmartIMSLibrary.TFileInfo)
        End Get
    End Property

    ''' <summary>
    ''' Only the progress bar changes; the message text and the all-done flag are not used here.
    ''' Must run on the UI thread, which is why workers reach it through FMyUI.Invoke.
    ''' </summary>
    Private Sub AddToLog(aValue As String, aIsPartJobDone As Boolean, aIsAllJobDone As Boolean)
        If aIsPartJobDone Then
            FMyUI.pbarMaster.Position += 1
        End If
    End Sub

    ' This is the callback method for the worker thread that runs
    ' asynchronously, reading from the file and writing into the local
    ' file. This runs on a ThreadPool thread, so it shouldn't monopolize
    ' this particular thread for a long time.

    Private Sub DownloadFilePart(ByVal aState As Object)
        ' Fetch the target file index and target chunk number from the argument
        Dim LState As DownloadThreadState = DirectCast(aState, DownloadThreadState)

        Dim fileData As RemObjects.SDK.Types.Binary = Nothing

        ' Work item for one chunk. aState must be a DownloadThreadState, or the DirectCast above
        ' throws.
        Dim vStartTime As DateTime = DateTime.Now
        Dim s As String = String.Format("{0}: Downloading chunk#{1} has been started...", vStartTime.ToString("HH:mm:ss:ffff"), LState.ChunkNo)
        ' Invoke runs AddToLog on the UI thread and blocks this pool thread until it has run. The
        ' UI thread must therefore keep processing messages while chunks download, or every worker
        ' stalls here.
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), s, False, False)
        Try
        fileData = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFilePart(LState.FileName, LState.ChunkNo, LState.ChunkSize)

        ' Transfer the memory stream into a byte array.
        Dim buffer(CType(fileData.Length - 1, Integer)) As Byte
        ' The chunk is copied into a local buffer before the lock is taken, so only the seek and
        ' write are serialised. A zero-length chunk gives an empty buffer and writes nothing.
        fileData.Read(buffer, buffer.Length)
        ' Grab a mutex to eliminate the random interleaving of reads and
        ' writes to the shared local file.
        SyncLock MyLock
            ' Chunk numbers are 1-based, so chunk n starts at ChunkSize * (n - 1); with 64 KiB
            ' chunks, chunk 3 starts at byte 131072. Chunks finish in any order, and every worker
            ' shares one FileStream and its Position, so the seek and the write must stay together
            ' inside the lock. The product is Integer arithmetic; with 64 KiB chunks it overflows
            ' at chunk 32769, an offset of 2 GiB.
            LState.FileStream.Position = LState.ChunkSize * (LState.ChunkNo - 1)
            LState.FileStream.Write(buffer, 0, buffer.Length)
        End SyncLock

        Dim vEndTime As DateTime = DateTime.Now
        Dim duration As TimeSpan = vEndTime - vStartTime

        s = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.", vEndTime.ToString("HH:mm:ss:ffff"), LState.ChunkNo, CLng(duration.TotalMilliseconds).ToString)
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), s, True, False)
        Catch ex As Exception
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), String.Format("Chunk #{0} failed: {1}", LState.ChunkNo, ex.Message), False, False)
        End Try

        ' When we're done, detect and flag the main thread.
        If Interlocked.Decrement(AsyncOpsCount) <= 0 Then
            ' The event is set before the stream is flushed and closed, so anything waiting on it
            ' must not assume the file is complete on disk at that moment.
            AsyncOpsAreDoneEvent.Set()
            LState.FileStream.Flush()
            LState.FileStream.Close()
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), "Done.", False, True)
        End If

    End Sub

    ' This starts the asynchronous transfer process. This launches
    ' the ChunkCount number of tasks in the thread pool, each of which
    ' will read a portion of the target file.
    Private Sub StartDownloadFile()
        ' Returns without creating a file when the server has no file under the current ID.
        If Me(FTargetDownloadFileID + ".zip") Is Nothing Then Return

        Dim sFileName As String = Me(FTargetDownloadFileID + ".zip").FileName
        Dim sLocalPath As String = My.Application.Info.DirectoryPath & "\Download"

        ' Do some sanity checks.

        If Not Directory.Exists(sLocalPath) Then
            Directory.CreateDirectory(sLocalPath)
        End If

        ' FileMode.Create truncates any earlier file with this name. This one stream is shared by
        ' every chunk worker, and the last of them closes it, not this method.
        Dim newFileStream As New FileStream(sLocalPath & "\" & sFileName, FileMode.Create, FileAccess.Write)

        ' Set the threadpool's max. number of threads to 10. This
        ' throttles the number of concurrent I/Os.
        ThreadPool.SetMaxThreads(10, 10 + 512)

        ' ChunkCount, with its server listing and counter reset, runs once before the first
        ' item is queued. With no chunks no worker closes the stream, so it is closed here.
        ' ThreadPool.SetMaxThreads above changes the pool for the whole process, not just these
        ' downloads.
        Dim chunkTotal As Integer = ChunkCount
        If chunkTotal = 0 Then newFileStream.Close()
        For index As Integer = 1 To chunkTotal
            ' Pick up one task and place it on a thread.
            Dim state As DownloadThreadState = New DownloadThreadState(String.Empty, sFileName, sLocalPath, newFileStream, ChunkSize, index)

            ' Returns as soon as all items are queued; it does not wait for the chunks.
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf DownloadFilePart), state)
        Next

    End Sub

    ''' <summary>
    ''' Top-level sync order: stock, category, brand, colour, size, full-download cleanup, remark
    ''' templates, barcodes, serial, batch, price books, settings, RFID, UOM updater. Later steps
    ''' read AcStkAll as the stock step left it, so the stock step must stay first. eRscMaster is
    ''' shared by all sections and may already hold errors from the caller; several sections skip
    ''' their final apply when it is not empty.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Read once and passed to every location-filtered query below: stock, stock deletes,
        ' categories, remark templates, barcodes, serial and batch balances, and price books. All
        ' of these sections therefore use the same location value.
        Dim DynaModAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterDownload()
        ' The base procedure, used when neither side meets any version pair below. Every variant
        ' keeps the same three placeholders, so the SetParameter calls after the chain work
        ' whichever procedure name is chosen.
        Dim Query As String = "Exec pfSyncAcStockCompanySelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        ' Version checks compare strings with VB's String operators, not numbers. They order
        ' correctly only because every value uses the same zero-padded layout. For example,
        ' "2024.2 Build 0000" >= "2021.2 Build 0005" holds because '4' beats '1' at the fourth
        ' character; a build written as "5" instead of "0005" would sort wrongly. Both sides of
        ' And are always evaluated. Each later If overwrites Query, so the last matching check
        ' wins, and a newer threshold must go below the older ones.
        If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
            ' Example: POS "2022.1 Build 0000" with DynaMod "2021.2 Build 0000 Hotfix 0010" passes
            ' this test. "2022" beats "2021" at the fourth character, and "0010" beats "0009" at
            ' its third digit. It fails the next test because '2' is below '4' at the fourth
            ' character of "2024.2", so Query ends as v02.
            Query = "Exec pfSyncAcStockCompanySelect_v02 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        End If
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
            ' Both sides must reach their 2024.2 thresholds. A POS at 2024.2 paired with a DynaMod
            ' still on 2021.2 stays on v02.
            Query = "Exec pfSyncAcStockCompanySelect_v03 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        End If

        If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
            ' The two thresholds come from different release lines: the POS needs "2024.4 Build
            ' 0004" while DynaMod needs "2025.1 Build 0000 Hotfix 0000". The staging-table chain
            ' further down repeats this exact pair for its v04 table.
            Query = "Exec pfSyncAcStockCompanySelect_v04 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        End If

        If SmartUpdaterInfo.Instance.POSVersion >= "2025.1 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
            ' v05 and v06 share this POS threshold and differ only on the DynaMod side. POS
            ' "2025.1 Build 0003" with DynaMod "2025.1 Build 0000 Hotfix 0002" ends on v05. The
            ' same POS with DynaMod "2025.2 Build 0000 Hotfix 0000" also passes the next test and
            ' ends on v06.
            Query = "Exec pfSyncAcStockCompanySelect_v05 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        End If
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.1 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
            ' A POS still below "2025.2" stops here even with the newest DynaMod, because the two
            ' tiers after this one both need the POS at 2025.2 or later.
            Query = "Exec pfSyncAcStockCompanySelect_v06 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        End If

        If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
            ' Both sides must be at 2025.2. With POS "2025.1 Build 0003", the sixth character '1'
            ' is below '2', so this test fails and the query stays on v06.
            Query = "Exec pfSyncAcStockCompanySelect_v07 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        End If
        If SmartUpdaterInfo.Instance.POSVersion >= "2026.1 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2026.1 Build 0000 Hotfix 0014" Then
            ' The newest tier needs POS build 0009 of 2026.1 and DynaMod hotfix 0014. POS "2026.1
            ' Build 0008" with a DynaMod at 2025.2 or later therefore still ends on v07.
            Query = "Exec pfSyncAcStockCompanySelect_v08 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"
        End If
        ' One command object serves the rest of the stock section. In full mode only its generated
        ' script text is sent to the server; in incremental mode it is run directly through
        ' ExecuteDataTable. Its parameters must therefore be set before either use.
        Dim CmdStock As New SmartCommand(Query)
        CmdStock.SetParameter("AcLocationID", DynaModAcLocationID)
        ' AcClientSocketID is inherited from SmartSync. The same value is passed to the stock
        ' delete, barcode, price book, RFID and UOM updater queries.
        CmdStock.SetParameter("AcClientSocketID", AcClientSocketID)
        ' "N" for the full download and "Y" for the incremental pass; the same command object
        ' feeds both paths below.
        If Me.IsFreshDownloadAll Then
            CmdStock.SetParameter("IsUpdateOnly", "N")
        Else
            CmdStock.SetParameter("IsUpdateOnly", "Y")
        End If

        'Stock.
        If Me.IsFreshDownloadAll Then
            ' Full download: the server runs the query and zips the result as XML under a new file
            ' ID. The client downloads it, bulk copies it into DynaModAcStkAll, and a stored
            ' procedure then applies the staged rows. The progress bar counts six steps.
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", String.Format("{0} ({1})", "Stock Download", SyncProcessBatchID), "", "")
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            ' Created before the Try so that the Finally block can always close it. It uses the
            ' SmartSQLClient connection string, so the rows taken from the server file are written
            ' through that connection.
            Dim sqlBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnectionString)
            ' The timeout is in seconds; 18000 is five hours.
            sqlBulkCopy.BulkCopyTimeout = 18000
            ' The copy runs only after the version chain below has dropped and recreated this
            ' table. Rows from an earlier run therefore never remain in it.
            sqlBulkCopy.DestinationTableName = "DynaModAcStkAll"
            Try
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' FTargetDownloadFileID is one field reused by every download section. Each
                ' section sets it before its server call, and its Finally block deletes files
                ' using the current value, so sections must run one after another.
                FTargetDownloadFileID = String.Format("{0}-Stock-{1}", AcClientSocketID, System.Guid.NewGuid.ToString)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Compress Data To File..."))
                Application.DoEvents()
                ' The login service returns a connection string in its own format, and the three
                ' Replace calls turn it into SqlClient keywords.
                ' "MSSQL.NET?Server=h;Database=d;UserID=u" becomes "Data Source=h;Initial
                ' Catalog=d;User ID=u"; any other keyword passes through unchanged.
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(CmdStock.GenerateScript(CmdStock.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
                ' Every section repeats this check before its first local write, so no section
                ' depends on an earlier one having created the folder.
                If Not Directory.Exists(FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(FTargetDownloadDirectory)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Download File..."))
                Application.DoEvents()

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' When DownloadFile returns Nothing, no local zip is written and the unzip below
                ' has no file to open. Any exception from that lands in the outer Catch.
                Dim fileData As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                If fileData IsNot Nothing Then
                    ' FileMode.Create creates the file or truncates an existing one. The Using
                    ' block disposes the stream even when SaveToStream throws, so the Finally
                    ' block can still delete a partial zip.
                    Using fileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        fileData.SaveToStream(fileStream)
                        fileStream.Flush()
                        fileStream.Close()
                    End Using
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' This chain must land on the same version tier as the procedure chosen for Query
                ' above, so the staging table's columns match what that procedure writes into the
                ' XML. The newest tier is tested first here, with nested Else falling back to
                ' older ones. That is the reverse of the Query chain, so a new tier goes at the
                ' top of this chain but at the bottom of that one.
                If SmartUpdaterInfo.Instance.POSVersion >= "2026.1 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2026.1 Build 0000 Hotfix 0014" Then
                    ' This is the POS "2026.1 Build 0009" and DynaMod "2026.1 Build 0000 Hotfix
                    ' 0014" pair, which selects Query v08. From v03 upward the table numbers do
                    ' not follow the procedure numbers. Procedure v08 pairs with table v07, v07
                    ' with v06, and both v06 and v05 with v05, because procedure v06 needs only
                    ' POS 2025.1 while table v06 needs 2025.2.
                    SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v07()
                Else
                    If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
                        ' Pairs with Query v07: both sides are at 2025.2 or later, but short of
                        ' the newest pair.
                        SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v06()
                    Else
                        If SmartUpdaterInfo.Instance.POSVersion >= "2025.1 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
                            ' Pairs with Query v05 and v06. POS "2025.1 Build 0000" with DynaMod
                            ' "2025.2 Build 0000 Hotfix 0000" selects procedure v06 above, but it
                            ' fails the POS "2025.2" test just before this one and so lands on
                            ' table v05.
                            SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v05()
                        Else
                            If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
                                ' Pairs with Query v04, the same cross-line pair of POS "2024.4
                                ' Build 0004" and DynaMod "2025.1 Build 0000 Hotfix 0000".
                                SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v04()
                            Else
                                If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
                                    ' Pairs with Query v03, with both sides at their 2024.2
                                    ' thresholds.
                                    SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v03()
                                Else
                                    If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                                        ' Pairs with Query v02, the oldest versioned tier.
                                        SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v02()
                                    Else
                                        ' No pair is met, so the original table shape is used,
                                        ' matching the base pfSyncAcStockCompanySelect.
                                        SmartSQLClient.Instance.DropAndCreateTableAcStkAll()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Unzip File..."))
                Application.DoEvents()

                ' Only *.xml entries are extracted, overwriting files with the same name. The XML
                ' read below must be named after the file ID.
                Using UnzipFiles As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    ' The same option set is built in every section that unzips. Only the "*.xml"
                    ' mask and the two resolve actions are named; the other arguments are
                    ' positional.
                    Dim transferOptions As New ComponentSoft.IO.TransferOptions(False,
                                                                                True,
                                                                                True,
                                                                                "*.xml",
                                                                                ComponentSoft.IO.FileExistsResolveAction.OverwriteAll,
                                                                                ComponentSoft.IO.SymlinksResolveAction.Ignore,
                                                                                True)
                    UnzipFiles.ExtractAll(FTargetDownloadDirectory, transferOptions)
                    UnzipFiles.Close()
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Using DyanModAcStkAllDS As New DataSet
                    ' ReadXml loads the whole extracted file into memory and builds the tables
                    ' from it before any row is copied.
                    DyanModAcStkAllDS.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    Try
                        ' Only Tables(0) is copied. Any further tables the file might hold are
                        ' ignored.
                        SmartSQLClient.Instance.BulkCopyWriteToServer(sqlBulkCopy, DyanModAcStkAllDS.Tables(0))

                    Catch ex As Exception
                        ' When the bulk copy fails on an empty table, "No stock to download." is
                        ' recorded instead of the exception. Either way an entry is added, which
                        ' stops the apply step below.
                        If DyanModAcStkAllDS.Tables(0).Rows.Count = 0 Then
                            eRscMaster.Add("No stock to download.")
                        Else
                            eRscMaster.Add(ex.ToString)
                        End If
                    End Try
                End Using

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Saving downloaded stocks..."))
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim Query_AcStkAllForDownloadAllDynaMod As String
                Query_AcStkAllForDownloadAllDynaMod = "Exec pfSyncAcStkAllForDownloadAllDynaMod"
                ' The apply step has only two variants. Any pair at or above the 2021.2 tier,
                ' including every newer tier, uses v02, and only a pair below it uses the base
                ' procedure. The same v02 procedure therefore reads the staging table whatever
                ' shape, from v02 to v07, was created above.
                If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                    Query_AcStkAllForDownloadAllDynaMod = "Exec pfSyncAcStkAllForDownloadAllDynaMod_v02"
                End If
                Dim CmdStkAllForDownloadAll As New SmartSQLClientCommand(Query_AcStkAllForDownloadAllDynaMod)
                Dim eCmdStkAllForDownloadAll As New SmartAccErrMsgList
                ' Staging rows are applied only when eRscMaster holds no error, including errors
                ' recorded before this method was called. A partially loaded staging table is
                ' therefore never applied.
                If eRscMaster.Count = 0 Then
                    CmdStkAllForDownloadAll.ExecuteNonQueryCommandAsync(eCmdStkAllForDownloadAll)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' Errors from the apply procedure are collected in their own list first and copied
                ' into eRscMaster once.
                If eCmdStkAllForDownloadAll.Count > 0 Then
                    ' The list's text is added with one Add call, so however many errors the
                    ' procedure raised they become a single eRscMaster entry.
                    eRscMaster.Add(eCmdStkAllForDownloadAll.Text)
                End If
            Catch ex As Exception
                ' Records the full exception text, stack trace included. The barcode, serial,
                ' batch and price book bulk copy errors record only ex.Message.
                eRscMaster.Add(ex.ToString)
            Finally
                ' Runs on success and failure. Closes the bulk copy, removes the local zip and
                ' XML, asks the server to remove its copy, then fills the progress bar.
                sqlBulkCopy.Close()
                sqlBulkCopy = Nothing
                If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                    File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                End If
                If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                    File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                End If
                ' RemoveFile is not inside a Try, so an exception from it propagates out of
                ' SynchronizeData.
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                ' Unless RemoveFile throws first, this leaves the bar full for the section even
                ' after an error.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
        Else
            ' Incremental path. Deletions are applied before updates, so a stock and UOM pair that
            ' appears in both lists ends up present locally.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get deleted stocks..."))
            Application.DoEvents()

            ' One list holds the read's errors and then each row's delete and flag errors. The
            ' loop replaces it at the start of every row.
            Dim dtStockDeleteCmdErr As New SmartAccErrMsgList
            Dim CmdStockDelete As New SmartCommand("Exec pfSyncAcClientSocketStockDeleteSelect @AcClientSocketID#s,  @AcLocationID#s")
            CmdStockDelete.SetParameter("AcLocationID", DynaModAcLocationID)
            CmdStockDelete.SetParameter("AcClientSocketID", AcClientSocketID)
            ' Each returned row supplies the stock code and UOM to delete locally, and the
            ' AcClientSocketStockDeleteID used afterwards to flag the record.
            Dim dtStockDelete As DataTable = CmdStockDelete.ExecuteDataTable(dtStockDeleteCmdErr)
            ' If the read fails, nothing is deleted. Errors held in dtStockDeleteCmdErr are never
            ' copied into eRscMaster, so they neither appear in the final log nor block later
            ' steps that test eRscMaster.Count.
            If dtStockDeleteCmdErr.Count = 0 Then
                For Each drStockDelete As DataRow In dtStockDelete.Rows
                    dtStockDeleteCmdErr = New SmartAccErrMsgList
                    ' Deletes every local row with this code and UOM. A code with several UOMs
                    ' loses only the listed one.
                    Dim CmdWriteAcStkAll As New SmartSQLClientCommand("DELETE AcStkAll WHERE Code = @AcStockID#s AND Uom = @AcStockUOMID#s ")
                    CmdWriteAcStkAll.SetParameter("AcStockID", drStockDelete.Item("AcStockID").ToString)
                    CmdWriteAcStkAll.SetParameter("AcStockUOMID", drStockDelete.Item("AcStockUOMID").ToString)
                    CmdWriteAcStkAll.ExecuteNonQueryCommandAsync(dtStockDeleteCmdErr)
                    ' The server record is flagged IsSync = 'Y' only after the local delete
                    ' succeeded. A failed delete stays unflagged and is offered again on the next
                    ' incremental sync. The error list is renewed per row, so one failure does not
                    ' stop later rows from being flagged.
                    If dtStockDeleteCmdErr.Count = 0 Then
                        Dim cmdFlagStockDeleteDownload As New SmartCommand("UPDATE AcClientSocketStockDelete SET IsSync = 'Y', SyncDate = GETDATE() WHERE AcClientSocketStockDeleteID = @AcClientSocketStockDeleteID#s ")
                        cmdFlagStockDeleteDownload.SetParameter("AcClientSocketStockDeleteID", drStockDelete("AcClientSocketStockDeleteID").ToString)
                        ' The flag uses ExecuteNonQueryCommand rather than the Async variant used
                        ' for the local delete. Its errors also stay in the per-row list.
                        cmdFlagStockDeleteDownload.ExecuteNonQueryCommand(dtStockDeleteCmdErr)
                    End If
                Next
            End If

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get updated stocks..."))

            Application.DoEvents()
            ' dtServerData is an inherited field; the RFID incremental sync overwrites it further
            ' down.
            dtServerData = CmdStock.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' One step per server row; each pass of the loop below adds one.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, Me.dtServerData.Rows.Count)

            ' The record count is logged before any row is applied.
            SmartFileLogger.Instance.WriteToLog("Start (" & Me.dtServerData.Rows.Count.ToString & " records)", "Stock Download", "", "")

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying updated stocks..."))
            Application.DoEvents()
            ' Decided once for the whole table, because every row of a DataTable has the same
            ' columns.
            Dim IsUsedAcStockUomIDBaseID As Boolean = False
            ' The base-UOM column is used only when the POS version is new enough and the server
            ' result actually contains the column. Otherwise every row is treated as its own base
            ' UOM.
            If SmartUpdaterInfo.Instance.POSVersion >= "2025.4 Build 0002" AndAlso Me.dtServerData.Columns.IndexOf("AcStockUOMIDBaseID") <> -1 Then IsUsedAcStockUomIDBaseID = True
            For Each drServerData As DataRow In Me.dtServerData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' No connection is set on the command.
                ' SmartSQLClient.Instance.ExecuteNonQueryAsync receives the whole command at the
                ' end of the block.
                Dim CmdAddNewUpdateExists As New SqlCommand
                CmdAddNewUpdateExists.CommandType = CommandType.StoredProcedure
                CmdAddNewUpdateExists.CommandText = "pfSyncAcStkAllAddNewUpdateExistsDynaMod"
                ' The 60-second limit applies to each row's procedure call on its own.
                CmdAddNewUpdateExists.CommandTimeout = 60
                Using CmdAddNewUpdateExists
                    ' Assigning the cell to a String uses an implicit conversion. A DBNull
                    ' AcStockUOMID or AcStockUOMIDBaseID throws InvalidCastException, which is not
                    ' caught here and ends SynchronizeData.
                    Dim AcStockUOMID As String = drServerData("AcStockUOMID")
                    ' Starts as the row's own UOM, so without the base column the row counts as
                    ' its own base. The If below replaces it with the server's base UOM only when
                    ' that column is in use.
                    Dim AcStockUOMIDBaseID As String = drServerData("AcStockUOMID")
                    If IsUsedAcStockUomIDBaseID Then
                        AcStockUOMIDBaseID = drServerData("AcStockUOMIDBaseID")
                    End If
                    CmdAddNewUpdateExists.Parameters.Add("@Code", SqlDbType.NVarChar).Value = drServerData("AcStockID")
                    CmdAddNewUpdateExists.Parameters.Add("@Uom", SqlDbType.NVarChar).Value = AcStockUOMID
                    ' IsBaseUom is "Y" when the row's UOM equals its base. UOM "PCS" with base
                    ' "PCS" gives "Y"; UOM "CTN" with base "PCS" gives "N". Without the base
                    ' column both values are the same, so every row gets "Y".
                    CmdAddNewUpdateExists.Parameters.Add("@IsBaseUom", SqlDbType.NVarChar).Value = IIf(AcStockUOMID = AcStockUOMIDBaseID, "Y", "N")
                    CmdAddNewUpdateExists.Parameters.Add("@BaseUom", SqlDbType.NVarChar).Value = AcStockUOMIDBaseID
                    ' From here on many parameters are fixed defaults rather than row values: the
                    ' operator "M", margin, balances, points, PWP, mix, promotion and free-item
                    ' fields, with SmartMinDate for their dates. Every update sends these same
                    ' values for every stock.
                    CmdAddNewUpdateExists.Parameters.Add("@Operator", SqlDbType.NVarChar).Value = "M"
                    ' The server's UOM rate is stored as the row's conversion rate. The parameter
                    ' is typed Decimal, so the cell must hold a number or DBNull.
                    CmdAddNewUpdateExists.Parameters.Add("@Conversion_Rate", SqlDbType.Decimal).Value = drServerData("StockUOMRate")
                    ' StockPOSPrice feeds both @UomPrice and @POSPrice.
                    CmdAddNewUpdateExists.Parameters.Add("@UomPrice", SqlDbType.Decimal).Value = drServerData("StockPOSPrice")
                    ' Only the stock's main barcode is sent here. Extra barcodes come from the
                    ' multi-barcode section further down.
                    CmdAddNewUpdateExists.Parameters.Add("@BarCode", SqlDbType.NVarChar).Value = drServerData("StockBarcode")
                    CmdAddNewUpdateExists.Parameters.Add("@POSPrice", SqlDbType.Decimal).Value = drServerData("StockPOSPrice")
                    ' The server's StockDescription1 and StockDescription2 become the local
                    ' @Description and @Description1.
                    CmdAddNewUpdateExists.Parameters.Add("@Description", SqlDbType.NVarChar).Value = drServerData("StockDescription1")
                    CmdAddNewUpdateExists.Parameters.Add("@Description1", SqlDbType.NVarChar).Value = drServerData("StockDescription2")
                    ' Category, group, brand, colour and size codes are written here before the
                    ' sections below upsert those lookup tables. A stock row can therefore
                    ' reference a code that only arrives later in the same run.
                    CmdAddNewUpdateExists.Parameters.Add("@Category", SqlDbType.NVarChar).Value = drServerData("AcStockCategoryID")
                    CmdAddNewUpdateExists.Parameters.Add("@Cost", SqlDbType.Decimal).Value = drServerData("StockCost")
                    ' The five server price levels map one to one onto @Price1 to @Price5.
                    CmdAddNewUpdateExists.Parameters.Add("@Price1", SqlDbType.Decimal).Value = drServerData("StockPrice1")
                    CmdAddNewUpdateExists.Parameters.Add("@Price2", SqlDbType.Decimal).Value = drServerData("StockPrice2")
                    CmdAddNewUpdateExists.Parameters.Add("@Price3", SqlDbType.Decimal).Value = drServerData("StockPrice3")
                    CmdAddNewUpdateExists.Parameters.Add("@Price4", SqlDbType.Decimal).Value = drServerData("StockPrice4")
                    CmdAddNewUpdateExists.Parameters.Add("@Price5", SqlDbType.Decimal).Value = drServerData("StockPrice5")
                    CmdAddNewUpdateExists.Parameters.Add("@Margin", SqlDbType.Decimal).Value = 0
                    ' The server's minimum and reorder levels feed @MinimumQty and @ReOrderQty.
                    CmdAddNewUpdateExists.Parameters.Add("@MinimumQty", SqlDbType.Decimal).Value = drServerData("QuantityMinimumLevel")
                    CmdAddNewUpdateExists.Parameters.Add("@ReOrderQty", SqlDbType.Decimal).Value = drServerData("QuantityReorderLevel")
                    CmdAddNewUpdateExists.Parameters.Add("@BalanceQty", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@Notes", SqlDbType.NVarChar).Value = drServerData("StockNotes")
                    CmdAddNewUpdateExists.Parameters.Add("@Grp", SqlDbType.NVarChar).Value = drServerData("AcStockGroupID")
                    CmdAddNewUpdateExists.Parameters.Add("@Brand", SqlDbType.NVarChar).Value = drServerData("AcStockBrandID")
                    ' The sales and sales-return accounts are sent as empty strings, not as NULL
                    ' like @MixID and @Counter.
                    CmdAddNewUpdateExists.Parameters.Add("@SalesAccount", SqlDbType.NVarChar).Value = String.Empty
                    CmdAddNewUpdateExists.Parameters.Add("@SalesReturn", SqlDbType.NVarChar).Value = String.Empty
                    CmdAddNewUpdateExists.Parameters.Add("@Colour", SqlDbType.NVarChar).Value = drServerData("AcStockColorID")
                    CmdAddNewUpdateExists.Parameters.Add("@Sizes", SqlDbType.NVarChar).Value = drServerData("AcStockSizeID")
                    ' The server's minimum selling alert value becomes @MinimumPrice.
                    CmdAddNewUpdateExists.Parameters.Add("@MinimumPrice", SqlDbType.Decimal).Value = drServerData("PriceSellAlertLevelMinValue")
                    CmdAddNewUpdateExists.Parameters.Add("@UomPoints", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@UomRedeemPoints", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@POSPoints", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@POSRedeemPoints", SqlDbType.Decimal).Value = 0
                    ' Only some columns use ToString, which turns DBNull into an empty string. The
                    ' rest pass the raw cell, so a DBNull there reaches the procedure as SQL NULL.
                    CmdAddNewUpdateExists.Parameters.Add("@ISBN", SqlDbType.NVarChar).Value = drServerData("StockISBN").ToString
                    CmdAddNewUpdateExists.Parameters.Add("@Pwp", SqlDbType.NVarChar).Value = "N"
                    CmdAddNewUpdateExists.Parameters.Add("@PwpDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@UomPwpAmount", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@UomPwpPrice", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@POSPwpAmount", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@POSPwpPrice", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@MixID", SqlDbType.NVarChar).Value = System.DBNull.Value
                    CmdAddNewUpdateExists.Parameters.Add("@DiscQty", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@Discount", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@DownloadBal", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@CalcBal", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@UomIsFreeOne", SqlDbType.NVarChar).Value = "N"
                    CmdAddNewUpdateExists.Parameters.Add("@POSIsFreeOne", SqlDbType.NVarChar).Value = "N"
                    CmdAddNewUpdateExists.Parameters.Add("@PromoPrice", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@PromoStaTime", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@IsSerial", SqlDbType.NVarChar).Value = "N"
                    ' Passed raw, so a DBNull weight-item flag reaches the procedure as SQL NULL.
                    CmdAddNewUpdateExists.Parameters.Add("@IsWeightItem", SqlDbType.NVarChar).Value = drServerData("StockIsWeightItem")
                    CmdAddNewUpdateExists.Parameters.Add("@StkStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@PwpEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@FreeStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@FreeEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    ' The open-price flag is sent under @ChPriceExc.
                    CmdAddNewUpdateExists.Parameters.Add("@ChPriceExc", SqlDbType.NVarChar).Value = drServerData("StockIsOpenPrice")
                    CmdAddNewUpdateExists.Parameters.Add("@Counter", SqlDbType.NVarChar).Value = System.DBNull.Value
                    ' The server's EditDate is passed typed as DateTime.
                    CmdAddNewUpdateExists.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drServerData("EditDate")
                    CmdAddNewUpdateExists.Parameters.Add("@MixStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@MixEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@MixNoOfItem", SqlDbType.Int).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@MixDiscount", SqlDbType.Decimal).Value = 0
                    CmdAddNewUpdateExists.Parameters.Add("@PicturePath", SqlDbType.NVarChar).Value = System.DBNull.Value
                    ' The government tax rate is sent as @Tax, a Decimal.
                    CmdAddNewUpdateExists.Parameters.Add("@Tax", SqlDbType.Decimal).Value = drServerData("StockGovernmentTaxRate")
                    CmdAddNewUpdateExists.Parameters.Add("@ArticleNo", SqlDbType.NVarChar).Value = drServerData("StockArticleNo")
                    CmdAddNewUpdateExists.Parameters.Add("@DiscQtyIsValue", SqlDbType.NVarChar).Value = "N"
                    ' The Active flag and the four audit fields come straight from the server row.
                    ' CreateDate and EditDate stay typed as DateTime.
                    CmdAddNewUpdateExists.Parameters.Add("@Active", SqlDbType.NVarChar).Value = drServerData("Active")
                    CmdAddNewUpdateExists.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drServerData("CreateBy")
                    CmdAddNewUpdateExists.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drServerData("EditBy")
                    CmdAddNewUpdateExists.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drServerData("CreateDate")
                    ' Every row written by this path sends "Y" for @IsFromICenter.
                    CmdAddNewUpdateExists.Parameters.Add("@IsFromICenter", SqlDbType.NChar).Value = "Y"
                    CmdAddNewUpdateExists.Parameters.Add("@IsStkGiveFreeDiffItem", SqlDbType.NVarChar).Value = "N"
                    CmdAddNewUpdateExists.Parameters.Add("@IsFreeDiffItem", SqlDbType.NVarChar).Value = "N"
                    CmdAddNewUpdateExists.Parameters.Add("@FreeDiffItemStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@FreeDiffItemEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@GiveFreeDiffItemStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@GiveFreeDiffItemEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@RangeDiscStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@RangeDiscEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    CmdAddNewUpdateExists.Parameters.Add("@IsRangeDisc", SqlDbType.NChar).Value = "N"
                    ' @sIsGSTCom receives StockIsGSTInclusive. The inclusive flags for prices 2 to
                    ' 5 follow under their own names.
                    CmdAddNewUpdateExists.Parameters.Add("@sIsGSTCom", SqlDbType.NChar).Value = drServerData("StockIsGSTInclusive")
                    CmdAddNewUpdateExists.Parameters.Add("@NotAllowDiscount", SqlDbType.NVarChar).Value = drServerData("StockIsNotAllowDiscount")
                    ' AcTaxIDSupply is sent as @AcGstTaxCodeSupply; the SST tax code has its own
                    ' parameter below.
                    CmdAddNewUpdateExists.Parameters.Add("@AcGstTaxCodeSupply", SqlDbType.NVarChar).Value = drServerData("AcTaxIDSupply")
                    CmdAddNewUpdateExists.Parameters.Add("@IsEnableServiceCharge", SqlDbType.NVarChar).Value = drServerData("IsEnableServiceCharge")
                    CmdAddNewUpdateExists.Parameters.Add("@StockPrice2IsGSTInclusive", SqlDbType.NVarChar).Value = drServerData("StockPrice2IsGSTInclusive")
                    CmdAddNewUpdateExists.Parameters.Add("@StockPrice3IsGSTInclusive", SqlDbType.NVarChar).Value = drServerData("StockPrice3IsGSTInclusive")
                    CmdAddNewUpdateExists.Parameters.Add("@StockPrice4IsGSTInclusive", SqlDbType.NVarChar).Value = drServerData("StockPrice4IsGSTInclusive")
                    CmdAddNewUpdateExists.Parameters.Add("@StockPrice5IsGSTInclusive", SqlDbType.NVarChar).Value = drServerData("StockPrice5IsGSTInclusive")
                    CmdAddNewUpdateExists.Parameters.Add("@StockIsOpenQuantity", SqlDbType.NVarChar).Value = drServerData("StockIsOpenQuantity")
                    ' StockIsSerialNumber, written here into AcStkAll, is what the serial section
                    ' later tests to decide whether to fetch serial balances.
                    CmdAddNewUpdateExists.Parameters.Add("@StockIsSerialNumber", SqlDbType.NVarChar).Value = drServerData("StockIsSerialNumber")
                    CmdAddNewUpdateExists.Parameters.Add("@AcTaxIDSupplySST", SqlDbType.NVarChar).Value = drServerData("AcTaxIDSupplySST")
                    'new add {01/12/2022}
                    If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                        ' Added from the 2021.2 tier, the tier at which Query becomes v02 or
                        ' newer. Below that tier the procedure is called without these two
                        ' parameters.
                        CmdAddNewUpdateExists.Parameters.Add("@IsEnableQuantityAlertLevelOnSell_Company", SqlDbType.NVarChar).Value = drServerData("IsEnableQuantityAlertLevelOnSell_Company")
                        CmdAddNewUpdateExists.Parameters.Add("@IsEnableQuantityAlertLevelOnSell_Location", SqlDbType.NVarChar).Value = drServerData("IsEnableQuantityAlertLevelOnSell_Location")
                    End If
                    'new add {27/06/2024}
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
                        ' From the 2024.2 tier these six values are passed with ToString, so a
                        ' DBNull becomes an empty string.
                        CmdAddNewUpdateExists.Parameters.Add("@IsEnablePOSScan", SqlDbType.NVarChar).Value = drServerData("IsEnablePOSScan").ToString
                        CmdAddNewUpdateExists.Parameters.Add("@IsStockBindToSalesmanCustomer", SqlDbType.NVarChar).Value = drServerData("IsStockBindToSalesmanCustomer").ToString
                        CmdAddNewUpdateExists.Parameters.Add("@AcEInvoiceItemClassificationID", SqlDbType.NVarChar).Value = drServerData("AcEInvoiceItemClassificationID").ToString
                        CmdAddNewUpdateExists.Parameters.Add("@AcEInvoiceItemTaxTypeID", SqlDbType.NVarChar).Value = drServerData("AcEInvoiceItemTaxTypeID").ToString
                        CmdAddNewUpdateExists.Parameters.Add("@AcEInvoiceItemOriginCountryID", SqlDbType.NVarChar).Value = drServerData("AcEInvoiceItemOriginCountryID").ToString
                        CmdAddNewUpdateExists.Parameters.Add("@IsStockForceEInvoice", SqlDbType.NVarChar).Value = drServerData("IsStockForceEInvoice").ToString
                    End If
                    'Set Stock Take Away Charge {02/01/2025}
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
                        ' Passed raw as a Decimal, only from the tier at which Query becomes v04
                        ' or newer.
                        CmdAddNewUpdateExists.Parameters.Add("@StockTakeAwayCharge", SqlDbType.Decimal).Value = drServerData("StockTakeAwayCharge")
                    End If
                    'New Add {11/04/2025}
                    If SmartUpdaterInfo.Instance.POSVersion >= "2025.1 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
                        ' StockIsBatchControl, written here into AcStkAll, is what the batch
                        ' section later tests to decide whether to fetch batch balances.
                        CmdAddNewUpdateExists.Parameters.Add("@StockIsBatchControl", SqlDbType.NVarChar).Value = drServerData("StockIsBatchControl")
                        CmdAddNewUpdateExists.Parameters.Add("@AcStockBatchSellMethodID", SqlDbType.NVarChar).Value = drServerData("AcStockBatchSellMethodID")
                    End If
                    'New Add {03/05/2025}
                    If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
                        ' EInvoiceIsNotApplicable is passed raw, while OpticalLensType goes
                        ' through ToString.
                        CmdAddNewUpdateExists.Parameters.Add("@EInvoiceIsNotApplicable", SqlDbType.NVarChar).Value = drServerData("EInvoiceIsNotApplicable")
                        CmdAddNewUpdateExists.Parameters.Add("@OpticalLensType", SqlDbType.NVarChar).Value = drServerData("OpticalLensType").ToString
                    End If

                    'New Add {09/09/2025}
                    If SmartUpdaterInfo.Instance.POSVersion >= "2026.1 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2026.1 Build 0000 Hotfix 0014" Then
                        ' Sent only at the newest tier, the one that pairs with Query v08.
                        CmdAddNewUpdateExists.Parameters.Add("@Remark", SqlDbType.NVarChar).Value = drServerData("Remark").ToString
                    End If

                    Dim eCmdAddNewUpdateExists As New SmartAccErrMsgList
                    ' .Result blocks the calling thread until each call finishes, one round trip
                    ' per row. The DoEvents call at the top of each row keeps the form repainting.
                    eCmdAddNewUpdateExists = SmartSQLClient.Instance.ExecuteNonQueryAsync(CmdAddNewUpdateExists).Result
                    If eCmdAddNewUpdateExists.Count > 0 Then
                        ' A failed row adds one entry and the loop moves on to the next row, so
                        ' one bad stock does not stop the rest. That entry does block every later
                        ' step that requires eRscMaster to be empty.
                        eRscMaster.Add(eCmdAddNewUpdateExists.Text)
                    End If
                End Using
            Next
        End If

        'Stock Category.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock category..."))

        Application.DoEvents()
        ' Categories are filtered by location. Brands, colours and sizes below are read whole from
        ' the server tables, with no location filter.
        Dim CmdAcCategory As New SmartCommand("Exec pfSyncAcStockCategorySelect @AcLocationID#s")
        CmdAcCategory.SetParameter("AcLocationID", DynaModAcLocationID)
        ' Read errors go straight into eRscMaster.
        Dim dtAcCategory As DataTable = CmdAcCategory.ExecuteDataTable(eRscMaster)
        ' Each section resets the bar to 0 and sets its maximum to the section's row count, so the
        ' bar shows progress within the current section only.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcCategory.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock category..."))

        Application.DoEvents()
        ' Each category is passed to pfSyncAcCatAddNewUpdateExists, and nothing is deleted here.
        ' Categories are removed only by the full-download cleanup further down, which drops those
        ' that no stock uses.
        For Each drAcCategory As DataRow In dtAcCategory.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim sCmdAddNewUpdateExists As New SqlCommand
            sCmdAddNewUpdateExists.CommandType = CommandType.StoredProcedure
            sCmdAddNewUpdateExists.CommandText = "pfSyncAcCatAddNewUpdateExists"
            Using sCmdAddNewUpdateExists
                ' Cells are passed raw, so the two dates reach the procedure typed as DateTime,
                ' not as text as in the brand, colour and size writes below.
                sCmdAddNewUpdateExists.Parameters.Add("@Code", SqlDbType.NVarChar).Value = drAcCategory("AcStockCategoryID")
                sCmdAddNewUpdateExists.Parameters.Add("@Description", SqlDbType.NVarChar).Value = drAcCategory("AcStockCategoryDesc")
                sCmdAddNewUpdateExists.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drAcCategory("CreateBy")
                sCmdAddNewUpdateExists.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drAcCategory("CreateDate")
                sCmdAddNewUpdateExists.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drAcCategory("EditBy")
                sCmdAddNewUpdateExists.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drAcCategory("EditDate")

                Dim eCmdAddNewUpdateExists As New SmartAccErrMsgList
                eCmdAddNewUpdateExists = SmartSQLClient.Instance.ExecuteNonQueryAsync(sCmdAddNewUpdateExists).Result
                If eCmdAddNewUpdateExists.Count > 0 Then
                    ' A failed category adds an entry and the loop carries on with the next one.
                    eRscMaster.Add(eCmdAddNewUpdateExists.Text)
                End If
            End Using
        Next

        'Stock Brand.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock brand..."))

        Application.DoEvents()
        ' Every row of the server table is read, with no location or company filter.
        Dim CmdAcBrand As New SmartCommand("Select * From AcStockBrand")
        Dim dtAcBrand As DataTable = CmdAcBrand.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcBrand.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock brand..."))

        Application.DoEvents()
        For Each drAcBrand As DataRow In dtAcBrand.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            ' Upsert keyed on Code: insert when missing, otherwise overwrite the description and
            ' audit fields. Local brands missing from the server are never deleted. Dates are
            ' passed as the cell's ToString text under the #t marker.
            Dim CmdAcBrandCmdWriteAcBrand As New SmartSQLClientCommand("If Not Exists (Select 1 From AcBrand Where Code = @AcStockBrandID#s) Begin Insert Into AcBrand(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockBrandID#s,@AcStockBrandDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd Else Begin Update AcBrand Set Description=@AcStockBrandDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t Where Code=@AcStockBrandID#s End")
            ' ToString turns a DBNull into an empty string, and the row is still written.
            CmdAcBrandCmdWriteAcBrand.SetParameter("AcStockBrandID", drAcBrand("AcStockBrandID").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("AcStockBrandDesc", drAcBrand("AcStockBrandDesc").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("CreateBy", drAcBrand("CreateBy").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("CreateDate", drAcBrand("CreateDate").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("EditBy", drAcBrand("EditBy").ToString)
            CmdAcBrandCmdWriteAcBrand.SetParameter("EditDate", drAcBrand("EditDate").ToString)
            ' Errors go straight into eRscMaster. A failed brand write therefore blocks the
            ' remark-template section, the barcode swap and the other later steps that need the
            ' list empty.
            CmdAcBrandCmdWriteAcBrand.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        'Stock Color.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock color..."))

        Application.DoEvents()
        Dim CmdAcColor As New SmartCommand("Select * From AcStockColor")
        ' Read errors go into eRscMaster, as in the brand section.
        Dim dtAcColor As DataTable = CmdAcColor.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcColor.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock color..."))

        Application.DoEvents()
        For Each drAcColor As DataRow In dtAcColor.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            ' Same upsert as brands, keyed on the colour code.
            Dim CmdAcColorCmdWriteAcColour As New SmartSQLClientCommand("If Not Exists (Select 1 From AcColour Where Code = @AcStockColorID#s) Begin Insert Into AcColour(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockColorID#s,@AcStockColorDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd Else Begin Update AcColour Set Description=@AcStockColorDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t Where Code=@AcStockColorID#s End")
            ' DBNull cells become empty strings through ToString.
            CmdAcColorCmdWriteAcColour.SetParameter("AcStockColorID", drAcColor("AcStockColorID").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("AcStockColorDesc", drAcColor("AcStockColorDesc").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("CreateBy", drAcColor("CreateBy").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("CreateDate", drAcColor("CreateDate").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("EditBy", drAcColor("EditBy").ToString)
            CmdAcColorCmdWriteAcColour.SetParameter("EditDate", drAcColor("EditDate").ToString)
            ' Errors go directly into eRscMaster, with no separate list.
            CmdAcColorCmdWriteAcColour.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        'Stock Size.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock size..."))

        Application.DoEvents()
        Dim CmdAcSize As New SmartCommand("Select * From AcStockSize")
        ' The whole size table is read from the server.
        Dim dtAcSize As DataTable = CmdAcSize.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcSize.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock size..."))

        Application.DoEvents()
        For Each drAcSize As DataRow In dtAcSize.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            ' Same upsert as brands, keyed on the size code.
            Dim CmdAcSizeCmdWriteAcSize As New SmartSQLClientCommand("If Not Exists (Select 1 From AcSize Where Code = @AcStockSizeID#s) Begin Insert Into AcSize(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockSizeID#s,@AcStockSizeDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd Else Begin Update AcSize Set Description=@AcStockSizeDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t Where Code=@AcStockSizeID#s End")
            ' Same ToString handling as brands and colours.
            CmdAcSizeCmdWriteAcSize.SetParameter("AcStockSizeID", drAcSize("AcStockSizeID").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("AcStockSizeDesc", drAcSize("AcStockSizeDesc").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("CreateBy", drAcSize("CreateBy").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("CreateDate", drAcSize("CreateDate").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("EditBy", drAcSize("EditBy").ToString)
            CmdAcSizeCmdWriteAcSize.SetParameter("EditDate", drAcSize("EditDate").ToString)
            ' Errors go directly into eRscMaster.
            CmdAcSizeCmdWriteAcSize.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        ' Full download only. After the stock reload and the category upsert, this removes
        ' categories that no stock uses and card or MIFARE stock links whose code and UOM are no
        ' longer in AcStkAll. It reads AcStkAll as just rewritten, so it must stay after the stock
        ' step. Each delete has a 600-second timeout and its own error list, which is copied into
        ' eRscMaster.
        If Me.IsFreshDownloadAll Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock category..."))

            Application.DoEvents()
            Dim cmdCleanStkCat As New SqlCommand
            cmdCleanStkCat.CommandType = CommandType.Text
            cmdCleanStkCat.CommandTimeout = 600
            ' Example: category "DRINK" survives when at least one AcStkAll row has Category
            ' "DRINK". A category with no stock is deleted even if it was upserted a moment
            ' earlier.
            cmdCleanStkCat.CommandText = "DELETE AcCat FROM AcCat a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Category = a.Code)"
            Using cmdCleanStkCat
                Dim eCmdWrite As New SmartAccErrMsgList

                ' .Result blocks until the delete finishes, for up to the 600-second timeout.
                eCmdWrite = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdCleanStkCat).Result
                If eCmdWrite.Count > 0 Then
                    eRscMaster.Add(eCmdWrite.Text)
                End If
            End Using

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock INCardStockAs..."))

            Application.DoEvents()
            Dim cmdCleanStkINCardStockAs As New SqlCommand
            cmdCleanStkINCardStockAs.CommandType = CommandType.Text
            cmdCleanStkINCardStockAs.CommandTimeout = 600
            ' A link survives only when both its stock code and its UOM match one AcStkAll row. A
            ' link for code "A1" with UOM "CTN" is removed if AcStkAll holds "A1" only as "PCS".
            cmdCleanStkINCardStockAs.CommandText = "DELETE AcInCardStockAs FROM AcInCardStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"
            Using cmdCleanStkINCardStockAs
                Dim eCmdWrite As New SmartAccErrMsgList

                eCmdWrite = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdCleanStkINCardStockAs).Result
                If eCmdWrite.Count > 0 Then
                    eRscMaster.Add(eCmdWrite.Text)
                End If
            End Using

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock INCardStampStockAs..."))

            Application.DoEvents()
            Dim cmdCleanStkINCardStampStockAs As New SqlCommand
            cmdCleanStkINCardStampStockAs.CommandType = CommandType.Text
            cmdCleanStkINCardStampStockAs.CommandTimeout = 600
            ' The same code-and-UOM rule, applied to the stamp-card links.
            cmdCleanStkINCardStampStockAs.CommandText = "DELETE AcInCardStampStockAs FROM AcInCardStampStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"
            Using cmdCleanStkINCardStampStockAs
                Dim eCmdWrite As New SmartAccErrMsgList

                eCmdWrite = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdCleanStkINCardStampStockAs).Result
                If eCmdWrite.Count > 0 Then
                    eRscMaster.Add(eCmdWrite.Text)
                End If
            End Using

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock INCardPrepaidStockAs..."))

            Application.DoEvents()
            Dim cmdCleanStkINCardPrepaidStockAs As New SqlCommand
            cmdCleanStkINCardPrepaidStockAs.CommandType = CommandType.Text
            cmdCleanStkINCardPrepaidStockAs.CommandTimeout = 600
            ' The same rule, applied to the prepaid-card links.
            cmdCleanStkINCardPrepaidStockAs.CommandText = "DELETE AcInCardPrepaidStockAs FROM AcInCardPrepaidStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"
            Using cmdCleanStkINCardPrepaidStockAs
                Dim eCmdWrite As New SmartAccErrMsgList

                eCmdWrite = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdCleanStkINCardPrepaidStockAs).Result
                If eCmdWrite.Count > 0 Then
                    eRscMaster.Add(eCmdWrite.Text)
                End If
            End Using

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Cleaning stock MIFAREStockAs..."))

            Application.DoEvents()
            Dim cmdCleanStkMIFAREStockAs As New SqlCommand
            cmdCleanStkMIFAREStockAs.CommandType = CommandType.Text
            cmdCleanStkMIFAREStockAs.CommandTimeout = 600
            ' The same rule, applied to the MIFARE links.
            cmdCleanStkMIFAREStockAs.CommandText = "DELETE AcMIFAREStockAs FROM AcMIFAREStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"
            Using cmdCleanStkMIFAREStockAs
                Dim eCmdWrite As New SmartAccErrMsgList

                eCmdWrite = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdCleanStkMIFAREStockAs).Result
                If eCmdWrite.Count > 0 Then
                    eRscMaster.Add(eCmdWrite.Text)
                End If
            End Using
        End If

        'Stock Remark Template.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock remark template..."))

        Application.DoEvents()
        ' Selects template assignments for active templates on stock that is active at POS in this
        ' counter's location. This list drives both the removal of stale local assignments and the
        ' inserts below.
        Dim CmdAcStockRemarkTemplateAs As New SmartCommand("Select tem.* From AcStockRemarkTemplateAs tem Join AcStockRemarkTemplateM a On a.AcStockRemarkTemplateMID=tem.AcStockRemarkTemplateMID Where a.IsActive='Y' And Exists (Select 1 From AcStockLocation stk Where stk.AcCompanyID=tem.AcCompanyID And stk.AcStockID=tem.AcStockID And stk.AcStockUOMID=stk.AcStockUOMID And stk.StockIsActiveAtPOS='Y' And stk.AcLocationID=@AcLocationID#s)")
        CmdAcStockRemarkTemplateAs.SetParameter("AcLocationID", DynaModAcLocationID)
        ' Read errors go into eRscMaster, and the test just below then skips the whole section.
        Dim dtAcStockRemarkTemplateAs As DataTable = CmdAcStockRemarkTemplateAs.ExecuteDataTable(eRscMaster)
        ' The whole remark-template section is skipped if any error has been recorded so far. When
        ' the server returns no assignments, only the local assignment table is cleared; template
        ' masters and details are kept.
        If eRscMaster.Count = 0 Then
            If dtAcStockRemarkTemplateAs.Rows.Count > 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' Three steps: the bar advances after the master read, after the master writes and
                ' after the detail inserts. The assignment inserts later reset it with their own
                ' count.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 3)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock remark template..."))

                Application.DoEvents()
                Dim CmdAcStockRemarkTemplateM As New SmartCommand("Select * From AcStockRemarkTemplateM")
                Dim dtAcStockRemarkTemplateM As DataTable = CmdAcStockRemarkTemplateM.ExecuteDataTable(eRscMaster)
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim CmdAcStockRemarkTemplateD As New SmartCommand("Select b.* From AcStockRemarkTemplateD b Join AcStockRemarkTemplateM a On a.AcStockRemarkTemplateMID=b.AcStockRemarkTemplateMID Where a.IsActive='Y'")
                ' Only details of active masters are fetched, so details of an inactive master
                ' never arrive.
                Dim dtAcStockRemarkTemplateD As DataTable = CmdAcStockRemarkTemplateD.ExecuteDataTable(eRscMaster)
                ' A full download clears all three local template tables before reinserting. In
                ' incremental mode the inserts below are guarded by Not Exists, so an existing
                ' master or detail keeps its old text and only new IDs are added.
                If eRscMaster.Count = 0 And Me.IsFreshDownloadAll Then
                    ' Child tables are deleted before the master.
                    Dim cmdDelAcStockRemarkTemplate As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs; Delete AcStockRemarkTemplateD; Delete AcStockRemarkTemplateM")
                    ' Its errors go to eRscMaster, but the inserts below do not test the list and
                    ' still run.
                    cmdDelAcStockRemarkTemplate.ExecuteNonQueryCommandAsync(eRscMaster)
                End If
                ' Masters are read unfiltered so that inactive ones ("N") can be deleted locally,
                ' child tables first and the master last.
                For Each drAcStockRemarkTemplateM As DataRow In dtAcStockRemarkTemplateM.Select("IsActive='Y'")
                    ' A master whose IsActive is neither 'Y' nor 'N', DBNull included, matches
                    ' neither filter and is left locally as it is.
                    Dim cmdAddAcStockRemarkTemplate As New SmartSQLClientCommand("Insert Into AcStockRemarkTemplateM(AcStockRemarkTemplateMID,AcStockRemarkTemplateMDesc,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcStockRemarkTemplateMID#s,@AcStockRemarkTemplateMDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s Where Not Exists (Select 1 From AcStockRemarkTemplateM Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s)")
                    cmdAddAcStockRemarkTemplate.SetParameter("AcStockRemarkTemplateMID", drAcStockRemarkTemplateM("AcStockRemarkTemplateMID").ToString)
                    cmdAddAcStockRemarkTemplate.SetParameter("AcStockRemarkTemplateMDesc", drAcStockRemarkTemplateM("AcStockRemarkTemplateMDesc").ToString)
                    cmdAddAcStockRemarkTemplate.SetParameter("CreateBy", drAcStockRemarkTemplateM("CreateBy").ToString)
                    cmdAddAcStockRemarkTemplate.SetParameter("CreateDate", drAcStockRemarkTemplateM("CreateDate").ToString)
                    cmdAddAcStockRemarkTemplate.SetParameter("EditBy", drAcStockRemarkTemplateM("EditBy").ToString)
                    cmdAddAcStockRemarkTemplate.SetParameter("EditDate", drAcStockRemarkTemplateM("EditDate").ToString)
                    cmdAddAcStockRemarkTemplate.SetParameter("Stamp", drAcStockRemarkTemplateM("Stamp").ToString)
                    cmdAddAcStockRemarkTemplate.ExecuteNonQueryCommandAsync(eRscMaster)
                Next
                For Each drAcStockRemarkTemplateM As DataRow In dtAcStockRemarkTemplateM.Select("IsActive='N'")
                    ' Removes an inactive template from all three local tables. In full mode, once
                    ' the clear above has run, these deletes find nothing.
                    Dim cmdAddAcStockRemarkTemplate As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s ; Delete AcStockRemarkTemplateD Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s ;Delete AcStockRemarkTemplateM Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s")
                    cmdAddAcStockRemarkTemplate.SetParameter("AcStockRemarkTemplateMID", drAcStockRemarkTemplateM("AcStockRemarkTemplateMID").ToString)
                    cmdAddAcStockRemarkTemplate.ExecuteNonQueryCommandAsync(eRscMaster)
                Next
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                For Each drAcStockRemarkTemplateD As DataRow In dtAcStockRemarkTemplateD.Rows
                    ' A detail is inserted only when its ID is not already present locally.
                    Dim cmdAddAcStockRemarkTemplateD As New SmartSQLClientCommand("Insert Into AcStockRemarkTemplateD(AcStockRemarkTemplateDID,AcStockRemarkTemplateMID,DisplaySeq,ParamLabelText,ParamType,IsRequire,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcStockRemarkTemplateDID#s,@AcStockRemarkTemplateMID#s,@DisplaySeq#s,@ParamLabelText#s,@ParamType#s,@IsRequire#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s Where Not Exists (Select 1 From AcStockRemarkTemplateD Where AcStockRemarkTemplateDID=@AcStockRemarkTemplateDID#s)")
                    cmdAddAcStockRemarkTemplateD.SetParameter("AcStockRemarkTemplateDID", drAcStockRemarkTemplateD("AcStockRemarkTemplateDID").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("AcStockRemarkTemplateMID", drAcStockRemarkTemplateD("AcStockRemarkTemplateMID").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("DisplaySeq", drAcStockRemarkTemplateD("DisplaySeq").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("ParamLabelText", drAcStockRemarkTemplateD("ParamLabelText").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("ParamType", drAcStockRemarkTemplateD("ParamType").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("IsRequire", drAcStockRemarkTemplateD("IsRequire").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("CreateBy", drAcStockRemarkTemplateD("CreateBy").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("CreateDate", drAcStockRemarkTemplateD("CreateDate").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("EditBy", drAcStockRemarkTemplateD("EditBy").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("EditDate", drAcStockRemarkTemplateD("EditDate").ToString)
                    cmdAddAcStockRemarkTemplateD.SetParameter("Stamp", drAcStockRemarkTemplateD("Stamp").ToString)
                    cmdAddAcStockRemarkTemplateD.ExecuteNonQueryCommandAsync(eRscMaster)
                Next
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim cmdGetAcStockRemarkTemplateAs As New SmartSQLClientCommand("Select AcStockRemarkTemplateAsID From AcStockRemarkTemplateAs")
                ' Called without an error list. The local IDs are compared with the server list
                ' held in memory.
                Dim dtAcStockRemarkTemplateAs_Client As DataTable = cmdGetAcStockRemarkTemplateAs.ExecuteDataTable()
                ' Local assignments whose ID is not in the server list are removed before the
                ' inserts, so the local set of IDs ends up matching the server's.
                For Each drAcStockRemarkTemplateAs_Client As DataRow In dtAcStockRemarkTemplateAs_Client.Rows
                    ' An empty Select result means the server no longer lists this assignment, so
                    ' it is deleted locally.
                    If dtAcStockRemarkTemplateAs.Select("AcStockRemarkTemplateAsID='" + drAcStockRemarkTemplateAs_Client("AcStockRemarkTemplateAsID").ToString + "'").Length = 0 Then
                        Dim cmdAddAcStockRemarkTemplateAs As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs Where AcStockRemarkTemplateAsID=@AcStockRemarkTemplateAsID#s")
                        cmdAddAcStockRemarkTemplateAs.SetParameter("AcStockRemarkTemplateAsID", drAcStockRemarkTemplateAs_Client("AcStockRemarkTemplateAsID").ToString)
                        cmdAddAcStockRemarkTemplateAs.ExecuteNonQueryCommandAsync(eRscMaster)
                    End If
                Next

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The bar is reset to one step per server assignment.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcStockRemarkTemplateAs.Rows.Count)
                For Each drAcStockRemarkTemplateAs As DataRow In dtAcStockRemarkTemplateAs.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Insert only: an existing assignment with the same ID is left unchanged even
                    ' if its template or stock differs on the server.
                    Dim cmdAddAcStockRemarkTemplateAs As New SmartSQLClientCommand("Insert Into AcStockRemarkTemplateAs (AcStockRemarkTemplateAsID,AcStockRemarkTemplateMID,AcCompanyID,AcStockID,AcStockUOMID,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcStockRemarkTemplateAsID#s,@AcStockRemarkTemplateMID#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s Where Not Exists (Select 1 From AcStockRemarkTemplateAs Where AcStockRemarkTemplateAsID=@AcStockRemarkTemplateAsID#s)")
                    cmdAddAcStockRemarkTemplateAs.SetParameter("AcStockRemarkTemplateAsID", drAcStockRemarkTemplateAs("AcStockRemarkTemplateAsID").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("AcStockRemarkTemplateMID", drAcStockRemarkTemplateAs("AcStockRemarkTemplateMID").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("AcCompanyID", drAcStockRemarkTemplateAs("AcCompanyID").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("AcStockID", drAcStockRemarkTemplateAs("AcStockID").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("AcStockUOMID", drAcStockRemarkTemplateAs("AcStockUOMID").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("CreateBy", drAcStockRemarkTemplateAs("CreateBy").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("CreateDate", drAcStockRemarkTemplateAs("CreateDate").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("EditBy", drAcStockRemarkTemplateAs("EditBy").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("EditDate", drAcStockRemarkTemplateAs("EditDate").ToString)
                    cmdAddAcStockRemarkTemplateAs.SetParameter("Stamp", drAcStockRemarkTemplateAs("Stamp").ToString)
                    cmdAddAcStockRemarkTemplateAs.ExecuteNonQueryCommandAsync(eRscMaster)
                Next
            Else
                Dim cmdDelAcStockRemarkTemplate As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs")
                cmdDelAcStockRemarkTemplate.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
        End If

        'Multi Barcode.
        Dim CmdMultibarcode As New SmartCommand("Exec pfSyncAcStockBarcodeSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        ' Same location, socket and mode flag as the stock command, so barcodes follow the same
        ' full or incremental choice.
        CmdMultibarcode.SetParameter("AcLocationID", DynaModAcLocationID)
        CmdMultibarcode.SetParameter("AcClientSocketID", AcClientSocketID)
        If Me.IsFreshDownloadAll Then
            CmdMultibarcode.SetParameter("IsUpdateOnly", "N")
        Else
            CmdMultibarcode.SetParameter("IsUpdateOnly", "Y")
        End If

        If Me.IsFreshDownloadAll Then
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Stock Barcode Download", "", "")
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' Six steps: the bar advances once before compressing and once after each of compress,
            ' download, unzip, load and swap.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            Dim sqlBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnectionString)
            sqlBulkCopy.BulkCopyTimeout = 18000
            ' Staging table for the barcode file. DropAndCreateTableAcStkMultiBarcode recreates it
            ' before the copy.
            sqlBulkCopy.DestinationTableName = "iCenterAcStkMultiBarcode"
            Try
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' The "StockBarcode" tag and a fresh GUID keep this name apart from the stock
                ' section's file.
                FTargetDownloadFileID = String.Format("{0}-StockBarcode-{1}", AcClientSocketID, System.Guid.NewGuid.ToString)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get multi barcode file..."))
                Application.DoEvents()
                ' The same compress call as the stock section, sent the barcode command's script.
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(CmdMultibarcode.GenerateScript(CmdMultibarcode.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
                If Not Directory.Exists(FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(FTargetDownloadDirectory)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Download multi barcode file..."))
                Application.DoEvents()
                Dim fileData As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                If fileData IsNot Nothing Then
                    Using fileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        fileData.SaveToStream(fileStream)
                        fileStream.Flush()
                        fileStream.Close()
                    End Using
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Create multi barcode table..."))
                Application.DoEvents()
                ' A single table shape, with no version tiers, unlike the stock staging table.
                SmartSQLClient.Instance.DropAndCreateTableAcStkMultiBarcode()

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Unzip multi barcode file..."))
                Application.DoEvents()
                Using unZipFiles As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    Dim transferOptions As New ComponentSoft.IO.TransferOptions(False,
                                                                                True,
                                                                                True,
                                                                                "*.xml",
                                                                                ComponentSoft.IO.FileExistsResolveAction.OverwriteAll,
                                                                                ComponentSoft.IO.SymlinksResolveAction.Ignore,
                                                                                True)
                    unZipFiles.ExtractAll(FTargetDownloadDirectory, transferOptions)
                    unZipFiles.Close()
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Load unzipped multi barcode file..."))
                Application.DoEvents()
                Using DynaModAcStkMultiBarcodeDS As New DataSet
                    DynaModAcStkMultiBarcodeDS.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID + ".xml")
                    ' An empty file skips the bulk copy but not the swap below. When the server
                    ' has no barcodes, AcStkMultiBarcode ends up empty.
                    If DynaModAcStkMultiBarcodeDS.Tables(0).Rows.Count > 0 Then
                        Try
                            ' Runs only when the file has rows.
                            SmartSQLClient.Instance.BulkCopyWriteToServer(sqlBulkCopy, DynaModAcStkMultiBarcodeDS.Tables(0))
                        Catch ex As Exception
                            ' Only the message is recorded. The entry makes eRscMaster non-empty,
                            ' so the swap below is skipped.
                            eRscMaster.Add(ex.Message)
                        End Try
                    End If
                End Using
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply multi barcode data..."))
                Application.DoEvents()
                Dim strtruncBC As New StringBuilder
                ' SET XACT_ABORT ON makes any error in the batch roll back the whole transaction.
                ' The truncate and the reload commit together or not at all, so the old barcodes
                ' survive a failed insert.
                strtruncBC.AppendLine("SET XACT_ABORT ON")
                strtruncBC.AppendLine("BEGIN TRAN")
                strtruncBC.AppendLine("TRUNCATE TABLE AcStkMultiBarcode")
                strtruncBC.AppendLine("INSERT INTO AcStkMultiBarcode (StockID,Uom,Barcode)")
                ' Only StockID, Uom and Barcode are carried from the staging table.
                strtruncBC.AppendLine("SELECT StockID,Uom,Barcode FROM iCenterAcStkMultiBarcode")
                strtruncBC.AppendLine("COMMIT")
                Dim CmdStkMultiBarcodeTruncateCreate As New SmartSQLClientCommand(strtruncBC.ToString)
                Dim eCmdStkMultiBarcodeTruncateCreate As New SmartAccErrMsgList
                ' The swap runs only when eRscMaster is empty. That includes errors from the stock
                ' section and every other earlier section, not just this one, so a failure earlier
                ' leaves the old barcodes in place.
                If eRscMaster.Count = 0 Then
                    ' Errors from the swap go to their own list first.
                    CmdStkMultiBarcodeTruncateCreate.ExecuteNonQueryCommandAsync(eCmdStkMultiBarcodeTruncateCreate)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                If eCmdStkMultiBarcodeTruncateCreate.Count > 0 Then
                    ' Swap errors reach eRscMaster as a single entry.
                    eRscMaster.Add(eCmdStkMultiBarcodeTruncateCreate.Text)
                End If
            Catch ex As Exception
                ' Anything thrown in the section, including from the unzip or ReadXml, is recorded
                ' here.
                eRscMaster.Add(ex.ToString)
            Finally
                sqlBulkCopy.Close()
                sqlBulkCopy = Nothing
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local barcode file..."))
                Application.DoEvents()
                If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                    File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                End If
                If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                    File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                End If
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server barcode file..."))
                Application.DoEvents()
                ' String.Format gives the same name as the ID followed by ".zip", as in the other
                ' sections.
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(String.Format("{0}.zip", FTargetDownloadFileID))
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
        Else
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock barcodes..."))
            Application.DoEvents()

            ' With IsUpdateOnly "Y" the procedure returns the barcode rows to apply. Read errors
            ' go into eRscMaster.
            Dim dtMultiBarcode As DataTable = CmdMultibarcode.ExecuteDataTable(eRscMaster)
            SmartFileLogger.Instance.WriteToLog("Start (" & dtMultiBarcode.Rows.Count.ToString & " records)", "StockBarcode Download", "", "")
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' One step per barcode row.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMultiBarcode.Rows.Count)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock barcodes..."))
            Application.DoEvents()
            For Each drMultiBarcode As DataRow In dtMultiBarcode.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim CmdWriteMultiBarcode As New SmartSQLClientCommand("Delete AcStkMultiBarcode Where Barcode=@Barcode#s" & "Insert Into AcStkMultiBarcode (StockID,Uom,Barcode)" & "Select @StockID#s,@Uom#s,@Barcode#s")
                CmdWriteMultiBarcode.SetParameter("StockID", drMultiBarcode.Item("StockID").ToString)
                CmdWriteMultiBarcode.SetParameter("Uom", drMultiBarcode.Item("Uom").ToString)
                CmdWriteMultiBarcode.SetParameter("Barcode", drMultiBarcode.Item("Barcode").ToString)
                ' Errors go directly into eRscMaster, and the loop continues with the next row.
                CmdWriteMultiBarcode.ExecuteNonQueryCommandAsync(eRscMaster)
            Next
        End If

        'Serial Number Stocks 
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get serial number stock..."))

        Application.DoEvents()
        ' A list of its own for the serial section.
        Dim CmdeScanSerial As New SmartAccErrMsgList
        ' Serial balances are fetched only when the freshly synced AcStkAll holds at least one
        ' serial-tracked stock; NOLOCK keeps this check from waiting on locks. The serial download
        ' is always a full reload, in both full and incremental mode.
        Dim CmdCheckAcStkSerial As New SmartSQLClientCommand("Select Top 1 Code From AcStkAll (NOLOCK) Where StockIsSerialNumber ='Y'")
        ' Top 1 because only existence matters here. The test reads AcStkAll as the stock section
        ' left it.
        Dim dtAcStkSerial As DataTable = CmdCheckAcStkSerial.ExecuteDataTable(CmdeScanSerial)
        ' Errors here go to the separate CmdeScanSerial list first, so errors already in
        ' eRscMaster do not block this section. They are copied into eRscMaster once, at the end.
        If CmdeScanSerial.Count = 0 Then
            ' With no serial stock the section is skipped, and local serial balances are left as
            ' they were.
            If dtAcStkSerial.Rows.Count > 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get serial number stocks..."))
                Application.DoEvents()

                ' Filtered by location only, not by client socket.
                Dim CmdAcStockSerialNumber As New SmartCommand("Exec pfSyncAcStockSerialNumberSelect @AcLocationID#s")
                CmdAcStockSerialNumber.SetParameter("AcLocationID", DynaModAcLocationID)
                ' Logged as "Download All" in both modes, since this section always reloads in
                ' full.
                SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Serial Number Download", "", "")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' Six steps: the bar advances once before compressing and once after each of
                ' compress, download, truncate, load and apply.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

                Dim sqlBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                sqlBulkCopy.BulkCopyTimeout = 18000
                ' Staging table for serial balances. The truncate below empties it rather than
                ' recreating it.
                sqlBulkCopy.DestinationTableName = "DynaModAcStockSerialBalanceLocation"
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' The "SerialNumber" tag and a fresh GUID name this section's files.
                    FTargetDownloadFileID = String.Format("{0}-SerialNumber-{1}", AcClientSocketID, System.Guid.NewGuid.ToString)
                    ' This overload of GenerateScript is given only the flag, not the SQL text.
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(CmdAcStockSerialNumber.GenerateScript(False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
                    If Not Directory.Exists(FTargetDownloadDirectory) Then
                        Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim fileData As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                    If fileData IsNot Nothing Then
                        Using fileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                            fileData.SaveToStream(fileStream)
                            fileStream.Flush()
                            fileStream.Close()
                        End Using
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' The staging table is emptied before loading, so rows from an earlier run
                    ' never mix with the new file.
                    Dim strEmptyTable As New SmartSQLClientCommand("Truncate Table DynaModAcStockSerialBalanceLocation")
                    ' Truncate errors go into CmdeScanSerial. The unzip and load still run, but
                    ' the apply below is skipped.
                    strEmptyTable.ExecuteNonQueryCommandAsync(CmdeScanSerial)

                    Using unZipFiles As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        Dim transferOptions As New ComponentSoft.IO.TransferOptions(False,
                                                                                    True,
                                                                                    True,
                                                                                    "*.xml",
                                                                                    ComponentSoft.IO.FileExistsResolveAction.OverwriteAll,
                                                                                    ComponentSoft.IO.SymlinksResolveAction.Ignore,
                                                                                    True)
                        unZipFiles.ExtractAll(FTargetDownloadDirectory, transferOptions)
                        unZipFiles.Close()
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Using DynaModAcStkSerialDS As New DataSet
                        DynaModAcStkSerialDS.ReadXml(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")
                        ' An empty file skips the copy, but the apply below still runs against the
                        ' emptied staging table.
                        If DynaModAcStkSerialDS.Tables(0).Rows.Count > 0 Then
                            Try
                                SmartSQLClient.Instance.BulkCopyWriteToServer(sqlBulkCopy, DynaModAcStkSerialDS.Tables(0))
                            Catch ex As Exception
                                ' Only the message is recorded, in the section's own list.
                                CmdeScanSerial.Add(ex.Message)
                            End Try
                        End If
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim CmdAcStkSerialForDownloadAll As New SmartSQLClientCommand("Exec pfSyncAcStockSerialBalanceLocationForDownloadAll")
                    ' Applied only when the truncate, unzip and bulk copy recorded no error in
                    ' this section.
                    If CmdeScanSerial.Count = 0 Then
                        ' Runs the procedure that moves the staged serial balances into the local
                        ' tables.
                        CmdAcStkSerialForDownloadAll.ExecuteNonQueryCommandAsync(CmdeScanSerial)
                    End If
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    If CmdeScanSerial.Count > 0 Then
                        ' All of the section's errors reach eRscMaster as one entry.
                        eRscMaster.Add(CmdeScanSerial.Text)
                    End If
                Catch ex As Exception
                    ' Exceptions go straight to eRscMaster and bypass CmdeScanSerial.
                    eRscMaster.Add(ex.ToString)
                Finally
                    sqlBulkCopy.Close()
                    sqlBulkCopy = Nothing
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local serial number stock file..."))
                    Application.DoEvents()
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                        File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    End If
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                        File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    End If
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server serial number stock file..."))
                    Application.DoEvents()
                    ' Removes the server's copy of the serial zip.
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If

        'Batch number Stocks 
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get batch number stock..."))

        Application.DoEvents()
        ' A list of its own for the batch section.
        Dim CmdeScan As New SmartAccErrMsgList
        ' Same pattern as serial numbers, keyed on StockIsBatchControl = 'Y', with its own error
        ' list.
        Dim CmdCheckAcStk As New SmartSQLClientCommand("Select Top 1 Code From AcStkAll (NOLOCK) Where StockIsBatchControl ='Y'")
        ' Top 1 under NOLOCK, as in the serial check.
        Dim dtAcStk As DataTable = CmdCheckAcStk.ExecuteDataTable(CmdeScan)
        If CmdeScan.Count = 0 Then
            ' With no batch-controlled stock the section is skipped, and local batch balances are
            ' left as they were.
            If dtAcStk.Rows.Count > 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get batch number stocks..."))
                Application.DoEvents()

                ' Filtered by location only.
                Dim CmdAcStockBatchNumber As New SmartCommand("Exec pfSyncAcStockBatchNumberSelect @AcLocationID#s")
                CmdAcStockBatchNumber.SetParameter("AcLocationID", DynaModAcLocationID)
                SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Batch Number Download", "", "")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

                Dim sqlBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                sqlBulkCopy.BulkCopyTimeout = 18000
                ' Staging table for batch balances, emptied by the truncate below.
                sqlBulkCopy.DestinationTableName = "DynaModAcStockBatchBalanceLocation"
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' The "BatchNumber" tag and a fresh GUID name this section's files.
                    FTargetDownloadFileID = String.Format("{0}-BatchNumber-{1}", AcClientSocketID, System.Guid.NewGuid.ToString)
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(CmdAcStockBatchNumber.GenerateScript(False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
                    If Not Directory.Exists(FTargetDownloadDirectory) Then
                        Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim fileData As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                    If fileData IsNot Nothing Then
                        Using fileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                            fileData.SaveToStream(fileStream)
                            fileStream.Flush()
                            fileStream.Close()
                        End Using
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Empties the batch staging table before the new file is loaded.
                    Dim strEmptyTable As New SmartSQLClientCommand("Truncate Table DynaModAcStockBatchBalanceLocation")
                    ' Truncate errors go into CmdeScan and block the apply below.
                    strEmptyTable.ExecuteNonQueryCommandAsync(CmdeScan)

                    Using unZipFiles As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        Dim transferOptions As New ComponentSoft.IO.TransferOptions(False,
                                                                                    True,
                                                                                    True,
                                                                                    "*.xml",
                                                                                    ComponentSoft.IO.FileExistsResolveAction.OverwriteAll,
                                                                                    ComponentSoft.IO.SymlinksResolveAction.Ignore,
                                                                                    True)
                        unZipFiles.ExtractAll(FTargetDownloadDirectory, transferOptions)
                        unZipFiles.Close()
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Using DynaModAcStkBatchDS As New DataSet
                        DynaModAcStkBatchDS.ReadXml(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")
                        ' An empty file skips the copy but not the apply.
                        If DynaModAcStkBatchDS.Tables(0).Rows.Count > 0 Then
                            Try
                                SmartSQLClient.Instance.BulkCopyWriteToServer(sqlBulkCopy, DynaModAcStkBatchDS.Tables(0))
                            Catch ex As Exception
                                ' A failed copy records its message in CmdeScan, which stops the
                                ' apply.
                                CmdeScan.Add(ex.Message)
                            End Try
                        End If
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim CmdAcStkBatchForDownloadAll As New SmartSQLClientCommand("Exec pfSyncAcStockBatchBalanceLocationForDownloadAll")
                    If CmdeScan.Count = 0 Then
                        ' Runs only when the truncate and the copy recorded nothing in CmdeScan.
                        CmdAcStkBatchForDownloadAll.ExecuteNonQueryCommandAsync(CmdeScan)
                    End If
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    If CmdeScan.Count > 0 Then
                        ' Copied into eRscMaster as one entry.
                        eRscMaster.Add(CmdeScan.Text)
                    End If
                Catch ex As Exception
                    ' Exceptions go straight to eRscMaster.
                    eRscMaster.Add(ex.ToString)
                Finally
                    sqlBulkCopy.Close()
                    sqlBulkCopy = Nothing
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local Batch number stock file..."))
                    Application.DoEvents()
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                        File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    End If
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                        File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    End If
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server Batch number stock file..."))
                    Application.DoEvents()
                    ' Removes the server's copy of the batch zip.
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If

        'Stock Price Book Master and Detai
        Dim dtSPBMasterCmdErr As New SmartAccErrMsgList
        ' Collects the truncate, master upsert and master cleanup errors, and later the detail
        ' load errors.
        Dim dtSPBDetailCmdErr As New SmartAccErrMsgList

        Dim CmdStockPriceBookM As New SmartCommand("Exec pfSyncAcStockPriceBookMSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        ' Location and socket as for stock; only the mode flag differs.
        CmdStockPriceBookM.SetParameter("AcLocationID", DynaModAcLocationID)
        CmdStockPriceBookM.SetParameter("AcClientSocketID", AcClientSocketID)
        ' Price book masters are always requested in full ("N"), even on an incremental sync.
        CmdStockPriceBookM.SetParameter("IsUpdateOnly", "N")

        ' Master read errors go to their own list, which decides whether anything below runs.
        Dim dtStockPriceBookM As DataTable = CmdStockPriceBookM.ExecuteDataTable(dtSPBMasterCmdErr)

        If dtSPBMasterCmdErr.Count = 0 Then

            ' Both local price book tables are truncated on a full download, and also when the
            ' server returns no masters at all. An empty server list therefore clears the price
            ' books locally.
            If Me.IsFreshDownloadAll Or dtStockPriceBookM.Rows.Count = 0 Then
                ' Both tables are emptied before the masters are rewritten.
                Dim CmdWriteAcStockPriceBookM As New SmartSQLClientCommand("Truncate Table AcStockPriceBookM; Truncate Table AcStockPriceBookD")
                ' Truncate errors go into the detail list. The check after the first master upsert
                ' copies them into eRscMaster, or the check after the loop does so when there are
                ' no masters.
                CmdWriteAcStockPriceBookM.ExecuteNonQueryCommandAsync(dtSPBDetailCmdErr)
            End If

            For Each drStockPriceBookM In dtStockPriceBookM.Rows
                ' Upsert per master keyed on AcStockPriceBookMID.
                Dim CmdWriteAcStockPriceBookM As New SmartSQLClientCommand("If Not Exists(Select 1 From AcStockPriceBookM Where AcStockPRiceBookMID=@AcStockPriceBookMID#s)Begin Insert Into AcStockPriceBookM (AcStockPriceBookMID,AcStockPriceBookMDesc,IsApplyToAllCustomer,IsActive,IsPriceExclusive) Select @AcStockPriceBookMID#s,@AcStockPriceBookMDesc#s,@IsApplyToAllCustomer#s,@IsActive#s,@IsPriceExclusive#s End Else Begin Update AcStockPriceBookM Set AcStockPriceBookMDesc=@AcStockPriceBookMDesc#s,IsApplyToAllCustomer=@IsApplyToAllCustomer#s,IsActive=@IsActive#s,IsPriceExclusive=@IsPriceExclusive#s Where AcStockPriceBookMID = @AcStockPriceBookMID#s End")
                CmdWriteAcStockPriceBookM.SetParameter("AcStockPriceBookMID", drStockPriceBookM("AcStockPriceBookMID").ToString)
                CmdWriteAcStockPriceBookM.SetParameter("AcStockPriceBookMDesc", drStockPriceBookM("AcStockPriceBookMDesc").ToString)
                CmdWriteAcStockPriceBookM.SetParameter("IsApplyToAllCustomer", drStockPriceBookM("IsApplyToAllCustomer").ToString)
                CmdWriteAcStockPriceBookM.SetParameter("IsActive", drStockPriceBookM("IsActive").ToString)
                CmdWriteAcStockPriceBookM.SetParameter("IsPriceExclusive", drStockPriceBookM("IsPriceExclusive").ToString)
                CmdWriteAcStockPriceBookM.ExecuteNonQueryCommandAsync(dtSPBDetailCmdErr)
                If dtSPBDetailCmdErr.Count > 0 Then
                    eRscMaster.Add(dtSPBDetailCmdErr.Text)
                    ' Cleared after copying, so each error is recorded once.
                    dtSPBDetailCmdErr.Clear()
                End If
            Next

            ' Incremental only: local masters missing from the server list are deleted together
            ' with their details. The SmartCommand is used only to build the DataTable.Select
            ' filter for the current ID.
            If Me.IsFreshDownloadAll = False And dtStockPriceBookM.Rows.Count > 0 Then
                ' Reads the local master IDs to compare against the server list.
                Dim CmdAcStockPriceBookM As New SmartSQLClientCommand("Select AcStockPriceBookMID From AcStockPriceBookM")
                Dim dtAcStockPriceBookM_Client As DataTable = CmdAcStockPriceBookM.ExecuteDataTable(dtSPBDetailCmdErr)
                Dim CmdCheckAcStockPriceBookM As New SmartCommand("")
                For Each drAcStockPriceBookM_Client As DataRow In dtAcStockPriceBookM_Client.Rows
                    ' Reset on every pass so that SetParameter fills a fresh filter for the
                    ' current ID.
                    CmdCheckAcStockPriceBookM.SQL = "AcStockPriceBookMID=@AcStockPriceBookMID#s"
                    CmdCheckAcStockPriceBookM.SetParameter("AcStockPriceBookMID", drAcStockPriceBookM_Client("AcStockPriceBookMID").ToString)
                    If dtStockPriceBookM.Select(CmdCheckAcStockPriceBookM.GenerateScript(False)).Length = 0 Then
                        ' Deletes the missing master and all its detail rows.
                        Dim cmda As New SmartSQLClientCommand("Delete AcStockPriceBookM Where AcStockPriceBookMID=@AcStockPriceBookMID#s ; Delete AcStockPriceBookD Where AcStockPriceBookMID=@AcStockPriceBookMID#s")
                        cmda.SetParameter("AcStockPriceBookMID", drAcStockPriceBookM_Client("AcStockPriceBookMID").ToString)
                        cmda.ExecuteNonQueryCommandAsync(dtSPBDetailCmdErr)
                    End If
                Next
            End If
            ' Any remaining errors, such as those from the cleanup deletes, are copied here.
            If dtSPBDetailCmdErr.Count > 0 Then
                eRscMaster.Add(dtSPBDetailCmdErr.Text)
            End If

        Else
            ' The master read failed, so nothing is truncated or upserted and the details below
            ' are skipped as well.
            eRscMaster.Add(dtSPBMasterCmdErr.Text)
        End If

        ' Details are loaded only when the master read succeeded and returned rows. With no
        ' masters, the truncate above has already emptied the detail table.
        If dtSPBMasterCmdErr.Count = 0 Then
            ' Details are fetched only when the server has at least one master.
            If dtStockPriceBookM.Rows.Count > 0 Then
                ' These lists are cleared so that errors from the master upserts, already copied
                ' into eRscMaster, do not block the detail swap below.
                dtSPBMasterCmdErr.Clear()
                dtSPBDetailCmdErr.Clear()
                Dim CmdStockPriceBookD As New SmartCommand("Exec pfSyncAcStockPriceBookDSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
                CmdStockPriceBookD.SetParameter("AcLocationID", DynaModAcLocationID)
                CmdStockPriceBookD.SetParameter("AcClientSocketID", AcClientSocketID)
                ' Details are always requested in full too.
                CmdStockPriceBookD.SetParameter("IsUpdateOnly", "N")

                SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Price Book Download", "", "")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' Six steps: the bar advances once before compressing and once after each of
                ' compress, download, table rebuild, load and swap.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

                Dim sqlBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                sqlBulkCopy.BulkCopyTimeout = 18000
                ' Staging table for price book details.
                sqlBulkCopy.DestinationTableName = "DynaModAcStockPriceBookD"
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' The "PriceBook" tag and a fresh GUID name this section's files.
                    FTargetDownloadFileID = String.Format("{0}-PriceBook-{1}", AcClientSocketID, System.Guid.NewGuid.ToString)
                    ' The detail command's script is compressed into the file on the server.
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(CmdStockPriceBookD.GenerateScript(False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
                    If Not Directory.Exists(FTargetDownloadDirectory) Then
                        Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim fileData As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                    If fileData IsNot Nothing Then
                        Using fileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                            fileData.SaveToStream(fileStream)
                            fileStream.Flush()
                            fileStream.Close()
                        End Using
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The staging table is rebuilt before loading, then swapped into
                    ' AcStockPriceBookD in one XACT_ABORT transaction, like the barcodes.
                    SmartSQLClient.Instance.DropAndCreateTableDynaModAcStockPriceBookD()

                    Using unZipFiles As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        Dim transferOptions As New ComponentSoft.IO.TransferOptions(False,
                                                                                    True,
                                                                                    True,
                                                                                    "*.xml",
                                                                                    ComponentSoft.IO.FileExistsResolveAction.OverwriteAll,
                                                                                    ComponentSoft.IO.SymlinksResolveAction.Ignore,
                                                                                    True)
                        unZipFiles.ExtractAll(FTargetDownloadDirectory, transferOptions)
                        unZipFiles.Close()
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Using DyanModAcStockPriceBookDS As New DataSet
                        DyanModAcStockPriceBookDS.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID + ".xml")
                        If DyanModAcStockPriceBookDS.Tables(0).Rows.Count > 0 Then
                            Try
                                SmartSQLClient.Instance.BulkCopyWriteToServer(sqlBulkCopy, DyanModAcStockPriceBookDS.Tables(0))
                            Catch ex As Exception
                                ' A failed copy records its message in the detail list, which
                                ' blocks the swap.
                                dtSPBDetailCmdErr.Add(ex.Message)
                            End Try
                        End If
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim strtrunc As New StringBuilder
                    strtrunc.AppendLine("SET XACT_ABORT ON")
                    strtrunc.AppendLine("BEGIN TRAN")
                    strtrunc.AppendLine("TRUNCATE TABLE AcStockPriceBookD")
                    strtrunc.AppendLine("INSERT INTO AcStockPriceBookD (AcStockPriceBookDID,AcStockPriceBookMID,AcCompanyID,AcStockID,AcStockUOMID,PriceBookPrice,PriceBookIsTaxInclusive)")
                    ' Seven columns are carried from the staging table into AcStockPriceBookD.
                    strtrunc.AppendLine("SELECT AcStockPriceBookDID,AcStockPriceBookMID,AcCompanyID,AcStockID,AcStockUOMID,PriceBookPrice,PriceBookIsTaxInclusive FROM DynaModAcStockPriceBookD")
                    strtrunc.AppendLine("COMMIT")
                    Dim CmdStockPriceBookTruncateCreate As New SmartSQLClientCommand(strtrunc.ToString)
                    ' The swap into AcStockPriceBookD runs only if the bulk copy recorded no error
                    ' in this section.
                    If dtSPBDetailCmdErr.Count = 0 Then CmdStockPriceBookTruncateCreate.ExecuteNonQueryCommandAsync(dtSPBDetailCmdErr)

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    If dtSPBDetailCmdErr.Count > 0 Then
                        ' Detail errors reach eRscMaster as one entry.
                        eRscMaster.Add(dtSPBDetailCmdErr.Text)
                    End If
                Catch ex As Exception
                    ' Exceptions go straight to eRscMaster.
                    eRscMaster.Add(ex.ToString)
                Finally
                    sqlBulkCopy.Close()
                    sqlBulkCopy = Nothing
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local stock price book file..."))
                    Application.DoEvents()
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                        File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    End If
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                        File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    End If
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server stock price book file..."))
                    Application.DoEvents()
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                    ' Advances by one step instead of setting the bar to its maximum as the other
                    ' sections' Finally blocks do.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                End Try
            End If
        End If

        If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
            ' Read errors go to this list; write errors go to a second list.
            Dim eCmdQuantityAlertLevelOnSellForPOS As New SmartAccErrMsgList

            'AcCompanySystemSetting
            Dim eCmdWriteAcCompanySystemSetting As New SmartAccErrMsgList

            ' Two quantity-alert columns from the company's system settings.
            Dim CmdAcCompanySystemSetting As New SmartCommand("SELECT IsEnableQuantityAlertLevelOnSellForPOS, QuantityAlertLevelOnSellMethodForPOS From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            ' The company used is the counter's upload company, not the download location used in
            ' the sections above.
            CmdAcCompanySystemSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            ' The read fills its own list, so an error here is copied once into eRscMaster below.
            Dim dtAcCompanySystemSetting As DataTable = CmdAcCompanySystemSetting.ExecuteDataTable(eCmdQuantityAlertLevelOnSellForPOS)
            If eCmdQuantityAlertLevelOnSellForPOS.Count = 0 Then
                For Each drAcCompanySystemSetting As DataRow In dtAcCompanySystemSetting.Rows
                    ' This UPDATE has no WHERE clause, so every SysSetting row receives the
                    ' values. If the server returns several rows, the last one wins; if it returns
                    ' none, the local settings keep their previous values. The other setting sync
                    ' methods below follow the same pattern.
                    Dim CmdAcCompanySystemSettingWriteAcCompanySystemSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableQuantityAlertLevelOnSellForPOS = @IsEnableQuantityAlertLevelOnSellForPOS#s, QuantityAlertLevelOnSellMethodForPOS = @QuantityAlertLevelOnSellMethodForPOS#s")
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("IsEnableQuantityAlertLevelOnSellForPOS", drAcCompanySystemSetting("IsEnableQuantityAlertLevelOnSellForPOS").ToString)
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("QuantityAlertLevelOnSellMethodForPOS", drAcCompanySystemSetting("QuantityAlertLevelOnSellMethodForPOS").ToString)
                    ' Write errors are collected first, then copied into eRscMaster.
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.ExecuteNonQueryCommandAsync(eCmdWriteAcCompanySystemSetting)
                    If eCmdWriteAcCompanySystemSetting.Count > 0 Then
                        eRscMaster.Add(eCmdWriteAcCompanySystemSetting.Text)
                    End If
                Next
            Else
                ' A read failure writes nothing and adds one entry.
                eRscMaster.Add(eCmdQuantityAlertLevelOnSellForPOS.Text)
            End If
        End If

        ' This block writes errors straight into eRscMaster rather than a local list first.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.3 Build 0000 Hotfix 0000" Then
            Dim eCmdWriteAcCompanySystemSetting As New SmartCommand("Select IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS From AcCompanySystemSetting Where AcCompanyID=@AcCompanyID#s")
            eCmdWriteAcCompanySystemSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            ' Read errors go directly to eRscMaster.
            Dim dtAcCompanySystemSetting As DataTable = eCmdWriteAcCompanySystemSetting.ExecuteDataTable(eRscMaster)
            For Each drAcCompanySystemSetting As DataRow In dtAcCompanySystemSetting.Rows
                ' The server's IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS is written
                ' to the local column IsQuantityAlertLevelOnSellOfflineAllowSalesForPOS.
                Dim CmdAcCompanySystemSettingWriteAcCompanySystemSetting As New SmartSQLClientCommand("Update SysSetting Set IsQuantityAlertLevelOnSellOfflineAllowSalesForPOS=@IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS#s")
                CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS", drAcCompanySystemSetting("IsEnableQuantityAlertLevelOnSellOfflineAllowSalesForPOS").ToString)
                CmdAcCompanySystemSettingWriteAcCompanySystemSetting.ExecuteNonQueryCommandAsync(eRscMaster)
            Next
        End If

        '2024.1 Build 0005
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0005" Then
            ' The called method repeats this version check itself.
            Sync_AcCompanySystemSetting_IsEnableItemAccumulationForPOS(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        '20240722
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0007" Then
            ' The RFID settings are applied first, then the RFID stock. This tier's DynaMod
            ' threshold, "2024.1 Build 0000 Hotfix 0007", is on an older line than its POS
            ' threshold.
            Sync_AcCompanySystemSetting_IsEnableRFIDModuleForPOS_RFIDModuleType(pbarMaster, lblProgressStatus, eRscMaster)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get RFID Serial stock..."))
            Application.DoEvents()
            ' Passes IsFreshDownloadAll so RFID stock follows the same full or incremental mode.
            Sync_AcRFIDAntzStockCompany(Me.IsFreshDownloadAll, pbarMaster, lblProgressStatus, eRscMaster)
        End If

        '20250104
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
            ' The called method repeats this version check itself.
            Sync_AcCompanySystemSetting_AcStockIDTakeAwayCharge_AcStockUOMIDTakeAwayCharge(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        '20250506
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
            ' The called method repeats this version check itself.
            Sync_AcCompanySystemSetting_IsEnableBatchBarcodeSeparate_BatchBarcodeSeparator(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        '20251010
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.3 Build 0006" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0007" Then
            ' IsFreshDownloadAll is passed on, but the UOM updater download and processing run the
            ' same way in both modes.
            Sync_AcStockUomUpdaterM(Me.IsFreshDownloadAll, pbarMaster, lblProgressStatus, eRscMaster)
        End If

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()
        ' The final log entry includes the full error text when any section recorded an error.
        If eRscMaster.Count > 0 Then
            ' eRscMaster.Text puts every recorded error into the single final log entry.
            SmartFileLogger.Instance.WriteToLog("End" + vbCrLf + eRscMaster.Text, "Stock Download", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", "Stock Download", "", "")
        End If

    End Sub

    ''' <summary>
    ''' A full download stages rows in DynaModAcRFIDAntzStockCompany and swaps them into
    ''' AcRFIDAntzStockCompany in one XACT_ABORT transaction. Incremental mode calls an upsert
    ''' procedure per row. The IsFreshDownloadAll parameter shadows the inherited property of the
    ''' same name.
    ''' </summary>
    Private Sub Sync_AcRFIDAntzStockCompany(IsFreshDownloadAll As Boolean, pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        'Stock.
        Dim Query As String = "Exec pfSyncAcRFIDAntzStockCompanySelect @AcClientSocketID#s, @IsUpdateOnly#s"
        ' The command carries only the socket and the mode flag; there is no location filter.
        Dim CmdStock As New SmartCommand(Query)
        CmdStock.SetParameter("AcClientSocketID", AcClientSocketID)
        If IsFreshDownloadAll Then
            ' "N" asks for every RFID stock row; the else branch asks only for updates.
            CmdStock.SetParameter("IsUpdateOnly", "N")
        Else
            CmdStock.SetParameter("IsUpdateOnly", "Y")
        End If
        If IsFreshDownloadAll Then
            ' Logged under the same "Stock Download" label as the stock section.
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", String.Format("{0} ({1})", "Stock Download", SyncProcessBatchID), "", "")
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' Six steps, as in the stock section's full download.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            Dim sqlBulkCopy As New SqlClient.SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnectionString)
            sqlBulkCopy.BulkCopyTimeout = 18000
            ' Staging table for RFID stock.
            sqlBulkCopy.DestinationTableName = "DynaModAcRFIDAntzStockCompany"
            Try
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Uses the same "Stock" tag as the stock section's file ID; the GUID keeps the two
                ' files apart.
                FTargetDownloadFileID = String.Format("{0}-Stock-{1}", AcClientSocketID, System.Guid.NewGuid.ToString)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Compress Data To File..."))
                Application.DoEvents()
                ' Same compress call, sent this command's script.
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(CmdStock.GenerateScript(CmdStock.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))
                If Not Directory.Exists(FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(FTargetDownloadDirectory)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Download File..."))
                Application.DoEvents()

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' The whole zip is fetched in one call.
                Dim fileData As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                If fileData IsNot Nothing Then
                    Using fileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        fileData.SaveToStream(fileStream)
                        fileStream.Flush()
                        fileStream.Close()
                    End Using
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Unzip File..."))
                Application.DoEvents()

                Using UnzipFiles As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    Dim transferOptions As New ComponentSoft.IO.TransferOptions(False,
                                                                                True,
                                                                                True,
                                                                                "*.xml",
                                                                                ComponentSoft.IO.FileExistsResolveAction.OverwriteAll,
                                                                                ComponentSoft.IO.SymlinksResolveAction.Ignore,
                                                                                True)
                    UnzipFiles.ExtractAll(FTargetDownloadDirectory, transferOptions)
                    UnzipFiles.Close()
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' Recreated after the unzip, just before the load. The stock section rebuilds its
                ' table before unzipping.
                SmartSQLClient.Instance.DropAndCreateTableAcRFIDAntzStockCompany()

                Using DyanModAcStkAllDS As New DataSet
                    DyanModAcStkAllDS.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    Try
                        ' The copy runs even when the file has no rows; a failure then records "No
                        ' stock to download."
                        SmartSQLClient.Instance.BulkCopyWriteToServer(sqlBulkCopy, DyanModAcStkAllDS.Tables(0))

                    Catch ex As Exception
                        If DyanModAcStkAllDS.Tables(0).Rows.Count = 0 Then
                            erscMaster.Add("No stock to download.")
                        Else
                            erscMaster.Add(ex.ToString)
                        End If
                    End Try
                End Using

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Saving downloaded stocks..."))
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim strtruncate As New StringBuilder
                strtruncate.AppendLine("SET XACT_ABORT ON")
                strtruncate.AppendLine("BEGIN TRAN")
                strtruncate.AppendLine("TRUNCATE TABLE AcRFIDAntzStockCompany")
                strtruncate.AppendLine("INSERT INTO AcRFIDAntzStockCompany (AcRFIDAntzStockCompanyID, AcStockID, AcStockUOMID, RFIDSerialNumber, RFIDStatus, RFIDQuantityBalance, IsPosSellable, CreateBy, CreateDate, EditBy, EditDate, Stamp)")
                ' Twelve columns are carried from the staging table into AcRFIDAntzStockCompany.
                strtruncate.AppendLine("SELECT AcRFIDAntzStockCompanyID, AcStockID, AcStockUOMID, RFIDSerialNumber, RFIDStatus, RFIDQuantityBalance, IsPosSellable, CreateBy, CreateDate, EditBy, EditDate, Stamp FROM DynaModAcRFIDAntzStockCompany")

                strtruncate.AppendLine("COMMIT")

                Dim CmdStkTruncateCreate As New SmartSQLClientCommand(strtruncate.ToString)
                Dim eCmdStkTruncateCreate As New SmartAccErrMsgList
                ' The swap requires erscMaster to be empty, and erscMaster is the list passed down
                ' from SynchronizeData. An error in any earlier section there also blocks this
                ' one.
                If erscMaster.Count = 0 Then
                    CmdStkTruncateCreate.ExecuteNonQueryCommandAsync(eCmdStkTruncateCreate)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                If eCmdStkTruncateCreate.Count > 0 Then
                    ' Swap errors reach erscMaster as one entry.
                    erscMaster.Add(eCmdStkTruncateCreate.Text)
                End If
            Catch ex As Exception
                ' Exceptions go straight to erscMaster.
                erscMaster.Add(ex.ToString)
            Finally
                sqlBulkCopy.Close()
                sqlBulkCopy = Nothing
                If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                    File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                End If
                If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                    File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                End If
                ' Removes the server's copy of the RFID zip.
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
        Else
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get updated stocks..."))
            Application.DoEvents()
            ' Replaces the stock rows held in dtServerData; nothing after this point in
            ' SynchronizeData reads them.
            dtServerData = CmdStock.ExecuteDataTable(erscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' One step per RFID row.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, Me.dtServerData.Rows.Count)

            SmartFileLogger.Instance.WriteToLog("Start (" & Me.dtServerData.Rows.Count.ToString & " records)", "Stock Download", "", "")

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying updated stocks..."))
            Application.DoEvents()
            For Each drServerData As DataRow In Me.dtServerData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim CmdAddNewUpdateExists As New SqlCommand
                CmdAddNewUpdateExists.CommandType = CommandType.StoredProcedure
                CmdAddNewUpdateExists.CommandText = "pfSyncAcRFIDAntzStockCompanyAddNewUpdateExistsDynaMod"
                CmdAddNewUpdateExists.CommandTimeout = 60
                Using CmdAddNewUpdateExists
                    ' Unlike the stock upsert, these NVarChar parameters carry explicit sizes (40,
                    ' 20, 60 and 1). Cells are passed raw, so a DBNull arrives as SQL NULL.
                    CmdAddNewUpdateExists.Parameters.Add("@AcRFIDAntzStockCompanyID", SqlDbType.NVarChar, 40).Value = drServerData("AcRFIDAntzStockCompanyID")
                    CmdAddNewUpdateExists.Parameters.Add("@AcStockID", SqlDbType.NVarChar, 40).Value = drServerData("AcStockID")
                    CmdAddNewUpdateExists.Parameters.Add("@AcStockUOMID", SqlDbType.NVarChar, 20).Value = drServerData("AcStockUOMID")
                    CmdAddNewUpdateExists.Parameters.Add("@RFIDSerialNumber", SqlDbType.NVarChar, 60).Value = drServerData("RFIDSerialNumber")
                    CmdAddNewUpdateExists.Parameters.Add("@RFIDStatus", SqlDbType.NVarChar, 40).Value = drServerData("RFIDStatus")
                    '20250124
                    CmdAddNewUpdateExists.Parameters.Add("@RFIDQuantityBalance", SqlDbType.Int).Value = drServerData("RFIDQuantityBalance")
                    '20250115
                    CmdAddNewUpdateExists.Parameters.Add("@IsPosSellable", SqlDbType.NVarChar, 1).Value = drServerData("IsPosSellable")

                    CmdAddNewUpdateExists.Parameters.Add("@CreateBy", SqlDbType.NVarChar, 20).Value = drServerData("CreateBy")
                    CmdAddNewUpdateExists.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drServerData("CreateDate")
                    CmdAddNewUpdateExists.Parameters.Add("@EditBy", SqlDbType.NVarChar, 20).Value = drServerData("EditBy")
                    CmdAddNewUpdateExists.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drServerData("EditDate")
                    ' Stamp is passed as an Int.
                    CmdAddNewUpdateExists.Parameters.Add("@Stamp", SqlDbType.Int).Value = drServerData("Stamp")

                    Dim eCmdAddNewUpdateExists As New SmartAccErrMsgList
                    ' .Result blocks until this row's call returns.
                    eCmdAddNewUpdateExists = SmartSQLClient.Instance.ExecuteNonQueryAsync(CmdAddNewUpdateExists).Result
                    If eCmdAddNewUpdateExists.Count > 0 Then
                        ' A failed row adds an entry and the loop continues.
                        erscMaster.Add(eCmdAddNewUpdateExists.Text)
                    End If
                End Using
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the RFID module switch and module type from the counter's upload company into every
    ''' local SysSetting row. Unlike the item-accumulation, take-away and batch-separator methods,
    ''' it has no version check of its own and relies on its caller's. The progress bar parameter is
    ''' not used.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableRFIDModuleForPOS_RFIDModuleType(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting system default value (IsEnableRFIDModuleForPOS & RFIDModuleType)...")
        Dim eCmdAcCompanySystemSetting As New SmartAccErrMsgList
        Dim eCmdWriteAcCompanySystemSetting As New SmartAccErrMsgList
        Dim CmdAcCompanySystemSetting As New SmartCommand("SELECT IsEnableRFIDModuleForPOS,RFIDModuleType  From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
        ' The counter's upload company, as in the other setting reads.
        CmdAcCompanySystemSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        Dim dtAcCompanySystemSetting As DataTable = CmdAcCompanySystemSetting.ExecuteDataTable(eCmdAcCompanySystemSetting)
        ' The update runs only when the read succeeded.
        If eCmdAcCompanySystemSetting.Count = 0 Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying system default value (IsEnableRFIDModuleForPOS & RFIDModuleType)...")
            For Each drAcCompanySystemSetting As DataRow In dtAcCompanySystemSetting.Rows
                ' No WHERE clause: every SysSetting row is updated.
                Dim CmdAcCompanySystemSettingWriteAcCompanySystemSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableRFIDModuleForPOS = @IsEnableRFIDModuleForPOS#s, RFIDModuleType = @RFIDModuleType#s ")
                CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("IsEnableRFIDModuleForPOS", drAcCompanySystemSetting("IsEnableRFIDModuleForPOS").ToString)
                CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("RFIDModuleType", drAcCompanySystemSetting("RFIDModuleType").ToString)
                CmdAcCompanySystemSettingWriteAcCompanySystemSetting.ExecuteNonQueryCommandAsync(eCmdWriteAcCompanySystemSetting)
                If eCmdWriteAcCompanySystemSetting.Count > 0 Then
                    erscMaster.Add(eCmdWriteAcCompanySystemSetting.Text)
                End If
            Next
        Else
            ' A read failure writes nothing and adds one entry.
            erscMaster.Add(eCmdAcCompanySystemSetting.Text)
        End If
    End Sub
    ''' <summary>
    ''' Copies IsEnableItemAccumulationForPOS from the counter's upload company into every local
    ''' SysSetting row. A read failure adds one entry and writes nothing.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableItemAccumulationForPOS(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' Repeats the caller's version check, so calling this method directly on an older POS does
        ' nothing.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0005" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting system default value (IsEnableItemAccumulationForPOS)...")
            Dim eCmdAcCompanySystemSetting As New SmartAccErrMsgList
            Dim eCmdWriteAcCompanySystemSetting As New SmartAccErrMsgList

            Dim CmdAcCompanySystemSetting As New SmartCommand("SELECT IsEnableItemAccumulationForPOS From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            CmdAcCompanySystemSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtAcCompanySystemSetting As DataTable = CmdAcCompanySystemSetting.ExecuteDataTable(eCmdAcCompanySystemSetting)
            If eCmdAcCompanySystemSetting.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying system default value (IsEnableItemAccumulationForPOS)...")
                For Each drAcCompanySystemSetting As DataRow In dtAcCompanySystemSetting.Rows
                    Dim CmdAcCompanySystemSettingWriteAcCompanySystemSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableItemAccumulationForPOS = @IsEnableItemAccumulationForPOS#s")
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("IsEnableItemAccumulationForPOS", drAcCompanySystemSetting("IsEnableItemAccumulationForPOS").ToString)
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.ExecuteNonQueryCommandAsync(eCmdWriteAcCompanySystemSetting)
                    If eCmdWriteAcCompanySystemSetting.Count > 0 Then
                        erscMaster.Add(eCmdWriteAcCompanySystemSetting.Text)
                    End If
                Next
            Else
                erscMaster.Add(eCmdAcCompanySystemSetting.Text)
            End If
        End If
    End Sub
    Private Sub Sync_AcCompanySystemSetting_AcStockIDTakeAwayCharge_AcStockUOMIDTakeAwayCharge(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.1 Build 0000 Hotfix 0000" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Take Away Charge Stock (AcStockIDTakeAwayCharge & AcStockUOMIDTakeAwayCharge)...")
            Dim eCmdAcCompanySystemSetting As New SmartAccErrMsgList
            Dim eCmdWriteAcCompanySystemSetting As New SmartAccErrMsgList

            Dim CmdAcCompanySystemSetting As New SmartCommand("SELECT AcStockIDTakeAwayCharge, AcStockUOMIDTakeAwayCharge From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            CmdAcCompanySystemSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtAcCompanySystemSetting As DataTable = CmdAcCompanySystemSetting.ExecuteDataTable(eCmdAcCompanySystemSetting)
            If eCmdAcCompanySystemSetting.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Take Away Charge Stock (AcStockIDTakeAwayCharge & AcStockUOMIDTakeAwayCharge)...")
                For Each drAcCompanySystemSetting As DataRow In dtAcCompanySystemSetting.Rows
                    Dim CmdAcCompanySystemSettingWriteAcCompanySystemSetting As New SmartSQLClientCommand("UPDATE SysSetting SET AcStockIDTakeAwayCharge = @AcStockIDTakeAwayCharge#s, AcStockUOMIDTakeAwayCharge = @AcStockUOMIDTakeAwayCharge#s ")
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("AcStockIDTakeAwayCharge", drAcCompanySystemSetting("AcStockIDTakeAwayCharge").ToString)
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("AcStockUOMIDTakeAwayCharge", drAcCompanySystemSetting("AcStockUOMIDTakeAwayCharge").ToString)
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.ExecuteNonQueryCommandAsync(eCmdWriteAcCompanySystemSetting)
                    If eCmdWriteAcCompanySystemSetting.Count > 0 Then
                        erscMaster.Add(eCmdWriteAcCompanySystemSetting.Text)
                    End If
                Next
            Else
                erscMaster.Add(eCmdAcCompanySystemSetting.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the batch barcode switch and separator into every SysSetting row, guarded by the same
    ''' 2025.2 pair that selects Query v07.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableBatchBarcodeSeparate_BatchBarcodeSeparator(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Batch Barcode Separator (IsEnableBatchBarcodeSeparate, BatchBarcodeSeparator)...")
            Dim eCmdAcCompanySystemSetting As New SmartAccErrMsgList
            Dim eCmdWriteAcCompanySystemSetting As New SmartAccErrMsgList

            Dim CmdAcCompanySystemSetting As New SmartCommand("SELECT IsEnableBatchBarcodeSeparate, BatchBarcodeSeparator From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            CmdAcCompanySystemSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtAcCompanySystemSetting As DataTable = CmdAcCompanySystemSetting.ExecuteDataTable(eCmdAcCompanySystemSetting)
            If eCmdAcCompanySystemSetting.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Batch Barcode Separator (BatchBarcodeSeparator)...")
                For Each drAcCompanySystemSetting As DataRow In dtAcCompanySystemSetting.Rows
                    Dim CmdAcCompanySystemSettingWriteAcCompanySystemSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableBatchBarcodeSeparate = @IsEnableBatchBarcodeSeparate#s, BatchBarcodeSeparator = @BatchBarcodeSeparator#s ")
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("IsEnableBatchBarcodeSeparate", drAcCompanySystemSetting("IsEnableBatchBarcodeSeparate").ToString)
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.SetParameter("BatchBarcodeSeparator", drAcCompanySystemSetting("BatchBarcodeSeparator").ToString)
                    CmdAcCompanySystemSettingWriteAcCompanySystemSetting.ExecuteNonQueryCommandAsync(eCmdWriteAcCompanySystemSetting)
                    If eCmdWriteAcCompanySystemSetting.Count > 0 Then
                        erscMaster.Add(eCmdWriteAcCompanySystemSetting.Text)
                    End If
                Next
            Else
                erscMaster.Add(eCmdAcCompanySystemSetting.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Two steps. First ask the server whether this client socket has UOM updater records; only if
    ''' it does, download the M, D and ClientSocketAs tables in one zipped XML, replace the local
    ''' copies and process them. If the server answers anything but "Y", or returns no row, nothing
    ''' changes locally.
    ''' </summary>
    Private Sub Sync_AcStockUomUpdaterM(IsFreshDownloadAll As Boolean, pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' Declared before the Try so that the Finally block can name the files. The Try replaces
        ' it with a socket-specific name before any file exists.
        Dim DownloadFileID As String = String.Format("StockUomUpdater-{0}", System.Guid.NewGuid().ToString())
        Dim TargetDownloadDirectory As String = String.Format("{0}\Download\", My.Application.Info.DirectoryPath)

        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Stock UOM Updater Download", SyncProcessBatchID), "", "")

        ' The check procedure answers with a row holding IsRecordExistsForDownload.
        Dim CmdCheckAcStockUomUpdaterM As New SmartCommand("EXEC pfSyncAcStockUomUpdaterMSelectAll_IsRecordExistsForDownload @AcClientSocketID#s")
        CmdCheckAcStockUomUpdaterM.SetParameter("AcClientSocketID", AcClientSocketID)
        ' Errors go straight into erscMaster. A failed check leaves IsExistsRecordForDownload
        ' False, so nothing is downloaded.
        Dim dtCheckAcStockUomUpdaterM As DataTable = CmdCheckAcStockUomUpdaterM.ExecuteDataTable(erscMaster)
        Dim IsExistsRecordForDownload As Boolean = False
        If dtCheckAcStockUomUpdaterM.Rows.Count > 0 Then
            ' Item returns Object, and Equals dispatches to String.Equals. The test is an exact,
            ' case-sensitive match on "Y", and DBNull gives False.
            IsExistsRecordForDownload = dtCheckAcStockUomUpdaterM.Rows(0).Item("IsRecordExistsForDownload").Equals("Y")
        End If

        If IsExistsRecordForDownload Then

            ' Declared outside the Try so that the write and processing steps after it can read
            ' the renamed tables.
            Dim dsMyDataSet As New DataSet("MyDataSet")
            Dim CmdAcStockUomUpdaterM As New SmartCommand("Exec pfSyncAcStockUomUpdaterMSelectAll @AcClientSocketID#s")
            CmdAcStockUomUpdaterM.SetParameter("AcClientSocketID", AcClientSocketID)

            Try
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' With socket "S01" the name becomes "S01-StockUomUpdater-" followed by a new
                ' GUID.
                DownloadFileID = String.Format("{0}-StockUomUpdater-{1}", AcClientSocketID, System.Guid.NewGuid.ToString)

                ' One script returns the three result sets, which arrive together in one XML file.
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(CmdAcStockUomUpdaterM.GenerateScript(False), DownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not Directory.Exists(TargetDownloadDirectory) Then
                    Directory.CreateDirectory(TargetDownloadDirectory)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' The zip is fetched in one call; if the result is Nothing, the unzip throws and
                ' the Catch records it.
                Dim fileData As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(DownloadFileID & ".zip")

                If fileData IsNot Nothing Then
                    Using fileStream As New FileStream(TargetDownloadDirectory + DownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        fileData.SaveToStream(fileStream)
                        fileStream.Flush()
                        fileStream.Close()
                    End Using
                End If

                Using UnzipFiles As New ComponentSoft.Compression.Zip(TargetDownloadDirectory & DownloadFileID & ".zip")
                    Dim transferOptions As New ComponentSoft.IO.TransferOptions(False,
                                                                                True,
                                                                                True,
                                                                                "*.xml",
                                                                                ComponentSoft.IO.FileExistsResolveAction.OverwriteAll,
                                                                                ComponentSoft.IO.SymlinksResolveAction.Ignore,
                                                                                True)
                    ' Extracts into FTargetDownloadDirectory, while the cleanup below uses
                    ' TargetDownloadDirectory. Both are the application folder plus "\Download\",
                    ' so the cleanup finds the extracted file.
                    UnzipFiles.ExtractAll(FTargetDownloadDirectory, transferOptions)
                    UnzipFiles.Close()
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' The XML must hold the three result sets in this order, because they are renamed
                ' by position; a change in the server procedure's order would swap master and
                ' detail data. A file with fewer than three tables throws here, and the Catch
                ' records it.
                dsMyDataSet.ReadXml(FTargetDownloadDirectory + DownloadFileID + ".xml")
                ' From here on the tables are found by these names, not by position.
                dsMyDataSet.Tables(0).TableName = "AcStockUomUpdaterM"
                dsMyDataSet.Tables(1).TableName = "AcStockUomUpdaterD"
                dsMyDataSet.Tables(2).TableName = "AcStockUomUpdaterClientSocketAs"

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

            Catch ex As Exception
                ' Any failure in the download, unzip or read adds an entry, which skips the local
                ' writes and the processing below.
                erscMaster.Add(ex.ToString)
            Finally
                If File.Exists(TargetDownloadDirectory + DownloadFileID & ".zip") Then
                    File.Delete(TargetDownloadDirectory + DownloadFileID & ".zip")
                End If
                If File.Exists(TargetDownloadDirectory + DownloadFileID & ".xml") Then
                    File.Delete(TargetDownloadDirectory + DownloadFileID & ".xml")
                End If
                ' Removes the server's copy of the UOM updater zip.
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(DownloadFileID & ".zip")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try

            ' Local tables are replaced only if nothing has failed so far, including errors from
            ' earlier sections passed in through erscMaster.
            If erscMaster.Count = 0 Then
                '1. AcStockUomUpdaterM
                '2. AcStockUomUpdaterD
                '3. AcStockUomUpdaterClientSocketAs

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting stock uom updater data..."))
                Application.DoEvents()
                ' Reaching this point with erscMaster empty means the Try ran through the renames,
                ' so this name lookup succeeds.
                Dim dtAcStockUomUpdater As DataTable = dsMyDataSet.Tables("AcStockUomUpdaterM")
                Dim rcAcStockUomUpdater As Integer = 0
                ' Used for the bar maximum and the "[n/total]" label.
                Dim TotalRecordAcStockUomUpdater As Integer = dtAcStockUomUpdater.Rows.Count

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, TotalRecordAcStockUomUpdater)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying stock uom updater data...")
                Application.DoEvents()

                Dim eCmdStockUomUpdaterTruncate As New SmartAccErrMsgList

                ' Deletes run on the child tables first and the master last; the inserts below go
                ' master first, then its children. A delete error is recorded, but the inserts
                ' still run.
                Dim strTempTruncate As New StringBuilder
                strTempTruncate.AppendLine("DELETE AcStockUomUpdaterClientSocketAs; ")
                strTempTruncate.AppendLine("DELETE AcStockUomUpdaterD; ")
                strTempTruncate.AppendLine("DELETE AcStockUomUpdaterM; ")

                Dim CmdTempTruncate As New SqlCommand
                With CmdTempTruncate
                    .CommandType = CommandType.Text
                    .CommandText = strTempTruncate.ToString()
                    ' 120 seconds for the three deletes together.
                    .CommandTimeout = 120

                    Using CmdTempTruncate
                        ' .Result blocks until the deletes finish.
                        eCmdStockUomUpdaterTruncate = SmartSQLClient.Instance.ExecuteNonQueryAsync(CmdTempTruncate).Result
                        If eCmdStockUomUpdaterTruncate.Count > 0 Then
                            erscMaster.Add(eCmdStockUomUpdaterTruncate.Text)
                        End If
                    End Using
                End With

                ' For each master: write the master, then its details, then its client socket
                ' rows.
                For Each drAcStockUomUpdaterM As DataRow In dtAcStockUomUpdater.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    rcAcStockUomUpdater += 1
                    ' With ten masters, the third pass shows "Applying stock uom updater data
                    ' [3/10]...".
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying stock uom updater data [{0}/{1}]...", rcAcStockUomUpdater.ToString, TotalRecordAcStockUomUpdater.ToString))
                    Application.DoEvents()

                    ' The 120-second limit applies to this row's call.
                    Dim CmdAddNewUpdateExists As New SqlCommand With {
                        .CommandType = CommandType.StoredProcedure,
                        .CommandText = "pfSyncAcStockUomUpdaterMAddNewUpdateExists",
                        .CommandTimeout = 120
                    }

                    Using CmdAddNewUpdateExists
                        With CmdAddNewUpdateExists.Parameters
                            ' IDs and text fields use ToString, so a DBNull becomes an empty
                            ' string.
                            .Add("@AcStockUomUpdaterMID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("AcStockUomUpdaterMID").ToString
                            .Add("@AcCompanyID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("AcCompanyID").ToString
                            ' Convert.ToDateTime throws on DBNull, so DocumentDate, CreateDate and
                            ' EditDate must always be present; only the two optional dates are
                            ' null-checked. Such an exception is not caught in this loop and
                            ' escapes this method and SynchronizeData.
                            .Add("@DocumentDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterM("DocumentDate"))
                            .Add("@RefDocumentNo", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("RefDocumentNo").ToString
                            .Add("@DocumentRemark", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("DocumentRemark").ToString
                            .Add("@ExtraRemark1", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("ExtraRemark1").ToString
                            .Add("@ExtraRemark2", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("ExtraRemark2").ToString
                            .Add("@ExtraRemark3", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("ExtraRemark3").ToString
                            .Add("@ExtraRemark4", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("ExtraRemark4").ToString
                            .Add("@DocumentNote", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("DocumentNote").ToString
                            .Add("@IsConfirm", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("IsConfirm").ToString
                            .Add("@StockListLastGenerateBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("StockListLastGenerateBy").ToString
                            ' The two optional dates are checked for DBNull and sent as SQL NULL.
                            If IsDBNull(drAcStockUomUpdaterM("StockListLastGenerateDate")) Then
                                .Add("@StockListLastGenerateDate", SqlDbType.DateTime).Value = System.DBNull.Value
                            Else
                                .Add("@StockListLastGenerateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterM("StockListLastGenerateDate"))
                            End If
                            .Add("@StockUomLastProcessBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("StockUomLastProcessBy").ToString
                            If IsDBNull(drAcStockUomUpdaterM("StockUomLastProcessDate")) Then
                                .Add("@StockUomLastProcessDate", SqlDbType.DateTime).Value = System.DBNull.Value
                            Else
                                .Add("@StockUomLastProcessDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterM("StockUomLastProcessDate"))
                            End If

                            .Add("@CreateBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("CreateBy").ToString
                            .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterM("CreateDate"))
                            .Add("@EditBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterM("EditBy").ToString
                            .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterM("EditDate"))
                            ' Convert.ToInt32 throws on DBNull, and that exception escapes this
                            ' method as the dates do.
                            .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drAcStockUomUpdaterM("Stamp"))
                        End With

                        Dim eCmdStockUomUpdaterWriteM As New SmartAccErrMsgList
                        ' A failed master adds an entry, but its details are still written below.
                        eCmdStockUomUpdaterWriteM = SmartSQLClient.Instance.ExecuteNonQueryAsync(CmdAddNewUpdateExists).Result
                        If eCmdStockUomUpdaterWriteM.Count > 0 Then
                            erscMaster.Add(eCmdStockUomUpdaterWriteM.Text)
                        End If
                    End Using

                    '------------------------------------------------------------------------------------------

                    Dim AcStockUomUpdaterMID_Value As String = drAcStockUomUpdaterM("AcStockUomUpdaterMID").ToString
                    ' Child rows are picked from the in-memory tables with a Select filter on the
                    ' master ID, so each master's details are written right after it.
                    Dim GetChildRow As New SmartCommand("AcStockUomUpdaterMID = @AcStockUomUpdaterMID#s")
                    GetChildRow.SetParameter("AcStockUomUpdaterMID", AcStockUomUpdaterMID_Value)

                    'AcStockUomUpdaterD 
                    For Each drAcStockUomUpdaterD As DataRow In dsMyDataSet.Tables("AcStockUomUpdaterD").Select(GetChildRow.GenerateScript(False))
                        Dim CmdAddNewUpdateExistsItem As New SqlCommand With {
                            .CommandType = CommandType.StoredProcedure,
                            .CommandText = "pfSyncAcStockUomUpdaterDAddNewUpdateExists",
                            .CommandTimeout = 120
                        }

                        Using CmdAddNewUpdateExistsItem
                            With CmdAddNewUpdateExistsItem.Parameters
                                .Add("@AcStockUomUpdaterDID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("AcStockUomUpdaterDID").ToString
                                .Add("@AcStockUomUpdaterMID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("AcStockUomUpdaterMID").ToString
                                ' Convert.ToInt32 and Convert.ToDecimal throw on DBNull, so ItemNo
                                ' and ItemDisplaySeq must always be present.
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(drAcStockUomUpdaterD("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(drAcStockUomUpdaterD("ItemDisplaySeq"))
                                .Add("@AcCompanyID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("AcCompanyID").ToString
                                .Add("@AcStockID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("AcStockID").ToString
                                .Add("@AcStockUOMID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("AcStockUOMID").ToString
                                .Add("@ItemRemark1", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("ItemRemark1").ToString
                                .Add("@ItemRemark2", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("ItemRemark2").ToString
                                .Add("@CreateBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterD("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterD("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drAcStockUomUpdaterM("Stamp"))
                                .Add("@StockBarcode", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("StockBarcode").ToString
                                .Add("@ItemRemark3", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("ItemRemark3").ToString
                                ' The old and new UOM rates are converted to Decimal and must not
                                ' be DBNull.
                                .Add("@OldStockUomRate", SqlDbType.Decimal).Value = Convert.ToDecimal(drAcStockUomUpdaterD("OldStockUomRate"))
                                .Add("@OldAcStockUomIDBaseID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("OldAcStockUomIDBaseID").ToString
                                .Add("@NewAcStockID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("NewAcStockID").ToString
                                .Add("@NewAcStockUOMID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("NewAcStockUOMID").ToString
                                .Add("@NewStockUomRate", SqlDbType.Decimal).Value = Convert.ToDecimal(drAcStockUomUpdaterD("NewStockUomRate"))
                                .Add("@NewAcStockUomIDBaseID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("NewAcStockUomIDBaseID").ToString
                                .Add("@IsRequestUpdate", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("IsRequestUpdate").ToString
                                .Add("@IsProcessComplete", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("IsProcessComplete").ToString
                                ' The process start and end times are optional and sent as SQL
                                ' NULL when missing.
                                If Not IsDBNull(drAcStockUomUpdaterD("ProcessStartTime")) Then
                                    .Add("@ProcessStartTime", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterD("ProcessStartTime"))
                                Else
                                    .Add("@ProcessStartTime", SqlDbType.DateTime).Value = System.DBNull.Value
                                End If

                                If Not IsDBNull(drAcStockUomUpdaterD("ProcessEndTime")) Then
                                    .Add("@ProcessEndTime", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterD("ProcessEndTime"))
                                Else
                                    .Add("@ProcessEndTime", SqlDbType.DateTime).Value = System.DBNull.Value
                                End If
                                .Add("@ProcessStage", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("ProcessStage").ToString
                                .Add("@ProcessLog", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("ProcessLog").ToString
                                .Add("@ProcessBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterD("ProcessBy").ToString
                            End With

                            Dim eCmdStockUomUpdaterWriteD As New SmartAccErrMsgList
                            ' A failed detail adds an entry, and the loop moves on.
                            eCmdStockUomUpdaterWriteD = SmartSQLClient.Instance.ExecuteNonQueryAsync(CmdAddNewUpdateExistsItem).Result

                            If eCmdStockUomUpdaterWriteD.Count > 0 Then
                                erscMaster.Add(eCmdStockUomUpdaterWriteD.Text)
                            End If
                        End Using
                    Next

                    'AcStockUomUpdaterClientSocketAs
                    For Each drAcStockUomUpdaterClientSocketAs As DataRow In dsMyDataSet.Tables("AcStockUomUpdaterClientSocketAs").Select(GetChildRow.GenerateScript(False))
                        Dim CmdAddNewUpdateExistsItem As New SqlCommand With {
                            .CommandType = CommandType.StoredProcedure,
                            .CommandText = "pfSyncAcStockUomUpdaterClientSocketAsAddNewUpdateExists",
                            .CommandTimeout = 120
                        }

                        Using CmdAddNewUpdateExistsItem
                            With CmdAddNewUpdateExistsItem.Parameters
                                .Add("@AcStockUomUpdaterClientSocketAsID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("AcStockUomUpdaterClientSocketAsID").ToString
                                .Add("@AcStockUomUpdaterMID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("AcStockUomUpdaterMID").ToString
                                ' ItemNo and ItemDisplaySeq are converted as in the detail rows
                                ' and must not be DBNull.
                                .Add("@ItemNo", SqlDbType.Int).Value = Convert.ToInt32(drAcStockUomUpdaterClientSocketAs("ItemNo"))
                                .Add("@ItemDisplaySeq", SqlDbType.Decimal).Value = Convert.ToDecimal(drAcStockUomUpdaterClientSocketAs("ItemDisplaySeq"))
                                ' The client socket each row belongs to; the processing step reads
                                ' it back to address its update.
                                .Add("@AcClientSocketID", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("AcClientSocketID").ToString
                                .Add("@IsRequestUpdate", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("IsRequestUpdate").ToString
                                .Add("@IsProcessComplete", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("IsProcessComplete").ToString
                                If Not IsDBNull(drAcStockUomUpdaterClientSocketAs("ProcessStartTime")) Then
                                    .Add("@ProcessStartTime", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterClientSocketAs("ProcessStartTime"))
                                Else
                                    .Add("@ProcessStartTime", SqlDbType.DateTime).Value = System.DBNull.Value
                                End If

                                If Not IsDBNull(drAcStockUomUpdaterClientSocketAs("ProcessEndTime")) Then
                                    .Add("@ProcessEndTime", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterClientSocketAs("ProcessEndTime"))
                                Else
                                    .Add("@ProcessEndTime", SqlDbType.DateTime).Value = System.DBNull.Value
                                End If

                                .Add("@ProcessStage", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("ProcessStage").ToString
                                .Add("@ProcessLog", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("ProcessLog").ToString
                                .Add("@ProcessBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("ProcessBy").ToString

                                .Add("@CreateBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("CreateBy").ToString
                                .Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterClientSocketAs("CreateDate"))
                                .Add("@EditBy", SqlDbType.NVarChar).Value = drAcStockUomUpdaterClientSocketAs("EditBy").ToString
                                .Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drAcStockUomUpdaterClientSocketAs("EditDate"))
                                .Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drAcStockUomUpdaterM("Stamp"))
                            End With

                            Dim eCmdStockUomUpdaterWriteCs As New SmartAccErrMsgList
                            ' A failed row adds an entry, and the loop moves on.
                            eCmdStockUomUpdaterWriteCs = SmartSQLClient.Instance.ExecuteNonQueryAsync(CmdAddNewUpdateExistsItem).Result

                            If eCmdStockUomUpdaterWriteCs.Count > 0 Then
                                erscMaster.Add(eCmdStockUomUpdaterWriteCs.Text)
                            End If
                        End Using
                    Next
                Next
            End If

            ' Processing runs only when erscMaster is still empty. That requires the download, all
            ' writes and every earlier section of SynchronizeData to have succeeded.
            If erscMaster.Count = 0 Then
                ' IsFreshDownloadAll is passed on, but the processing step does not read it.
                Sync_AcStockUomUpdaterM_Process(IsFreshDownloadAll, pbarMaster, lblProgressStatus, erscMaster)
            End If
        End If

        ' The end entry carries every error in erscMaster, including those from sections that ran
        ' before this one.
        If erscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" & vbNewLine & erscMaster.Text, String.Format("{0} ({1})", "Stock UOM Updater Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Stock UOM Updater Download", SyncProcessBatchID), "", "")
        End If

    End Sub
    ''' <summary>
    ''' Runs each local UOM updater document through pfAcStockUomUpdaterMUpdateStockUomByID in
    ''' DocumentDate order, then writes back each client socket's process state. The local table was
    ''' just replaced with the server's set, so these are exactly the downloaded documents.
    ''' </summary>
    Private Sub Sync_AcStockUomUpdaterM_Process(IsFreshDownloadAll As Boolean, pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' Runs only after the local tables were replaced without error.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Processing stock uom updater data..."))
        Application.DoEvents()

        Dim eCmdRead As New SmartAccErrMsgList
        ' Sorted by DocumentDate, so older documents are processed first.
        Dim dtAcStockUomUpdaterM As DataTable = New SmartSQLClientCommand("SELECT * FROM AcStockUomUpdaterM ORDER BY DocumentDate").ExecuteDataTable(eCmdRead)

        For Each drAcStockUomUpdaterM As DataRow In dtAcStockUomUpdaterM.Rows
            ' Used both for the procedure call and for the client socket lookup below.
            Dim AcStockUomUpdaterMID As String = drAcStockUomUpdaterM("AcStockUomUpdaterMID").ToString

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Processing stock uom updater data {0}...", AcStockUomUpdaterMID))
            Application.DoEvents()

            '1. pfAcStockUomUpdaterMUpdateStockUomByID
            Dim cmdUomUpdateStockUom As New SqlCommand With {
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "pfAcStockUomUpdaterMUpdateStockUomByID",
                .CommandTimeout = 600
            }
            ' A 600-second, ten-minute limit, because one document can update many stock UOMs.
            Using cmdUomUpdateStockUom
                With cmdUomUpdateStockUom.Parameters
                    .Add("@AcStockUomUpdaterMID", SqlDbType.NVarChar).Value = AcStockUomUpdaterMID
                    ' A fixed user value, not the signed-in user.
                    .Add("@AcUserID", SqlDbType.NVarChar).Value = "Client Socket"
                End With

                ' eCmdRead is replaced by this call's own result list.
                eCmdRead = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUomUpdateStockUom).Result
                If eCmdRead.Count > 0 Then
                    erscMaster.Add(eCmdRead.Text)
                End If
            End Using

            '2. Claim Process By DownLoadAll
            Dim cmdGetClientSocket As New SmartSQLClientCommand("SELECT * FROM AcStockUomUpdaterClientSocketAs WHERE AcStockUomUpdaterMID = @AcStockUomUpdaterMID#s ")
            cmdGetClientSocket.SetParameter("AcStockUomUpdaterMID", AcStockUomUpdaterMID)
            ' Read after the procedure has run for this document, so any values it wrote to these
            ' rows are what gets sent below.
            Dim dtAcStockUomUpdaterClientSocketAs As DataTable = cmdGetClientSocket.ExecuteDataTable(eCmdRead)
            For Each drAcStockUomUpdaterClientSocketAs As DataRow In dtAcStockUomUpdaterClientSocketAs.Rows
                Dim ClientSocketID_Value As String = drAcStockUomUpdaterClientSocketAs("AcClientSocketID").ToString
                ' A DBNull completion flag becomes an empty string here, which does not reset
                ' IsRequestUpdate.
                Dim IsProcessComplete_Value As String = drAcStockUomUpdaterClientSocketAs("IsProcessComplete").ToString
                Dim strSQL As New StringBuilder
                With strSQL
                    .AppendLine("UPDATE AcStockUomUpdaterClientSocketAs ")
                    .AppendLine("SET IsProcessComplete = @IsProcessComplete#s ")
                    .AppendLine(" ,ProcessStartTime = @ProcessStartTime#t ")
                    .AppendLine(" ,ProcessEndTime = @ProcessEndTime#t ")
                    .AppendLine(" ,ProcessStage = @ProcessStage#s ")
                    .AppendLine(" ,ProcessLog = @ProcessLog#s ")
                    .AppendLine(" ,ProcessBy = @ProcessBy#s ")
                    ' IsRequestUpdate is reset to 'N' only for completed rows; incomplete rows
                    ' keep their request flag.
                    If IsProcessComplete_Value = "Y" Then
                        .AppendLine(" ,IsRequestUpdate = 'N' ")
                    End If
                    .AppendLine(" WHERE AcStockUomUpdaterMID = @AcStockUomUpdaterMID#s ")
                    .AppendLine(" AND AcClientSocketID = @AcClientSocketID#s ")
                End With
                ' Built as a SmartCommand, like the delete-flag update in SynchronizeData, rather
                ' than the SmartSQLClientCommand used for the local read above.
                Dim CmdUpdateClientSocket As New SmartCommand(strSQL.ToString)
                CmdUpdateClientSocket.SetParameter("IsProcessComplete", IsProcessComplete_Value)
                ' Missing start and end times are filled with the local clock at processing time.
                ' Existing values are written back unchanged.
                If IsDBNull(drAcStockUomUpdaterClientSocketAs("ProcessStartTime")) Then
                    CmdUpdateClientSocket.SetParameter("ProcessStartTime", Now())
                Else
                    CmdUpdateClientSocket.SetParameter("ProcessStartTime", drAcStockUomUpdaterClientSocketAs("ProcessStartTime"))
                End If

                If IsDBNull(drAcStockUomUpdaterClientSocketAs("ProcessEndTime")) Then
                    CmdUpdateClientSocket.SetParameter("ProcessEndTime", Now())
                Else
                    CmdUpdateClientSocket.SetParameter("ProcessEndTime", drAcStockUomUpdaterClientSocketAs("ProcessEndTime"))
                End If

                ' Stage, log and process-by go through ToString, so DBNull is sent as an empty
                ' string.
                CmdUpdateClientSocket.SetParameter("ProcessStage", drAcStockUomUpdaterClientSocketAs("ProcessStage").ToString)
                CmdUpdateClientSocket.SetParameter("ProcessLog", drAcStockUomUpdaterClientSocketAs("ProcessLog").ToString)
                CmdUpdateClientSocket.SetParameter("ProcessBy", drAcStockUomUpdaterClientSocketAs("ProcessBy").ToString)
                CmdUpdateClientSocket.SetParameter("AcStockUomUpdaterMID", AcStockUomUpdaterMID)
                CmdUpdateClientSocket.SetParameter("AcClientSocketID", ClientSocketID_Value)
                ' A fresh error list per row, so each failure is reported once, for the row that
                ' failed.
                eCmdRead = New SmartAccErrMsgList
                ' Uses ExecuteNonQueryCommand rather than an Async variant; a failure adds this
                ' row's error to erscMaster.
                CmdUpdateClientSocket.ExecuteNonQueryCommand(eCmdRead)
                If eCmdRead.Count > 0 Then
                    erscMaster.Add(eCmdRead.Text)
                End If

            Next

        Next

    End Sub

#End Region

End Class
