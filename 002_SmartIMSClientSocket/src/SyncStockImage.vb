' Pulls stock POS images from the central server into the local SQL Server database, either as a
' full reload or as an update of images edited on or after the last recorded StockImage sync.
' SynchronizeData counts the matching server rows. When the count exceeds the configured batch
' size, it loads the barcode list into dtStockList and feeds FreshDownload or UpdateOnly one
' barcode batch at a time, marking each row it uses in its IsSync column. FreshDownload has the
' server compress each batch's result to a zip, downloads and unpacks it, and inserts the rows
' into a staging table; the live table is replaced from staging only on the final batch and only
' when no error has been recorded. UpdateOnly reads the rows directly and passes each one to a
' stored procedure. A separate chunked path (StartDownloadFile, DownloadFilePart) fetches a server
' file in 64 KB parts on thread-pool threads, which share one file stream and a shared countdown
' of outstanding chunks.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports DevExpress.XtraEditors
Imports RemObjects.SDK
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports System.Data.SqlClient
Imports System.Data
Imports RemObjects.SDK.Types
Imports SmartAccLibrary
Imports System.Threading.Thread
Imports System.Net.Sockets

Public Class SyncStockImage
    Inherits SmartSync

    ''' <summary>
    ''' Names the server-side zip and the local files. ChunkCount and StartDownloadFile look up
    ''' FTargetDownloadFileID &amp; ".zip", and FreshDownload replaces this value with a new
    ''' socket-specific name on every call, so each batch gets its own files.
    ''' </summary>
    Private FTargetDownloadFileID As String = "StockImage-" & Guid.NewGuid.ToString
    ''' <summary>
    ''' Ends with a backslash, so file names are appended directly (id &amp; ".zip").
    ''' StartDownloadFile instead builds its own path with an explicit separator.
    ''' </summary>
    Private FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\Download\"

    ''' <summary>
    ''' Target of the Invoke calls made from worker threads; ChunkCount and AddToLog also change its
    ''' pbarMaster progress bar.
    ''' </summary>
    Private FMyUI As cli90120SyncStockImage

    ''' <summary>
    ''' Shared by every instance; serializes the seek-and-write pairs on the download stream that
    ''' all chunk workers share.
    ''' </summary>
    Private Shared MyLock As New Object
    ''' <summary>
    ''' Set by ChunkCount before any chunk is queued, and lowered with Interlocked.Decrement by each
    ''' worker, whether its chunk succeeded or failed.
    ''' </summary>
    Private Shared AsyncOpsCount As Integer = 0
    ''' <summary>
    ''' Auto-reset, so one Set releases a single waiter and the event then returns to non-signalled.
    ''' </summary>
    Private Shared AsyncOpsAreDoneEvent As New AutoResetEvent(initialState:=False)

    ''' <summary>
    ''' Holds the barcodes selected by PopulateStockList plus an added IsSync column; rows whose
    ''' IsSync is still null have not yet been put into a batch.
    ''' </summary>
    Dim dtStockList As New DataTable
    Private strLocationID As String = SmartSQLClient.Instance().GetPOSCounterDownload()

