' Downloads stock POS images from the server into the local database for the configured POS
' location. It runs either as a full reload or as an incremental update of images edited since the
' last recorded sync. SynchronizeData counts the matching images; when the count exceeds the
' per-batch size, it loads the barcodes into dtStockList and works through them in batches,
' marking each row it uses. A full reload sends each batch to FreshDownload, which has the server
' compress the query result into a zip, downloads and extracts it, stages the rows in
' iCenterAcStockPOSImage and, on the last batch, swaps them into AcStockPOSImage; an incremental
' run sends each batch to UpdateOnly, which passes rows one by one to a stored procedure. Errors
' accumulate in the eRscMaster list passed by reference, and a separate chunked path
' (StartDownloadFile, DownloadFilePart) writes a server file in 64 KB parts from thread-pool
' workers into one shared stream.
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Data.SqlClient
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports ComponentSoft
Public Class SyncStockImage : Inherits SmartSync

    ''' <summary>
    ''' Names the server-side file that the chunk path looks up; ChunkCount and StartDownloadFile
    ''' append .zip to it. FreshDownload overwrites it on every batch with the socket ID and a new
    ''' GUID, so each batch gets its own server and local file names and its Finally block removes
    ''' only that batch's files.
    ''' </summary>
    Private FTargetDownloadFileID As String = "StockImage-" & Guid.NewGuid().ToString

    ''' <summary>
    ''' Ends with a backslash, so FreshDownload appends file names directly; StartDownloadFile
    ''' builds the same folder path without it and adds the separator itself.
    ''' </summary>
    Private FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\Download\"

    ''' <summary>
    ''' ChunkCount sizes this object's pbarMaster and AddToLog advances it; chunk workers reach
    ''' AddToLog only through its Invoke, so it must be set before any chunk is queued.
    ''' </summary>
    Private FMyUI As cli90120SyncStockImage
    ''' <summary>
    ''' Holds the barcodes selected by PopulateStockList plus an IsSync column; SynchronizeData
    ''' marks each barcode it puts into a batch with "Y" so that Select("IsSync Is Null") returns
    ''' only the ones still to send.
    ''' </summary>
    Dim dtStockList As New DataTable
    ''' <summary>
    ''' Read once when the instance is created; every count, list and download query in this class
    ''' filters on this location.
    ''' </summary>
    Dim strLocationID As String = SmartSQLClient.Instance.GetPOSCounterDownload()

#Region "Property"

    ''' <summary>
    ''' Parses the fixed size text into bytes: a K suffix multiplies by 1024, an M by 1024 * 1024,
    ''' and a B, K or M suffix is stripped before conversion. "64K" gives 64 * 1024 = 65536 bytes,
    ''' and text without a suffix is taken as a plain byte count.
    ''' </summary>
    ReadOnly Property ChunkSize As Integer
        Get
            Dim lChunkSizeString As String = "64K"

            ' Empty or blank text is rejected with an exception instead of reaching the suffix
            ' handling and the conversion.
            If (lChunkSizeString.Trim().Length = 0) Then
                Throw New Exception("Chunk size should be specified.")
            End If

            Dim factor As Integer = 1
            If (lChunkSizeString.EndsWith("K")) Then
                factor = 1024
            End If

            If (lChunkSizeString.EndsWith("M")) Then
                factor = 1024 * 1024
            End If

            ' The suffix is checked again so that B, which sets no factor, is stripped too; K and
            ' M were used above only to pick the factor.
            Dim postfix As String = lChunkSizeString.Substring(lChunkSizeString.Length - 1)

            If (postfix = "B" OrElse postfix = "K" OrElse postfix = "M") Then
                lChunkSizeString = lChunkSizeString.Remove(lChunkSizeString.Length - 1)
            End If

            Return (Convert.ToInt32(lChunkSizeString) * factor)
        End Get
    End Property

    ''' <summary>
    ''' Number of ChunkSize parts needed for the server file, rounded up: a 200000-byte file gives
    ''' 200000 \ 65536 = 3 with remainder 3392, so 4 chunks. Reading it also sets the progress bar
    ''' maximum and resets the shared AsyncOpsCount countdown to that number. When the file is not
    ''' on the server, it returns 0 and leaves both untouched.
    ''' </summary>
    ReadOnly Property ChunkCount As Integer
        Get
            Dim lSelectedFile As SmartIMSLibrary.TFileInfo = SelectedFile(FTargetDownloadFileID & ".zip")
            If (lSelectedFile Is Nothing) Then
                Return 0
            End If

            ' Integer division counts the full chunks; the check below adds one for a partial
            ' tail.
            Dim lChunkCount As Integer = lSelectedFile.Size \ ChunkSize

            If (lSelectedFile.Size Mod ChunkSize <> 0) Then
                lChunkCount = lChunkCount + 1
            End If
            FMyUI.pbarMaster.Properties.Maximum = lChunkCount
            AsyncOpsCount = lChunkCount

            Return lChunkCount
        End Get
    End Property

    ''' <summary>
    ''' Searches the server file list for an exact name match and builds a list item for it; any
    ''' failure, including a Nothing list, which throws on Length, is shown in a message box instead
    ''' of being thrown.
    ''' </summary>
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)
        Dim lListViewItem As ListViewItem
        Dim lFileInfo As SmartIMSLibrary.TFileInfo
        Dim lFileList As SmartIMSLibrary.TFileInfo() = Nothing

        Try
            lFileList = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()

            For lCount As Integer = 0 To lFileList.Length - 1
                lFileInfo = lFileList(lCount)

                If lFileInfo.FileName = sFileName Then
                    lListViewItem = New ListViewItem(New String() {lFileInfo.FileName, lFileInfo.Size.ToString(), lFileInfo.TypeName})
                    lListViewItem.Tag = lFileInfo
                    Exit For
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("The following exception occured:" & ControlChars.Lf & ControlChars.Lf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Default indexed property that fetches the whole file list from the server on each read and
    ''' returns the first entry whose FileName equals the given name, carried through a list item's
    ''' Tag. It returns Nothing when no entry matches or when fetching the list fails; on failure a
    ''' modal message box is shown first, holding the calling thread until it is dismissed.
    ''' </summary>
    Default ReadOnly Property SelectedFile(ByVal sFileName As String) As SmartIMSLibrary.TFileInfo
        Get
            Dim lListViewItem As ListViewItem = Nothing
            Dim lFileInfo As SmartIMSLibrary.TFileInfo
            Dim lFileList As SmartIMSLibrary.TFileInfo() = Nothing

            Try
                lFileList = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()

                For lCount As Integer = 0 To lFileList.Length - 1
                    lFileInfo = lFileList(lCount)

                    If lFileInfo.FileName = sFileName Then
                        lListViewItem = New ListViewItem(New String() {lFileInfo.FileName, lFileInfo.Size.ToString(), lFileInfo.TypeName})
                        lListViewItem.Tag = lFileInfo
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("The following exception occured:" & ControlChars.Lf & ControlChars.Lf & ex.Message)
            End Try

            If (lListViewItem Is Nothing) Then
                Return Nothing
            Else
                Return CType(lListViewItem.Tag, SmartIMSLibrary.TFileInfo)
            End If
        End Get
    End Property

#End Region

#Region "Main"

    ''' <summary>
    ''' DownloadAll picks the path SynchronizeData takes: True reloads every image for the location,
    ''' while False fetches only images edited since the last sync date.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub


    ''' <summary>
    ''' AddToLog matches this delegate type, so chunk workers can pass it to FMyUI.Invoke with the
    ''' three log arguments.
    ''' </summary>
    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)

    ''' <summary>
    ''' Only the part-done flag has an effect: each successful chunk moves the master bar one step
    ''' toward the maximum set by ChunkCount, so failed chunks leave the bar short of its end.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
        If (aIsPartJobDone = True) Then
            FMyUI.pbarMaster.Position += 1
        End If
    End Sub

    ''' <summary>
    ''' Shared by all instances; it keeps each worker's Position change and Write on the common
    ''' target stream together, so another worker cannot move Position in between.
    ''' </summary>
    Private Shared MyLock As New Object
    ''' <summary>
    ''' Chunks still outstanding: ChunkCount sets it, and each worker decrements it whether its
    ''' chunk succeeded or failed.
    ''' </summary>
    Private Shared AsyncOpsCount As Integer = 0
    ''' <summary>
    ''' Signalled by whichever worker takes the countdown to zero; as an AutoResetEvent it releases
    ''' one waiter and then resets.
    ''' </summary>
    Private Shared AsyncOpsAreDoneEvent As New AutoResetEvent(False)

    ''' <summary>
    ''' Thread-pool worker for one chunk: it fetches ChunkSize bytes of chunk ChunkNo from the
    ''' server, writes them at that chunk's own offset in the shared stream and reports through
    ''' FMyUI. Chunk numbers start at 1, so chunk 3 of 65536-byte chunks lands at 65536 * 2 =
    ''' 131072. Because each part has a fixed offset, workers may finish in any order and the file
    ''' is still assembled in order.
    ''' </summary>
    Private Sub DownloadFilePart(ByVal aState As Object)
        Dim lState As DownloadThreadState = CType(aState, DownloadThreadState)
        Dim lStream As Types.Binary = Nothing
        Dim sResult As String
        Dim dtStarttime As DateTime = DateTime.Now

        sResult = String.Format("{0}: Downloading chunk#{1} has been started...",
                    dtStarttime.ToString("HH:mm:ss:ffff"), lState.ChunkNo)

        ' The start message passes False for both flags, so it moves no progress.
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), sResult, False, False)

        Try
        lStream = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFilePart(lState.FileName, lState.ChunkNo, lState.ChunkSize)

        ' The buffer takes the length the server actually returned, so the shorter last chunk
        ' writes only its real bytes and the file ends at the right size.
        Dim lBuffer As Byte() = New Byte(lStream.Length - 1) {}

        lStream.Read(lBuffer, lBuffer.Length)

        SyncLock MyLock
            ' Setting Position and writing must stay under one lock; if another worker moved
            ' Position between them, this chunk's bytes would land at the wrong offset.
            lState.FileStream.Position = (lState.ChunkSize * (lState.ChunkNo - 1))
            lState.FileStream.Write(lBuffer, 0, lBuffer.Length)
        End SyncLock

        Dim dtFinish As DateTime = DateTime.Now
        Dim tsprocesstime As TimeSpan = dtFinish - dtStarttime
        sResult = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.",
                    dtFinish.ToString("HH:mm:ss:ffff"), lState.ChunkNo, CLng(tsprocesstime.TotalMilliseconds).ToString())

        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), sResult, True, False)
        Catch ex As Exception
            ' A failed chunk is reported and not retried; its part-done flag stays False, so the
            ' bar does not advance for it.
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), String.Format("Chunk #{0} failed: {1}", lState.ChunkNo, ex.Message), False, False)
        End Try

        ' Runs after success and failure alike, so the count still reaches zero and the stream is
        ' closed even when chunks fail. Only the worker whose decrement reaches zero or below
        ' enters; with 4 chunks the values go 3, 2, 1, 0, and the fourth decrement, from whichever
        ' chunk, finishes the file.
        If (Interlocked.Decrement(AsyncOpsCount) <= 0) Then
            AsyncOpsAreDoneEvent.Set()
            lState.FileStream.Flush()
            lState.FileStream.Close()

            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), "Done.", False, True)
        End If
    End Sub

    ''' <summary>
    ''' Starts a chunked download of the server file named by FTargetDownloadFileID into the local
    ''' Download folder and returns at once, leaving the queued workers to finish the file. Nothing
    ''' happens if the server has no such file.
    ''' </summary>
    Private Sub StartDownloadFile()
        Dim lFileName As String = Nothing
        Dim SelectedFileInfo As SmartIMSLibrary.TFileInfo = Nothing

        SelectedFileInfo = SelectedFile(FTargetDownloadFileID & ".zip")

        If (SelectedFileInfo Is Nothing) Then
            Return
        End If
        lFileName = SelectedFileInfo.FileName

        Dim lTargetDirectory As String = My.Application.Info.DirectoryPath & "\Download"

        If Not System.IO.Directory.Exists(lTargetDirectory) Then
            System.IO.Directory.CreateDirectory(lTargetDirectory)
        End If

        ' FileMode.Create truncates any earlier file of that name; this single stream is shared by
        ' every worker and closed by the last one.
        Dim lTargetStream As New FileStream(lTargetDirectory & "\" & lFileName, FileMode.Create, FileAccess.Write)

        ' Caps the process-wide thread pool at 10 worker and 512 I/O completion threads, which
        ' limits how many chunks download at once and also applies to all other pool work in the
        ' process.
        ThreadPool.SetMaxThreads(10, 512)

        ' ChunkCount queries the server a single time here. With no chunks no worker closes the
        ' stream, so it is closed here.
        Dim lChunkCount As Integer = ChunkCount
        If lChunkCount = 0 Then lTargetStream.Close()
        ' ChunkCount was read above, before the first worker is queued, so AsyncOpsCount already
        ' equals the number of chunks when workers start decrementing it.
        For lCount As Integer = 1 To lChunkCount
            ' Each state carries its own 1-based chunk number; the file name, shared stream and
            ' ChunkSize are the same for all chunks.
            Dim lThreadState As New DownloadThreadState(String.Empty, lFileName, lTargetDirectory, lTargetStream, ChunkSize, lCount)

            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf DownloadFilePart), lThreadState)
        Next
    End Sub

#End Region

#Region "Main"
    ''' <summary>
    ''' Entry point of the sync: it chooses full reload or incremental update from
    ''' IsFreshDownloadAll, sizes the progress bar from a count query, then sends either a single
    ''' query or the barcodes in batches. Errors from every step collect in eRscMaster and are
    ''' written to the closing log entry.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Stock Image Download", SyncProcessBatchID), "", "")

        Dim sbSQL As New StringBuilder
        Dim iDownloadSize As Integer = SmartClientEmbeddedDB.Instance.ImageDownloadRowPerBatch
        Dim iUpdateSize As Integer = SmartClientEmbeddedDB.Instance.ImageUpdateRowPerBatch

        ' Full reload path: it counts every active image for this location, then the local table
        ' is rebuilt before any batch is fetched.
        If IsFreshDownloadAll Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Dim SQLCMD As SmartSQL.SmartCommand = New SmartSQL.SmartCommand("SELECT Count(img.Stamp) As rCount FROM AcStockCompany a JOIN AcStockLocation b ON b.AcCompanyID=a.AcCompanyID AND b.AcStockID=a.AcStockID AND b.AcStockUOMID=a.AcStockUOMID JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID WHERE b.StockIsActiveAtPOS='Y' AND a.StockIsActive='Y' AND b.AcLocationID=@AcLocationID#s")
            SQLCMD.SetParameter("AcLocationID", strLocationID)
            Dim dtResult As DataTable = SQLCMD.ExecuteDataTable(eRscMaster)
            ' The count arrives as text and is converted to Integer implicitly on assignment.
            Dim iMaxCount As Integer = dtResult.Rows(0).Item(0).ToString
            'Download All: true only
            SmartSQLClient.Instance.DropAndCreateTableAcStockPOSImage()
            pbarMaster.Properties.Maximum = iMaxCount

            ' Batching starts only when there are more images than ImageDownloadRowPerBatch. With
            ' 2500 images and a batch size of 1000, the loop sends 1000 leaving 1500, sends 1000
            ' leaving 500, then the else branch sends the last 500 as the final batch, which
            ' triggers the swap into AcStockPOSImage.
            If iMaxCount > iDownloadSize Then
                Dim iTotalRow As Integer = iMaxCount
                PopulateStockList(eRscMaster, True)

                ' iTotalRow tracks how many rows are still expected; which barcodes go into each
                ' batch is decided by the unmarked rows of dtStockList.
                While iTotalRow > 0
                    If iTotalRow > iDownloadSize Then
                        iTotalRow = iTotalRow - iDownloadSize

                        'Process final batch or not
                        Dim IsFinalBatch As Boolean = False
                        If iTotalRow <= 0 Then
                            IsFinalBatch = True
                        End If

                        ' Only barcodes not yet marked are candidates; those taken below are
                        ' marked, so the next pass skips them.
                        Dim rowsStockImage() As DataRow = dtStockList.Select("IsSync Is Null")
                        Dim iCheckCount As Integer = 0
                        sbSQL.Length = 0
                        ' The IN list gets one rendered literal per barcode, each followed by a
                        ' comma; the closing '' gives the last comma an item and ends the list.
                        sbSQL.Append("Select b.StockBarcode,a.ImageDisplay,a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.Stamp From AcStockPOSImage a Join AcStockCompany b On a.AcCompanyID=b.AcCompanyID And a.AcStockID=b.AcStockID And a.AcStockUOMID=b.AcStockUOMID Where b.StockBarcode In (")
                        For Each dr As DataRow In rowsStockImage
                            ' Stops at the batch size, leaving the other unmarked rows for later
                            ' passes.
                            If iCheckCount >= iDownloadSize Then
                                Exit For
                            End If
                            Dim rscSQLScript As New SmartSQL.SmartCommand("@StockBarcode#s")
                            rscSQLScript.SetParameter("StockBarcode", dr("StockBarcode").ToString())
                            sbSQL.Append(rscSQLScript.GenerateScript(rscSQLScript.SQL & ",", False))
                            dr.BeginEdit()
                            dr("IsSync") = "Y"
                            dr.EndEdit()
                            iCheckCount = iCheckCount + 1
                        Next

                        sbSQL.Append("'')")

                        FreshDownload(pbarMaster, eRscMaster, sbSQL.ToString, IsFinalBatch)
                        ' After each non-final pass the bar moves by a whole batch; FreshDownload
                        ' moves it only for the final batch.
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + iDownloadSize)
                        ' DoEvents processes pending window messages so the form can repaint
                        ' between batches.
                        Application.DoEvents()
                    Else
                        ' Final pass: every barcode still unmarked goes into one query, however
                        ' many remain, and iTotalRow is set to 0 to end the loop.
                        Dim rowsStockImage() As DataRow = dtStockList.Select("IsSync Is Null")

                        sbSQL.Length = 0
                        sbSQL.Append("Select b.StockBarcode,a.ImageDisplay,a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.Stamp From AcStockPOSImage a Join AcStockCompany b On a.AcCompanyID=b.AcCompanyID And a.AcStockID=b.AcStockID And a.AcStockUOMID=b.AcStockUOMID Where b.StockBarcode In (")
                        For Each dr As DataRow In rowsStockImage
                            Dim rscSQLScript As New SmartSQL.SmartCommand("@StockBarcode#s")
                            rscSQLScript.SetParameter("StockBarcode", dr("StockBarcode").ToString())
                            sbSQL.Append(rscSQLScript.GenerateScript(rscSQLScript.SQL, False) & ",")
                        Next
                        sbSQL.Append("'')")
                        iTotalRow = 0

                        FreshDownload(pbarMaster, eRscMaster, sbSQL.ToString, True)
                    End If
                End While
            ElseIf IsFreshDownloadAll And iMaxCount <= iDownloadSize Then

                Dim SQLmd As SmartSQL.SmartCommand = New SmartSQL.SmartCommand("Exec pfSyncAcStockPOSImageSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
                SQLmd.SetParameter("AcLocationID", strLocationID)
                SQLmd.SetParameter("AcClientSocketID", AcClientSocketID)
                ' For a full reload IsUpdateOnly is N; the result goes through FreshDownload as a
                ' final batch, so it is staged and swapped like the last batch above.
                SQLmd.SetParameter("IsUpdateOnly", "N")
                FreshDownload(pbarMaster, eRscMaster, SQLmd.GenerateScript(SQLmd.SQL, False), True)
            End If
        End If

        ' Incremental path: only images whose EditDate is on or after the SyncDate recorded for
        ' this socket under 'StockImage' are counted and fetched.
        If IsFreshDownloadAll = False Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Dim SQLCMD As SmartSQL.SmartCommand = New SmartSQL.SmartCommand("SELECT Count(img.Stamp) as rCount FROM AcStockCompany a JOIN AcStockLocation b ON b.AcCompanyID=a.AcCompanyID AND b.AcStockID=a.AcStockID AND b.AcStockUOMID=a.AcStockUOMID JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID WHERE b.StockIsActiveAtPOS='Y' AND a.StockIsActive='Y' AND b.AcLocationID=@AcLocationID#s AND (img.EditDate>=(SELECT TOP 1 SyncDate FROM AcClientSocketSyncAs WHERE AcClientSocketID=@AcClientSocketID#s AND AcClientSocketSyncID='StockImage'))")
            SQLCMD.SetParameter("AcLocationID", strLocationID)
            SQLCMD.SetParameter("AcClientSocketID", AcClientSocketID)
            Dim dtResult As DataTable = SQLCMD.ExecuteDataTable(eRscMaster)
            Dim iMaxCount As Integer = dtResult.Rows(0).Item(0).ToString
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, iMaxCount)

            ' Same batching as the full path, but it uses ImageUpdateRowPerBatch and UpdateOnly,
            ' which writes each row directly instead of staging.
            If iMaxCount > iUpdateSize Then
                PopulateStockList(eRscMaster, False)
                Dim iTotalRow As Integer = iMaxCount

                While iTotalRow > 0
                    If iTotalRow > iUpdateSize Then
                        iTotalRow = iTotalRow - iUpdateSize

                        Dim rowsStockImage() As DataRow = dtStockList.Select("IsSync Is Null")
                        Dim iCheckCount As Integer = 0
                        sbSQL.Length = 0
                        ' The barcode list already applies the location and EditDate filter, so
                        ' this query narrows only by barcode and the active flags.
                        sbSQL.Append("SELECT a.StockBarcode,img.ImageDisplay,img.CreateBy,img.CreateDate,img.EditBy,img.EditDate,img.Stamp FROM AcStockCompany a JOIN AcStockLocation b ON b.AcCompanyID=a.AcCompanyID AND b.AcStockID=a.AcStockID AND b.AcStockUOMID=a.AcStockUOMID JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID WHERE b.StockIsActiveAtPOS='Y' AND a.StockIsActive='Y' AND a.StockBarcode In(")
                        For Each dr As DataRow In rowsStockImage
                            If iCheckCount >= iUpdateSize Then
                                Exit For
                            End If
                            Dim rscSQLScript As New SmartSQL.SmartCommand("@StockBarcode#s")
                            rscSQLScript.SetParameter("StockBarcode", dr("StockBarcode").ToString())
                            sbSQL.Append(rscSQLScript.GenerateScript(rscSQLScript.SQL, False) & ",")
                            dr.BeginEdit()
                            dr("IsSync") = "Y"
                            dr.EndEdit()
                            iCheckCount = iCheckCount + 1
                        Next

                        sbSQL.Append("'')")

                        ' Passing False keeps UpdateOnly from resetting the bar, which this loop
                        ' advances by a whole batch afterwards.
                        UpdateOnly(pbarMaster, eRscMaster, sbSQL.ToString, False)

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + iUpdateSize)
                        Application.DoEvents()
                    Else
                        Dim rowsStockImage() As DataRow = dtStockList.Select("IsSync Is Null")
                        sbSQL.Length = 0
                        sbSQL.Append("SELECT a.StockBarcode,img.ImageDisplay,img.CreateBy,img.CreateDate,img.EditBy,img.EditDate,img.Stamp FROM AcStockCompany a JOIN AcStockLocation b ON b.AcCompanyID=a.AcCompanyID AND b.AcStockID=a.AcStockID AND b.AcStockUOMID=a.AcStockUOMID JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID WHERE b.StockIsActiveAtPOS='Y' AND a.StockIsActive='Y' AND a.StockBarcode In(")
                        For Each dr As DataRow In rowsStockImage
                            Dim rscSQLScript As New SmartSQL.SmartCommand("@StockBarcode#s")
                            rscSQLScript.SetParameter("StockBarcode", dr("StockBarcode").ToString())
                            sbSQL.Append(rscSQLScript.GenerateScript(rscSQLScript.SQL, False) & ",")
                        Next

                        sbSQL.Append("'')")
                        iTotalRow = 0

                        UpdateOnly(pbarMaster, eRscMaster, sbSQL.ToString, True)
                    End If
                End While
            ElseIf iMaxCount <= iUpdateSize Then
                Dim SQLCMD1 As New SmartSQL.SmartCommand("SELECT a.StockBarcode,img.ImageDisplay,img.CreateBy,img.CreateDate,img.EditBy,img.EditDate,img.Stamp FROM AcStockCompany a JOIN AcStockLocation b ON b.AcCompanyID=a.AcCompanyID AND b.AcStockID=a.AcStockID AND b.AcStockUOMID=a.AcStockUOMID JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID WHERE b.StockIsActiveAtPOS='Y' AND a.StockIsActive='Y' AND b.AcLocationID=@AcLocationID#s AND (img.EditDate>=(SELECT TOP 1 SyncDate FROM AcClientSocketSyncAs WHERE AcClientSocketID=@AcClientSocketID#s AND AcClientSocketSyncID='StockImage'))")
                SQLCMD1.SetParameter("AcLocationID", strLocationID)
                SQLCMD1.SetParameter("AcClientSocketID", AcClientSocketID)

                UpdateOnly(pbarMaster, eRscMaster, SQLCMD1.GenerateScript(SQLCMD1.SQL, False), True)
            End If
        End If

        ' Any error collected during the run is appended to the End entry.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("{0}{1}{2}", "End", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Stock Image Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Stock Image Download", SyncProcessBatchID), "", "")
        End If

    End Sub
    ''' <summary>
    ''' Handles one batch of a full reload. The server runs SQLString and compresses the result into
    ''' a zip named after a fresh FTargetDownloadFileID; the zip is downloaded, its XML is extracted
    ''' and read, and each row is inserted into the staging table iCenterAcStockPOSImage. Only the
    ''' final batch, and only when no error has been collected, replaces AcStockPOSImage with the
    ''' staged rows. Once eRscMaster holds an error, later calls do nothing, so a failed batch also
    ''' prevents the final swap.
    ''' </summary>
    Private Sub FreshDownload(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList, ByVal SQLString As String, ByVal IsFinalBatch As Boolean)
        If eRscMaster.Count = 0 Then
            SmartFileLogger.Instance.WriteToLog("Start (Download)", "StockImage Download", "", "")

            Dim smartCMD As New SmartSQL.SmartCommand(SQLString)

            ' For the final batch the bar restarts at 0 and moves one step after each stage
            ' instead of tracking rows.
            If IsFinalBatch Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            End If

            Try
                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                ' A new name per call keeps batches apart: the server file, the local zip and XML,
                ' and the cleanup in Finally all use this value.
                FTargetDownloadFileID = $"{AcClientSocketID}-StockImage-{Guid.NewGuid().ToString()}"

                ' The connection string from the login service is rewritten to SqlClient keyword
                ' names (Data Source, Initial Catalog, User ID) before it is passed with the
                ' generated script.
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(smartCMD.GenerateScript(smartCMD.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not System.IO.Directory.Exists(FTargetDownloadDirectory) Then
                    System.IO.Directory.CreateDirectory(FTargetDownloadDirectory)
                End If

                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                ' The whole zip is fetched in one call here, not through the chunked path; if
                ' nothing comes back, no local zip is written.
                Dim lFileStream As Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")

                If (lFileStream IsNot Nothing) Then
                    Using lTargetStream As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create,
                        FileAccess.Write)

                        lFileStream.SaveToStream(lTargetStream)
                        lTargetStream.Flush()
                        lTargetStream.Close()
                    End Using
                End If
                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If

                Using lZip As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    ' Only *.xml entries are extracted, overwriting existing files; the next step
                    ' expects a file named after FTargetDownloadFileID with an .xml extension.
                    Dim lTransferOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Ignore, True)

                    lZip.ExtractAll(FTargetDownloadDirectory, lTransferOptions)
                    lZip.Close()
                End Using

                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If
                Using lDataSet As New DataSet
                    lDataSet.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                    Try
                        ' Only the first table is read; an exception inside this loop records the
                        ' error and skips the rest of the batch, which in turn blocks the final
                        ' swap.
                        For Each row As DataRow In lDataSet.Tables(0).Rows
                            Dim iMetaPic As Byte()
                            Try
                                ' XML carries binary data as Base64 text, so the image is decoded
                                ' first; a value that is not valid Base64 is passed on as stored.
                                iMetaPic = Convert.FromBase64String(row.Item("ImageDisplay"))
                            Catch ex As Exception
                                iMetaPic = row.Item("ImageDisplay")
                            End Try

                            ' Rows go to the staging table, not to AcStockPOSImage, so the live
                            ' table stays untouched until the final batch succeeds.
                            Dim strSql As String = "Insert Into iCenterAcStockPOSImage (StockBarcode,ImageDisplay,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @StockBarcode,@ImageDisplay,@CreateBy,@CreateDate,@EditBy,@EditDate,@Stamp"
                            Using sqlComm As New SqlCommand With {.CommandType = CommandType.Text, .CommandText = strSql, .CommandTimeout = 60}
                                With sqlComm
                                    .Parameters.Add("@StockBarcode", SqlDbType.NVarChar).Value = row.Item("StockBarcode")
                                    .Parameters.Add("@ImageDisplay", SqlDbType.VarBinary).Value = iMetaPic
                                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row.Item("CreateBy")
                                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row.Item("CreateDate")
                                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row.Item("EditBy")
                                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row.Item("EditDate")
                                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = row.Item("Stamp")
                                    ' The returned errors are added to eRscMaster, which the
                                    ' error check for the final copy reads. .Result blocks until
                                    ' each insert finishes, so rows are written one at a time in
                                    ' order.
                                    Dim eRscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlComm).Result
                                    ' A failed insert does not stop the loop: its message is kept
                                    ' and the following rows are still inserted.
                                    If eRscMasterRow.Count > 0 Then eRscMaster.Add(eRscMasterRow.Text)
                                End With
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

                'Update temp table to AcStockPOSImage table
                If IsFinalBatch = True And eRscMaster.Count = 0 Then
                    'Update from temp table to original table
                    Dim sqlUpdate As New StringBuilder
                    ' With XACT_ABORT ON, any runtime error rolls back the whole transaction, so
                    ' the truncate and the copy take effect together or not at all, and a failed
                    ' copy does not leave AcStockPOSImage empty.
                    sqlUpdate.AppendLine("SET NOCOUNT ON")
                    sqlUpdate.AppendLine("SET XACT_ABORT ON")
                    sqlUpdate.AppendLine("BEGIN TRAN")

                    ' Every row already in AcStockPOSImage is removed, so after the copy the table
                    ' holds exactly the staged rows.
                    sqlUpdate.AppendLine("TRUNCATE Table AcStockPOSImage")

                    sqlUpdate.AppendLine("Insert Into AcStockPOSImage")
                    sqlUpdate.AppendLine("(StockBarcode,ImageDisplay,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                    sqlUpdate.AppendLine("Select StockBarcode,ImageDisplay,CreateBy,CreateDate,EditBy,EditDate,Stamp")

                    'For Full Sync
                    sqlUpdate.AppendLine("From iCenterAcStockPOSImage")

                    sqlUpdate.AppendLine("COMMIT")

                    Dim cmd As SmartSQLClientCommand = New SmartSQLClientCommand(sqlUpdate.ToString)
                    Dim eRscTemp = New SmartAccLibrary.SmartAccErrMsgList
                    cmd.ExecuteNonQueryCommandAsync(eRscTemp)

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' Errors from the swap are merged into eRscMaster so SynchronizeData logs
                    ' them.
                    If eRscTemp.Count > 0 Then eRscMaster.Add(eRscTemp.Text)

                End If

            Catch ex As Exception
                ' Any failure is recorded and the bar is pushed to its maximum; because eRscMaster
                ' is no longer empty, later batches skip their work.
                eRscMaster.Add(ex.ToString)
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            Finally
                ' Runs whether or not the batch succeeded, so this batch's local zip and XML and
                ' its server zip are removed every time.
                If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
                    System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                End If

                If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
                    System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                End If

                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")
                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles one batch of an incremental update: it runs SQLString on the server through
    ''' SmartCommand into dtServerData and passes each returned row to
    ''' pfSyncAcStockPOSImageAddNewUpdateExists. Unlike FreshDownload, it runs even when earlier
    ''' batches recorded errors, and the image column is passed as returned, with no Base64 step,
    ''' since the data comes from a DataTable, not XML.
    ''' </summary>
    Private Sub UpdateOnly(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList, ByVal SQLString As String, ByVal IsFinalBatch As Boolean)
        Try
            Dim sqlCMD As New SmartSQL.SmartCommand(SQLString)
            dtServerData = sqlCMD.ExecuteDataTable(eRscMaster)
            ' For the final batch the bar is rescaled to the returned row count and advanced once
            ' per row.
            If IsFinalBatch Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            End If
            For Each row As DataRow In dtServerData.Rows
                If IsFinalBatch Then
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                End If
                Dim strSql As String = "pfSyncAcStockPOSImageAddNewUpdateExists"
                Using sqlComm As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = strSql, .CommandTimeout = 60}
                    With sqlComm
                        .Parameters.Add("@StockBarcode", SqlDbType.NVarChar).Value = row.Item("StockBarcode")
                        .Parameters.Add("@ImageDisplay", SqlDbType.VarBinary).Value = row.Item("ImageDisplay")
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row.Item("CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row.Item("CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row.Item("EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row.Item("EditDate")
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = row.Item("Stamp")
                        ' As in FreshDownload, the returned errors are added to eRscMaster.
                        Dim eRscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlComm).Result
                        ' A failed row is recorded and the loop continues with the next row.
                        If eRscMasterRow.Count > 0 Then eRscMaster.Add(eRscMasterRow.Text)
                    End With
                End Using
            Next
        Catch ex As Exception
            ' An exception here, such as a failed query, ends the batch, and rows not yet written
            ' are skipped.
            eRscMaster.Add(ex.ToString)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        Finally
            If IsFinalBatch Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Replaces dtStockList with the barcodes to batch: every active image for the location when
    ''' IsDownloadAll is True, otherwise only those edited since the last 'StockImage' sync date for
    ''' this socket. The query result becomes the new table, and an IsSync column is added when
    ''' missing so SynchronizeData can mark rows.
    ''' </summary>
    Private Sub PopulateStockList(ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList, ByVal IsDownloadAll As Boolean)
        dtStockList.Clear()
        Dim sWhere As String = ""
        If IsDownloadAll Then
            sWhere = "SELECT a.StockBarcode FROM AcStockCompany a JOIN AcStockLocation b ON b.AcCompanyID=a.AcCompanyID AND b.AcStockID=a.AcStockID AND b.AcStockUOMID=a.AcStockUOMID JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID WHERE b.StockIsActiveAtPOS='Y' AND a.StockIsActive='Y' AND b.AcLocationID=@AcLocationID#s"
        Else
            sWhere = "SELECT a.StockBarcode FROM AcStockCompany a JOIN AcStockLocation b ON b.AcCompanyID=a.AcCompanyID AND b.AcStockID=a.AcStockID AND b.AcStockUOMID=a.AcStockUOMID JOIN AcStockPOSImage img ON img.AcCompanyID=a.AcCompanyID AND img.AcStockID=a.AcStockID AND img.AcStockUOMID=a.AcStockUOMID WHERE b.StockIsActiveAtPOS='Y' AND a.StockIsActive='Y' AND b.AcLocationID=@AcLocationID#s AND (img.EditDate>=(SELECT TOP 1 SyncDate FROM AcClientSocketSyncAs WHERE AcClientSocketID=@AcClientSocketID#s AND AcClientSocketSyncID='StockImage'))"
        End If
        Dim SQLCMD As New SmartSQL.SmartCommand(sWhere)
        SQLCMD.SetParameter("AcLocationID", strLocationID)
        ' Only the incremental query contains the AcClientSocketID parameter, so it is set only
        ' then.
        If IsDownloadAll = False Then
            SQLCMD.SetParameter("AcClientSocketID", AcClientSocketID)
        End If
        dtStockList = SQLCMD.ExecuteDataTable(eRscMaster)
        If dtStockList.Columns.Contains("IsSync") = False Then
            dtStockList.Columns.Add("IsSync", GetType(String))
        End If
    End Sub
#End Region

End Class
