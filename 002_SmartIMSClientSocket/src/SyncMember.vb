' Pulls member data into the local database for one synchronization run, and also holds a chunked,
' multi-threaded download of a zip file. SynchronizeData is the entry point. It refreshes mall
' members, stock-group point rates and the income, interest, ethnic, card group, occupation and
' area lookups, then runs a dependency check, pushes card rows outward, applies member point
' settings, and finally loads customers page by page into AcCard. Every step appends to one
' SmartAccErrMsgList passed ByRef, and later steps test its Count to decide whether to delete,
' continue or stop. The download path starts in StartDownloadFile, which sizes the file through
' ChunkSize and ChunkCount and queues DownloadFilePart workers; these share one FileStream and
' count down a Shared counter.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports SmartAccLibrary
Imports Newtonsoft.Json
Imports System.IO
Imports System.Threading
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports SmartIMSClientSocket.FtpClass
Imports SmartIMSClientSocket.HelperClass
Imports System.Text
Imports System.Data.SqlClient

''' <summary>
''' One instance serves one run. Its download file ID is fixed when the instance is built. The chunk
''' counter, the lock and the completion event are Shared, so every instance uses the same ones.
''' </summary>
Public Class SyncMember : Inherits SmartSync

    ''' <summary>
    ''' Each instance gets a fresh GUID, so the zip it looks for is "Member-" plus that GUID plus
    ''' ".zip". Two instances never look up the same file name.
    ''' </summary>
    Private FTargetDownloadFileID As String = "Member-" & Guid.NewGuid.ToString
    ''' <summary>
    ''' Ends with a backslash. StartDownloadFile builds the same folder path itself, without the
    ''' trailing separator.
    ''' </summary>
    Private FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\Download\"
    ''' <summary>
    ''' Form whose pbarMaster the chunk code drives. ChunkCount and every download worker
    ''' dereference it, so it has to refer to a live form before either runs.
    ''' </summary>
    Private FMyUI As cli90110SyncMember

    ''' <summary>
    ''' The flag is kept in IsFreshDownloadAll. The paging code in SynchronizeData tests
    ''' FIsFreshDownloadAll to choose between rebuilding every page and an update-only build.
    ''' </summary>
    Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Turns a size text with an optional B, K or M suffix into bytes. With the fixed "64K", the K
    ''' sets the multiplier to 1024, the suffix is stripped to leave "64", and the result is 65536.
    ''' Text with no known suffix, such as "500", keeps multiplier 1 and is converted whole. Text
    ''' that is not a number after stripping makes Convert.ToInt32 throw.
    ''' </summary>
    Public ReadOnly Property ChunkSize As Integer
        Get
            Dim lvChunkSize As String = "64K"
            ' Rejects a blank size before Substring below, which would throw on an empty string
            ' because Length - 1 would be -1.
            If lvChunkSize.Trim.Length = 0 Then
                Throw New Exception("Chunk size should be specified.")
            End If
            Dim lvByteMultiplier = 1
            If lvChunkSize.EndsWith("K") Then lvByteMultiplier = 1024
            If lvChunkSize.EndsWith("M") Then lvByteMultiplier = 1048576
            ' Only a recognised unit letter is stripped. For any other last character, the whole
            ' text goes to the conversion unchanged.
            Dim lvUnit = lvChunkSize.Substring(lvChunkSize.Length - 1)
            If lvUnit <> "B" AndAlso lvUnit <> "K" AndAlso lvUnit <> "M" Then
            Else
                lvChunkSize = lvChunkSize.Remove(lvChunkSize.Length - 1)
            End If
            Return Convert.ToInt32(lvChunkSize) * lvByteMultiplier
        End Get
    End Property

    ''' <summary>
    ''' Ceiling of the file size over ChunkSize. A 200,000-byte zip gives 200000 \ 65536 = 3 full
    ''' chunks, and the 3,392-byte remainder adds a fourth, so the result is 4. Reading this
    ''' property has side effects: it sets the progress bar maximum and overwrites the Shared
    ''' AsyncOpsCount. It must therefore be read once per download, before any worker is queued.
    ''' </summary>
    Public ReadOnly Property ChunkCount As Integer
        Get
            Dim lvTargetFile As TFileInfo = SelectedFile(FTargetDownloadFileID & ".zip")

            ' No matching file in the list, or a list that could not be fetched, means there is
            ' nothing to download.
            If lvTargetFile Is Nothing Then
                Return 0
            End If

            Dim lvChunkCount As Integer = lvTargetFile.Size \ ChunkSize
            If lvTargetFile.Size Mod ChunkSize <> 0 Then
                lvChunkCount += 1
            End If
            ' Progress moves one step per finished chunk, so the maximum equals the chunk count.
            FMyUI.pbarMaster.Properties.Maximum = lvChunkCount

            ' Seeds the countdown that each DownloadFilePart decrements. The worker that takes it
            ' to zero closes the file.
            AsyncOpsCount = lvChunkCount

            Return lvChunkCount

        End Get
    End Property

    ''' <summary>
    ''' Scans the file list for the first entry whose name equals sFileName and wraps it in a
    ''' ListViewItem whose Tag carries the TFileInfo. Any failure, including one from GetFileList,
    ''' is shown in a message box and not rethrown.
    ''' </summary>
    Private Sub ShowSharedFolderContent(sFileName As String)
        Try

            Dim FileList = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList

            Dim lvListViewItem As ListViewItem
            Dim lvTargetSharedFile As TFileInfo
            For Each lvTargetSharedFile In FileList
                If lvTargetSharedFile.FileName = sFileName Then
                    lvListViewItem = New ListViewItem(New String() {lvTargetSharedFile.FileName, lvTargetSharedFile.Size.ToString, lvTargetSharedFile.TypeName})
                    lvListViewItem.Tag = lvTargetSharedFile
                    Exit For
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("The following exception occured:" & vbLf & vbLf & ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Default indexer. Returns the TFileInfo of the first entry in GetFileList whose FileName
    ''' equals the argument, or Nothing when none matches. The match passes through a ListViewItem
    ''' and comes back from its Tag. If fetching or scanning the list throws, the error is shown in
    ''' a message box and Nothing is returned, so callers see a failure the same way as a missing
    ''' file. Every call fetches the list again from the server.
    ''' </summary>
    Default Public ReadOnly Property SelectedFile(ByVal sFileName As String) As TFileInfo
        Get
            Dim lvListViewItem As ListViewItem = Nothing
            Try
                Dim FileList = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList

                Dim lvTargetSharedFile As TFileInfo
                For Each lvTargetSharedFile In FileList


                    If lvTargetSharedFile.FileName = sFileName Then
                        lvListViewItem = New ListViewItem(New String() {lvTargetSharedFile.FileName, lvTargetSharedFile.Size.ToString, lvTargetSharedFile.TypeName})
                        lvListViewItem.Tag = lvTargetSharedFile
                        Exit For
                    End If
                Next

            Catch ex As Exception
                MessageBox.Show("The following exception occured:" & vbLf & vbLf & ex.Message)

            End Try
            ' Tag is typed Object, so returning it as TFileInfo relies on an implicit conversion.
            If lvListViewItem Is Nothing Then
                Return Nothing
            Else
                Return lvListViewItem.Tag
            End If
        End Get
    End Property

    ''' <summary>
    ''' Serialises the seek-and-write pair on the shared FileStream. Because it is Shared, one lock
    ''' covers all instances.
    ''' </summary>
    Private Shared ReadOnly MyLock As Object = New Object()
    ''' <summary>
    ''' Number of chunks still outstanding. Shared across instances; it is set by ChunkCount and
    ''' afterwards changed only through Interlocked.Decrement.
    ''' </summary>
    Private Shared AsyncOpsCount As Int32 = 0
    ''' <summary>
    ''' Set by the worker that finishes the last chunk. The AutoResetEvent starts unsignalled.
    ''' </summary>
    Private Shared AsyncOpsAreDoneEvent As AutoResetEvent = New AutoResetEvent(False)

    ''' <summary>
    ''' Has the same signature as AddToLog, so pool-thread workers can marshal calls onto the form's
    ''' thread through FMyUI.Invoke.
    ''' </summary>
    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
    ''' <summary>
    ''' Runs on the form's thread via Invoke. Only a finished chunk (aIsPartJobDone True) moves the
    ''' progress bar, by one step. Failed chunks leave the bar short of its maximum.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
        If aIsPartJobDone Then
            FMyUI.pbarMaster.Position += 1
        End If
        If aIsAllJobDone Then
        End If
    End Sub

    ''' <summary>
    ''' Thread-pool worker for one chunk. It asks the server for the chunk's bytes, writes them at
    ''' the chunk's offset in the shared file, and reports start, success or failure to the form. It
    ''' counts down AsyncOpsCount whether or not the chunk succeeds. The worker that reaches zero
    ''' signals completion and closes the file, so the stream stays open until every other worker is
    ''' finished with it.
    ''' </summary>
    Private Sub DownloadFilePart(ByVal aState As Object)
        Dim lvDownloadState = CType(aState, DownloadThreadState)

        Dim lvFileStream As RemObjects.SDK.Types.Binary = Nothing

        ' The start time is taken before the request, so the logged duration covers both the
        ' server call and the write.
        Dim lvStartDateTime As DateTime = DateTime.Now
        Dim lvMessage As String = String.Format("{0}: Downloading chunk#{1} has been started...", lvStartDateTime.ToString("HH:mm:ss:ffff"), lvDownloadState.ChunkNo)
        ' Invoke blocks this worker until the form's thread has run AddToLog.
        Me.FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {lvMessage, False, False})

        Try
        ' The part is requested by file name, 1-based chunk number and chunk size. The lock is not
        ' held during this network call, so chunks download in parallel up to the pool limit.
        lvFileStream = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFilePart(lvDownloadState.FileName, lvDownloadState.ChunkNo, lvDownloadState.ChunkSize)

        ' An upper bound of Length - 1 makes an array of exactly Length bytes. A zero-length part
        ' gives an empty array and writes nothing.
        Dim buffer((lvFileStream.Length - 1)) As Byte

        lvFileStream.Read(buffer, buffer.Length)

        ' The stream is shared, so setting Position and writing must happen as one step. Without
        ' the lock, another worker could move Position between the seek and the write.
        SyncLock (MyLock)
            ' ChunkNo starts at 1, so chunk 1 lands at offset 0 and chunk 3 of 65,536-byte chunks
            ' lands at 131,072. Only the final chunk can be shorter than ChunkSize.
            lvDownloadState.FileStream.Position = (lvDownloadState.ChunkSize) * (lvDownloadState.ChunkNo - 1)
            lvDownloadState.FileStream.Write(buffer, 0, buffer.Length)
        End SyncLock

        Dim lvStopDateTime As DateTime = DateTime.Now
        Dim lvDuration As TimeSpan = lvStopDateTime - lvStartDateTime
        ' TimeSpan.TotalMilliseconds is the whole duration, so a chunk taking 1,250 ms logs 1250.
        lvMessage = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.", lvStopDateTime.ToString("HH:mm:ss:ffff"), lvDownloadState.ChunkNo, CLng(lvDuration.TotalMilliseconds).ToString)
        Me.FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {lvMessage, True, False})
        Catch ex As Exception
            ' A failed chunk is reported without advancing the progress bar. Its byte range in the
            ' file is not written, and control falls through to the countdown below.
            Me.FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {String.Format("Chunk #{0} failed: {1}", lvDownloadState.ChunkNo, ex.Message), False, False})
        End Try

        ' Reached after success and failure alike, so each queued chunk is counted exactly once.
        ' Interlocked makes the decrement atomic, so only one thread sees zero or less and Flush
        ' and Close run once.
        If Interlocked.Decrement(AsyncOpsCount) <= 0 Then
            AsyncOpsAreDoneEvent.Set()
            lvDownloadState.FileStream.Flush()
            lvDownloadState.FileStream.Close()

            ' The final flag marks the whole job as done. AddToLog moves no progress for it.
            Me.FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), New Object() {"Done.", False, True})
        End If
    End Sub

    ''' <summary>
    ''' FileMode.Create truncates any existing file of the same name. The stream is left open here
    ''' unless there are no chunks; the worker that finishes the last chunk closes it.
    ''' </summary>
    Private Sub StartDownloadFile()

        ' Same lookup as ChunkCount. A missing file ends the download before any local file is
        ' created.
        Dim lvTargetFile As TFileInfo = SelectedFile(FTargetDownloadFileID & ".zip")
        If lvTargetFile Is Nothing Then
            Return
        End If
        Dim lvUploadFileName = lvTargetFile.FileName
        ' Same folder as FTargetDownloadDirectory, without the trailing backslash.
        Dim lvDirectoryName As String = My.Application.Info.DirectoryPath & "\Download"

        If Not Directory.Exists(lvDirectoryName) Then
            Directory.CreateDirectory(lvDirectoryName)
        End If

        ' One stream for all chunks. Each worker seeks to its own offset under MyLock.
        Dim lvFileStream = New FileStream(lvDirectoryName & "\" & lvUploadFileName, FileMode.Create, FileAccess.Write)
        Dim lvChunkSize As Integer = Me.ChunkSize
        ' Read here, before anything is queued, because reading it also seeds the AsyncOpsCount
        ' that the workers count down.
        Dim lvChunkCount As Integer = Me.ChunkCount
        If lvChunkCount = 0 Then lvFileStream.Close()

        ' Caps the process-wide pool at 10 worker and 512 I/O threads, so at most 10 chunks are in
        ' flight at once. The call makes no change if these values are below the pool's minimums
        ' or the processor count.
        ThreadPool.SetMaxThreads(10, 512)

        For lvChunk As Integer = 1 To lvChunkCount

            ' Each work item gets its own state object, carrying the shared stream, the chunk size
            ' used for offsets, and its 1-based chunk number.
            Dim lvState = New DownloadThreadState(String.Empty, lvUploadFileName, lvDirectoryName, lvFileStream, lvChunkSize, lvChunk)
            ThreadPool.QueueUserWorkItem(AddressOf DownloadFilePart, lvState)
        Next

    End Sub

    ''' <summary>
    ''' Point method read from AcMemberSetting in SynchronizeData and bound into the AcCard update
    ''' and insert. It stays 0 when that table has no rows; when it has several, the last row read
    ''' wins.
    ''' </summary>
    Private PointMethod As Decimal = 0
    ''' <summary>
    ''' Runs one member synchronization, reporting through the given bar and label and collecting
    ''' most failures in eRscMaster instead of throwing. The order matters: lookups and point
    ''' settings come first, then the dependency check and the card push. Member settings, which fix
    ''' PointMethod, run next, and the paged member load that uses PointMethod runs last. Later
    ''' stages test eRscMaster.Count, so an error from any earlier stage suppresses lookup deletions
    ''' and page cleanup further on. Exceptions raised during the bulk-copy stage are not caught
    ''' here.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Member Download", Me.SyncProcessBatchID), "", "")
        Dim lvPOSCounterUpload As String = SmartSQLClient.Instance.GetPOSCounterUpload

        ' eRscMaster is passed ByRef. SyncMemberPointSettingStockGroup may replace the list
        ' object, and every later step then works with the list it leaves behind.
        SyncPOSMallMember(pbarMaster, lblProgressStatus, eRscMaster)
        SyncMemberPointSettingStockGroup(pbarMaster, lblProgressStatus, eRscMaster)

        ' The lookup tables whose codes AcCard columns hold (IncomeCode, Race, Occupation,
        ' CardGroup, Area) are refreshed before any member row is written.
        SyncIncome(pbarMaster, lblProgressStatus, eRscMaster)
        SyncInterest(pbarMaster, lblProgressStatus, eRscMaster)
        SyncEthnic(pbarMaster, lblProgressStatus, eRscMaster)
        SyncCusGroup(pbarMaster, lblProgressStatus, eRscMaster)
        SyncOccupation(pbarMaster, lblProgressStatus, eRscMaster)
        SyncArea(pbarMaster, lblProgressStatus, eRscMaster)


        ' Runs after the lookups are in place and before cards are pushed. Its errors only add to
        ' eRscMaster; the card push below runs regardless.
        CheckMasterFileDependancy(eRscMaster)
        '==================================================================================
        'Clean up member master file first
        '==================================================================================

        Dim lvSQLClientCommandMemberMaster As New SmartSQLClientCommand("Exec pfSyncAcCardSelect")
        ' Card rows to push come from pfSyncAcCardSelect through SmartSQLClientCommand, and the
        ' result is kept in dtServerData.
        dtServerData = lvSQLClientCommandMemberMaster.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        ' Each card goes out in its own batch, so one failing card does not block the others.
        ' Errors are collected and the loop moves on.
        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' DoEvents pumps pending window messages for the current thread between rows, so the
            ' form can repaint during a long push.
            Application.DoEvents()

            Dim lvSQL As New System.Text.StringBuilder
            ' Each row is mapped field by field. Blanks in several source columns are replaced
            ' with fixed defaults so the procedure always receives a value; a blank
            ' CustomerTermID, for example, is sent as "CASH".
            Dim lvSmartCommandMemberMaster As SmartCommand = New SmartCommand("Exec pfSyncAcCustomerAddNewOnly @AcCustomerID#s,@AcCustomerName#s,@AcTermID#s,@AcAreaID#s,@AcCusGroupID#s,@AcCusUDGroupID#s,@BillingAddress1#s,@BillingAddress2#s,@BillingAddress3#s,@BillingAddress4#s,@BillingTel1#s,@BillingTel2#s,@BillingFax1#s,@BillingFax2#s,@BillingPostalCode#s,@BillingContact1#s,@BillingContact2#s,@BillingEmail#s,@BillingHomePage#s,@IsActive#s,@Notes#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@AcCustomerNickName#s,@DateOfBirth#t,@IsMember#s,@Gender#s,@MemberNo#s,@MobileNo#s,@IdentityNo#s,@MemberJoinDate#t,@MemberExpireDate#t,@MemberMarriageDate#t,@AcMemberEthnicID#s,@AcMemberIncomeID#s,@AcMemberOccupationID#s,@MemberPointBalance#n,@MemberPointAccumulated#n,@PriceCode#s,@AcSalesmanID#s,@IsGSTRegister#s,@GSTRegisterNumber#s,@IsAllowCreditSalesForPOS#s, @BusinessRegisterNumber#s, @MemberNotes#s, @AcINCardPackageID#s, @IsOptInEReceipt#s, @Salutation#s, @LastName#s")
            With lvSmartCommandMemberMaster
                .SetParameter("AcCustomerID", dr.Item("Code").ToString)
                .SetParameter("AcCustomerName", dr.Item("Name").ToString)

                If dr.Item("CustomerTermID").ToString = "" Then
                    .SetParameter("AcTermID", "CASH")
                Else
                    .SetParameter("AcTermID", dr.Item("CustomerTermID").ToString)
                End If

                .SetParameter("AcAreaID", dr.Item("Area").ToString)
                .SetParameter("AcCusGroupID", dr.Item("CardGroup").ToString)
                .SetParameter("AcCusUDGroupID", "NA")

                .SetParameter("BillingAddress1", dr.Item("Address1").ToString)
                .SetParameter("BillingAddress2", dr.Item("Address2").ToString)
                .SetParameter("BillingAddress3", dr.Item("Address3").ToString)
                .SetParameter("BillingAddress4", dr.Item("Address4").ToString)
                .SetParameter("BillingTel1", dr.Item("Tel1").ToString)
                .SetParameter("BillingTel2", dr.Item("Tel2").ToString)
                .SetParameter("BillingFax1", dr.Item("Fax").ToString)
                .SetParameter("BillingFax2", String.Empty)
                .SetParameter("BillingPostalCode", String.Empty)
                .SetParameter("BillingContact1", dr.Item("Contact1").ToString)
                .SetParameter("BillingContact2", dr.Item("Contact2").ToString)
                .SetParameter("BillingEmail", dr.Item("Email").ToString)
                .SetParameter("BillingHomePage", String.Empty)
                .SetParameter("IsActive", "Y")
                .SetParameter("Notes", String.Empty)

                .SetParameter("CreateBy", dr.Item("CreateBy").ToString)
                .SetParameter("CreateDate", dr.Item("CreateDate").ToString)
                .SetParameter("EditBy", dr.Item("EditBy").ToString)
                .SetParameter("EditDate", dr.Item("EditDate").ToString)
                .SetParameter("Stamp", 0)

                .SetParameter("AcCustomerNickName", dr.Item("Name1").ToString)

                ' A blank DOB is sent as "1899-01-01". The same placeholder date is used below for
                ' a blank marriage date.
                If dr.Item("DOB").ToString = String.Empty Then
                    .SetParameter("DateOfBirth", "1899-01-01")
                Else
                    .SetParameter("DateOfBirth", dr.Item("DOB").ToString)
                End If

                .SetParameter("IsMember", "Y")
                .SetParameter("Gender", dr.Item("Gender").ToString)
                .SetParameter("MemberNo", dr.Item("MemberNo").ToString)
                .SetParameter("MobileNo", dr.Item("HandPhone").ToString)
                .SetParameter("IdentityNo", dr.Item("IcNo").ToString)
                .SetParameter("MemberJoinDate", dr.Item("JoinDate").ToString)
                .SetParameter("MemberExpireDate", dr.Item("ExpireDate").ToString)
                If dr.Item("MarriageDate").ToString = String.Empty Then
                    .SetParameter("MemberMarriageDate", "1899-01-01")
                Else
                    .SetParameter("MemberMarriageDate", dr.Item("MarriageDate").ToString)
                End If
                .SetParameter("AcMemberEthnicID", dr.Item("Race").ToString)

                ' Blank income and occupation codes become "NA". Further down, blank point
                ' balances become 0 and a blank price code becomes 1.
                If dr.Item("IncomeCode").ToString = String.Empty Then
                    .SetParameter("AcMemberIncomeID", "NA")
                Else
                    .SetParameter("AcMemberIncomeID", dr.Item("IncomeCode").ToString)
                End If

                If dr.Item("Occupation").ToString = String.Empty Then
                    .SetParameter("AcMemberOccupationID", "NA")
                Else
                    .SetParameter("AcMemberOccupationID", dr.Item("Occupation").ToString)
                End If

                If dr.Item("PointBal1").ToString = String.Empty Then
                    .SetParameter("MemberPointBalance", 0)
                Else
                    .SetParameter("MemberPointBalance", dr.Item("PointBal1").ToString)
                End If
                If dr.Item("PointBal2").ToString = String.Empty Then
                    .SetParameter("MemberPointAccumulated", 0)
                Else
                    .SetParameter("MemberPointAccumulated", dr.Item("PointBal2").ToString)
                End If
                If dr.Item("PriceCode").ToString = String.Empty Then
                    .SetParameter("PriceCode", 1)
                Else
                    .SetParameter("PriceCode", dr.Item("PriceCode").ToString)
                End If

                .SetParameter("AcSalesmanID", dr.Item("SalesPerson").ToString)

                ' GST registration is inferred from the code. A row with GSTCode "" sends
                ' IsGSTRegister "N" and an empty GSTRegisterNumber; any non-empty code sends "Y"
                ' with that code.
                If dr.Item("GSTCode").ToString = String.Empty Then
                    .SetParameter("IsGSTRegister", "N")
                Else
                    .SetParameter("IsGSTRegister", "Y")
                End If
                .SetParameter("GSTRegisterNumber", dr.Item("GSTCode").ToString)

                .SetParameter("IsAllowCreditSalesForPOS", dr.Item("IsAllowCreditSalesForPOS").ToString)

                .SetParameter("BusinessRegisterNumber", dr.Item("BusinessRegisterNumber").ToString)
                .SetParameter("MemberNotes", dr.Item("Notes").ToString)
                .SetParameter("AcINCardPackageID", dr.Item("AcINCardPackageID").ToString)
                .SetParameter("IsOptInEReceipt", dr.Item("IsOptInEReceipt").ToString)
                .SetParameter("Salutation", dr.Item("Salutation").ToString)
                .SetParameter("LastName", dr.Item("LastName").ToString)
                ' The rendered script is appended rather than run, so the customer row and any
                ' IN-card row reach the server in one ExecuteNonQueryCommand call.
                lvSQL.AppendLine(.GenerateScript(.SQL, False))

                ' IN-card members also get an AcINCardCustomer row keyed by the card code, with
                ' IsRequestSync "N" and a placeholder last-sync date. The NOT EXISTS guard means a
                ' rerun never adds a second row for the same card.
                If dr.Item("IsINCard").ToString = "Y" Then
                    Dim lvSmartCommandMemberMaster2 As SmartCommand = New SmartCommand("INSERT INTO AcINCardCustomer (CardNumber,IsRequestSync,LastSyncDate) SELECT @CardNumber#s,'N','1800-01-01' WHERE NOT EXISTS (SELECT 1 FROM AcINCardCustomer WHERE CardNumber=@CardNumber#s)")
                    lvSmartCommandMemberMaster2.SetParameter("CardNumber", dr.Item("Code").ToString)
                    lvSQL.AppendLine(lvSmartCommandMemberMaster2.GenerateScript(lvSmartCommandMemberMaster2.SQL, False))

                End If
            End With
            ' Per-row list. On the success path it is replaced by the result of the sync mark.
            Dim lvSmartAccErrMsgList = New SmartAccErrMsgList
            Try
                Dim lvSmartCommand As New SmartCommand(lvSQL.ToString)
                ' The check compares counts because eRscMaster may already hold errors from
                ' earlier steps, so testing it for zero would not isolate this card.
                Dim vErrCountBefore As Integer = eRscMaster.Count
                lvSmartCommand.ExecuteNonQueryCommand(eRscMaster)
                ' The card is marked as synced only when its own push added no error. Unmarked
                ' cards are offered again by pfSyncAcCardSelect on the next run.
                If eRscMaster.Count = vErrCountBefore Then
                    Dim lvSmartCommandUpdateSync = New SmartCommand("Exec pfSyncAcCardUpdateSync @Code#s")
                    With lvSmartCommandUpdateSync
                        .SetParameter("Code", dr.Item("Code").ToString)
                        ' .Result blocks until the mark completes, so cards are marked one at a
                        ' time in row order.
                        lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(.GenerateScript(.SQL, False)).Result
                        If lvSmartAccErrMsgList.Count > 0 Then eRscMaster.Add(lvSmartAccErrMsgList.Text)
                    End With
                End If
            Catch ex As Exception
                ' Any exception from the push or the mark is recorded with its full text,
                ' including the stack trace, and the loop continues with the next card.
                lvSmartAccErrMsgList.Add(ex.ToString)
                eRscMaster.Add(lvSmartAccErrMsgList.Text)
            End Try
        Next


        '==================================================================================
        'Sync Member Setting
        '==================================================================================
        Dim lvSmartCommandTC4 As SmartCommand = New SmartCommand(String.Empty)
        ' Member settings are read through SmartCommand. Each row is then applied locally by two
        ' stored procedures.
        lvSmartCommandTC4.SQL = "Select * From AcMemberSetting"
        Dim lvDataTableAcSetting As DataTable = lvSmartCommandTC4.ExecuteDataTable(eRscMaster)
        For Each dr As DataRow In lvDataTableAcSetting.Rows
            ' Values go straight from the row into typed parameters, so a DBNull in the row is
            ' sent as a database null.
            Using lvSqlCmd As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcCardUpdatePointMethod"}
                lvSqlCmd.Parameters.Add("@PointMethod", SqlDbType.NVarChar).Value = dr.Item("PointMethod")
                Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                lvSmartAccErrMsgList = New SmartAccErrMsgList
                lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSqlCmd).Result
                If lvSmartAccErrMsgList.Count > 0 Then eRscMaster.Add(lvSmartAccErrMsgList.Text)
            End Using
            ' Implicit conversion to Decimal. A null PointMethod in the row throws here, and
            ' nothing in this method catches it.
            PointMethod = dr.Item("PointMethod")

            Using lvSqlCmd As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcDefAccMemberSetting"}
                lvSqlCmd.Parameters.Add("@AllowPoint", SqlDbType.NChar).Value = dr.Item("PointCollectionEnabled")
                lvSqlCmd.Parameters.Add("@Points", SqlDbType.Decimal).Value = dr.Item("PointRate")
                lvSqlCmd.Parameters.Add("@PointAmount", SqlDbType.Decimal).Value = dr.Item("PointAmount")
                lvSqlCmd.Parameters.Add("@PointExcludeDiscount", SqlDbType.NChar).Value = dr.Item("PointExcludeDiscount")
                Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                lvSmartAccErrMsgList = New SmartAccErrMsgList
                lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSqlCmd).Result
                If lvSmartAccErrMsgList.Count > 0 Then eRscMaster.Add(lvSmartAccErrMsgList.Text)
            End Using
        Next

        lvSmartCommandTC4.SQL = "Exec pfSyncAcCustomerSelect @AcClientSocketID#s, @IsUpdateOnly#s"
        lvSmartCommandTC4.SetParameter("AcClientSocketID", AcClientSocketID)
        ' The log line records whether this run is a full download or an update-only synchronize.
        If FIsFreshDownloadAll Then
            lvSmartCommandTC4.SetParameter("IsUpdateOnly", "N")
            SmartFileLogger.Instance.WriteToLog("Start (Download All)", "Member Download", "", "")
        Else
            lvSmartCommandTC4.SetParameter("IsUpdateOnly", "Y")
            SmartFileLogger.Instance.WriteToLog("Start (Synchronize)", "Member Download", "", "")

        End If

        Dim lvDataTable As DataTable = Nothing

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member data..."))


        ' Pages are staged per AcClientSocketID, and GetPage lists the pages still waiting for
        ' this client. A page is removed only after it has been applied cleanly, so pages left
        ' over from an interrupted run are picked up again here.
        Dim lvSmartCommandTC01 As New SmartCommand("EXEC pfSyncAcCustomerSelectGetPage @AcClientSocketID#s")
        lvSmartCommandTC01.SetParameter("AcClientSocketID", AcClientSocketID)
        Dim lvDataTablePaging As DataTable = lvSmartCommandTC01.ExecuteDataTable(eRscMaster)

        ' The page list is rebuilt only when no error is pending, including errors left by earlier
        ' stages.
        If eRscMaster.Count = 0 Then
            ' A full download discards any leftover pages, so they are always rebuilt with
            ' IsUpdateOnly "N" and never resumed from an update run.
            If FIsFreshDownloadAll Then
                lvDataTablePaging.Rows.Clear()
            End If
            ' With no pages waiting, the server is asked to build them for this client and the
            ' list is read again. If leftover pages exist on an update run, they are resumed
            ' without rebuilding.
            If lvDataTablePaging.Rows.Count = 0 Then
                Dim lvSmartCommandTC02 As New SmartCommand("EXEC pfSyncAcCustomerSelectBuildPage @AcClientSocketID#s, @IsUpdateOnly#s")
                lvSmartCommandTC02.SetParameter("AcClientSocketID", AcClientSocketID)
                If FIsFreshDownloadAll Then
                    lvSmartCommandTC02.SetParameter("IsUpdateOnly", "N")
                Else
                    lvSmartCommandTC02.SetParameter("IsUpdateOnly", "Y")
                End If

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Building member data pages..."))
                lvSmartCommandTC02.ExecuteNonQueryCommand(eRscMaster)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member data pages..."))
                lvDataTablePaging = lvSmartCommandTC01.ExecuteDataTable(eRscMaster)
            Else
            End If
        End If

        ' Progress here counts pages, not member rows.
        Dim lvMaximum As Integer = lvDataTablePaging.Rows.Count
        Dim lvJobDone As Integer = 0
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, lvMaximum)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member data..."))

        '--------------------------------------------------------------------------------------------------
        For Each dr As DataRow In lvDataTablePaging.Rows
            lvJobDone += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, lvJobDone)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, lvMaximum)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member data [{0}/{1} pages]...", lvJobDone.ToString, lvMaximum.ToString))

            ' The page number selects the rows to fetch and, once they are applied, the page to
            ' delete.
            Dim lvPageNumber As Integer = Convert.ToInt32(dr.Item("PageNumber"))

            Dim lvSmartCommandTC1 As New SmartCommand("EXEC pfSyncAcCustomerSelectGetResultByPage @AcClientSocketID#s, @PageNumber#n")
            lvSmartCommandTC1.SetParameter("AcClientSocketID", AcClientSocketID)
            lvSmartCommandTC1.SetParameter("PageNumber", lvPageNumber)

            ' One page of customer rows, which is copied next into the staging table
            ' DynaModAcCardByPage.
            lvDataTable = lvSmartCommandTC1.ExecuteDataTable(eRscMaster)

            ' Any error, whether from this fetch or from an earlier stage, stops the page loop
            ' before anything is written for this page.
            With eRscMaster
                If .Count > 0 Then
                    Exit For
                End If
            End With

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Saving member records..."))

            'Apply the member record using sqlbulkcopy
            Using vvDestinationConnection As New SqlConnection(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                ' The Finally only closes the connection; there is no Catch, so an exception here
                ' escapes SynchronizeData and later pages are not processed.
                Try
                    ' Recreates the staging table empty for each page, so rows from the previous
                    ' page never mix in.
                    SmartSQLClient.Instance.DropAndCreateTableAcCardByPage()
                    vvDestinationConnection.Open()
                    ' BulkCopyTimeout is in seconds, so one page may take up to 30 minutes. With
                    ' no ColumnMappings, columns are matched by position, so the page result's
                    ' column order must line up with DynaModAcCardByPage.
                    Dim bulkCopy As SqlBulkCopy = New SqlBulkCopy(vvDestinationConnection) With {.BulkCopyTimeout = 1800}

                    bulkCopy.DestinationTableName = "DynaModAcCardByPage"
                    bulkCopy.WriteToServer(lvDataTable)
                    bulkCopy.Close()

                    Dim lvSqlClientCommand2 As SmartSQLClientCommand

                    ' XACT_ABORT ON makes any runtime error roll back the whole transaction, so
                    ' the update applies to all staged rows or to none.
                    Dim lvSB2 As New StringBuilder
                    With lvSB2
                        .AppendLine("SET NOCOUNT ON")
                        .AppendLine("SET XACT_ABORT ON")
                        .AppendLine("BEGIN TRAN")
                        .AppendLine("UPDATE AcCard")
                        .AppendLine("SET")
                        .AppendLine("Name = b.AcCustomerName, Address1 = b.BillingAddress1, Address2 = b.BillingAddress2, Address3 = b.BillingAddress3,Address4 = b.BillingAddress4, ")
                        .AppendLine("Area = b.AcAreaID, Tel1 = b.BillingTel1, Tel2 = b.BillingTel2, Fax = b.BillingFax1, ")
                        .AppendLine("Email = b.BillingEmail, Password = NULL, Race = b.AcMemberEthnicID, DOB = b.DateOfBirth, Occupation = b.AcMemberOccupationID, MaritalStatus = NULL, IncomeCode = b.AcMemberIncomeID, CreateBy = b.CreateBy, ")
                        .AppendLine("CreateDate = b.CreateDate, EditBy = b.EditBy, EditDate = b.EditDate, SalesPerson = b.AcSalesmanID, Gender = b.Gender, Name1 = b.AcCustomerNickName, HandPhone = b.MobileNo, Contact1 = b.BillingContact1, ")
                        ' PointMethod rule: non-IN-card members and IN-card types '2', '3', '6'
                        ' and '8' get @PointMethod, and other IN-card types get 0. A row with
                        ' IsINCard NULL fails both tests, because NULL <> 'Y' is not true in SQL,
                        ' and also gets 0.
                        .AppendLine("Contact2 = b.BillingContact2, AllowExceed = 'N', IsNew = 'N', IsMember = b.IsMember, ICNo = b.IdentityNo, MemberNo = b.MemberNo, PointMethod = Case when ((b.IsINCard='Y' and b.INCardCardType in('2','3','6','8')) or (b.IsINCard<>'Y')) then @PointMethod#n else 0 End, PriceCode = b.PriceCode, ")
                        .AppendLine("CustomerDiscount1 = 0,CustomerDiscount2 = 0,CustomerDiscount3 = 0, CustomerDiscount4 = 0, ")
                        .AppendLine("CardGroup = b.AcCusGroupID, CustomerTermID = b.AcTermID, JoinDate = b.MemberJoinDate, ExpireDate = b.MemberExpireDate, MarriageDate = b.MemberMarriageDate, PointBal1 = b.MemberPointBalance, PointBal2 = b.MemberPointAccumulated, ")
                        .AppendLine("Notes = b.Notes, Active = b.IsActive, CardGroupDiscValue = 0, IsCardGroupDisc = 'N', IsINCard = b.IsINCard, sIsGST = b.IsGSTRegister, GSTCode = b.GSTRegisterNumber, ")
                        .AppendLine("IsAllowCreditSalesForPOS = b.IsAllowCreditSalesForPOS, BusinessRegisterNumber = b.BusinessRegisterNumber, AcINCardPackageID = b.AcINCardPackageID, INCardCardType = b.INCardCardType, INCardStampEnable = b.INCardStampEnable, AcStockPriceBookMID = b.AcStockPriceBookMID, IsOptInEReceipt = b.IsOptInEReceipt, Salutation = b.Salutation, LastName = b.LastName ")
                        ' Only codes already in AcCard are touched by this join. Password,
                        ' MaritalStatus, AllowExceed, IsNew, the four discounts and the card-group
                        ' discount are reset to fixed values on every sync.
                        .AppendLine("FROM AcCard a JOIN DynaModAcCardByPage b ON b.AcCustomerID = a.Code ")
                        .AppendLine("COMMIT")
                    End With
                    lvSqlClientCommand2 = New SmartSQLClientCommand(lvSB2.ToString)
                    ' Bound as a Double. The same value is bound again into the insert below.
                    lvSqlClientCommand2.SetParameter("PointMethod", Convert.ToDouble(PointMethod))
                    lvSqlClientCommand2.ExecuteNonQueryCommand(eRscMaster)

                    Dim lvSqlClientCommand As SmartSQLClientCommand

                    Dim lvSB As New StringBuilder
                    With lvSB
                        .AppendLine("SET NOCOUNT ON")
                        .AppendLine("SET XACT_ABORT ON")
                        .AppendLine("BEGIN TRAN")
                        ' Runs after the update, so each staged row is written once: the update
                        ' has handled existing codes, and the NOT EXISTS filter inserts only the
                        ' rest. Its own transaction means a failure here does not undo the
                        ' committed update.
                        .AppendLine("Insert Into AcCard")
                        .AppendLine("(Code,Name,Address1,Address2,Address3,Address4,Area,Tel1,Tel2,Fax,")
                        .AppendLine("Email,Password,Race,DOB,Occupation,MaritalStatus,IncomeCode,CreateBy,")
                        .AppendLine("CreateDate,EditBy,EditDate,SalesPerson,Gender,Name1,HandPhone,Contact1,")
                        .AppendLine("Contact2,AllowExceed,IsNew,IsMember,ICNo,MemberNo,PointMethod,PriceCode,")
                        .AppendLine("CustomerDiscount1,CustomerDiscount2,CustomerDiscount3,CustomerDiscount4,")
                        .AppendLine("CardGroup,CustomerTermID,JoinDate,ExpireDate,MarriageDate,PointBal1,PointBal2,")
                        .AppendLine("Notes,Active,CardGroupDiscValue,IsCardGroupDisc,IsINCard,sIsGST,GSTCode,")
                        .AppendLine("IsAllowCreditSalesForPOS, BusinessRegisterNumber,AcINCardPackageID,INCardCardType,INCardStampEnable,AcStockPriceBookMID,IsOptInEReceipt, Salutation, LastName)")
                        .AppendLine("Select a.AcCustomerID,a.AcCustomerName,a.BillingAddress1,a.BillingAddress2,a.BillingAddress3,")
                        .AppendLine("a.BillingAddress4,a.AcAreaID,a.BillingTel1,a.BillingTel2,a.BillingFax1,a.BillingEmail,")
                        .AppendLine("NULL,a.AcMemberEthnicID,a.DateOfBirth,a.AcMemberOccupationID,NULL,a.AcMemberIncomeID,")
                        .AppendLine("a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.AcSalesmanID,a.Gender,a.AcCustomerNickName,")
                        .AppendLine("a.MobileNo,a.BillingContact1,a.BillingContact2,'N','N',a.IsMember,a.IdentityNo,a.MemberNo,")
                        .AppendLine("Case when ((a.IsINCard='Y' and a.INCardCardType in('2','3','6','8')) or (a.IsINCard<>'Y')) then @PointMethod#n else 0 End as PointMethod,a.PriceCode,'0','0','0','0',a.AcCusGroupID,a.AcTermID,a.MemberJoinDate,")
                        .AppendLine("a.MemberExpireDate,a.MemberMarriageDate,a.MemberPointBalance,a.MemberPointAccumulated,")
                        .AppendLine("a.Notes,a.IsActive,'0','N',a.IsINCard,a.IsGSTRegister,a.GSTRegisterNumber, a.IsAllowCreditSalesForPOS,")
                        .AppendLine("a.BusinessRegisterNumber,a.AcINCardPackageID,a.INCardCardType,a.INCardStampEnable,a.AcStockPriceBookMID, a.IsOptInEReceipt,")
                        .AppendLine("a.Salutation, a.LastName")
                        .AppendLine("From DynaModAcCardByPage a ")
                        .AppendLine("WHERE NOT EXISTS(SELECT 1 FROM AcCard x WHERE x.Code = a.AcCustomerID)")
                        .AppendLine("COMMIT")
                    End With
                    lvSqlClientCommand = New SmartSQLClientCommand(lvSB.ToString)
                    lvSqlClientCommand.SetParameter("PointMethod", Convert.ToDouble(PointMethod))
                    lvSqlClientCommand.ExecuteNonQueryCommand(eRscMaster)

                Finally
                    vvDestinationConnection.Close()
                End Try
            End Using

            ' The page is deleted from the page list only when every step so far succeeded.
            ' Otherwise it stays and is fetched again on the next run.
            If eRscMaster.Count = 0 Then
                Dim lvSmartCommandTC2 As New SmartCommand("EXEC pfSyncAcCustomerSelectDeletePage @AcClientSocketID#s, @PageNumber#n")
                lvSmartCommandTC2.SetParameter("AcClientSocketID", AcClientSocketID)
                lvSmartCommandTC2.SetParameter("PageNumber", lvPageNumber)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up member page [{0}/{1} pages]...", lvJobDone.ToString, lvMaximum.ToString))

                lvSmartCommandTC2.ExecuteNonQueryCommand(eRscMaster)

            End If

            ' Errors from the apply or the delete end the loop, and the remaining pages stay
            ' queued.
            With eRscMaster
                If .Count > 0 Then
                    Exit For
                End If
            End With
        Next

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))

        ' When errors were collected, the end log entry carries their text.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Member Download", Me.SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Member Download", Me.SyncProcessBatchID), "", "")
        End If


    End Sub

    ''' <summary>
    ''' Mirrors AcMemberIncome into AcIncome in two passes. First every source row is added or
    ''' updated by a procedure; then every AcIncome code absent from the source rows is deleted. For
    ''' example, local codes A, B and C against source rows A and C delete B. Errors from single
    ''' rows are collected and the pass continues.
    ''' </summary>
    Private Sub SyncIncome(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (income) data...")
        Dim lvSmartCommand As New SmartCommand("Select * From AcMemberIncome")
        Dim dt As DataTable = lvSmartCommand.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (income) data...")
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim lvSmartCommandAddNewUpdate As New SmartSQLClientCommand("Exec pfSyncAcIncomeAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")
            lvSmartCommandAddNewUpdate.SetParameter("Code", dr.Item("AcMemberIncomeID").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("Description", dr.Item("AcMemberIncomeDesc").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateBy", dr.Item("CreateBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateDate", dr.Item("CreateDate").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditBy", dr.Item("EditBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditDate", dr.Item("EditDate").ToString)

            Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
            ' .Result blocks until each upsert finishes before the next row is sent.
            lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandAddNewUpdate.GenerateScript(lvSmartCommandAddNewUpdate.SQL)).Result

            If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
        Next

        Dim lvSmartCommand2 As New SmartSQLClientCommand("Select Code From AcIncome")
        Dim dt2 As DataTable = lvSmartCommand2.ExecuteDataTable(erscMaster)
        ' Skipped when any error is pending, including errors from earlier steps, so a failed or
        ' partial read of the source never leads to local codes being deleted.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)
            For Each dr As DataRow In dt2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The filter runs in memory against the source DataTable through DataTable.Select,
                ' with the code rendered into the filter text by GenerateScript.
                Dim lvSmartCommandFindRow As New SmartCommand("AcMemberIncomeID = @Code#s")
                lvSmartCommandFindRow.SetParameter("Code", dr.Item("Code").ToString)
                Dim lvRowFound = dt.Select(lvSmartCommandFindRow.GenerateScript(lvSmartCommandFindRow.SQL, False))
                If lvRowFound.Length = 0 Then
                    Dim lvSmartCommandDelete As New SmartSQLClientCommand("Delete From AcIncome Where Code = @Code#s")
                    lvSmartCommandDelete.SetParameter("Code", dr.Item("Code").ToString)
                    Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                    lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandDelete.GenerateScript(lvSmartCommandDelete.SQL)).Result
                    If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same two-pass mirror as SyncIncome, from AcMemberInterest into AcInterest, matched on
    ''' AcMemberInterestID.
    ''' </summary>
    Private Sub SyncInterest(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (interest) data...")
        Dim lvSmartCommand As New SmartCommand("Select * From AcMemberInterest")
        Dim dt As DataTable = lvSmartCommand.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (interest) data...")
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim lvSmartCommandAddNewUpdate As New SmartSQLClientCommand("Exec pfSyncAcInterestAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")
            lvSmartCommandAddNewUpdate.SetParameter("Code", dr.Item("AcMemberInterestID").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("Description", dr.Item("AcMemberInterestDesc").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateBy", dr.Item("CreateBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateDate", dr.Item("CreateDate").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditBy", dr.Item("EditBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditDate", dr.Item("EditDate").ToString)

            Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
            lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandAddNewUpdate.GenerateScript(lvSmartCommandAddNewUpdate.SQL)).Result

            If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
        Next

        Dim lvSmartCommand2 As New SmartSQLClientCommand("Select Code From AcInterest")
        Dim dt2 As DataTable = lvSmartCommand2.ExecuteDataTable(erscMaster)
        ' Like the other lookups, the delete pass depends on an empty error list at this point,
        ' not just on this method's own errors.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)
            For Each dr As DataRow In dt2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim lvSmartCommandFindRow As New SmartCommand("AcMemberInterestID = @Code#s")
                lvSmartCommandFindRow.SetParameter("Code", dr.Item("Code").ToString)
                Dim lvRowFound = dt.Select(lvSmartCommandFindRow.GenerateScript(lvSmartCommandFindRow.SQL, False))
                If lvRowFound.Length = 0 Then
                    Dim lvSmartCommandDelete As New SmartSQLClientCommand("Delete From AcInterest Where Code = @Code#s")
                    lvSmartCommandDelete.SetParameter("Code", dr.Item("Code").ToString)
                    Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                    lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandDelete.GenerateScript(lvSmartCommandDelete.SQL)).Result
                    If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for ethnic codes, which are written to AcRace. AcCard's Race column holds these
    ''' codes.
    ''' </summary>
    Private Sub SyncEthnic(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (ethnic) data...")
        Dim lvSmartCommand As New SmartCommand("Select * From AcMemberEthnic")
        Dim dt As DataTable = lvSmartCommand.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (ethnic) data...")
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim lvSmartCommandAddNewUpdate As New SmartSQLClientCommand("Exec pfSyncAcRaceAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")
            lvSmartCommandAddNewUpdate.SetParameter("Code", dr.Item("AcMemberEthnicID").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("Description", dr.Item("AcMemberEthnicDesc").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateBy", dr.Item("CreateBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateDate", dr.Item("CreateDate").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditBy", dr.Item("EditBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditDate", dr.Item("EditDate").ToString)

            Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
            lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandAddNewUpdate.GenerateScript(lvSmartCommandAddNewUpdate.SQL)).Result

            If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
        Next

        Dim lvSmartCommand2 As New SmartSQLClientCommand("Select Code From AcRace")
        Dim dt2 As DataTable = lvSmartCommand2.ExecuteDataTable(erscMaster)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)
            For Each dr As DataRow In dt2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' Source rows are keyed by AcMemberEthnicID, while local rows are keyed by Code.
                Dim lvSmartCommandFindRow As New SmartCommand("AcMemberEthnicID = @Code#s")
                lvSmartCommandFindRow.SetParameter("Code", dr.Item("Code").ToString)
                Dim lvRowFound = dt.Select(lvSmartCommandFindRow.GenerateScript(lvSmartCommandFindRow.SQL, False))
                If lvRowFound.Length = 0 Then
                    Dim lvSmartCommandDelete As New SmartSQLClientCommand("Delete From AcRace Where Code = @Code#s")
                    lvSmartCommandDelete.SetParameter("Code", dr.Item("Code").ToString)
                    Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                    lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandDelete.GenerateScript(lvSmartCommandDelete.SQL)).Result
                    If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same pattern from AcCusGroup into AcCardGroup, matched on AcCusGroupID. AcCard's CardGroup
    ''' column holds these codes.
    ''' </summary>
    Private Sub SyncCusGroup(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (group) data...")
        Dim lvSmartCommand As New SmartCommand("Select * From AcCusGroup")
        Dim dt As DataTable = lvSmartCommand.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (applying) data...")
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim lvSmartCommandAddNewUpdate As New SmartSQLClientCommand("Exec pfSyncAcCardGroupAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")
            lvSmartCommandAddNewUpdate.SetParameter("Code", dr.Item("AcCusGroupID").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("Description", dr.Item("AcCusGroupDesc").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateBy", dr.Item("CreateBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateDate", dr.Item("CreateDate").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditBy", dr.Item("EditBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditDate", dr.Item("EditDate").ToString)

            Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
            lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandAddNewUpdate.GenerateScript(lvSmartCommandAddNewUpdate.SQL)).Result

            If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
        Next

        Dim lvSmartCommand2 As New SmartSQLClientCommand("Select Code From AcCardGroup")
        Dim dt2 As DataTable = lvSmartCommand2.ExecuteDataTable(erscMaster)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)
            For Each dr As DataRow In dt2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim lvSmartCommandFindRow As New SmartCommand("AcCusGroupID = @Code#s")
                lvSmartCommandFindRow.SetParameter("Code", dr.Item("Code").ToString)
                Dim lvRowFound = dt.Select(lvSmartCommandFindRow.GenerateScript(lvSmartCommandFindRow.SQL, False))
                If lvRowFound.Length = 0 Then
                    Dim lvSmartCommandDelete As New SmartSQLClientCommand("Delete From AcCardGroup Where Code = @Code#s")
                    lvSmartCommandDelete.SetParameter("Code", dr.Item("Code").ToString)
                    Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                    lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandDelete.GenerateScript(lvSmartCommandDelete.SQL)).Result
                    If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same pattern from AcMemberOccupation into AcOccupation, matched on AcMemberOccupationID.
    ''' </summary>
    Private Sub SyncOccupation(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (occupation) data...")
        Dim lvSmartCommand As New SmartCommand("Select * From AcMemberOccupation")
        Dim dt As DataTable = lvSmartCommand.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (occupation) data...")
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim lvSmartCommandAddNewUpdate As New SmartSQLClientCommand("Exec pfSyncAcOccupationAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")
            lvSmartCommandAddNewUpdate.SetParameter("Code", dr.Item("AcMemberOccupationID").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("Description", dr.Item("AcMemberOccupationDesc").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateBy", dr.Item("CreateBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateDate", dr.Item("CreateDate").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditBy", dr.Item("EditBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditDate", dr.Item("EditDate").ToString)

            Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
            lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandAddNewUpdate.GenerateScript(lvSmartCommandAddNewUpdate.SQL)).Result

            If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
        Next

        Dim lvSmartCommand2 As New SmartSQLClientCommand("Select Code From AcOccupation")
        Dim dt2 As DataTable = lvSmartCommand2.ExecuteDataTable(erscMaster)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)
            For Each dr As DataRow In dt2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim lvSmartCommandFindRow As New SmartCommand("AcMemberOccupationID = @Code#s")
                lvSmartCommandFindRow.SetParameter("Code", dr.Item("Code").ToString)
                Dim lvRowFound = dt.Select(lvSmartCommandFindRow.GenerateScript(lvSmartCommandFindRow.SQL, False))
                If lvRowFound.Length = 0 Then
                    Dim lvSmartCommandDelete As New SmartSQLClientCommand("Delete From AcOccupation Where Code = @Code#s")
                    lvSmartCommandDelete.SetParameter("Code", dr.Item("Code").ToString)
                    Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                    lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandDelete.GenerateScript(lvSmartCommandDelete.SQL)).Result
                    If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for areas. Source and local tables are both named AcArea, read through
    ''' SmartCommand and SmartSQLClientCommand respectively.
    ''' </summary>
    Private Sub SyncArea(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (area) data...")
        Dim lvSmartCommand As New SmartCommand("Select * From AcArea")
        Dim dt As DataTable = lvSmartCommand.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (area) data...")
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim lvSmartCommandAddNewUpdate As New SmartSQLClientCommand("Exec pfSyncAcAreaAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")
            lvSmartCommandAddNewUpdate.SetParameter("Code", dr.Item("AcAreaID").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("Description", dr.Item("AcAreaDesc").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateBy", dr.Item("CreateBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("CreateDate", dr.Item("CreateDate").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditBy", dr.Item("EditBy").ToString)
            lvSmartCommandAddNewUpdate.SetParameter("EditDate", dr.Item("EditDate").ToString)

            Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
            lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandAddNewUpdate.GenerateScript(lvSmartCommandAddNewUpdate.SQL)).Result

            If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
        Next

        Dim lvSmartCommand2 As New SmartSQLClientCommand("Select Code From AcArea")
        Dim dt2 As DataTable = lvSmartCommand2.ExecuteDataTable(erscMaster)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt2.Rows.Count)
            For Each dr As DataRow In dt2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Dim lvSmartCommandFindRow As New SmartCommand("AcAreaID = @Code#s")
                lvSmartCommandFindRow.SetParameter("Code", dr.Item("Code").ToString)
                Dim lvRowFound = dt.Select(lvSmartCommandFindRow.GenerateScript(lvSmartCommandFindRow.SQL, False))
                If lvRowFound.Length = 0 Then
                    Dim lvSmartCommandDelete As New SmartSQLClientCommand("Delete From AcArea Where Code = @Code#s")
                    lvSmartCommandDelete.SetParameter("Code", dr.Item("Code").ToString)
                    Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                    lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandDelete.GenerateScript(lvSmartCommandDelete.SQL)).Result
                    If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Upserts the mall member entries for this location only, one procedure call per row with
    ''' typed parameters and a 120-second timeout. There is no deletion pass, so entries removed at
    ''' the source stay in the local table.
    ''' </summary>
    Private Sub SyncPOSMallMember(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Mall Member data...")
        Dim lvSmartCommand As New SmartCommand("SELECT * FROM AcPOSMallMember WHERE AcLocationID = @AcLocationID#s")
        ' The location comes from SmartClientEmbeddedDB, so only rows for that location are
        ' fetched.
        lvSmartCommand.SetParameter("AcLocationID", SmartClientEmbeddedDB.Instance.AcLocationID)
        Dim dt As DataTable = lvSmartCommand.ExecuteDataTable(erscMaster)
        Dim lvCountRecord As Integer = 0
        Dim lvTotalRecord As Integer = dt.Rows.Count

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Mall Member data...")
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            lvCountRecord += 1
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying mall member [{0}/{1}]...", lvCountRecord.ToString, lvTotalRecord.ToString))

            Application.DoEvents()
            Using lvSmartCommandMemberLevelCommandCheck As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcPOSMallMemberAddNewUpdateExists", .CommandTimeout = 120}
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@AcPOSMallMemberID", SqlDbType.NVarChar).Value = dr.Item("AcPOSMallMemberID").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@AcPOSMallMemberDesc", SqlDbType.NVarChar).Value = dr.Item("AcPOSMallMemberDesc").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@MallMemberType", SqlDbType.NVarChar).Value = dr.Item("MallMemberType").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@AcCustomerID", SqlDbType.NVarChar).Value = dr.Item("AcCustomerID").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = dr.Item("AcLocationID").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr.Item("IsActive").ToString
                ' Convert.ToInt32 and, below, Convert.ToDateTime throw on a null value, so a null
                ' colour, CreateDate, EditDate or Stamp raises an exception that this method does
                ' not catch.
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@DisplayButtonBgColor", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("DisplayButtonBgColor"))
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@DisplayButtonText", SqlDbType.NVarChar).Value = dr.Item("DisplayButtonText").ToString
                ' The image is passed as-is, so a null image is stored as null.
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@DisplayButtonImage", SqlDbType.VarBinary).Value = dr.Item("DisplayButtonImage")
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@IsForceCardNo", SqlDbType.NVarChar).Value = dr.Item("IsForceCardNo").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@IsForceMobileNo", SqlDbType.NVarChar).Value = dr.Item("IsForceMobileNo").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("CreateDate"))
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy").ToString
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(dr.Item("EditDate"))
                lvSmartCommandMemberLevelCommandCheck.Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(dr.Item("Stamp"))

                Dim lvSmartAccErrMsgList = New SmartAccErrMsgList
                lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSmartCommandMemberLevelCommandCheck).Result
                If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Replaces AcGroup with the stock groups and their point rates. When no error is pending,
    ''' AcGroup is truncated and erscMaster is reassigned to the result list of the truncate, so the
    ''' caller's variable then refers to that new list. With an error pending, the truncate is
    ''' skipped and rows are upserted over the existing contents.
    ''' </summary>
    Private Sub SyncMemberPointSettingStockGroup(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        '==================================================================================
        'Sync Stock Group for point information
        '==================================================================================
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Stock Group Member Point data...")
        Dim lvSmartCommand As New SmartCommand("Exec pfSyncAcStockGroupSelect @AcClientSocketID#s, @IsUpdateOnly#s")
        lvSmartCommand.SetParameter("AcClientSocketID", AcClientSocketID)
        ' IsUpdateOnly "N" asks for every stock group, which matches the truncate below that
        ' empties the table before the rows are written back.
        lvSmartCommand.SetParameter("IsUpdateOnly", "N")
        Dim dt As DataTable = lvSmartCommand.ExecuteDataTable(erscMaster)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Stock Group Member Point data...")

        If erscMaster.Count = 0 Then
            erscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync("Truncate Table AcGroup").Result
        End If

        For Each dr As DataRow In dt.Rows
            Using lvSqlCmd As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "pfSyncAcGroupAddNewUpdateExists"}
                lvSqlCmd.Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr.Item("AcStockGroupID")
                lvSqlCmd.Parameters.Add("@Description", SqlDbType.NVarChar).Value = dr.Item("AcStockGroupDesc")
                lvSqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                lvSqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                lvSqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                lvSqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")
                lvSqlCmd.Parameters.Add("@Points", SqlDbType.Decimal).Value = dr.Item("PointRate")
                lvSqlCmd.Parameters.Add("@PointAmount", SqlDbType.Decimal).Value = dr.Item("PointAmount")
                ' Every row synced here is marked as a non-default stock group.
                lvSqlCmd.Parameters.Add("@StockDefault", SqlDbType.NChar).Value = "N"
                Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
                lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSqlCmd).Result
                If lvSmartAccErrMsgList.Count > 0 Then erscMaster.Add(lvSmartAccErrMsgList.Text)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Runs pfiCenterAcCardDependancyCheck and folds any error text it returns into eRscMaster as
    ''' one entry.
    ''' </summary>
    Private Sub CheckMasterFileDependancy(ByRef eRscMaster As SmartAccErrMsgList)
        Dim lvSqlClientCommand As New SmartSQLClientCommand("Exec pfiCenterAcCardDependancyCheck")
        Dim lvSmartAccErrMsgList As New SmartAccErrMsgList
        lvSmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(lvSqlClientCommand.GenerateScript(lvSqlClientCommand.SQL)).Result
        If lvSmartAccErrMsgList.Count > 0 Then eRscMaster.Add(lvSmartAccErrMsgList.Text)
    End Sub
End Class