#Region "Property"

    ''' <summary>
    ''' DownloadAll selects the path in SynchronizeData: True reloads every active stock image, and
    ''' False fetches only images edited since the stored StockImage sync date.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Parses a size string with an optional B, K or M suffix into bytes. With the fixed "64K", the
    ''' K suffix sets the multiplier to 1024, the suffix is stripped to leave "64", and the result
    ''' is 64 * 1024 = 65536.
    ''' </summary>
    Public ReadOnly Property ChunkSize() As Integer
        Get
            Dim iSize As String = "64K"
            If iSize.Trim.Length = 0 Then Throw New Exception("Chunk size should be specified.")

            Dim iMultiplier As Integer = 1
            If iSize.EndsWith("K") Then iMultiplier = 1024
            If iSize.EndsWith("M") Then iMultiplier = 1048576

            Dim iMultiplierIndicator As String = iSize.Substring(iSize.Length - 1)
            Select Case iMultiplierIndicator
                Case "B", "K", "M"
                    iSize = iSize.Remove(iSize.Length - 1)
                Case Else
                    ' No multiplier indicator was specified. Just let it default to bytes.
            End Select

            Return Convert.ToInt32(iSize) * iMultiplier
        End Get
    End Property

    ''' <summary>
    ''' Gives the number of ChunkSize parts needed for the target zip, or 0 if the server has no
    ''' such file. Reading it also sets the progress bar maximum and AsyncOpsCount, so it must be
    ''' read before any DownloadFilePart worker starts.
    ''' </summary>
    Public ReadOnly Property ChunkCount() As Integer
        Get
            Dim iFileInfo As TFileInfo = SelectedFile(FTargetDownloadFileID & ".zip")

            If iFileInfo Is Nothing Then Return 0

            ' Rounds up. A 150000-byte file gives 150000 \ 65536 = 2 with a remainder of 18928, so
            ' the count becomes 3.
            Dim iCount As Integer = iFileInfo.Size \ ChunkSize
            If iFileInfo.Size Mod ChunkSize <> 0 Then iCount += 1

            FMyUI.pbarMaster.Properties.Maximum = iCount

            AsyncOpsCount = iCount
            Return iCount
        End Get

    End Property

    ''' <summary>
    ''' Looks for the first server file with the given name and wraps its name, size and type in a
    ''' list item tagged with the file info. Any error from the file list call is shown in a message
    ''' box and not rethrown.
    ''' </summary>
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)

        Dim iListItem As ListViewItem
        Try
            Dim iFileInfos As TFileInfo() = SmartConnectionLib.Instance().SmartDynamicSQL.GetFileList()
            For Each iFileInfo As TFileInfo In iFileInfos
                If iFileInfo.FileName = sFileName Then
                    iListItem = New ListViewItem(New String() {iFileInfo.FileName, iFileInfo.Size.ToString(), iFileInfo.TypeName})
                    iListItem.Tag = iFileInfo
                    Exit For
                End If
            Next
        Catch iException As Exception
            MessageBox.Show("The following exception occured:" & vbLf & vbLf & iException.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Default indexed property: fetches the full server file list on every read and returns the
    ''' info of the first file with the given name. It returns Nothing both when no file matches and
    ''' when fetching the list fails (the failure shows a message box), so callers such as
    ''' StartDownloadFile treat both cases as "no file".
    ''' </summary>
    Default Public ReadOnly Property SelectedFile(ByVal sFileName As String) As TFileInfo
        Get
            Dim iListItem As ListViewItem = Nothing

            Try
                Dim iFileInfos As TFileInfo() = SmartConnectionLib.Instance().SmartDynamicSQL.GetFileList()
                For Each iFileInfo As TFileInfo In iFileInfos
                    If iFileInfo.FileName = sFileName Then
                        iListItem = New ListViewItem(New String() {iFileInfo.FileName, iFileInfo.Size.ToString(), iFileInfo.TypeName})
                        iListItem.Tag = iFileInfo
                        Exit For
                    End If
                Next

            Catch iException As Exception
                MessageBox.Show("The following exception occured:" & vbLf & vbLf & iException.Message)
            End Try

            ' The list item carries the match only in its Tag; if it is Nothing, either no file
            ' matched or an exception occurred earlier.
            If iListItem Is Nothing Then
                Return Nothing
            Else
                Return DirectCast(iListItem.Tag, TFileInfo)
            End If

        End Get
    End Property

#End Region

    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)

    ''' <summary>
    ''' Runs on the UI thread through FMyUI.Invoke. Only aIsPartJobDone has an effect: it advances
    ''' the master bar one step per chunk written, matching the maximum that ChunkCount set.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)

        If aIsPartJobDone Then
            FMyUI.pbarMaster.Position += 1
        End If

        If aIsAllJobDone Then
        End If

    End Sub

#Region "Download"

    ''' <summary>
    ''' Thread-pool worker for one chunk. It downloads part ChunkNo of the file, writes it at its
    ''' offset in the shared stream, and reports through the UI thread. Errors are only logged, so a
    ''' failed chunk still counts toward the countdown below.
    ''' </summary>
    Private Sub DownloadFilePart(ByVal aState As Object)

        Dim iThreadState As DownloadThreadState = DirectCast(aState, DownloadThreadState)
        Dim iFilePart As Binary = Nothing

        Dim iStartTime As DateTime = DateTime.Now
        Dim iValue As String = String.Format("{0}: Downloading chunk#{1} has been started...", iStartTime.ToString("HH:mm:ss:ffff"), iThreadState.ChunkNo)

        ' Control.Invoke blocks this worker until AddToLog has finished on the UI thread, which
        ' keeps every progress bar change on the thread that owns the bar.
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), iValue, False, False)

        Try
        iFilePart = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFilePart(iThreadState.FileName, iThreadState.ChunkNo, iThreadState.ChunkSize)
        ' Sized from the part the server returned, so the last, shorter chunk writes only the
        ' bytes it actually received.
        Dim iPart As Byte() = New Byte(CInt(iFilePart.Length - 1)) {}

        iFilePart.Read(iPart, iPart.Length)

        ' Chunks are numbered from 1, so chunk 3 of 65536 bytes starts at 2 * 65536 = 131072.
        ' Setting Position and writing must happen under one lock because all workers share this
        ' FileStream.
        SyncLock MyLock
            iThreadState.FileStream.Position = iThreadState.ChunkSize * (iThreadState.ChunkNo - 1)
            iThreadState.FileStream.Write(iPart, 0, iPart.Length)
        End SyncLock

        Dim iEndTime As DateTime = DateTime.Now
        Dim iDuration As TimeSpan = iEndTime - iStartTime
        iValue = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.", iEndTime.ToString("HH:mm:ss:ffff"), iThreadState.ChunkNo, CLng(iDuration.TotalMilliseconds).ToString())

        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), iValue, True, False)
        Catch ex As Exception
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), String.Format("Chunk #{0} failed: {1}", iThreadState.ChunkNo, ex.Message), False, False)
        End Try

        ' Interlocked.Decrement returns the new count. Only the worker that brings it to zero goes
        ' on to close the stream; all others return here.
        If Interlocked.Decrement(AsyncOpsCount) > 0 Then
            Return
        End If

        ' Each worker decrements only after its write or its catch, so when the count reaches zero
        ' no chunk is still writing, and the shared stream can be flushed and closed.
        AsyncOpsAreDoneEvent.Set()
        iThreadState.FileStream.Flush()
        iThreadState.FileStream.Close()

        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), "Done.", False, True)

    End Sub

    ''' <summary>
    ''' Starts a chunked download of the current target zip into the Download folder beside the
    ''' executable and returns at once. Completion is handled by the last worker, not by this
    ''' method, and nothing happens if the server has no such file.
    ''' </summary>
    Private Sub StartDownloadFile()

        Dim iFileInfo As TFileInfo = SelectedFile(FTargetDownloadFileID & ".zip")

        If iFileInfo Is Nothing Then Return
        Dim iTargetFileName As String = iFileInfo.FileName

        Dim iTargetDirectory As String = String.Format("{0}\Download", My.Application.Info.DirectoryPath)
        If Not Directory.Exists(iTargetDirectory) Then Directory.CreateDirectory(iTargetDirectory)

        ' Creating local file stream.
        Dim iFileStream As New FileStream(iTargetDirectory & "\" & iTargetFileName, FileMode.Create, FileAccess.Write)

        ' Requests a process-wide cap of 10 worker and 512 completion-port threads, which limits
        ' how many chunks download at once; the setting stays in effect for the rest of the
        ' process.
        System.Threading.ThreadPool.SetMaxThreads(10, 512)

        ' Initializing ThreadPool threads according to number of chunks.
        Dim iChunkCount As Integer = ChunkCount
        ' With no chunks, no worker would run to close the stream, so it is closed here and the
        ' loop below does nothing.
        If iChunkCount = 0 Then iFileStream.Close()
        For i As Integer = 1 To iChunkCount
            ' Reading ChunkCount above has already set AsyncOpsCount, so the countdown is in place
            ' before the first worker can decrement it. Each state carries the shared stream, the
            ' chunk size and a 1-based chunk number.
            Dim iThreadState As New DownloadThreadState(String.Empty, iTargetFileName, iTargetDirectory, iFileStream, ChunkSize, i)
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf DownloadFilePart, iThreadState)
        Next
    End Sub

#End Region


    ''' <summary>
    ''' Entry point. Runs the full or update path chosen by IsFreshDownloadAll, collects every error
    ''' in eRscMaster, and logs start and end under SyncProcessBatchID, appending any error text to
    ''' the end entry.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Stock Image Download", SyncProcessBatchID), "", "")
        Dim sb As New StringBuilder
        ' Batch sizes in rows for the two paths. A server count above the size switches to barcode
        ' batching; otherwise one request covers everything.
        Dim iLastRowVerBatchDownload As Integer = CInt(SmartClientEmbeddedDB.Instance().ImageDownloadRowPerBatch)
        Dim iLastRowVerBatchUpdate As Integer = CInt(SmartClientEmbeddedDB.Instance().ImageUpdateRowPerBatch)

        If IsFreshDownloadAll Then

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)

            Dim iCmdCount As New SmartCommand("SELECT Count(img.Stamp) As rCount " &
                                           "FROM AcStockCompany a " &
                                           "JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID " &
                                           "WHERE a.StockIsActive='Y'")
            Dim ds As DataTable = iCmdCount.ExecuteDataTable(eRscMaster)
            ' The count is read as text and converted implicitly to Integer.
            Dim iRowCount As Integer = ds.Rows(0)(0).ToString()

            SmartSQLClient.Instance().DropAndCreateTableAcStockPOSImage()

            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, iRowCount)

            ' Worked example with 2500 rows and a batch size of 1000: the first two passes each
            ' take 1000 unmarked barcodes (the counter goes 2500 to 1500 to 500), and the third
            ' pass, with 500 left, takes every remaining barcode as the final batch.
            If iRowCount > iLastRowVerBatchDownload Then
                Dim iRowCounter As Integer = iRowCount
                PopulateStockList(eRscMaster, True)
                While iRowCounter > 0
                    If iRowCounter > iLastRowVerBatchDownload Then
                        iRowCounter = iRowCounter - iLastRowVerBatchDownload
                        ' This branch runs only while the counter exceeds the batch size, so after
                        ' the subtraction it is still positive and isFinalBatch is False here. The
                        ' final batch always comes from the Else branch.
                        Dim isFinalBatch As Boolean = (iRowCounter <= 0)
                        ' Rows marked IsSync = Y in earlier passes drop out of this select, so
                        ' each pass continues where the previous one stopped.
                        Dim iStockBarcodeRows As DataRow() = dtStockList.Select("IsSync Is Null")
                        Dim iStockBarcodeCounter As Integer = 0
                        sb.Length = 0
                        sb.Append("Select b.StockBarcode,a.ImageDisplay,a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.Stamp " &
                                      "From AcStockPOSImage a Join AcStockCompany b On a.AcCompanyID=b.AcCompanyID And a.AcStockID=b.AcStockID And a.AcStockUOMID=b.AcStockUOMID " &
                                      "Where b.StockBarcode In (")
                        For Each iStockBarcodeRow As DataRow In iStockBarcodeRows
                            ' The loop exits once the counter reaches the batch size, so one pass
                            ' takes at most batch size barcodes.
                            If iStockBarcodeCounter >= iLastRowVerBatchDownload Then
                                Exit For
                            Else
                                ' A one-parameter SmartCommand turns each barcode into script text
                                ' for the IN list, followed by a comma.
                                Dim iCmd As New SmartCommand("@StockBarcode#s")
                                iCmd.SetParameter("StockBarcode", iStockBarcodeRow.Item("StockBarcode").ToString)
                                sb.Append(iCmd.GenerateScript(iCmd.SQL & ",", False))
                                ' Marking the row excludes it from the next pass's select.
                                iStockBarcodeRow.BeginEdit()
                                iStockBarcodeRow.Item("IsSync") = "Y"
                                iStockBarcodeRow.EndEdit()
                                iStockBarcodeCounter += 1
                            End If
                        Next
                        ' Closes the IN list with an empty-string item, so the comma after the
                        ' last barcode still gives valid SQL; an empty batch gives IN ('').
                        sb.Append("'')")
                        FreshDownload(pbarMaster, eRscMaster, sb.ToString, isFinalBatch)

                        ' Advances by the full batch size even if fewer rows came back. DoEvents
                        ' lets pending window messages be handled between batches.
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + iLastRowVerBatchDownload)
                        Application.DoEvents()
                    Else
                        ' Last pass: takes every barcode not yet marked, with no limit and no
                        ' marking, since the loop ends after this call.
                        Dim iStockBarcodeRows As DataRow() = dtStockList.Select("IsSync Is Null")
                        sb.Length = 0
                        sb.Append("Select b.StockBarcode,a.ImageDisplay,a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.Stamp " &
                                       "From AcStockPOSImage a Join AcStockCompany b On a.AcCompanyID=b.AcCompanyID And a.AcStockID=b.AcStockID And a.AcStockUOMID=b.AcStockUOMID " &
                                       "Where b.StockBarcode In (")
                        For Each iStockBarcodeRow As DataRow In iStockBarcodeRows
                            Dim iCmd As New SmartCommand("@StockBarcode#s")
                            iCmd.SetParameter("StockBarcode", iStockBarcodeRow.Item("StockBarcode").ToString)
                            sb.Append(iCmd.GenerateScript(iCmd.SQL, False) + ",")
                        Next
                        sb.Append("'')")
                        iRowCounter = 0
                        FreshDownload(pbarMaster, eRscMaster, sb.ToString, True)
                    End If
                End While

            ElseIf IsFreshDownloadAll And iRowCount <= iLastRowVerBatchDownload Then
                ' Small fresh download: one stored procedure call on the server, given the
                ' location, the socket ID and IsUpdateOnly = N, supplies all rows as a single
                ' final batch.
                Dim _cmds As New SmartCommand("Exec pfSyncAcStockPOSImageSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
                _cmds.SetParameter("AcLocationID", strLocationID)
                _cmds.SetParameter("AcClientSocketID", AcClientSocketID)
                _cmds.SetParameter("IsUpdateOnly", "N")
                FreshDownload(pbarMaster, eRscMaster, _cmds.GenerateScript(_cmds.SQL, False), True)
            End If
        End If

        If Not IsFreshDownloadAll Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' Counts active images whose EditDate is on or after the StockImage SyncDate stored
            ' for this client socket. PopulateStockList and the small-update query below use the
            ' same filter.
            Dim iCmdCount As New SmartCommand("SELECT Count(img.Stamp) as rCount " &
                                           "FROM AcStockCompany a " &
                                           "JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID " &
                                           "WHERE a.StockIsActive='Y' " &
                                           "AND (img.EditDate>=(SELECT TOP 1 SyncDate FROM AcClientSocketSyncAs WHERE AcClientSocketID=@AcClientSocketID#s AND AcClientSocketSyncID='StockImage'))")
            iCmdCount.SetParameter("AcClientSocketID", AcClientSocketID)
            Dim ds As DataTable = iCmdCount.ExecuteDataTable(eRscMaster)
            Dim iRowCount As Integer = ds.Rows(0)(0).ToString()
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, iRowCount)

            ' Same batching as the full path: non-final passes call UpdateOnly with False, and the
            ' last pass calls it with True.
            If iRowCount > iLastRowVerBatchUpdate Then
                PopulateStockList(eRscMaster, False)
                Dim iRowCounter As Integer = iRowCount
                While iRowCounter > 0
                    If iRowCounter > iLastRowVerBatchUpdate Then
                        iRowCounter = iRowCounter - iLastRowVerBatchUpdate
                        Dim iStockBarcodeRows As DataRow() = dtStockList.Select("IsSync Is Null")
                        Dim iStockBarcodeCounter As Integer = 0
                        sb.Length = 0
                        sb.Append("SELECT a.StockBarcode,img.ImageDisplay,img.CreateBy,img.CreateDate,img.EditBy,img.EditDate,img.Stamp " &
                            "FROM AcStockCompany a " &
                            "JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID " &
                            "WHERE a.StockIsActive='Y' " &
                            "AND a.StockBarcode In(")
                        For Each iStockBarcodeRow As DataRow In iStockBarcodeRows
                            If iStockBarcodeCounter >= iLastRowVerBatchUpdate Then
                                Exit For
                            Else
                                Dim iCmd As New SmartCommand("@StockBarcode#s")
                                iCmd.SetParameter("StockBarcode", iStockBarcodeRow.Item("StockBarcode").ToString)
                                sb.Append(iCmd.GenerateScript(iCmd.SQL, False) + ",")
                                iStockBarcodeRow.BeginEdit()
                                iStockBarcodeRow.Item("IsSync") = "Y"
                                iStockBarcodeRow.EndEdit()
                                iStockBarcodeCounter += 1
                            End If
                        Next
                        sb.Append("'')")
                        ' UpdateOnly does not check errors already recorded, so update batches
                        ' keep running after a failed one.
                        UpdateOnly(pbarMaster, eRscMaster, sb.ToString, False)
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + iLastRowVerBatchUpdate)
                        Application.DoEvents()
                    Else
                        Dim iStockBarcodeRows As DataRow() = dtStockList.Select("IsSync Is Null")
                        sb.Length = 0
                        sb.Append("SELECT a.StockBarcode,img.ImageDisplay,img.CreateBy,img.CreateDate,img.EditBy,img.EditDate,img.Stamp " &
                            "FROM AcStockCompany a " &
                            "JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID " &
                            "WHERE a.StockIsActive='Y' " &
                            "AND a.StockBarcode In(")
                        For Each iStockBarcodeRow As DataRow In iStockBarcodeRows
                            Dim iCmd As New SmartCommand("@StockBarcode#s")
                            iCmd.SetParameter("StockBarcode", iStockBarcodeRow.Item("StockBarcode").ToString)
                            sb.Append(iCmd.GenerateScript(iCmd.SQL, False) + ",")
                        Next
                        sb.Append("'')")
                        iRowCounter = 0
                        UpdateOnly(pbarMaster, eRscMaster, sb.ToString, True)
                    End If
                End While
            ElseIf iRowCount <= iLastRowVerBatchUpdate Then
                ' At or below the batch size, the date-filtered query is sent whole, with no
                ' barcode list.
                Dim _cmds As New SmartCommand("SELECT a.StockBarcode,img.ImageDisplay,img.CreateBy,img.CreateDate,img.EditBy,img.EditDate,img.Stamp " &
                                                         "FROM AcStockCompany a " &
                                                         "JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID " &
                                                         "WHERE a.StockIsActive='Y' " &
                                                         "AND (img.EditDate>=(SELECT TOP 1 SyncDate FROM AcClientSocketSyncAs WHERE AcClientSocketID=@AcClientSocketID#s AND AcClientSocketSyncID='StockImage'))")
                _cmds.SetParameter("AcClientSocketID", AcClientSocketID)
                UpdateOnly(pbarMaster, eRscMaster, _cmds.GenerateScript(_cmds.SQL, False), True)
            End If
        End If

        ' eRscMaster holds the errors from every batch, so the end entry carries all of them.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Stock Image Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Stock Image Download", SyncProcessBatchID), "", "")
        End If

    End Sub

    ''' <summary>
    ''' Fetches one batch through a server-side zip and loads it into the staging table
    ''' iCenterAcStockPOSImage. On the final batch it then replaces AcStockPOSImage from staging in
    ''' one transaction. Progress steps are shown only for the final batch.
    ''' </summary>
    Private Sub FreshDownload(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal SQLString As String, ByVal IsFinalBatch As Boolean)

        ' Does nothing once any error is recorded, so after one failed batch the later batches,
        ' and the final copy from staging, are skipped.
        If eRscMaster.Count = 0 Then
            SmartFileLogger.Instance().WriteToLog("Start (Download)", "StockImage Download", "", "")

            Dim cmd As New SmartCommand(SQLString)

            If IsFinalBatch Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            End If

            Try
                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                ' A new name per call, prefixed with the client socket ID, keeps each batch's
                ' server and local files apart. The Finally block below deletes the files under
                ' this name.
                FTargetDownloadFileID = $"{AcClientSocketID}-StockImage-{Guid.NewGuid().ToString}"
                ' The server runs the batch script and writes the result to a zip under the new
                ' ID. The login service connection string is rewritten into SqlClient keywords
                ' (Data Source, Initial Catalog, User ID) before it is passed along.
                SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(cmd.GenerateScript(cmd.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance().LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not (Directory.Exists(FTargetDownloadDirectory)) Then
                    Directory.CreateDirectory(FTargetDownloadDirectory)
                End If

                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                ' Downloads the whole zip in one call rather than through the chunked path. If
                ' nothing comes back, no local zip is written.
                Dim oBin As Binary = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                If Not (oBin Is Nothing) Then
                    Using iFileStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        oBin.SaveToStream(iFileStream)
                        iFileStream.Flush()
                        iFileStream.Close()
                    End Using
                End If

                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                Using iZip As New ComponentSoft.Compression.Zip($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.zip")
                    ' Extracts only *.xml entries into the download folder, overwriting existing
                    ' files. The XML read next is expected under the same ID as the zip.
                    Dim iTransfterOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Exclude, True)
                    iZip.ExtractAll($"{FTargetDownloadDirectory}", iTransfterOptions)
                    iZip.Close()
                End Using

                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                Using iDs As New DataSet()
                    iDs.ReadXml($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.xml")
                    Try
                        ' Tables(0) must exist. An exception anywhere in this loop records one
                        ' error and stops the remaining rows of the batch.
                        For Each iRow As DataRow In iDs.Tables(0).Rows()
                            Dim iByteImageDisplay As Byte()
                            Try
                                ' XML stores binary values as Base64 text, so the image is decoded
                                ' first. If the value cannot be read that way, it is used directly
                                ' as a byte array.
                                iByteImageDisplay = Convert.FromBase64String(CStr(iRow("ImageDisplay")))
                            Catch ex As Exception
                                iByteImageDisplay = DirectCast(iRow("ImageDisplay"), Byte())
                            End Try

                            ' One insert per row into the staging table. Calling .Result blocks
                            ' until each insert finishes, so rows are written one after another.
                            Using _cmd As New SqlCommand With {
                                .CommandType = CommandType.Text,
                                .CommandText = "Insert Into iCenterAcStockPOSImage " &
                                                "(StockBarcode,ImageDisplay,CreateBy,CreateDate,EditBy,EditDate,Stamp) " &
                                                "Select @StockBarcode,@ImageDisplay,@CreateBy,@CreateDate,@EditBy,@EditDate,@Stamp",
                                .CommandTimeout = 60}
                                _cmd.Parameters.Add("@StockBarcode", SqlDbType.NVarChar).Value = iRow("StockBarcode")
                                _cmd.Parameters.Add("@ImageDisplay", SqlDbType.VarBinary).Value = iByteImageDisplay
                                _cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = iRow("CreateBy")
                                _cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = iRow("CreateDate")
                                _cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = iRow("EditBy")
                                _cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = iRow("EditDate")
                                _cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = iRow("Stamp")

                                ' Each call's errors are added to eRscMaster.
                                Dim eRscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(_cmd).Result
                                If eRscMasterRow.Count > 0 Then eRscMaster.Add(eRscMasterRow.Text)
                            End Using
                        Next

                    Catch ex As Exception
                        eRscMaster.Add(ex.ToString)
                    End Try
                End Using

                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                ' Runs only on the final batch and only if no error was recorded, so
                ' AcStockPOSImage is replaced only when every batch reached staging cleanly.
                ' XACT_ABORT rolls the whole transaction back on any error, so the truncate is
                ' undone if the copy fails.
                If IsFinalBatch And eRscMaster.Count = 0 Then
                    Dim _sb As New StringBuilder
                    _sb.AppendLine("SET NOCOUNT ON")
                    _sb.AppendLine("SET XACT_ABORT ON")
                    _sb.AppendLine("BEGIN TRAN")
                    _sb.AppendLine("TRUNCATE Table AcStockPOSImage")

                    _sb.AppendLine("Insert Into AcStockPOSImage")
                    _sb.AppendLine("(StockBarcode,ImageDisplay,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                    _sb.AppendLine("Select StockBarcode,ImageDisplay,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                    _sb.AppendLine("From iCenterAcStockPOSImage")

                    _sb.AppendLine("COMMIT")

                    Dim _cmds As New SmartSQLClientCommand(_sb.ToString)
                    Dim _eRscMaster As New SmartAccErrMsgList
                    ' Errors from this command go into its own list and are merged into eRscMaster
                    ' below.
                    _cmds.ExecuteNonQueryCommandAsync(_eRscMaster)

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    If _eRscMaster.Count > 0 Then
                        eRscMaster.Add(_eRscMaster.Text)
                    End If

                End If

            Catch ex As Exception
                ' Any failure in the steps above is recorded, and the bar is pushed to its
                ' maximum.
                eRscMaster.Add(ex.ToString)
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            Finally
                ' Runs on success and on failure: the local zip and XML and the server zip for
                ' this call's ID are removed, leaving the batch only in the staging table.
                If File.Exists($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.zip") Then File.Delete($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.zip")
                If File.Exists($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.xml") Then File.Delete($"{FTargetDownloadDirectory}{FTargetDownloadFileID}.xml")
                SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile($"{FTargetDownloadFileID}.zip")

                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads one batch directly as a DataTable into dtServerData and hands each row to the stored
    ''' procedure pfSyncAcStockPOSImageAddNewUpdateExists. Unlike FreshDownload, it runs even when
    ''' eRscMaster already holds errors. Its progress steps, one per row, are shown only for the
    ''' final batch.
    ''' </summary>
    Private Sub UpdateOnly(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal SQLString As String, ByVal IsFinalBatch As Boolean)
        Try
            Dim cmd As SmartCommand = New SmartCommand(SQLString)
            dtServerData = cmd.ExecuteDataTable(eRscMaster)

            If IsFinalBatch Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            End If

            For Each iRow As DataRow In dtServerData.Rows()
                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                Using _cmd As New SqlCommand With {
                    .CommandType = CommandType.StoredProcedure,
                    .CommandText = "pfSyncAcStockPOSImageAddNewUpdateExists",
                    .CommandTimeout = 60}
                    _cmd.Parameters.Add("@StockBarcode", SqlDbType.NVarChar).Value = iRow("StockBarcode")
                    ' The value is passed as read from the DataTable, without the Base64 decoding
                    ' that FreshDownload needs for XML.
                    _cmd.Parameters.Add("@ImageDisplay", SqlDbType.VarBinary).Value = iRow("ImageDisplay")
                    _cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = iRow("CreateBy")
                    _cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = iRow("CreateDate")
                    _cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = iRow("EditBy")
                    _cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = iRow("EditDate")
                    _cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = iRow("Stamp")
                    Dim eRscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(_cmd).Result
                    ' Row errors are collected and the loop continues; an exception instead ends
                    ' the batch in the Catch block.
                    If eRscMasterRow.Count > 0 Then eRscMaster.Add(eRscMasterRow.Text)
                End Using
            Next
        Catch ex As Exception
            eRscMaster.Add(ex.ToString)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        Finally
            If IsFinalBatch Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills dtStockList with barcodes of active stock that has an image. A full download takes all
    ''' of them; otherwise it takes only those edited since the last StockImage sync. It then adds
    ''' an IsSync column that the batching loops fill in.
    ''' </summary>
    Private Sub PopulateStockList(ByRef eRscMaster As SmartAccErrMsgList, ByVal IsDownloadAll As Boolean)
        dtStockList.Clear()

        Dim cmdText As String = ""
        If IsDownloadAll Then
            cmdText = "SELECT a.StockBarcode " &
                "FROM AcStockCompany a " &
                "JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID " &
                "WHERE a.StockIsActive='Y'"
        Else
            cmdText = "SELECT a.StockBarcode " &
                "FROM AcStockCompany a " &
                "JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID " &
                "WHERE a.StockIsActive='Y' " &
                "AND " &
                "(img.EditDate>=(SELECT TOP 1 SyncDate FROM AcClientSocketSyncAs WHERE AcClientSocketID=@AcClientSocketID#s AND AcClientSocketSyncID='StockImage'))"
        End If

        Dim cmdSL As New SmartCommand(cmdText)
        ' Only the update query has the @AcClientSocketID placeholder, so the parameter is set
        ' only in that case.
        If Not IsDownloadAll Then
            cmdSL.SetParameter("AcClientSocketID", AcClientSocketID)
        End If
        dtStockList = cmdSL.ExecuteDataTable(eRscMaster)
        ' The query result replaces dtStockList, so the check applies to the returned table. The
        ' new column starts null, which marks every barcode as not yet batched.
        If Not dtStockList.Columns.Contains("IsSync") Then
            dtStockList.Columns.Add("IsSync", GetType(String))
        End If
    End Sub

End Class
