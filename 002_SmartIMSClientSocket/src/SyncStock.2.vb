Imports SmartIMSClientSocket.SmartIMSLibrary

''' <summary>
''' Pairs the stock synchronisation run with a form reference (FMyUI) that only the threaded chunk
''' download uses; SynchronizeData works on the bar and label passed to it instead.
''' </summary>
Public Class SyncStock
    Inherits SmartSync

    ''' <summary>
    ''' Base name, without extension, shared by the server zip, the local zip and the extracted XML.
    ''' SynchronizeData replaces it with "{socket}-{kind}-{guid}" at the start of each staged
    ''' download, and each stage's Finally deletes files by the current value, so it must not change
    ''' between a stage's download and its clean-up.
    ''' </summary>
    Private FTargetDownloadFileID As String = "Stock-" + Guid.NewGuid.ToString
    ''' <summary>
    ''' Ends with a backslash so plain concatenation works: directory + ID + ".zip" gives the local
    ''' zip path and directory + ID + ".xml" the extracted file that ReadXml opens.
    ''' </summary>
    Private FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath + "\Download\"
    ''' <summary>
    ''' Form whose pbarMaster bar is resized by ChunkCount and advanced by AddToLog, and whose
    ''' Invoke marshals worker-thread log calls onto the UI thread.
    ''' </summary>
    Private FMyUI As cli90070SyncStock

    ''' <summary>
    ''' Shared by every instance, so all chunk writers of any SyncStock serialise their
    ''' seek-and-write on the shared FileStream through this one lock object.
    ''' </summary>
    Private Shared MyLock As New Object
    ''' <summary>
    ''' Number of chunks still outstanding. ChunkCount sets it, each DownloadFilePart decrements it
    ''' exactly once whether its chunk succeeded or failed, and the call that brings it to zero
    ''' finalises the file. Being Shared, one counter serves all instances, so only one chunked
    ''' download can be tracked at a time.
    ''' </summary>
    Private Shared AsyncOpsCount As Integer = 0
    ''' <summary>
    ''' Signalled by the worker that finishes the last chunk; an AutoResetEvent lets one waiting
    ''' thread through and then resets itself to unsignalled.
    ''' </summary>
    Private Shared AsyncOpsAreDoneEvent As New Threading.AutoResetEvent(False)

    ''' <summary>
    ''' Signature matches AddToLog so Control.Invoke can call it with a three-element Object array
    ''' of message, chunk-done flag and all-done flag, in that order.
    ''' </summary>
    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)

    ''' <summary>
    ''' DownloadAll becomes IsFreshDownloadAll, which chooses between the full reload path and the
    ''' incremental path in SynchronizeData and also switches on the clean-up deletes. myUI is only
    ''' stored; it must be set before StartDownloadFile runs because ChunkCount and AddToLog touch
    ''' its progress bar.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean, ByRef myUI As cli90070SyncStock)
        MyBase.New()
        IsFreshDownloadAll = DownloadAll
        FMyUI = myUI
    End Sub

    ''' <summary>
    ''' Parses a size literal with an optional B, K or M suffix into bytes. For "64K" the K check
    ''' sets the multiplier to 1024, the suffix is stripped to "64", and 64 * 1024 gives 65536. The
    ''' value is recomputed on every read, so the repeated calls from ChunkCount and
    ''' StartDownloadFile all get the same number.
    ''' </summary>
    Public ReadOnly Property ChunkSize() As Integer
        Get
            Dim sChunkSize As String = "64K"

            ' Trim means a literal made only of spaces is rejected here rather than failing later
            ' inside Convert.ToInt32.
            If sChunkSize.Trim.Length = 0 Then
                Throw New Exception("Chunk size should be specified.")
            End If

            Dim msize As Integer = 1
            If sChunkSize.EndsWith("K") Then
                msize = 1024
            End If
            If sChunkSize.EndsWith("M") Then
                msize = 1024 * 1024
            End If
            ' Only the last character is treated as a unit, so exactly one suffix letter is
            ' supported: "500" keeps multiplier 1 and parses as 500 bytes, while "64KB" matches
            ' neither K nor M, strips only the B and then fails to parse "64K".
            Dim tokensize As String = sChunkSize.Substring(sChunkSize.Length - 1)
            If (tokensize <> "B") AndAlso (tokensize <> "K") AndAlso (tokensize <> "M") Then
                'Continue when value end with character B,K,M;
            Else
                sChunkSize = sChunkSize.Remove(sChunkSize.Length - 1)
            End If
            ' Convert.ToInt32 throws FormatException for leftover non-digit text and
            ' OverflowException beyond Int32; the multiplication can overflow too, e.g. "2048M"
            ' gives 2048 * 1048576, one past Int32.MaxValue.
            Return Convert.ToInt32(sChunkSize) * msize
        End Get
    End Property

    ''' <summary>
    ''' Number of chunks needed to cover the server file, a ceiling division. For a 200000-byte file
    ''' and 65536-byte chunks, 200000 \ 65536 = 3 with remainder 3392, so the result is 4. Reading
    ''' it also sets the form's bar maximum and resets AsyncOpsCount, so it has to be read once per
    ''' download, on the thread that owns the form, before any worker is queued.
    ''' </summary>
    Public ReadOnly Property ChunkCount() As Integer
        Get
            ' Me(...) goes through the default SelectedFile property, which asks the server for
            ' its whole file list; when the file is not found the result is 0 and the bar and
            ' counter are left untouched.
            Dim fi As TFileInfo = Me(FTargetDownloadFileID + ".zip")
            If fi Is Nothing Then Return 0


            ' \ is integer division and the Mod test adds the shorter last chunk; ChunkSize is
            ' parsed again for each of the two uses.
            Dim res As Integer = fi.Size \ ChunkSize
            If (fi.Size Mod ChunkSize) <> 0 Then
                res += 1
            End If

            ' Setting both here keeps the bar's maximum equal to the number of part-done AddToLog
            ' calls that arrive when every chunk succeeds.
            FMyUI.pbarMaster.Properties.Maximum = res
            AsyncOpsCount = res
            Return res
        End Get
    End Property
    ''' <summary>
    ''' Lists the server's shared folder and stops at the first entry whose name equals sFileName,
    ''' wrapping it in a ListViewItem with the TFileInfo in Tag. Any exception from the listing is
    ''' shown in a message box instead of propagating to the caller.
    ''' </summary>
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)
        Try
            'List files in the shared folder on the server
            Dim tfl As TFileInfo() = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
            For Each fi As TFileInfo In tfl
                If fi.FileName = sFileName Then
                    Dim lvItem As New ListViewItem(New String() {fi.FileName, fi.Size.ToString(), fi.TypeName})
                    lvItem.Tag = fi
                    Exit For
                End If
            Next

        Catch exc As Exception
            MessageBox.Show("The following exception occured:" + vbLf + vbLf + exc.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Default property, so Me("name.zip") elsewhere in the class calls it. Each read fetches the
    ''' server file list and returns the TFileInfo of the first entry whose FileName equals the
    ''' argument, or Nothing when nothing matches or the listing throws; the ListViewItem only
    ''' carries the match out of the loop through its Tag.
    ''' </summary>
    Default ReadOnly Property SelectedFile(ByVal sFileName As String) As TFileInfo
        Get
            Dim lvItem As ListViewItem = Nothing

            Try
                'List files in the shared folder on the server
                Dim tfl As TFileInfo() = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
                For Each fi As TFileInfo In tfl
                    ' Plain string equality on the full name, with no path or wildcard handling;
                    ' Exit For keeps the first match if the server lists the same name twice.
                    If fi.FileName = sFileName Then
                        lvItem = New ListViewItem(New String() {fi.FileName, fi.Size.ToString(), fi.TypeName})
                        lvItem.Tag = fi
                        Exit For
                    End If
                Next

            Catch exc As Exception
                ' The error is shown, not rethrown, so callers only see a Nothing result and take
                ' their file-not-found path.
                MessageBox.Show("The following exception occured:" + vbLf + vbLf + exc.Message)
            End Try

            ' lvItem stays Nothing both when no name matched and when the listing failed before
            ' reaching a match.
            If lvItem Is Nothing Then
                Return Nothing
            Else
                Return DirectCast(lvItem.Tag, TFileInfo)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Runs on the UI thread through FMyUI.Invoke. Only aIsPartJobDone changes the control: it
    ''' moves the bar one step, so with 4 chunks four successful calls reach the maximum of 4 set by
    ''' ChunkCount, while start messages, failed chunks and the final call pass False and leave the
    ''' bar where it is.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
        'Invoke do not to be blocking.
        'Note: By right we should use windows message for this, but the code will be more complicated and occupy extra resources.
        'Note2: The value in the progress bar may be not right for this time.
        If aIsPartJobDone Then FMyUI.pbarMaster.Position += 1
        If aIsAllJobDone Then
        End If
    End Sub

    ''' <summary>
    ''' Thread-pool callback for one chunk; aState must be a DownloadThreadState carrying the file
    ''' name, a 1-based chunk number, the chunk size and the FileStream shared by all chunks. It
    ''' downloads the slice, writes it at its own offset, reports through AddToLog, then joins the
    ''' countdown that lets exactly one worker close the stream.
    ''' </summary>
    Private Sub DownloadFilePart(ByVal aState As Object)
        Dim MyState As DownloadThreadState = DirectCast(aState, DownloadThreadState)
        Dim FRemObjectsBinary As RemObjects.SDK.Types.Binary = Nothing
        Dim FStart As DateTime = DateTime.Now

        ' The timestamp uses 24-hour time with ten-thousandths of a second, so start and finish
        ' messages from parallel chunks can be put in order.
        Dim sMsg As String = String.Format("{0}: Downloading chunk#{1} has been started...", FStart.ToString("HH:mm:ss:ffff"), MyState.ChunkNo)
        ' Control.Invoke runs AddToLog on the UI thread and returns only after it finishes, so the
        ' worker waits here whenever the UI thread is busy.
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {sMsg, False, False})

        Try
        ' The server is asked for chunk number ChunkNo of ChunkSize bytes; chunk 1 is the first
        ' slice, which matches the offset formula used for the write.
        FRemObjectsBinary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFilePart(MyState.FileName, MyState.ChunkNo, MyState.ChunkSize)

        ' VB array bounds are inclusive, so Length - 1 as the upper bound gives exactly Length
        ' bytes; the last chunk is normally shorter than ChunkSize and this buffer takes its real
        ' size.
        Dim contentsBuffer As Byte() = New Byte(CInt(FRemObjectsBinary.Length - 1)) {}
        ' The whole payload is copied out first so that only the file write itself has to happen
        ' under the lock.
        FRemObjectsBinary.Read(contentsBuffer, contentsBuffer.Length)

        ' Setting Position and writing must happen as one step on the shared stream; without the
        ' lock another worker could move Position in between and its bytes would land at the wrong
        ' offset.
        SyncLock MyLock
            ' Offset is ChunkSize * (ChunkNo - 1): with 65536-byte chunks, chunk 3 starts at
            ' 131072. Chunks finish in any order, and writing past the current end extends the
            ' file, so slices fill in as they arrive.
            MyState.FileStream.Position = MyState.ChunkSize * (MyState.ChunkNo - 1)
            MyState.FileStream.Write(contentsBuffer, 0, contentsBuffer.Length)
        End SyncLock

        Dim FCurrent As DateTime = DateTime.Now
        Dim FISpan As TimeSpan = FCurrent - FStart
        ' Elapsed time is measured from FStart, captured before the start message was invoked, so
        ' it includes the wait for the UI thread as well as the download itself.
        sMsg = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.", FCurrent.ToString("HH:mm:ss:ffff"), MyState.ChunkNo, CLng(FISpan.TotalMilliseconds).ToString)

        'Invoke do not to be blocking
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {sMsg, True, False})
        Catch ex As Exception
            ' A failed chunk is only logged; execution still reaches the countdown so the last
            ' worker can close the stream, but the bar is not advanced and nothing is written at
            ' that chunk's offset.
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {String.Format("Chunk #{0} failed: {1}", MyState.ChunkNo, ex.Message), False, False})
        End Try

        ' Interlocked.Decrement returns the new value atomically. With 4 chunks the four workers
        ' receive 3, 2, 1 and 0 in some order, and only the one receiving 0 continues. Every
        ' worker decrements after its own write or failure, so by the time 0 is seen no other
        ' chunk is still writing.
        If System.Threading.Interlocked.Decrement(AsyncOpsCount) > 0 Then
            Return
        End If

        'Hey, we're done!
        AsyncOpsAreDoneEvent.Set()
        ' Flush and Close happen once, on the final worker's thread; no other worker touches the
        ' stream after the counter has reached zero.
        MyState.FileStream.Flush()
        MyState.FileStream.Close()
        ' The final call passes aIsAllJobDone True and aIsPartJobDone False, so it does not add an
        ' extra bar step beyond the chunk count.
        sMsg = "Done."

        'Invoke do not to be blocking
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {sMsg, False, True})
    End Sub

    ''' <summary>
    ''' Resolves the server zip named FTargetDownloadFileID + ".zip", creates the local Download
    ''' folder and an empty target file, and queues one DownloadFilePart per chunk. It returns as
    ''' soon as the items are queued; the file is complete only after the last worker closes the
    ''' stream. A file not found on the server returns before any local file is created.
    ''' </summary>
    Private Sub StartDownloadFile()
        Dim sourceFile As TFileInfo = Me(FTargetDownloadFileID + ".zip")
        If sourceFile Is Nothing Then
            Return
        End If

        Dim sFilename As String = sourceFile.FileName
        ' Built without a trailing backslash, so the separator is added when the file path is
        ' formed below; it resolves to the same folder as FTargetDownloadDirectory.
        Dim sdownloadPath As String = My.Application.Info.DirectoryPath & "\Download"

        If Not (IO.Directory.Exists(sdownloadPath)) Then
            IO.Directory.CreateDirectory(sdownloadPath)
        End If

        ' FileMode.Create truncates an existing file of the same name, so a rerun overwrites
        ' rather than appends. The stream is handed to every work item and is closed by whichever
        ' of them finishes last.
        Dim FStream As New IO.FileStream((sdownloadPath & "\") + sFilename, IO.FileMode.Create, IO.FileAccess.Write)

        'Note: Increase the maximum number of threads to 512. This number is large and
        'should be more than we'll ever need for this sample app. This is done so I
        'can demonstrate the sample more easily. In an app, you'll probably be using
        'only a few threads in the server that queue the requests.
        System.Threading.ThreadPool.SetMaxThreads(10, 512)

        ' ChunkCount, which also resets AsyncOpsCount and the progress maximum, is read only
        ' once per download, before the first work item is queued. With no chunks no worker
        ' closes the stream, so it is closed here.
        Dim iChunkCount As Integer = ChunkCount
        If iChunkCount = 0 Then FStream.Close()
        ' Chunk numbers run from 1 to iChunkCount because DownloadFilePart subtracts 1 when
        ' computing the offset; with a count of 0 the body never runs.
        For idx As Integer = 1 To iChunkCount
            ' A fresh state object per chunk gives each worker its own chunk number while all of
            ' them share the one FStream; String.Empty fills the first constructor argument.
            Dim myState As New DownloadThreadState(String.Empty, sFilename, sdownloadPath, FStream, ChunkSize, idx)
            System.Threading.ThreadPool.QueueUserWorkItem(New Threading.WaitCallback(AddressOf DownloadFilePart), myState)
        Next
    End Sub
    ''' <summary>
    ''' Main entry for the stock sync. It pumps messages with Application.DoEvents between steps so
    ''' the bar and label repaint, resets and resizes pbarMaster at the start of each stage, and
    ''' names the current step in lblProgressStatus. eRscMaster collects error text from every
    ''' stage, and several later stages read eRscMaster.Count before applying data, so an earlier
    ''' error can suppress them. Stages run strictly in order because later ones read the local
    ''' stock table loaded by earlier ones, for example the serial-number check and the clean-up
    ''' deletes.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, _
                               ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, _
                               ByRef eRscMaster As SmartAccErrMsgList)


        ' Location key sent to the server-side selections below as @AcLocationID.
        Dim sDynaModAcLocationIDPOS As String = SmartSQLClient.Instance.GetPOSCounterDownload()
        ' Placeholders are written as @Name#suffix and are bound by SetParameter using the bare
        ' name.
        Dim SQLScript As String = "Exec pfSyncAcStockCompanySelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"

        ' Versions are compared as strings, character by character, not as parsed numbers, and And
        ' evaluates both sides. The inner gate implies this one: a POS version at or above "2023.2
        ' Build 0004" is textually at or above "2021.2 Build 0005", and "2021.3 Build 0162" sorts
        ' above "2021.2 Build 0000 Hotfix 0009" because '3' follows '2'. So the three extra
        ' placeholders are only appended to the v02 script.
        If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
            SQLScript = "Exec pfSyncAcStockCompanySelect_v02 @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s"

            If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0162" Then
                ' The appended placeholders receive values under the same condition just below, so
                ' the script and the parameter list stay in step.
                SQLScript = SQLScript & ", @PosVersion#s, @DynamodVersion#s, @ClientSocketVersion#s"
            End If
        End If

        Dim sqlcmd As SmartCommand = New SmartCommand(SQLScript)
        sqlcmd.SetParameter("AcLocationID", sDynaModAcLocationIDPOS)
        sqlcmd.SetParameter("AcClientSocketID", AcClientSocketID)
        ' The procedure receives the mode as text: "N" in download-all mode, "Y" in update mode.
        If IsFreshDownloadAll = True Then
            sqlcmd.SetParameter("IsUpdateOnly", "N")
        Else
            sqlcmd.SetParameter("IsUpdateOnly", "Y")
        End If
        ' Same gate as the one that appended @PosVersion, @DynamodVersion and
        ' @ClientSocketVersion, so values exist exactly when the placeholders do. DynamodVersion
        ' is filled from DynaModVersion, not the hotfix string used in the gate, and
        ' ClientSocketVersion is a fixed literal.
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0162" Then
            sqlcmd.SetParameter("PosVersion", SmartUpdaterInfo.Instance.POSVersion)
            sqlcmd.SetParameter("DynamodVersion", SmartUpdaterInfo.Instance.DynaModVersion)
            sqlcmd.SetParameter("ClientSocketVersion", "2024.3 Build 0008")
        End If

        ' Full reload: six bar steps cover compress, download, table rebuild, unzip, bulk load and
        ' apply, and the Finally always removes the local and server files and fills the bar.
        If IsFreshDownloadAll = True Then
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", String.Format("{0} ({1})", "Stock Download", SyncProcessBatchID), "", "")

            ' Position is reset before the maximum so the bar never holds a position above a
            ' smaller new maximum.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            Try
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' A fresh GUID per run keeps the server and local file names unique; the Finally
                ' below deletes by this exact ID.
                FTargetDownloadFileID = String.Format("{0}-Stock-{1}", AcClientSocketID, Guid.NewGuid.ToString)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Compress Data To File..."))
                Application.DoEvents()
                ' The server runs the script text generated from sqlcmd against the database named
                ' by the connection string and stores the result as "{ID}.zip". The three Replace
                ' calls rewrite the login service's connection-string keywords into the Data
                ' Source, Initial Catalog and User ID keywords of an ADO.NET string.
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(sqlcmd.GenerateScript(sqlcmd.SQL, False), FTargetDownloadFileID, _
                                                                               SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName) _
                                                                               .Replace("MSSQL.NET?Server=", "Data Source=") _
                                                                               .Replace("Database=", "Initial Catalog=") _
                                                                               .Replace("UserID=", "User ID="))

                ' Created before the download because opening the FileStream below fails when the
                ' folder is absent.
                If Not IO.Directory.Exists(FTargetDownloadDirectory) Then
                    IO.Directory.CreateDirectory(FTargetDownloadDirectory)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Download File..."))
                Application.DoEvents()
                ' The whole zip arrives in one call here, not through the chunked
                ' StartDownloadFile path. If Nothing comes back no local file is written, opening
                ' the zip below throws, the Catch records it, and the Finally still cleans up.
                Dim FRemObjectsBinary As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(String.Format("{0}.zip", FTargetDownloadFileID))
                If FRemObjectsBinary IsNot Nothing Then
                    ' FileMode.Create replaces any local file with the same name, and the Using
                    ' disposes the stream even if SaveToStream throws.
                    Using FFileStream As New IO.FileStream(String.Format("{0}{1}.zip", FTargetDownloadDirectory, FTargetDownloadFileID), IO.FileMode.Create, IO.FileAccess.Write)
                        FRemObjectsBinary.SaveToStream(FFileStream)
                        FFileStream.Flush()
                        FFileStream.Close()
                    End Using
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The staging table is dropped and recreated before the load so the bulk copy
                ' starts from an empty table; the choice uses the same gate as the selection
                ' script at the top.
                If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                    SmartSQLClient.Instance.DropAndCreateTableAcStkAll_v02()
                Else
                    SmartSQLClient.Instance.DropAndCreateTableAcStkAll()
                End If

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Unzip File..."))
                Application.DoEvents()
                ' Only entries matching "*.xml" are extracted into the download folder,
                ' overwriting files that already exist; the archive is expected to hold
                ' "{ID}.xml", which ReadXml opens next.
                Using myZip As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip")
                    Dim topt As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Preserve, True)
                    myZip.ExtractAll(FTargetDownloadDirectory, topt)
                    myZip.Close()
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Load unzipped file into datatable..."))
                Application.DoEvents()

                Using ds As New DataSet
                    ' ReadXml infers tables and columns from the file, and the first inferred
                    ' table is the one bulk-copied.
                    ds.ReadXml(String.Format("{0}{1}.xml", FTargetDownloadDirectory, FTargetDownloadFileID))

                    Try
                        ' Opens its own SqlConnection from SmartSQLClientConnectionString, so the
                        ' staged rows go into the database that connection string names.
                        Using sqlCon As New Data.SqlClient.SqlConnection(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                            sqlCon.Open()

                            Using sqlBulkCpy As New Data.SqlClient.SqlBulkCopy(sqlCon)
                                sqlBulkCpy.BulkCopyTimeout = 1800 '30 minutes' timeout.
                                ' With no ColumnMappings, SqlBulkCopy maps source to destination
                                ' columns by ordinal position, so the XML's column order must line
                                ' up with DynaModAcStkAll.
                                sqlBulkCpy.DestinationTableName = "DynaModAcStkAll"

                                ' need to explicit define mapping columns if any of source columns and dest columns count are not the same.
                                sqlBulkCpy.WriteToServer(ds.Tables(0))

                            End Using
                        End Using
                    Catch ex As Exception
                        ' Any bulk-copy failure lands here. With zero rows in the file it is
                        ' reported as "No stock to download.", otherwise the full exception text
                        ' is added; either way eRscMaster is no longer empty, so the apply step
                        ' below is skipped.
                        If ds.Tables(0).Rows.Count = 0 Then
                            'Display a friendly message to user when no stock to download.
                            eRscMaster.Add("No stock to download.")
                        Else
                            eRscMaster.Add(ex.ToString)
                        End If
                    End Try
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply downloaded data..."))
                Application.DoEvents()

                ' Each later gate overrides the previous choice, so the newest procedure whose
                ' gate passes wins: versions passing the last gate get _v04 even though every
                ' earlier gate passes as well. Reordering these checks would change which
                ' procedure runs.
                SQLScript = "Exec pfSyncAcStkAllForDownloadAllDynaMod"
                If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                    SQLScript = "Exec pfSyncAcStkAllForDownloadAllDynaMod_v02"
                End If

                If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0162" Then
                    SQLScript = "Exec pfSyncAcStkAllForDownloadAllDynaMod_v03"
                End If
                If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0001" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.3 Build 0000" Then
                    SQLScript = "Exec pfSyncAcStkAllForDownloadAllDynaMod_v04"
                End If

                Dim cmd As New SmartSQLClientCommand(SQLScript)
                Dim errList As New SmartAccErrMsgList
                ' The apply runs only while eRscMaster is empty, which includes any message the
                ' caller already placed in it; when skipped, errList stays empty and nothing is
                ' added below.
                If eRscMaster.Count = 0 Then
                    cmd.ExecuteNonQueryCommandAsync(errList)
                End If
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                If errList.Count > 0 Then eRscMaster.Add(errList.Text)

            Catch ex As Exception
                ' An exception from any step, such as a failed compress or an unreadable zip, is
                ' stored as full text; the rest of this block is skipped but the method carries on
                ' with the reference tables.
                eRscMaster.Add(ex.ToString)

            Finally
                ' Runs on success and failure alike. Local files are deleted only if present,
                ' since a failure may occur before either is written, while the server file is
                ' removed by name every time.
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local files..."))
                Application.DoEvents()
                If IO.File.Exists(String.Format("{0}{1}.zip", FTargetDownloadDirectory, FTargetDownloadFileID)) Then
                    IO.File.Delete(String.Format("{0}{1}.zip", FTargetDownloadDirectory, FTargetDownloadFileID))
                End If
                If IO.File.Exists(String.Format("{0}{1}.xml", FTargetDownloadDirectory, FTargetDownloadFileID)) Then
                    IO.File.Delete(String.Format("{0}{1}.xml", FTargetDownloadDirectory, FTargetDownloadFileID))
                End If

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server files..."))
                Application.DoEvents()
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(String.Format("{0}.zip", FTargetDownloadFileID))

                ' Jumps the bar to its maximum, so after an early failure the bar still ends full
                ' for this stage.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
                Application.DoEvents()
            End Try
        Else
            'Handle delete stock first
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Handle deleted stocks..."))
            ' Update mode handles deletions before the upsert pass over changed rows.
            Application.DoEvents()
            ' A separate error list for the deletion pass; its messages are not merged into
            ' eRscMaster.
            Dim askErrList As New SmartAccErrMsgList
            Dim askcmd As New SmartCommand("Exec pfSyncAcClientSocketStockDeleteSelect @AcClientSocketID#s,  @AcLocationID#s")
            askcmd.SetParameter("AcLocationID", sDynaModAcLocationIDPOS)
            askcmd.SetParameter("AcClientSocketID", AcClientSocketID)
            ' Each returned row names one pending deletion by AcStockID and AcStockUOMID, plus the
            ' AcClientSocketStockDeleteID used to mark it done.
            Dim dtDeleteStocks As DataTable = askcmd.ExecuteDataTable(askErrList)

            ' If the selection itself failed, no row is processed.
            If askErrList.Count = 0 Then
                For Each row As DataRow In dtDeleteStocks.Rows
                    ' A new list per row so one row's failure neither stops the loop nor prevents
                    ' later rows from being marked.
                    askErrList = New SmartAccErrMsgList
                    ' The local stock row is identified by the pair Code and Uom, matched to
                    ' AcStockID and AcStockUOMID.
                    Dim cmd As New SmartSQLClientCommand("DELETE AcStkAll WHERE Code = @AcStockID#s AND Uom = @AcStockUOMID#s ")
                    cmd.SetParameter("AcStockID", row("AcStockID").ToString)
                    cmd.SetParameter("AcStockUOMID", row("AcStockUOMID").ToString)
                    cmd.ExecuteNonQueryCommandAsync(askErrList)
                    ' The server-side record is marked synced with the current server time only
                    ' when the local delete reported no error; otherwise it stays unmarked.
                    If askErrList.Count = 0 Then
                        Dim askcmdupdate As New SmartCommand("UPDATE AcClientSocketStockDelete SET IsSync = 'Y', SyncDate = GETDATE() " & _
                                                             "WHERE AcClientSocketStockDeleteID = @AcClientSocketStockDeleteID#s ")
                        askcmdupdate.SetParameter("AcClientSocketStockDeleteID", row("AcClientSocketStockDeleteID").ToString)
                        askcmdupdate.ExecuteNonQueryCommand(askErrList)

                    End If
                Next
            End If

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting data from server..."))
            Application.DoEvents()
            ' Errors from this selection go straight into eRscMaster; the returned rows drive the
            ' per-row upsert loop below.
            dtServerData = sqlcmd.ExecuteDataTable(eRscMaster)

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar now counts stock rows, one step per row.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            SmartFileLogger.Instance.WriteToLog(String.Format("Start ({0} records)", dtServerData.Rows.Count.ToString), _
                                                String.Format("{0} ({1})", "Stock Download", SyncProcessBatchID), "", "")
            ' Each server row is upserted through the local procedure
            ' pfSyncAcStkAllAddNewUpdateExistsDynaMod; rows are independent, so one failure is
            ' recorded and the loop continues.
            For Each drServerData As DataRow In dtServerData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim sAcStockID As String = drServerData("AcStockID").ToString()
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Processing [{0}]...", sAcStockID))
                Application.DoEvents()

                ' Sixty-second timeout per row; the command carries only the procedure name and
                ' parameters and is executed through SmartSQLClient.ExecuteNonQueryAsync.
                Using sqlApplyCmd As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcStkAllAddNewUpdateExistsDynaMod", .CommandTimeout = 60}
                    ' Parameters are added by name, so every one listed must exist on the
                    ' procedure; many below are fixed defaults rather than server columns.
                    sqlApplyCmd.Parameters.Add("@Code", SqlDbType.NVarChar).Value = drServerData("AcStockID")
                    sqlApplyCmd.Parameters.Add("@Uom", SqlDbType.NVarChar).Value = drServerData("AcStockUOMID")
                    ' Each row is stored as its own base unit: IsBaseUom "Y", BaseUom equal to Uom
                    ' and Operator "M" are constants for every row.
                    sqlApplyCmd.Parameters.Add("@IsBaseUom", SqlDbType.NVarChar).Value = "Y"
                    sqlApplyCmd.Parameters.Add("@BaseUom", SqlDbType.NVarChar).Value = drServerData("AcStockUOMID")
                    sqlApplyCmd.Parameters.Add("@Operator", SqlDbType.NVarChar).Value = "M"
                    ' Conversion_Rate comes from StockUOMRate, and the same StockPOSPrice column
                    ' feeds both @UomPrice and @POSPrice.
                    sqlApplyCmd.Parameters.Add("@Conversion_Rate", SqlDbType.Decimal).Value = drServerData("StockUOMRate")
                    sqlApplyCmd.Parameters.Add("@UomPrice", SqlDbType.Decimal).Value = drServerData("StockPOSPrice")
                    sqlApplyCmd.Parameters.Add("@BarCode", SqlDbType.NVarChar).Value = drServerData("StockBarcode")
                    sqlApplyCmd.Parameters.Add("@POSPrice", SqlDbType.Decimal).Value = drServerData("StockPOSPrice")
                    sqlApplyCmd.Parameters.Add("@Description", SqlDbType.NVarChar).Value = drServerData("StockDescription1")
                    sqlApplyCmd.Parameters.Add("@Description1", SqlDbType.NVarChar).Value = drServerData("StockDescription2")
                    sqlApplyCmd.Parameters.Add("@Category", SqlDbType.NVarChar).Value = drServerData("AcStockCategoryID")
                    sqlApplyCmd.Parameters.Add("@Cost", SqlDbType.Decimal).Value = drServerData("StockCost")
                    sqlApplyCmd.Parameters.Add("@Price1", SqlDbType.Decimal).Value = drServerData("StockPrice1")
                    sqlApplyCmd.Parameters.Add("@Price2", SqlDbType.Decimal).Value = drServerData("StockPrice2")
                    sqlApplyCmd.Parameters.Add("@Price3", SqlDbType.Decimal).Value = drServerData("StockPrice3")
                    sqlApplyCmd.Parameters.Add("@Price4", SqlDbType.Decimal).Value = drServerData("StockPrice4")
                    sqlApplyCmd.Parameters.Add("@Price5", SqlDbType.Decimal).Value = drServerData("StockPrice5")
                    ' Margin, balances, points, PWP amounts, discounts and promo price are sent as
                    ' zero for every row whatever the server holds.
                    sqlApplyCmd.Parameters.Add("@Margin", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@MinimumQty", SqlDbType.Decimal).Value = drServerData("QuantityMinimumLevel")
                    sqlApplyCmd.Parameters.Add("@ReOrderQty", SqlDbType.Decimal).Value = drServerData("QuantityReorderLevel")
                    sqlApplyCmd.Parameters.Add("@BalanceQty", SqlDbType.Decimal).Value = 0
                    ' Values passed straight from the DataRow carry DBNull through to the
                    ' procedure when the server column is empty.
                    sqlApplyCmd.Parameters.Add("@Notes", SqlDbType.NVarChar).Value = drServerData("StockNotes")
                    sqlApplyCmd.Parameters.Add("@Grp", SqlDbType.NVarChar).Value = drServerData("AcStockGroupID")
                    sqlApplyCmd.Parameters.Add("@Brand", SqlDbType.NVarChar).Value = drServerData("AcStockBrandID")
                    sqlApplyCmd.Parameters.Add("@SalesAccount", SqlDbType.NVarChar).Value = String.Empty
                    sqlApplyCmd.Parameters.Add("@SalesReturn", SqlDbType.NVarChar).Value = String.Empty
                    sqlApplyCmd.Parameters.Add("@Colour", SqlDbType.NVarChar).Value = drServerData("AcStockColorID")
                    sqlApplyCmd.Parameters.Add("@Sizes", SqlDbType.NVarChar).Value = drServerData("AcStockSizeID")
                    sqlApplyCmd.Parameters.Add("@MinimumPrice", SqlDbType.Decimal).Value = drServerData("PriceSellAlertLevelMinValue")
                    sqlApplyCmd.Parameters.Add("@UomPoints", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@UomRedeemPoints", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@POSPoints", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@POSRedeemPoints", SqlDbType.Decimal).Value = 0
                    ' ToString turns a DBNull ISBN into an empty string, unlike the fields passed
                    ' as raw row values.
                    sqlApplyCmd.Parameters.Add("@ISBN", SqlDbType.NVarChar).Value = drServerData("StockISBN").ToString
                    sqlApplyCmd.Parameters.Add("@Pwp", SqlDbType.NVarChar).Value = "N"
                    ' Date fields the server row does not supply are all set to
                    ' SmartLib.SmartMinDate.
                    sqlApplyCmd.Parameters.Add("@PwpDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@UomPwpAmount", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@UomPwpPrice", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@POSPwpAmount", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@POSPwpPrice", SqlDbType.Decimal).Value = 0
                    ' MixID, Counter and PicturePath are sent as database NULL for every row.
                    sqlApplyCmd.Parameters.Add("@MixID", SqlDbType.NVarChar).Value = DBNull.Value
                    sqlApplyCmd.Parameters.Add("@DiscQty", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@Discount", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@DownloadBal", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@CalcBal", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@UomIsFreeOne", SqlDbType.NVarChar).Value = "N"
                    sqlApplyCmd.Parameters.Add("@POSIsFreeOne", SqlDbType.NVarChar).Value = "N"
                    sqlApplyCmd.Parameters.Add("@PromoPrice", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@PromoStaTime", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@IsSerial", SqlDbType.NVarChar).Value = "N"
                    sqlApplyCmd.Parameters.Add("@IsWeightItem", SqlDbType.NVarChar).Value = drServerData("StockIsWeightItem")
                    sqlApplyCmd.Parameters.Add("@StkStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@PwpEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@FreeStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@FreeEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@ChPriceExc", SqlDbType.NVarChar).Value = drServerData("StockIsOpenPrice")
                    sqlApplyCmd.Parameters.Add("@Counter", SqlDbType.NVarChar).Value = DBNull.Value
                    sqlApplyCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drServerData("EditDate")
                    sqlApplyCmd.Parameters.Add("@MixStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@MixEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@MixNoOfItem", SqlDbType.Int).Value = 0
                    sqlApplyCmd.Parameters.Add("@MixDiscount", SqlDbType.Decimal).Value = 0
                    sqlApplyCmd.Parameters.Add("@PicturePath", SqlDbType.NVarChar).Value = DBNull.Value
                    sqlApplyCmd.Parameters.Add("@Tax", SqlDbType.Decimal).Value = drServerData("StockGovernmentTaxRate")
                    sqlApplyCmd.Parameters.Add("@ArticleNo", SqlDbType.NVarChar).Value = drServerData("StockArticleNo")
                    sqlApplyCmd.Parameters.Add("@DiscQtyIsValue", SqlDbType.NVarChar).Value = "N"
                    sqlApplyCmd.Parameters.Add("@Active", SqlDbType.NVarChar).Value = drServerData("Active")
                    sqlApplyCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drServerData("CreateBy")
                    sqlApplyCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drServerData("EditBy")
                    sqlApplyCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drServerData("CreateDate")
                    ' IsFromICenter is always "Y" for rows written by this sync.
                    sqlApplyCmd.Parameters.Add("@IsFromICenter", SqlDbType.NChar).Value = "Y"
                    sqlApplyCmd.Parameters.Add("@IsStkGiveFreeDiffItem", SqlDbType.NVarChar).Value = "N"
                    sqlApplyCmd.Parameters.Add("@IsFreeDiffItem", SqlDbType.NVarChar).Value = "N"
                    sqlApplyCmd.Parameters.Add("@FreeDiffItemStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@FreeDiffItemEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@GiveFreeDiffItemStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@GiveFreeDiffItemEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@RangeDiscStaDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@RangeDiscEndDate", SqlDbType.DateTime).Value = SmartLib.SmartMinDate
                    sqlApplyCmd.Parameters.Add("@IsRangeDisc", SqlDbType.NChar).Value = "N"
                    sqlApplyCmd.Parameters.Add("@sIsGSTCom", SqlDbType.NChar).Value = drServerData("StockIsGSTInclusive")
                    sqlApplyCmd.Parameters.Add("@NotAllowDiscount", SqlDbType.NVarChar).Value = drServerData("StockIsNotAllowDiscount")
                    sqlApplyCmd.Parameters.Add("@AcGstTaxCodeSupply", SqlDbType.NVarChar).Value = drServerData("AcTaxIDSupply")
                    sqlApplyCmd.Parameters.Add("@IsEnableServiceCharge", SqlDbType.NVarChar).Value = drServerData("IsEnableServiceCharge")
                    sqlApplyCmd.Parameters.Add("@StockPrice2IsGSTInclusive", SqlDbType.NVarChar).Value = drServerData("StockPrice2IsGSTInclusive")
                    sqlApplyCmd.Parameters.Add("@StockPrice3IsGSTInclusive", SqlDbType.NVarChar).Value = drServerData("StockPrice3IsGSTInclusive")
                    sqlApplyCmd.Parameters.Add("@StockPrice4IsGSTInclusive", SqlDbType.NVarChar).Value = drServerData("StockPrice4IsGSTInclusive")
                    sqlApplyCmd.Parameters.Add("@StockPrice5IsGSTInclusive", SqlDbType.NVarChar).Value = drServerData("StockPrice5IsGSTInclusive")
                    sqlApplyCmd.Parameters.Add("@StockIsOpenQuantity", SqlDbType.NVarChar).Value = drServerData("StockIsOpenQuantity")
                    sqlApplyCmd.Parameters.Add("@StockIsSerialNumber", SqlDbType.NVarChar).Value = drServerData("StockIsSerialNumber")
                    sqlApplyCmd.Parameters.Add("@AcTaxIDSupplySST", SqlDbType.NVarChar).Value = drServerData("AcTaxIDSupplySST")

                    ' These two columns are read only under the v02 gate, the same gate that chose
                    ' pfSyncAcStockCompanySelect_v02 above, so the selected rows carry them.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
                        sqlApplyCmd.Parameters.Add("@IsEnableQuantityAlertLevelOnSell_Company", SqlDbType.NVarChar).Value = drServerData("IsEnableQuantityAlertLevelOnSell_Company")
                        sqlApplyCmd.Parameters.Add("@IsEnableQuantityAlertLevelOnSell_Location", SqlDbType.NVarChar).Value = drServerData("IsEnableQuantityAlertLevelOnSell_Location")
                    End If


                    ' Read without a gate, so dtServerData must contain StockPriceGlobal,
                    ' StockPosCost, IsGiftWithPurchaseItem and IsEnablePOSScan under every version
                    ' combination.
                    sqlApplyCmd.Parameters.Add("@StockPriceGlobal", SqlDbType.Decimal).Value = drServerData("StockPriceGlobal")

                    sqlApplyCmd.Parameters.Add("@StockPosCost", SqlDbType.Decimal).Value = drServerData("StockPosCost")
                    sqlApplyCmd.Parameters.Add("@IsGiftWithPurchaseItem", SqlDbType.NVarChar).Value = drServerData("IsGiftWithPurchaseItem")
                    sqlApplyCmd.Parameters.Add("@IsEnablePOSScan", SqlDbType.NVarChar).Value = drServerData("IsEnablePOSScan")

                    ' Same gate that appended the version parameters to the selection script, so
                    ' these columns come from that extended call.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0162" Then
                        sqlApplyCmd.Parameters.Add("@IsPoisonCCategoryItem", SqlDbType.NVarChar).Value = drServerData("IsPoisonCCategoryItem")
                        sqlApplyCmd.Parameters.Add("@AcStockPoisonCCategoryID", SqlDbType.NVarChar).Value = drServerData("AcStockPoisonCCategoryID")
                    End If
                    ' Only the parameter list changes under this gate; the selection script text
                    ' is the same as for the previous gate, so these two columns must come from
                    ' that same call.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0001" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.3 Build 0000" Then
                        sqlApplyCmd.Parameters.Add("@IsBlueOceanItem", SqlDbType.NVarChar).Value = drServerData("IsBlueOceanItem")
                        sqlApplyCmd.Parameters.Add("@BlueOceanItemDescription", SqlDbType.NVarChar).Value = drServerData("BlueOceanItemDescription")
                    End If

                    Dim errorList As New SmartAccErrMsgList
                    ' .Result blocks until the task finishes and yields its error list; any
                    ' messages for this row are appended to eRscMaster and the next row follows.
                    errorList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlApplyCmd).Result
                    If errorList.Count > 0 Then eRscMaster.Add(errorList.Text)
                End Using
            Next
        End If

        'Get category
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock category..."))
        Application.DoEvents()
        ' sqlcmd is reused with new SQL that references only @AcClientSocketID. It returns
        ' categories edited on or after this socket's stored Stock sync date; when no such sync
        ' row exists the subquery yields NULL, the comparison is never true, and no categories
        ' come back.
        sqlcmd.SQL = "Select * From AcStockCategory Where EditDate >=(Select Top 1 Syncdate From AcClientSocketSyncAs Where AcClientSocketID = @AcClientSocketID#s AND AcClientSocketSyncID = 'Stock')"
        sqlcmd.SetParameter("AcClientSocketID", AcClientSocketID)
        Dim dtStockCategory As DataTable = sqlcmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' With zero category rows the bar is left empty at position 0.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtStockCategory.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock category..."))
        Application.DoEvents()
        For Each drStockCategory As DataRow In dtStockCategory.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            ' Per-category upsert through a local procedure, with the same per-row error handling
            ' as the stock loop.
            Using sqlApplyCmd As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcCatAddNewUpdateExists"}

                sqlApplyCmd.Parameters.Add("@Code", SqlDbType.NVarChar).Value = drStockCategory("AcStockCategoryID")
                sqlApplyCmd.Parameters.Add("@Description", SqlDbType.NVarChar).Value = drStockCategory("AcStockCategoryDesc")
                sqlApplyCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drStockCategory("CreateBy")
                sqlApplyCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drStockCategory("CreateDate")
                sqlApplyCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drStockCategory("EditBy")
                sqlApplyCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drStockCategory("EditDate")

                Dim errorList As New SmartAccErrMsgList
                errorList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlApplyCmd).Result
                If errorList.Count > 0 Then eRscMaster.Add(errorList.Text)
            End Using
        Next

        'Get brand
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock brand..."))
        Application.DoEvents()
        ' Same incremental filter as categories, issued through a new command object.
        Dim cmdB As New SmartCommand("Select * From AcStockBrand Where EditDate >=(Select Top 1 Syncdate From AcClientSocketSyncAs Where AcClientSocketID = @AcClientSocketID#s AND AcClientSocketSyncID = 'Stock')")
        cmdB.SetParameter("AcClientSocketID", AcClientSocketID)
        Dim dtStockBrand As DataTable = cmdB.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtStockBrand.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock brand..."))
        Application.DoEvents()
        For Each drStockBrand As DataRow In dtStockBrand.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim CommandText As String = ""
            ' Insert-or-update in one batch: IF NOT EXISTS on Code inserts, otherwise description
            ' and audit columns are overwritten, so reruns converge on the server values.
            CommandText = "If Not Exists (Select 1 From AcBrand Where Code = @AcStockBrandID#s) " & _
            "Begin Insert Into AcBrand(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockBrandID#s,@AcStockBrandDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd " & _
            "Else Begin Update AcBrand Set Description=@AcStockBrandDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t " & _
            "Where Code=@AcStockBrandID#s End"
            Dim cmdCreate As New SmartSQLClientCommand(CommandText)

            ' Every value, dates included, is passed as the text produced by the DataRow value's
            ' ToString.
            cmdCreate.SetParameter("AcStockBrandID", drStockBrand("AcStockBrandID").ToString)
            cmdCreate.SetParameter("AcStockBrandDesc", drStockBrand("AcStockBrandDesc").ToString)
            cmdCreate.SetParameter("CreateBy", drStockBrand("CreateBy").ToString)
            cmdCreate.SetParameter("CreateDate", drStockBrand("CreateDate").ToString)
            cmdCreate.SetParameter("EditBy", drStockBrand("EditBy").ToString)
            cmdCreate.SetParameter("EditDate", drStockBrand("EditDate").ToString)
            ' Errors land directly in eRscMaster and the loop moves on to the next brand.
            cmdCreate.ExecuteNonQueryCommandAsync(eRscMaster)

        Next

        'Get color and apply
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock color..."))
        Application.DoEvents()
        ' Colours follow the brand pattern with the same incremental filter.
        Dim cmdC As New SmartCommand("Select * From AcStockColor Where EditDate >=(Select Top 1 Syncdate From AcClientSocketSyncAs Where AcClientSocketID = @AcClientSocketID#s AND AcClientSocketSyncID = 'Stock')")
        cmdC.SetParameter("AcClientSocketID", AcClientSocketID)
        Dim dtStockColor As DataTable = cmdC.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtStockColor.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock color..."))
        Application.DoEvents()
        For Each drStockColor As DataRow In dtStockColor.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim CommandText As String = ""
            ' Upsert keyed on Code in the local AcColour table.
            CommandText = "If Not Exists (Select 1 From AcColour Where Code = @AcStockColorID#s) " & _
            "Begin Insert Into AcColour(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockColorID#s,@AcStockColorDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd " & _
            "Else Begin Update AcColour Set Description=@AcStockColorDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t " & _
            "Where Code=@AcStockColorID#s End"
            Dim cmdCreate As New SmartSQLClientCommand(CommandText)

            cmdCreate.SetParameter("AcStockColorID", drStockColor("AcStockColorID").ToString)
            cmdCreate.SetParameter("AcStockColorDesc", drStockColor("AcStockColorDesc").ToString)
            cmdCreate.SetParameter("CreateBy", drStockColor("CreateBy").ToString)
            cmdCreate.SetParameter("CreateDate", drStockColor("CreateDate").ToString)
            cmdCreate.SetParameter("EditBy", drStockColor("EditBy").ToString)
            cmdCreate.SetParameter("EditDate", drStockColor("EditDate").ToString)
            cmdCreate.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        'Get size
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock size..."))
        Application.DoEvents()
        ' Sizes follow the same pattern with the same incremental filter.
        Dim cmdS As New SmartCommand("Select * From AcStockSize Where EditDate >=(Select Top 1 Syncdate From AcClientSocketSyncAs Where AcClientSocketID = @AcClientSocketID#s AND AcClientSocketSyncID = 'Stock')")
        cmdS.SetParameter("AcClientSocketID", AcClientSocketID)
        Dim dtStockSize As DataTable = cmdS.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtStockSize.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock size..."))
        Application.DoEvents()
        For Each drStockSize As DataRow In dtStockSize.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim CommandText As String = ""
            ' Upsert keyed on Code in the local AcSize table.
            CommandText = "If Not Exists (Select 1 From AcSize Where Code = @AcStockSizeID#s) " & _
            "Begin Insert Into AcSize(Code,Description,CreateBy,CreateDate,EditBy,EditDate)Select @AcStockSizeID#s,@AcStockSizeDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#tEnd " & _
            "Else Begin Update AcSize Set Description=@AcStockSizeDesc#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t " & _
            "Where Code=@AcStockSizeID#s End"
            Dim cmdCreate As New SmartSQLClientCommand(CommandText)

            cmdCreate.SetParameter("AcStockSizeID", drStockSize("AcStockSizeID").ToString)
            cmdCreate.SetParameter("AcStockSizeDesc", drStockSize("AcStockSizeDesc").ToString)
            cmdCreate.SetParameter("CreateBy", drStockSize("CreateBy").ToString)
            cmdCreate.SetParameter("CreateDate", drStockSize("CreateDate").ToString)
            cmdCreate.SetParameter("EditBy", drStockSize("EditBy").ToString)
            cmdCreate.SetParameter("EditDate", drStockSize("EditDate").ToString)
            cmdCreate.ExecuteNonQueryCommandAsync(eRscMaster)
        Next


        '************** Only apply to download all version below need to clean up ****************
        If IsFreshDownloadAll = True Then
            'Clean up category
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up stock category..."))
            Application.DoEvents()
            ' Runs only in download-all mode, after the stock table has been rebuilt: categories
            ' no longer referenced by any AcStkAll row are deleted, with a 600-second timeout.
            Using sqlCleanupCmd As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandTimeout = 600, .CommandText = "DELETE AcCat FROM AcCat a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Category = a.Code)"}
                Dim errorListCleanUpCat As New SmartAccErrMsgList
                ' .Result waits for the delete to finish; any errors join eRscMaster and the next
                ' clean-up still runs.
                errorListCleanUpCat = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCleanupCmd).Result
                If errorListCleanUpCat.Count > 0 Then eRscMaster.Add(errorListCleanUpCat.Text)
            End Using

            'Clean up INCard Stock
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up INCard Stock..."))
            Application.DoEvents()
            ' Removes INCard stock links whose Code and UOM pair no longer exists in AcStkAll; a
            ' link is kept only when both values match a stock row.
            Using sqlCleanupCmd2 As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandTimeout = 600, .CommandText = "DELETE AcInCardStockAs FROM AcInCardStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"}
                Dim errorListCleanUpINCard As New SmartAccErrMsgList
                errorListCleanUpINCard = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCleanupCmd2).Result
                If errorListCleanUpINCard.Count > 0 Then eRscMaster.Add(errorListCleanUpINCard.Text)
            End Using

            'Clean up INCard Stamp Stock
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up INCard Stamp Stock..."))
            Application.DoEvents()
            ' Same rule for INCard stamp stock links.
            Using sqlCleanupCmd3 As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandTimeout = 600, .CommandText = "DELETE AcInCardStampStockAs FROM AcInCardStampStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"}
                Dim errorListCleanUpINCardStamp As New SmartAccErrMsgList
                errorListCleanUpINCardStamp = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCleanupCmd3).Result
                If errorListCleanUpINCardStamp.Count > 0 Then eRscMaster.Add(errorListCleanUpINCardStamp.Text)
            End Using

            'Clean up INCard Prepaid Stock
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up INCard Prepaid Stock..."))
            Application.DoEvents()
            ' Same rule for INCard prepaid stock links.
            Using sqlCleanupCmd4 As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandTimeout = 600, .CommandText = "DELETE AcInCardPrepaidStockAs FROM AcInCardPrepaidStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"}
                Dim errorListCleanUpINCardPrepaid As New SmartAccErrMsgList
                errorListCleanUpINCardPrepaid = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCleanupCmd4).Result
                If errorListCleanUpINCardPrepaid.Count > 0 Then eRscMaster.Add(errorListCleanUpINCardPrepaid.Text)
            End Using

            'Clean up Mifare Stock
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up Mifare Stock..."))
            Application.DoEvents()
            ' Same rule for MIFARE stock links.
            Using sqlCleanupCmd5 As New SqlClient.SqlCommand With {.CommandType = CommandType.Text, .CommandTimeout = 600, .CommandText = "DELETE AcMIFAREStockAs FROM AcMIFAREStockAs a WHERE NOT EXISTS (SELECT 1 FROM AcStkAll x WHERE x.Code = a.AcStockID And x.UOM = a.AcStockUOMID)"}
                Dim errorListCleanUpMifare As New SmartAccErrMsgList
                errorListCleanUpMifare = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCleanupCmd5).Result
                If errorListCleanUpMifare.Count > 0 Then eRscMaster.Add(errorListCleanUpMifare.Text)
            End Using
        End If

        'Get StockRemarkTemplate.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock remark template..."))
        Application.DoEvents()
        ' Server-side rows linking active template masters to stocks flagged active at POS for
        ' this location; this set defines which links the local table should end up holding.
        Dim cmdT As New SmartCommand("Select tem.* From AcStockRemarkTemplateAs tem " & _
                                     "Join AcStockRemarkTemplateM a On a.AcStockRemarkTemplateMID=tem.AcStockRemarkTemplateMID " & _
                                     "Where a.IsActive='Y' And Exists (Select 1 From AcStockLocation stk Where stk.AcCompanyID=tem.AcCompanyID " & _
                                     "And stk.AcStockID=tem.AcStockID And stk.AcStockUOMID=tem.AcStockUOMID And stk.StockIsActiveAtPOS='Y' And stk.AcLocationID=@AcLocationID#s)")
        cmdT.SetParameter("AcLocationID", sDynaModAcLocationIDPOS)
        Dim dtDynaModRemark As DataTable = cmdT.ExecuteDataTable(eRscMaster)

        ' The whole remark-template section runs only when no error has been recorded so far.
        If eRscMaster.Count = 0 Then
            ' With no links returned, the else branch clears every local link but leaves masters
            ' and details.
            If dtDynaModRemark.Rows.Count > 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock remark template..."))
                Application.DoEvents()

                '-> template master
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' Three steps, reached after fetching masters, after applying masters and after
                ' applying details; the bar is then reset for the links.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 3)
                ' All masters, active and inactive; the two Select filters below split them by
                ' IsActive.
                Dim cmdM As New SmartCommand("Select * From AcStockRemarkTemplateM")
                Dim dtDynaModRemarkM As DataTable = cmdM.ExecuteDataTable(eRscMaster)
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' Details only for active masters.
                Dim cmdD As New SmartCommand("Select b.* From AcStockRemarkTemplateD b " & _
                                             "Join AcStockRemarkTemplateM a On a.AcStockRemarkTemplateMID=b.AcStockRemarkTemplateMID " & _
                                             "Where a.IsActive='Y'")
                Dim dtDynaModRemarkD As DataTable = cmdD.ExecuteDataTable(eRscMaster)

                'Change to full delete since most of the syncing happen after so fresh download all is executed.
                If eRscMaster.Count = 0 And IsFreshDownloadAll = True Then
                    ' In download-all mode, with no error so far, all three local template tables
                    ' are wiped, children first, and the NOT EXISTS inserts below repopulate them.
                    ' In update mode existing rows stay and only missing ones are added.
                    Dim DelCmd As New SmartSQLClientCommand( _
                    "Delete AcStockRemarkTemplateAs; " & _
                    "Delete AcStockRemarkTemplateD; " & _
                    "Delete AcStockRemarkTemplateM")
                    DelCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                End If

                ' Inserts active masters absent locally; masters already present are left as they
                ' are.
                Dim drsRemarkM As DataRow() = dtDynaModRemarkM.Select("IsActive='Y'")
                For Each drRemarkM As DataRow In drsRemarkM
                    Dim CmdRMC As New SmartSQLClientCommand( _
                    "Insert Into AcStockRemarkTemplateM(AcStockRemarkTemplateMID,AcStockRemarkTemplateMDesc,CreateBy,CreateDate,EditBy,EditDate,Stamp) " & _
                    "Select @AcStockRemarkTemplateMID#s,@AcStockRemarkTemplateMDesc#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s " & _
                    "Where Not Exists (Select 1 From AcStockRemarkTemplateM Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s)")
                    CmdRMC.SetParameter("AcStockRemarkTemplateMID", drRemarkM("AcStockRemarkTemplateMID").ToString)
                    CmdRMC.SetParameter("AcStockRemarkTemplateMDesc", drRemarkM("AcStockRemarkTemplateMDesc").ToString)
                    CmdRMC.SetParameter("CreateBy", drRemarkM("CreateBy").ToString)
                    CmdRMC.SetParameter("CreateDate", drRemarkM("CreateDate").ToString)
                    CmdRMC.SetParameter("EditBy", drRemarkM("EditBy").ToString)
                    CmdRMC.SetParameter("EditDate", drRemarkM("EditDate").ToString)
                    CmdRMC.SetParameter("Stamp", drRemarkM("Stamp").ToString)
                    CmdRMC.ExecuteNonQueryCommandAsync(eRscMaster)
                Next
                ' Inactive masters are removed locally together with their links and details,
                ' children before the master.
                Dim drsRemarkM_InActive As DataRow() = dtDynaModRemarkM.Select("IsActive='N'")
                For Each drRemarkM_InActive As DataRow In drsRemarkM_InActive
                    Dim CmdRMC As New SmartSQLClientCommand( _
                    "Delete AcStockRemarkTemplateAs Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s ; " &
                    "Delete AcStockRemarkTemplateD Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s ;" &
                    "Delete AcStockRemarkTemplateM Where AcStockRemarkTemplateMID=@AcStockRemarkTemplateMID#s")
                    CmdRMC.SetParameter("AcStockRemarkTemplateMID", drRemarkM_InActive("AcStockRemarkTemplateMID").ToString)
                    CmdRMC.ExecuteNonQueryCommandAsync(eRscMaster)
                Next
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                '-> templage detail
                For Each dtREmarkD As DataRow In dtDynaModRemarkD.Rows
                    ' Details are inserted only when their AcStockRemarkTemplateDID is absent
                    ' locally; existing details are left unchanged.
                    Dim CmdRD As New SmartSQLClientCommand( _
                    "Insert Into AcStockRemarkTemplateD(AcStockRemarkTemplateDID,AcStockRemarkTemplateMID,DisplaySeq,ParamLabelText,ParamType,IsRequire,CreateBy,CreateDate,EditBy,EditDate,Stamp) " & _
                    "Select @AcStockRemarkTemplateDID#s,@AcStockRemarkTemplateMID#s,@DisplaySeq#s,@ParamLabelText#s,@ParamType#s,@IsRequire#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s " & _
                    "Where Not Exists (Select 1 From AcStockRemarkTemplateD Where AcStockRemarkTemplateDID=@AcStockRemarkTemplateDID#s)")

                    CmdRD.SetParameter("AcStockRemarkTemplateDID", dtREmarkD("AcStockRemarkTemplateDID").ToString)
                    CmdRD.SetParameter("AcStockRemarkTemplateMID", dtREmarkD("AcStockRemarkTemplateMID").ToString)
                    CmdRD.SetParameter("DisplaySeq", dtREmarkD("DisplaySeq").ToString)
                    CmdRD.SetParameter("ParamLabelText", dtREmarkD("ParamLabelText").ToString)
                    CmdRD.SetParameter("ParamType", dtREmarkD("ParamType").ToString)
                    CmdRD.SetParameter("IsRequire", dtREmarkD("IsRequire").ToString)
                    CmdRD.SetParameter("CreateBy", dtREmarkD("CreateBy").ToString)
                    CmdRD.SetParameter("CreateDate", dtREmarkD("CreateDate").ToString)
                    CmdRD.SetParameter("EditBy", dtREmarkD("EditBy").ToString)
                    CmdRD.SetParameter("EditDate", dtREmarkD("EditDate").ToString)
                    CmdRD.SetParameter("Stamp", dtREmarkD("Stamp").ToString)
                    CmdRD.ExecuteNonQueryCommandAsync(eRscMaster)

                Next
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                '-> create delete cursor
                Dim cmdL As New SmartSQLClientCommand("Select AcStockRemarkTemplateAsID From AcStockRemarkTemplateAs")
                ' Local link IDs taken before reconciliation; this call passes no error list.
                Dim dtRemarkTemplateAsID As DataTable = cmdL.ExecuteDataTable()

                For Each drTemplateAsID As DataRow In dtRemarkTemplateAsID.Rows
                    ' Any local link whose ID is absent from the server set is deleted: local IDs
                    ' A, B and C against server rows A and C delete only B.
                    Dim drsAsID As DataRow() = dtDynaModRemark.Select("AcStockRemarkTemplateAsID='" & drTemplateAsID("AcStockRemarkTemplateAsID").ToString & "'")
                    If drsAsID.Length = 0 Then
                        Dim CmdDA As New SmartSQLClientCommand( _
                        "Delete AcStockRemarkTemplateAs Where AcStockRemarkTemplateAsID=@AcStockRemarkTemplateAsID#s")
                        CmdDA.SetParameter("AcStockRemarkTemplateAsID", drTemplateAsID("AcStockRemarkTemplateAsID").ToString)
                        CmdDA.ExecuteNonQueryCommandAsync(eRscMaster)
                    End If
                Next

                'Cater update logic.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The bar now counts server link rows.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtDynaModRemark.Rows.Count)
                For Each drkRemark As DataRow In dtDynaModRemark.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' Adds each server link absent locally; links already present are left as they
                    ' are.
                    Dim CmdRA As New SmartSQLClientCommand( _
                    "Insert Into AcStockRemarkTemplateAs (AcStockRemarkTemplateAsID,AcStockRemarkTemplateMID,AcCompanyID,AcStockID,AcStockUOMID,CreateBy,CreateDate,EditBy,EditDate,Stamp) " & _
                    "Select @AcStockRemarkTemplateAsID#s,@AcStockRemarkTemplateMID#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s " & _
                    "Where Not Exists (Select 1 From AcStockRemarkTemplateAs Where AcStockRemarkTemplateAsID=@AcStockRemarkTemplateAsID#s)")
                    CmdRA.SetParameter("AcStockRemarkTemplateAsID", drkRemark("AcStockRemarkTemplateAsID").ToString)
                    CmdRA.SetParameter("AcStockRemarkTemplateMID", drkRemark("AcStockRemarkTemplateMID").ToString)
                    CmdRA.SetParameter("AcCompanyID", drkRemark("AcCompanyID").ToString)
                    CmdRA.SetParameter("AcStockID", drkRemark("AcStockID").ToString)
                    CmdRA.SetParameter("AcStockUOMID", drkRemark("AcStockUOMID").ToString)
                    CmdRA.SetParameter("CreateBy", drkRemark("CreateBy").ToString)
                    CmdRA.SetParameter("CreateDate", drkRemark("CreateDate").ToString)
                    CmdRA.SetParameter("EditBy", drkRemark("EditBy").ToString)
                    CmdRA.SetParameter("EditDate", drkRemark("EditDate").ToString)
                    CmdRA.SetParameter("Stamp", drkRemark("Stamp").ToString)
                    CmdRA.ExecuteNonQueryCommandAsync(eRscMaster)
                Next
            Else
                ' No links came back for this location, so every local link row is removed.
                Dim DelCmd As New SmartSQLClientCommand("Delete AcStockRemarkTemplateAs")
                DelCmd.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
        End If

        'Get barcode
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock multi barcode..."))
        Application.DoEvents()
        ' The checkpoint procedure reports whether the multi-barcode task is enabled for this
        ' location, socket and sync ID.
        Dim cmdCP As New SmartCommand("EXEC pfSyncAcClientSocketSyncCheckPointSelect @AcLocationID#s, @AcClientSocketID#s, @AcClientSocketSyncID#s, @CheckPointTaskID#s")
        With cmdCP
            .SetParameter("AcLocationID", sDynaModAcLocationIDPOS)
            .SetParameter("AcClientSocketID", AcClientSocketID)
            .SetParameter("AcClientSocketSyncID", AcClientSocketSyncID)
            .SetParameter("CheckPointTaskID", "StockMultiBarcode")
        End With

        'sync database
        Dim dtCP As DataTable = cmdCP.ExecuteDataTable(eRscMaster)

        Dim CheckPoint As Boolean = False

        If eRscMaster.Count = 0 Then
            ' Reads IsSyncEnabled from the first returned row; only "Y" enables the barcode
            ' download, and any other value or an earlier error leaves CheckPoint False.
            CheckPoint = dtCP.Rows(0)("IsSyncEnabled").ToString.Equals("Y")
        End If

        ' Always asks for the full barcode set with "N", whatever the sync mode.
        Dim cmdSB As New SmartCommand("Exec pfSyncAcStockBarcodeSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        cmdSB.SetParameter("AcLocationID", sDynaModAcLocationIDPOS)
        cmdSB.SetParameter("AcClientSocketID", AcClientSocketID)
        cmdSB.SetParameter("IsUpdateOnly", "N")

        ' Skipped entirely if any error has been recorded so far.
        If eRscMaster.Count = 0 Then
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Stock Barcode Download", "", "")

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock multi barcode..."))
            Application.DoEvents()

            If CheckPoint = True Then

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' Six steps, matching the six increments in the block below.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' New ID per barcode run; the Finally deletes the local and server files by
                    ' it.
                    FTargetDownloadFileID = String.Format("{0}-StockBarcode-{1}", AcClientSocketID, Guid.NewGuid.ToString)

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get multi barcode file..."))
                    Application.DoEvents()
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(cmdSB.GenerateScript(cmdSB.SQL, False), FTargetDownloadFileID,
                                                                                   SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName) _
                                                                                   .Replace("MSSQL.NET?Server=", "Data Source=") _
                                                                                   .Replace("Database=", "Initial Catalog=") _
                                                                                   .Replace("UserID=", "User ID="))

                    If Not IO.Directory.Exists(FTargetDownloadDirectory) Then
                        IO.Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Download multi barcode file..."))
                    Application.DoEvents()
                    Dim FRemObjectsBinary As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(String.Format("{0}.zip", FTargetDownloadFileID))
                    If FRemObjectsBinary IsNot Nothing Then
                        Using FFileStream As New IO.FileStream(String.Format("{0}{1}.zip", FTargetDownloadDirectory, FTargetDownloadFileID), IO.FileMode.Create, IO.FileAccess.Write)
                            FRemObjectsBinary.SaveToStream(FFileStream)
                            FFileStream.Flush()
                            FFileStream.Close()
                        End Using
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Create multi barcode table..."))
                    Application.DoEvents()
                    ' The local staging table is recreated before the bulk copy.
                    SmartSQLClient.Instance.DropAndCreateTableAcStkMultiBarcode()

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Unzip multi barcode file..."))
                    Application.DoEvents()
                    Using myZip As New ComponentSoft.Compression.Zip(String.Format("{0}{1}.zip", FTargetDownloadDirectory, FTargetDownloadFileID))
                        Dim topt As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Preserve, True)
                        myZip.ExtractAll(FTargetDownloadDirectory, topt)
                        myZip.Close()
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Load unzipped multi barcode file..."))
                    Application.DoEvents()
                    Using ds As New DataSet
                        ds.ReadXml(String.Format("{0}{1}.xml", FTargetDownloadDirectory, FTargetDownloadFileID))
                        ' With zero rows the bulk copy is skipped and staging stays empty; the
                        ' apply batch still truncates AcStkMultiBarcode and inserts nothing, so
                        ' the local barcode table ends empty.
                        If ds.Tables(0).Rows.Count > 0 Then

                            Try
                                Using sqlCon As New Data.SqlClient.SqlConnection(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                                    sqlCon.Open()

                                    Using sqlBulkCpy As New Data.SqlClient.SqlBulkCopy(sqlCon)
                                        sqlBulkCpy.BulkCopyTimeout = 1800 '30 minutes' timeout.
                                        sqlBulkCpy.DestinationTableName = "iCenterAcStkMultiBarcode"

                                        ' need to explicit define mapping columns if any of source columns and dest columns count are not the same.
                                        sqlBulkCpy.WriteToServer(ds.Tables(0))

                                    End Using
                                End Using
                            Catch ex As Exception
                                ' Only the message is kept here, while the stock load keeps the
                                ' whole exception text.
                                eRscMaster.Add(ex.Message)
                            End Try
                        End If
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply multi barcode data..."))
                    Application.DoEvents()

                    ' Truncate and reload run in one transaction with XACT_ABORT ON, so any
                    ' runtime error rolls the whole batch back and the previous barcodes remain.
                    Dim sb As New System.Text.StringBuilder
                    sb.AppendLine("SET XACT_ABORT ON")
                    sb.AppendLine("BEGIN TRAN")
                    sb.AppendLine("TRUNCATE TABLE AcStkMultiBarcode")
                    sb.AppendLine("INSERT INTO AcStkMultiBarcode (StockID,Uom,Barcode)")
                    sb.AppendLine("SELECT StockID,Uom,Barcode FROM iCenterAcStkMultiBarcode")
                    sb.AppendLine("COMMIT")

                    Dim cmdApply As New SmartSQLClientCommand(sb.ToString)
                    Dim errList As New SmartAccErrMsgList
                    ' The apply is skipped when any error exists, including ones from earlier
                    ' stages.
                    If eRscMaster.Count = 0 Then
                        cmdApply.ExecuteNonQueryCommandAsync(errList)
                    End If
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    If errList.Count > 0 Then eRscMaster.Add(errList.Text)

                Catch ex As Exception
                    eRscMaster.Add(ex.ToString())
                Finally
                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up local barcode file..."))
                    Application.DoEvents()

                    ' Clean-up mirrors the stock stage and runs whether or not this stage failed.
                    If IO.File.Exists(String.Format("{0}{1}.zip", FTargetDownloadDirectory, FTargetDownloadFileID)) Then
                        IO.File.Delete(String.Format("{0}{1}.zip", FTargetDownloadDirectory, FTargetDownloadFileID))
                    End If
                    If IO.File.Exists(String.Format("{0}{1}.xml", FTargetDownloadDirectory, FTargetDownloadFileID)) Then
                        IO.File.Delete(String.Format("{0}{1}.xml", FTargetDownloadDirectory, FTargetDownloadFileID))
                    End If

                    InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up server barcode file..."))
                    Application.DoEvents()
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(String.Format("{0}.zip", FTargetDownloadFileID))

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get serial number stock..."))
        Application.DoEvents()
        Dim errListSerialNumberCode As New SmartAccErrMsgList
        ' Serial numbers are downloaded only if at least one local stock row has
        ' StockIsSerialNumber = 'Y'; NOLOCK reads without waiting on locks, and Top 1 stops at the
        ' first match.
        Dim cmdSerialNumberCode As New SmartSQLClientCommand("Select Top 1 Code From AcStkAll (NOLOCK) Where StockIsSerialNumber ='Y'")
        Dim SerialNumberCode As DataTable = cmdSerialNumberCode.ExecuteDataTable(errListSerialNumberCode)

        ' If the check itself failed, or no row qualifies, the whole serial stage is skipped.
        If errListSerialNumberCode.Count = 0 AndAlso SerialNumberCode.Rows.Count > 0 Then
            Dim cmdSS As New SmartCommand("Exec pfSyncAcStockSerialNumberSelect @AcLocationID#s")
            cmdSS.SetParameter("AcLocationID", sDynaModAcLocationIDPOS)

            SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Serial Number Download", "", "")

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)

            Try
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' New ID for this stage; the Finally removes files by it.
                FTargetDownloadFileID = String.Format("{0}-SerialNumber-{1}", AcClientSocketID, Guid.NewGuid.ToString)
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(cmdSS.GenerateScript(False), FTargetDownloadFileID,
                                                                               SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName) _
                                                                               .Replace("MSSQL.NET?Server=", "Data Source=") _
                                                                               .Replace("Database=", "Initial Catalog=") _
                                                                               .Replace("UserID=", "User ID="))

                If Not IO.Directory.Exists(FTargetDownloadDirectory) Then
                    IO.Directory.CreateDirectory(FTargetDownloadDirectory)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim FRemObjectsBinary As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID + ".zip")
                If FRemObjectsBinary IsNot Nothing Then
                    Using FFileStream As New IO.FileStream(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip", IO.FileMode.Create, IO.FileAccess.Write)
                        FRemObjectsBinary.SaveToStream(FFileStream)
                        FFileStream.Flush()
                        FFileStream.Close()
                    End Using
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Staging is truncated before the unzip; its errors go into the serial list, which
                ' gates the apply step below.
                Dim cmdSPE As New SmartSQLClientCommand("Truncate Table DynaModAcStockSerialBalanceLocation")
                cmdSPE.ExecuteNonQueryCommandAsync(errListSerialNumberCode)

                Using myZip As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip")
                    Dim topt As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Preserve, True)
                    myZip.ExtractAll(FTargetDownloadDirectory, topt)
                    myZip.Close()
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using ds As New DataSet
                    ds.ReadXml(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")
                    ' No rows means no bulk copy; the apply procedure still runs against the empty
                    ' staging table when no error was recorded.
                    If ds.Tables(0).Rows.Count > 0 Then


                        Try
                            Using sqlCon As New Data.SqlClient.SqlConnection(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                                sqlCon.Open()

                                Using sqlBulkCpy As New Data.SqlClient.SqlBulkCopy(sqlCon)
                                    sqlBulkCpy.BulkCopyTimeout = 1800 '30 minutes' timeout.
                                    sqlBulkCpy.DestinationTableName = "DynaModAcStockSerialBalanceLocation"

                                    ' need to explicit define mapping columns if any of source columns and dest columns count are not the same.
                                    sqlBulkCpy.WriteToServer(ds.Tables(0))

                                End Using
                            End Using
                        Catch ex As Exception
                            errListSerialNumberCode.Add(ex.Message)
                        End Try
                    End If
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                'Apply serial number data.
                Dim cmdApply As New SmartSQLClientCommand("Exec pfSyncAcStockSerialBalanceLocationForDownloadAll")
                ' The gate uses only this stage's list, so errors from earlier stages do not stop
                ' the serial apply.
                If errListSerialNumberCode.Count = 0 Then
                    cmdApply.ExecuteNonQueryCommandAsync(errListSerialNumberCode)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Collected serial errors are merged into eRscMaster as one text.
                If errListSerialNumberCode.Count > 0 Then eRscMaster.Add(errListSerialNumberCode.Text)

            Catch ex As Exception
                eRscMaster.Add(ex.ToString())
            Finally
                ' Runs on success and failure, removing local files only if present and the server
                ' file by name.
                If IO.File.Exists(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip") Then
                    IO.File.Delete(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip")
                End If
                If IO.File.Exists(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml") Then
                    IO.File.Delete(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")
                End If
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID + ".zip")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End Try
        End If

        'Price book.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock price book..."))
        Application.DoEvents()
        Dim errListULMI As New SmartAccErrMsgList
        Dim errListHLMI As New SmartAccErrMsgList
        ' Full list of price book masters ("N") in both sync modes.
        Dim cmdSMS As New SmartCommand("Exec pfSyncAcStockPriceBookMSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        cmdSMS.SetParameter("AcLocationID", sDynaModAcLocationIDPOS)
        cmdSMS.SetParameter("AcClientSocketID", AcClientSocketID)
        cmdSMS.SetParameter("IsUpdateOnly", "N")

        ' Two lists: errListULMI holds this read's errors and gates the whole price-book section,
        ' while errListHLMI collects local write errors.
        Dim dtStockPriceBookM As DataTable = cmdSMS.ExecuteDataTable(errListULMI)
        If errListULMI.Count = 0 Then

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock price book..."))
            Application.DoEvents()
            ' Both local price-book tables are emptied in download-all mode, and in update mode
            ' when the server returns no masters, so an empty server list clears local price
            ' books.
            If IsFreshDownloadAll = True Or dtStockPriceBookM.Rows.Count = 0 Then
                Dim cmdSPB As New SmartSQLClientCommand("Truncate Table AcStockPriceBookM; Truncate Table AcStockPriceBookD")
                cmdSPB.ExecuteNonQueryCommandAsync(errListHLMI)

            End If
            ' Rows are iterated As Object, so ObjectStockPriceBookM("...") is a late-bound
            ' default-property call, which needs Option Strict Off.
            For Each ObjectStockPriceBookM As Object In dtStockPriceBookM.Rows
                ' Upsert keyed on AcStockPriceBookMID; the description and flags are overwritten
                ' when the master already exists.
                Dim cmdPBM As New SmartSQLClientCommand( _
                    "If Not Exists(Select 1 From AcStockPriceBookM Where AcStockPRiceBookMID=@AcStockPriceBookMID#s)" & _
                    "Begin Insert Into AcStockPriceBookM (AcStockPriceBookMID,AcStockPriceBookMDesc,IsApplyToAllCustomer,IsActive,IsPriceExclusive) " & _
                    "Select @AcStockPriceBookMID#s,@AcStockPriceBookMDesc#s,@IsApplyToAllCustomer#s,@IsActive#s,@IsPriceExclusive#s End " & _
                    "Else Begin Update AcStockPriceBookM Set AcStockPriceBookMDesc=@AcStockPriceBookMDesc#s,IsApplyToAllCustomer=@IsApplyToAllCustomer#s,IsActive=@IsActive#s,IsPriceExclusive=@IsPriceExclusive#s " & _
                    "Where AcStockPriceBookMID = @AcStockPriceBookMID#s End")
                cmdPBM.SetParameter("AcStockPriceBookMID", ObjectStockPriceBookM("AcStockPriceBookMID").ToString)
                cmdPBM.SetParameter("AcStockPriceBookMDesc", ObjectStockPriceBookM("AcStockPriceBookMDesc").ToString)
                cmdPBM.SetParameter("IsApplyToAllCustomer", ObjectStockPriceBookM("IsApplyToAllCustomer").ToString)
                cmdPBM.SetParameter("IsActive", ObjectStockPriceBookM("IsActive").ToString)
                cmdPBM.SetParameter("IsPriceExclusive", ObjectStockPriceBookM("IsPriceExclusive").ToString)
                cmdPBM.ExecuteNonQueryCommandAsync(errListHLMI)
                ' Errors move to eRscMaster and the list is cleared after each row, so each
                ' failure is reported once and the next row starts clean.
                If errListHLMI.Count > 0 Then
                    eRscMaster.Add(errListHLMI.Text)
                    errListHLMI.Clear()
                End If
            Next

            'Delete inactive pricebook from AcStockPriceBookM
            If IsFreshDownloadAll = False And dtStockPriceBookM.Rows.Count > 0 Then

                ' Update mode only, and only when masters came back: local masters absent from the
                ' server list are deleted with their details. The empty-list case was already
                ' handled by the truncate above.
                Dim CmdCN As New SmartSQLClientCommand(
                        "Select AcStockPriceBookMID From AcStockPriceBookM")

                Dim dt As DataTable = CmdCN.ExecuteDataTable(errListHLMI)

                ' cmdFilter is only used to render each local ID into a DataTable.Select
                ' expression through GenerateScript; it is never executed.
                Dim cmdFilter As New SmartCommand("")
                For Each DR As DataRow In dt.Rows
                    cmdFilter.SQL = "AcStockPriceBookMID=@AcStockPriceBookMID#s"
                    cmdFilter.SetParameter("AcStockPriceBookMID", DR("AcStockPriceBookMID").ToString)

                    Dim drs As Data.DataRow() = dtStockPriceBookM.Select(cmdFilter.GenerateScript(False))
                    ' No matching server row, so the local master and its details are deleted.
                    If drs.Length = 0 Then
                        Dim cmdSD As New SmartSQLClientCommand(
                            "Delete AcStockPriceBookM Where AcStockPriceBookMID=@AcStockPriceBookMID#s ; " &
                            "Delete AcStockPriceBookD Where AcStockPriceBookMID=@AcStockPriceBookMID#s")
                        cmdSD.SetParameter("AcStockPriceBookMID", DR("AcStockPriceBookMID").ToString)
                        cmdSD.ExecuteNonQueryCommandAsync(errListHLMI)
                    End If
                Next
            End If
            ' Errors from the delete pass are merged into eRscMaster once here.
            If errListHLMI.Count > 0 Then eRscMaster.Add(errListHLMI.Text)
        Else
            ' The server read failed, so nothing local was changed in this section.
            eRscMaster.Add(errListULMI.Text)
        End If
        'End of stock price book.
        'Start download price book detail.
        If errListULMI.Count = 0 Then
            ' Details are fetched only when masters exist; with none, the truncate above already
            ' cleared AcStockPriceBookD.
            If dtStockPriceBookM.Rows.Count > 0 Then

                ' Both lists are cleared so the detail stage starts clean; its errors reach
                ' eRscMaster at the end.
                errListULMI.Clear()
                errListHLMI.Clear()
                Dim cmdSSMD As New SmartCommand("Exec pfSyncAcStockPriceBookDSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
                cmdSSMD.SetParameter("AcLocationID", sDynaModAcLocationIDPOS)
                cmdSSMD.SetParameter("AcClientSocketID", AcClientSocketID)
                cmdSSMD.SetParameter("IsUpdateOnly", "N")

                SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Price Book Download", "", "")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 6)
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' New ID for this stage; the Finally deletes by it.
                    FTargetDownloadFileID = String.Format("{0}-PriceBook-{1}", AcClientSocketID, Guid.NewGuid.ToString)
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(cmdSSMD.GenerateScript(False), FTargetDownloadFileID,
                                                                                   SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName) _
                                                                                   .Replace("MSSQL.NET?Server=", "Data Source=") _
                                                                                   .Replace("Database=", "Initial Catalog=") _
                                                                                   .Replace("UserID=", "User ID="))

                    If Not IO.Directory.Exists(FTargetDownloadDirectory) Then
                        IO.Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim FRemObjectsBinary As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID + ".zip")
                    If FRemObjectsBinary IsNot Nothing Then
                        Using FFileStream As New IO.FileStream(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip", IO.FileMode.Create, IO.FileAccess.Write)
                            FRemObjectsBinary.SaveToStream(FFileStream)
                            FFileStream.Flush()
                            FFileStream.Close()
                        End Using
                    End If
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The staging table is recreated before the unzip and bulk copy.
                    SmartSQLClient.Instance.DropAndCreateTableDynaModAcStockPriceBookD()

                    Using myZip As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip")
                        Dim topt As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Preserve, True)
                        myZip.ExtractAll(FTargetDownloadDirectory, topt)
                        myZip.Close()
                    End Using
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Using ds As New DataSet
                        ds.ReadXml(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")
                        ' With zero rows the bulk copy is skipped, and the apply below then leaves
                        ' AcStockPriceBookD empty.
                        If ds.Tables(0).Rows.Count > 0 Then

                            Try
                                Using sqlCon As New Data.SqlClient.SqlConnection(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                                    sqlCon.Open()

                                    Using sqlBulkCpy As New Data.SqlClient.SqlBulkCopy(sqlCon)
                                        sqlBulkCpy.BulkCopyTimeout = 1800 '30 minutes' timeout.
                                        sqlBulkCpy.DestinationTableName = "DynaModAcStockPriceBookD"

                                        ' need to explicit define mapping columns if any of source columns and dest columns count are not the same.
                                        sqlBulkCpy.WriteToServer(ds.Tables(0))

                                    End Using
                                End Using
                            Catch ex As Exception
                                ' Only the message is kept; a non-empty list blocks the apply
                                ' batch below.
                                errListHLMI.Add(ex.Message)
                            End Try
                        End If
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Full replacement of AcStockPriceBookD inside one transaction with XACT_ABORT
                    ' ON, so details mirror the staged set and a failure rolls back to the
                    ' previous contents.
                    Dim sb As New Text.StringBuilder
                    sb.AppendLine("SET XACT_ABORT ON")
                    sb.AppendLine("BEGIN TRAN")
                    sb.AppendLine("TRUNCATE TABLE AcStockPriceBookD")
                    sb.AppendLine("INSERT INTO AcStockPriceBookD (AcStockPriceBookDID,AcStockPriceBookMID,AcCompanyID,AcStockID,AcStockUOMID,PriceBookPrice,PriceBookIsTaxInclusive)")
                    sb.AppendLine("SELECT AcStockPriceBookDID,AcStockPriceBookMID,AcCompanyID,AcStockID,AcStockUOMID,PriceBookPrice,PriceBookIsTaxInclusive FROM DynaModAcStockPriceBookD")
                    sb.AppendLine("COMMIT")
                    Dim cmd11 As New SmartSQLClientCommand(sb.ToString)
                    ' The apply runs only when the bulk load recorded no error.
                    If errListHLMI.Count = 0 Then
                        cmd11.ExecuteNonQueryCommandAsync(errListHLMI)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    If errListHLMI.Count > 0 Then eRscMaster.Add(errListHLMI.Text)

                Catch ex As Exception
                    eRscMaster.Add(ex.ToString())
                Finally
                    If IO.File.Exists(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip") Then
                        IO.File.Delete(FTargetDownloadDirectory + FTargetDownloadFileID + ".zip")
                    End If
                    If IO.File.Exists(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml") Then
                        IO.File.Delete(FTargetDownloadDirectory + FTargetDownloadFileID + ".xml")
                    End If
                    ' Server file removed by name on every path, after the local files.
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID + ".zip")
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If
        'End of stock price book detail.

        'Get Low Stock Alert Qty Settings
        If SmartUpdaterInfo.Instance.POSVersion >= "2021.2 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.2 Build 0000 Hotfix 0009" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get qty alert level settings..."))
            Application.DoEvents()
            Dim errList As New SmartAccErrMsgList
            Dim errListHCL As New SmartAccErrMsgList
            ' Company-level alert settings for the company returned by GetPOSCounterCompanyUpload.
            Dim cmd As New SmartCommand("SELECT IsEnableQuantityAlertLevelOnSellForPOS, QuantityAlertLevelOnSellMethodForPOS From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            cmd.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload())
            Dim dtQtyAlertLevelSetting As DataTable = cmd.ExecuteDataTable(errList)

            If errList.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply qty alert level settings..."))
                Application.DoEvents()

                For Each drC As DataRow In dtQtyAlertLevelSetting.Rows
                    ' The UPDATE has no WHERE clause, so every SysSetting row receives the values;
                    ' if several company rows came back, the last one processed wins.
                    Dim cmdAQLS As New SmartSQLClientCommand(
                        "UPDATE SysSetting SET " &
                        "IsEnableQuantityAlertLevelOnSellForPOS = @IsEnableQuantityAlertLevelOnSellForPOS#s, " &
                        "QuantityAlertLevelOnSellMethodForPOS = @QuantityAlertLevelOnSellMethodForPOS#s")
                    cmdAQLS.SetParameter("IsEnableQuantityAlertLevelOnSellForPOS", drC("IsEnableQuantityAlertLevelOnSellForPOS").ToString)
                    cmdAQLS.SetParameter("QuantityAlertLevelOnSellMethodForPOS", drC("QuantityAlertLevelOnSellMethodForPOS").ToString)
                    cmdAQLS.ExecuteNonQueryCommandAsync(errListHCL)
                    If errListHCL.Count > 0 Then eRscMaster.Add(errListHCL.Text)
                Next
            Else
                eRscMaster.Add(errList.Text)
            End If
        End If

        '************** Only apply to above POS Version 2023.2, DynaMod Version 2021.3 ****************
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0162" Then
            'Get StockPoisonCCategory.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock poison c category..."))
            Application.DoEvents()
            ' Every category row is read, not only changed ones, under the same gate that adds the
            ' poison parameters to the stock upsert.
            Dim cmd As New SmartCommand("Select * From AcStockPoisonCCategory ")
            Dim dt As DataTable = cmd.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock poison c category..."))
            Application.DoEvents()
            For Each dr As DataRow In dt.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Upsert keyed on AcStockPoisonCCategoryID into the local AcStkPoisonCCategory
                ' table, overwriting all columns when the row exists.
                Dim sqlAddUpdate As New SmartSQLClientCommand(
                                    "If Not Exists (Select 1 From AcStkPoisonCCategory Where AcStockPoisonCCategoryID = @AcStockPoisonCCategoryID#s) " & _
                                    "Begin " & _
                                    "Insert Into AcStkPoisonCCategory(" & _
                                    "    AcStockPoisonCCategoryID, AcStockPoisonCCategoryDesc, " & _
                                    "IsEnableReminderForPOS, " & _
                                    "    IsActive, " & _
                                    "CreateBy, CreateDate, " & _
                                    "EditBy, EditDate, " & _
                                    "Stamp" & _
                                    ")" & _
                                    "Select @AcStockPoisonCCategoryID#s, @AcStockPoisonCCategoryDesc#s, " & _
                                    "@IsEnableReminderForPOS#s, " & _
                                    "    @IsActive#s, " & _
                                    "@CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#s" & _
                                    "End " & _
                                    "Else " & _
                                    "Begin " & _
                                    "Update AcStkPoisonCCategory Set " & _
                                    "AcStockPoisonCCategoryDesc=@AcStockPoisonCCategoryDesc#s, " & _
                                    "IsEnableReminderForPOS=@IsEnableReminderForPOS#s, " & _
                                    "    IsActive = @IsActive#s, " & _
                                    "CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t, " & _
                                    "Stamp =@Stamp#s " & _
                                    "Where AcStockPoisonCCategoryID=@AcStockPoisonCCategoryID#s " & _
                                    "End")

                sqlAddUpdate.SetParameter("AcStockPoisonCCategoryID", dr("AcStockPoisonCCategoryID").ToString)
                sqlAddUpdate.SetParameter("AcStockPoisonCCategoryDesc", dr("AcStockPoisonCCategoryDesc").ToString)
                sqlAddUpdate.SetParameter("IsEnableReminderForPOS", dr("IsEnableReminderForPOS").ToString)
                sqlAddUpdate.SetParameter("IsActive", dr("IsActive").ToString)
                sqlAddUpdate.SetParameter("CreateBy", dr("CreateBy").ToString)
                sqlAddUpdate.SetParameter("CreateDate", dr("CreateDate").ToString)
                sqlAddUpdate.SetParameter("EditBy", dr("EditBy").ToString)
                sqlAddUpdate.SetParameter("EditDate", dr("EditDate").ToString)
                sqlAddUpdate.SetParameter("Stamp", dr("Stamp").ToString)

                sqlAddUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
            Next
        End If

        '************** Only apply to above POS Version 2024.3 Build 0016, DynaMod Version 2024.3 Build 0007 ****************
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0016" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.3 Build 0007" Then
            'All table
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock poison prescription..."))
            Application.DoEvents()
            ' The full prescription table is read on every run under this gate.
            Dim cmd As New SmartCommand("Select * From AcStockPoisonPrescription ")
            Dim dt As DataTable = cmd.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock poison prescription.."))
            Application.DoEvents()
            For Each dr As DataRow In dt.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Upsert keyed on ArticleCode; an existing row has every other column overwritten.
                Dim sqlAddUpdate As New SmartSQLClientCommand(
                                    "If Not Exists (Select 1 From AcStkPoisonPrescription Where ArticleCode = @ArticleCode#s) " & _
                                    "Begin " & _
                                    "Insert Into AcStkPoisonPrescription(" & _
                                    "[ArticleCode]," & _
                                    "[PoisonCategory], [Dosage], [DosageForm], [Route], [IntakeInstruction]        , " & _
                                    "[IntakeMethod], [SpecialInstruction], [Frequency]        , " & _
                                    "[CreateBy], [CreateDate], [EditBy], [EditDate]" & _
                                    ")" & _
                                    "Select @ArticleCode#s," & _
                                    "@PoisonCategory#s,@Dosage#s,@DosageForm#s,@Route#s,@IntakeInstruction#s," & _
                                    "@IntakeMethod#s,@SpecialInstruction#s,@Frequency#s, " & _
                                    "@CreateBy#s,@CreateDate#d,@EditBy#s,@EditDate#d" & _
                                    "End " & _
                                    "Else " & _
                                    "Begin " & _
                                    "Update AcStkPoisonPrescription Set " & _
                                    vbTab & "PoisonCategory = @PoisonCategory#s, Dosage = @Dosage#s, DosageForm = @DosageForm#s, Route = @Route#s, " & _
                                    vbTab & "IntakeInstruction = @IntakeInstruction#s, IntakeMethod = @IntakeMethod#s, " & _
                                    " " & vbTab & "SpecialInstruction = @SpecialInstruction#s, Frequency = @Frequency#s, " & _
                                    " " & vbTab & "CreateBy = @CreateBy#s, CreateDate = @CreateDate#d, EditBy = @EditBy#s, EditDate = @EditDate#d " & _
                                    " WHERE  ArticleCode = @ArticleCode#s END ")
                sqlAddUpdate.SetParameter("ArticleCode", dr("ArticleCode").ToString)
                sqlAddUpdate.SetParameter("PoisonCategory", dr("PoisonCategory").ToString)
                ' A NULL Dosage is sent as 0; IIf evaluates both branches, and neither branch has
                ' side effects here.
                sqlAddUpdate.SetParameter("Dosage", IIf(IsDBNull(dr("Dosage")), 0, dr("Dosage")))
                sqlAddUpdate.SetParameter("DosageForm", dr("DosageForm").ToString)
                sqlAddUpdate.SetParameter("Route", dr("Route").ToString)
                sqlAddUpdate.SetParameter("IntakeInstruction", dr("IntakeInstruction").ToString)
                sqlAddUpdate.SetParameter("IntakeMethod", dr("IntakeMethod").ToString)
                sqlAddUpdate.SetParameter("SpecialInstruction", dr("SpecialInstruction").ToString)
                sqlAddUpdate.SetParameter("Frequency", dr("Frequency").ToString)
                sqlAddUpdate.SetParameter("CreateBy", dr("CreateBy").ToString)
                sqlAddUpdate.SetParameter("CreateDate", dr("CreateDate").ToString)
                sqlAddUpdate.SetParameter("EditBy", dr("EditBy").ToString)
                sqlAddUpdate.SetParameter("EditDate", dr("EditDate").ToString)

                sqlAddUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
            Next
        End If

        '************** Only apply to above POS Version 2024.3 Build 0016, DynaMod Version 2024.3 Build 0007 ****************
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0016" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.3 Build 0007" Then
            ' Both local lists are emptied first because the inserts below have no NOT EXISTS
            ' guard.
            Dim ClearML As New SmartSQLClientCommand("Truncate Table AcStockPoisonPrescriptionFrequency; " &
                                                          "Truncate Table AcStockPoisonPrescriptionIndication")
            Dim errListClearML As New SmartAccErrMsgList
            ClearML.ExecuteNonQueryCommandAsync(errListClearML)
            If errListClearML.Count > 0 Then eRscMaster.Add(errListClearML.Text)

            'Frequency
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock poison prescription frequency..."))
            Application.DoEvents()

            Dim cmd As New SmartCommand("Select * From AcStockPoisonPrescriptionFrequency ")
            Dim dt As DataTable = cmd.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock poison prescription frequency.."))
            Application.DoEvents()
            For Each dr As DataRow In dt.Rows
                ' If the truncate failed, the loop exits before inserting anything, so rows are
                ' never added on top of the old contents.
                If errListClearML.Count > 0 Then Exit For
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim sqlAddUpdate As New SmartSQLClientCommand(
                                    "Insert Into AcStockPoisonPrescriptionFrequency(" & _
                                    "[FrequencyID], [DisplaySeq], [CreateDate], [EditDate]" & _
                                    ")" & _
                                    "Select @FrequencyID#s," & _
                                    "@DisplaySeq#n,@CreateDate#d,@EditDate#d")
                sqlAddUpdate.SetParameter("FrequencyID", dr("FrequencyID").ToString)
                ' DisplaySeq is passed as the raw row value, not as text.
                sqlAddUpdate.SetParameter("DisplaySeq", dr("DisplaySeq"))
                sqlAddUpdate.SetParameter("CreateDate", dr("CreateDate").ToString)
                sqlAddUpdate.SetParameter("EditDate", dr("EditDate").ToString)

                sqlAddUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
            Next

            'Indication
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get stock poison prescription indication..."))
            Application.DoEvents()

            Dim cmd2 As New SmartCommand("Select * From AcStockPoisonPrescriptionIndication ")
            Dim dt2 As DataTable = cmd2.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Apply stock poison prescription indication.."))
            Application.DoEvents()
            For Each dr2 As DataRow In dt2.Rows
                ' Same guard for indications: no inserts unless the truncate succeeded.
                If errListClearML.Count > 0 Then Exit For
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim sqlAddUpdate As New SmartSQLClientCommand(
                                    "Insert Into AcStockPoisonPrescriptionIndication(" & _
                                    "[IndicationID], [DisplaySeq], [CreateDate], [EditDate]" & _
                                    ")" & _
                                    "Select @IndicationID#s," & _
                                    "@DisplaySeq#n,@CreateDate#d,@EditDate#d")
                sqlAddUpdate.SetParameter("IndicationID", dr2("IndicationID").ToString)
                sqlAddUpdate.SetParameter("DisplaySeq", dr2("DisplaySeq"))
                sqlAddUpdate.SetParameter("CreateDate", dr2("CreateDate").ToString)
                sqlAddUpdate.SetParameter("EditDate", dr2("EditDate").ToString)

                sqlAddUpdate.ExecuteNonQueryCommandAsync(eRscMaster)
            Next
        End If

        ' Resets the label to its idle text before logging the outcome.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()
        ' Ends the log entry with either the collected error text or a plain "End", under the same
        ' batch ID used at the start.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Stock Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Stock Download", SyncProcessBatchID), "", "")
        End If
    End Sub
End Class
