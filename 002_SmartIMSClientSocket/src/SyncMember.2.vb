' Pulls member master data and its lookup tables from the server into the local database, and
' pushes locally created members and optical records back. SynchronizeData runs the steps in a
' fixed order. The paged member download in SyncMember_V2 must follow the member-settings step,
' because it writes the PointMethod that step stores. Every step appends error text to one
' SmartAccErrMsgList passed by reference, and later steps test its Count, so an early error can
' suppress deletes and member application further on. A separate chunked download queues
' thread-pool work items that share one stream, one lock and one countdown counter.
Imports System.IO
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Xml
Imports SmartAccLibrary.SmartStdAccLib
Imports SmartIMSClientSocket.SmartIMSLibrary

''' <summary>
''' Inherits SmartSync. The code uses AcClientSocketID to scope the server's selection and paging
''' procedures to this client, SyncProcessBatchID to tag log lines, and the InvokeIfRequired_
''' helpers to update the progress bar and status label. Fields such as PointMethod,
''' FTargetDownloadFileID and strLocationIDDown carry state from one step to the next, so the steps
''' share one instance.
''' </summary>
Public Class SyncMember
    Inherits SmartSync

    ''' <summary>
    ''' Base name of the temporary archive exchanged with the server and of the XML extracted from
    ''' it. The GUID suffix gives each name a unique value, so files from different instances or
    ''' runs do not share a name. SyncMember_V1 assigns a fresh GUID again before each bulk
    ''' download, and ChunkCount and StartDownloadFile look up "&lt;ID&gt;.zip" by this same value.
    ''' </summary>
    Dim FTargetDownloadFileID As String = "Member-" & System.Guid.NewGuid.ToString
    ''' <summary>
    ''' Ends in a backslash, so SyncMember_V1 appends file names to it directly, as in directory
    ''' &amp; ID &amp; ".zip". StartDownloadFile builds its own path without the trailing separator
    ''' and inserts one itself, so the two paths reach the same folder by different concatenation.
    ''' </summary>
    Dim FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath + "\Download\"
    ''' <summary>
    ''' Form used by the chunked-download path. Its pbarMaster gets its maximum from ChunkCount and
    ''' is advanced by AddToLog, and its Invoke carries worker-thread callbacks onto the form's
    ''' thread.
    ''' </summary>
    Dim FMyUI As cli90110SyncMember

    ''' <summary>
    ''' Point method taken from the server's AcMemberSetting rows during SynchronizeData. When that
    ''' table has several rows, the last row processed wins. When it has none, the value stays 0.
    ''' Every member row inserted or updated afterwards, in either member download, receives this
    ''' value as its PointMethod, whatever the server row says.
    ''' </summary>
    Private PointMethod As Decimal = 0
    Private strLocationIDDown As String = SmartSQLClient.Instance.GetPOSCounterDownload
    ''' <summary>
    ''' Stores the flag that selects a full download over an incremental one. A full download
    ''' rebuilds member pages, collects every server code so that absent local members can be
    ''' deleted, and fetches optical records without the last-sync date filter.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' Shared by all instances. DownloadFilePart holds it around the seek-and-write pair on the one
    ''' FileStream, so a chunk written by one thread cannot land at an offset set by another.
    ''' </summary>
    Private Shared MyLock As New Object
    ''' <summary>
    ''' Number of chunk work items still outstanding. ChunkCount sets it and each DownloadFilePart
    ''' decrements it atomically, and the thread that brings it to zero flushes and closes the
    ''' stream. The field is Shared, so one counter serves every instance at the same time.
    ''' </summary>
    Private Shared AsyncOpsCount As Integer = 0
    ''' <summary>
    ''' Set by whichever chunk finishes last. Being an AutoResetEvent, each Set releases one waiting
    ''' thread and then resets by itself.
    ''' </summary>
    Private Shared AsyncOpsAreDoneEvent As New AutoResetEvent(False)
    ''' <summary>
    ''' Parses a size literal with an optional B, K or M suffix into a byte count. For "64K", the K
    ''' suffix sets the multiplier to 1024, the suffix is stripped to leave "64", and 64 * 1024
    ''' gives 65536. A plain number is read as bytes with multiplier 1.
    ''' </summary>
    Public ReadOnly Property ChunkSize As Integer
        Get
            Dim sSize As String = "64K"
            ' A blank literal fails here with a plain Exception before any parsing, so callers
            ' never receive a zero chunk size from this property.
            If sSize.Trim.Length = 0 Then Throw New Exception("Chunk size should be specified.")
            Dim nSize As Integer = 1
            ' The multiplier is read from the last character before that character is removed
            ' below. A B suffix matches neither test here and leaves the multiplier at 1, so
            ' "512B" parses to 512.
            If sSize.EndsWith("K") Then nSize = 1024
            If sSize.EndsWith("M") Then nSize = 1024 * 1024
            Dim u As String = sSize.Substring(sSize.Length - 1)
            ' Only the three unit letters are stripped. Any other trailing character stays in the
            ' text, and Convert.ToInt32 then raises a FormatException, which reaches whoever read
            ' ChunkSize.
            If u = "B" OrElse u = "K" OrElse u = "M" Then sSize = sSize.Remove(sSize.Length - 1)
            Return Convert.ToInt32(sSize) * nSize
        End Get
    End Property

    ''' <summary>
    ''' Computes how many ChunkSize pieces cover the server-side archive, rounding up. As side
    ''' effects it sets the form's progress maximum and primes the shared AsyncOpsCount countdown.
    ''' Worked example: a 200000-byte file gives Floor(200000 / 65536) = 3 full chunks plus a
    ''' 3392-byte remainder, so 4. When the archive is not listed, it returns 0 without touching the
    ''' counter or the bar.
    ''' </summary>
    Public ReadOnly Property ChunkCount As Integer
        Get
            ' Uses the default indexer on Me, which asks the server file list for the first entry
            ' named exactly "<ID>.zip".
            Dim FI As TFileInfo = Me.SelectedFile(Me.FTargetDownloadFileID & ".zip")
            If FI Is Nothing Then Return 0
            ' The slash operator divides in floating point, so Floor is applied before the
            ' implicit conversion to Integer. The implicit conversion on its own would round to
            ' the nearest whole number: 3.05 chunks would become 3 either way, but 3.6 would
            ' become 4 rather than 3.
            Dim ChunksCount As Integer = Math.Floor(FI.Size / Me.ChunkSize)
            ' Adds one partial chunk for any leftover bytes. An exact multiple such as 131072
            ' bytes gives Floor = 2 and a remainder of 0, so no extra chunk is counted.
            If FI.Size Mod Me.ChunkSize <> 0 Then ChunksCount += 1
            FMyUI.pbarMaster.Properties.Maximum = ChunksCount
            ' Every read of this property overwrites the countdown with the new total. A second
            ' read while chunks are still running would restart the count, and the thread that
            ' should close the stream would not see zero at the right moment.
            AsyncOpsCount = ChunksCount
            Return ChunksCount
        End Get
    End Property

    ''' <summary>
    ''' Scans the server's file list for the first entry whose name equals sFileName exactly, using
    ''' ordinary case-sensitive string equality, and stops at that entry. An exception from the
    ''' listing or from reading the entry is shown in a message box and not passed on, so the caller
    ''' sees a normal return either way.
    ''' </summary>
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)
        Try
            Dim thisInfo As TFileInfo
            ' The file list is evaluated afresh on this call, so the scan reflects the server's
            ' current listing, not a cached copy.
            For Each thisInfo In SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList
                If thisInfo.FileName = sFileName Then
                    Dim Name As String = thisInfo.FileName
                    Dim Size As String = thisInfo.Size.ToString
                    Dim Dat As String = thisInfo.TypeName
                    Dim r As New ListViewItem(New String() {Name, Size, Dat})
                    r.Tag = thisInfo
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' ControlChars.Lf twice puts a blank line between the fixed heading and the exception
            ' message in the dialog.
            MessageBox.Show("The following exception occured:" & ControlChars.Lf & ControlChars.Lf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Default indexer. It returns the TFileInfo of the first server-listed file whose name matches
    ''' sFileName exactly, or Nothing when none matches or the listing throws. The match is carried
    ''' through a ListViewItem whose Tag holds the TFileInfo, and that Tag is what the property
    ''' returns.
    ''' </summary>
    Default Public ReadOnly Property SelectedFile(ByVal sFileName As String) As TFileInfo
        Get
            Dim r As ListViewItem = Nothing
            Dim thisInfo As TFileInfo
            Try
                'ßßßßß USE THE SHARED FOLDER ßßßßßß
                For Each thisInfo In SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList
                    ' Exact, case-sensitive comparison: "member-x.zip" does not match
                    ' "Member-x.zip", so names must be passed exactly as the server lists them.
                    If thisInfo.FileName = sFileName Then
                        Dim Name As String = thisInfo.FileName
                        Dim Size As String = thisInfo.Size.ToString
                        Dim Dat As String = thisInfo.TypeName
                        r = New ListViewItem(New String() {Name, Size, Dat})
                        r.Tag = thisInfo
                        Exit For
                    End If
                Next

            Catch ex As Exception
                ' Errors are shown to the user and swallowed. Callers receive Nothing in that case
                ' and cannot tell a failed listing from a missing file, so both ChunkCount and
                ' StartDownloadFile treat Nothing simply as "no archive".
                MessageBox.Show("The following exception occured:" & ControlChars.Lf & ControlChars.Lf & ex.Message)
            End Try
            ' r stays Nothing when no entry matched or when the listing failed before a match, and
            ' both cases end here.
            If r Is Nothing Then
                Return Nothing
            Else
                Return r.Tag
            End If
        End Get
    End Property

    ''' <summary>
    ''' Runs on the form's thread through AddToLogCallback. Only a finished chunk, with
    ''' aIsPartJobDone True, advances the progress bar by one. If every chunk succeeds, the bar
    ''' therefore reaches the maximum ChunkCount gave it. A failed chunk leaves the bar short by
    ''' one.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
        If aIsPartJobDone Then FMyUI.pbarMaster.Position += 1
    End Sub
    ''' <summary>
    ''' Signature matching AddToLog, so worker threads can hand it to Control.Invoke. Invoke runs it
    ''' synchronously on the form's thread and blocks the worker until it returns.
    ''' </summary>
    Private Delegate Sub AddToLogCallback(ByVal aValue As String, ByVal aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)

    ''' <summary>
    ''' Thread-pool callback for one chunk. It fetches chunk ChunkNo of the archive from the server,
    ''' writes the bytes at that chunk's offset in the shared stream under MyLock, and reports
    ''' start, success or failure through the form. It then decrements the shared counter whether or
    ''' not the chunk succeeded, so a failed chunk still lets the last thread close the stream.
    ''' </summary>
    Private Sub DownloadFilePart(ByVal aState As Object)
        ' The Object argument is converted implicitly to DownloadThreadState; StartDownloadFile
        ' queues exactly that type.
        Dim State As DownloadThreadState = aState
        Dim Bin As RemObjects.SDK.Types.Binary = Nothing
        Dim StartTime As DateTime = DateTime.Now
        ' HH:mm:ss:ffff prints the time to ten-thousandths of a second, for example 14:03:07:1234,
        ' so log lines from parallel chunks can be ordered.
        Dim strTime As String = String.Format("{0}: Downloading chunk#{1} has been started...", StartTime.ToString("HH:mm:ss:ffff"), State.ChunkNo)
        ' Invoke blocks this worker until AddToLog has run on the form's thread, so the start
        ' message is handled before the download call begins.
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), strTime, False, False)
        Try
        ' Chunk numbers are 1-based, as queued by StartDownloadFile. The server receives the same
        ' number and size that the offset calculation below uses, so both sides agree on where
        ' each piece belongs.
        Bin = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFilePart(State.FileName, State.ChunkNo, State.ChunkSize)

        ' VB array bounds are inclusive, so an upper bound of Bin.Length - 1 gives exactly
        ' Bin.Length bytes. For a 65536-byte chunk that is indices 0 to 65535. An empty Binary
        ' gives an upper bound of -1, which is a valid zero-length array.
        Dim BinBuff(CInt(Bin.Length - 1)) As Byte
        Bin.Read(BinBuff, BinBuff.Length)

        ' Position and Write have to happen as one step. Without the lock, another thread could
        ' move the shared position between the two calls and place its own bytes, or these, at the
        ' wrong offset.
        SyncLock MyLock
            ' Offset = ChunkSize × (ChunkNo − 1). With 65536-byte chunks, chunk 1 starts at 0 and
            ' chunk 3 at 131072. Chunks may finish in any order because each one seeks to its own
            ' place, so the file needs no sequential writes.
            State.FileStream.Position = State.ChunkSize * (State.ChunkNo - 1)
            State.FileStream.Write(BinBuff, 0, BinBuff.Length)
        End SyncLock

        Dim EndTime As DateTime = DateTime.Now
        Dim TimeElapsed As TimeSpan = EndTime - StartTime
        ' Elapsed time is truncated to whole milliseconds with CLng before formatting, for example
        ' 153.7 ms shows as 154 after the conversion's rounding.
        strTime = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.", EndTime.ToString("HH:mm:ss:ffff"), State.ChunkNo, CLng(TimeElapsed.TotalMilliseconds).ToString)
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), strTime, True, False)
        Catch ex As Exception
            ' A failed chunk is logged with aIsPartJobDone False, so the progress bar does not
            ' move for it, and its byte range in the file is left unwritten.
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), String.Format("Chunk #{0} failed: {1}", State.ChunkNo, ex.Message), False, False)
        End Try

        ' Interlocked.Decrement returns the new value atomically, so the thread whose decrement
        ' brings the count to zero is the one that signals and closes. The <= test also catches
        ' any thread that decrements after the count has already passed zero.
        If Interlocked.Decrement(AsyncOpsCount) <= 0 Then
            AsyncOpsAreDoneEvent.Set()
            ' Flush before Close pushes any buffered bytes to disk. Once chunks are queued, this
            ' is the only place the stream is closed, so the file is complete and readable only
            ' after the final chunk reaches this point.
            State.FileStream.Flush()
            State.FileStream.Close()
            ' The final "Done." call passes aIsAllJobDone True and aIsPartJobDone False, so it
            ' does not advance the bar a second time.
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), "Done.", False, True)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the server archive named by FTargetDownloadFileID, creates or truncates a local
    ''' file of the same name under Download, and queues one work item per chunk. It returns as soon
    ''' as the items are queued. The file is complete only when the last DownloadFilePart closes it.
    ''' Nothing is created when the archive is not listed.
    ''' </summary>
    Private Sub StartDownloadFile()
        Dim FI As TFileInfo = Me.SelectedFile(Me.FTargetDownloadFileID & ".zip")
        If Not FI Is Nothing Then
            Dim FileName As String = FI.FileName
            ' Built without a trailing separator, unlike FTargetDownloadDirectory, so the
            ' FileStream path below adds the backslash itself.
            Dim TargetDir As String = My.Application.Info.DirectoryPath + "\Download"
            If Not Directory.Exists(TargetDir) Then
                Directory.CreateDirectory(TargetDir)
            End If

            ' FileMode.Create truncates an existing file of the same name, so a rerun starts from
            ' an empty file rather than mixing old bytes with the new chunks. The stream is opened
            ' for writing only and is shared by every chunk.
            Dim FS As New FileStream(TargetDir & "\" & FileName, FileMode.Create, FileAccess.Write)
            ' Caps the process-wide pool at 10 worker threads and 512 I/O completion threads,
            ' which also limits how many chunks download at once. The setting is global to the
            ' process and stays in effect for every other user of the thread pool after this
            ' method returns.
            ThreadPool.SetMaxThreads(10, 512)
            ' ChunkCount, with its counter reset, runs exactly once, before the first work item
            ' is queued. With a count of 0 the body never runs, so the stream is closed here.
            Dim Chunks As Integer = Me.ChunkCount
            If Chunks = 0 Then FS.Close()
            For i As Integer = 1 To Chunks
                ' Each work item gets its own state object, carrying its 1-based chunk number, but
                ' all of them hold the same FileStream FS. That shared stream is why
                ' DownloadFilePart locks around its seek-and-write.
                Dim State As New DownloadThreadState("", FileName, TargetDir, FS, Me.ChunkSize, i)
                ' QueueUserWorkItem returns at once, so the loop only schedules the work. The
                ' order in which chunks actually run is up to the pool.
                ThreadPool.QueueUserWorkItem(AddressOf DownloadFilePart, State)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Entry point for a member sync run. It writes a start line and an end line to the file log,
    ''' both tagged with SyncProcessBatchID. No step failure stops the method, because each step
    ''' appends to eRscMaster and the next one still runs. Only an uncaught exception, such as one
    ''' raised inside SyncMember_V2's bulk copy, leaves early and skips the end log line.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Member Download", SyncProcessBatchID), "", "")

        ' Called only for its effect on the client; the value it returns is not kept here.
        SmartSQLClient.Instance.GetPOSCounterUpload()

        ' Lookup tables run before the member steps that carry their codes: stock groups, income,
        ' interest, ethnic, customer group, occupation and area. Each one upserts the server rows
        ' locally, then removes local codes the server no longer returns, provided the shared
        ' error list is still empty at that point.
        SyncStockGroup(pbarMaster, lblProgressStatus, eRscMaster)
        SyncIncome(pbarMaster, lblProgressStatus, eRscMaster)
        SyncInterest(pbarMaster, lblProgressStatus, eRscMaster)
        SyncEthnic(pbarMaster, lblProgressStatus, eRscMaster)
        SyncCusGroup(pbarMaster, lblProgressStatus, eRscMaster)
        SyncOccupation(pbarMaster, lblProgressStatus, eRscMaster)
        SyncArea(pbarMaster, lblProgressStatus, eRscMaster)

        ' Version gates compare strings, so they order character by character, not numerically.
        ' That matches numeric order only while every version string keeps the same layout and
        ' zero-padded widths, as these do. Each gate requires both a minimum POS build and a
        ' minimum server build.
        If SmartUpdaterInfo.Instance.POSVersion >= "2022.3 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.3 Build 0000 Hotfix 0005" Then
            ' Template detail rows are synced before their headers. Each call upserts this
            ' location's rows and then deletes local rows absent from the location's server set.
            DoSyncSysCustomerBookmarkTemplateD(pbarMaster, lblProgressStatus, eRscMaster)
            DoSyncAcCustomerBookmarkTemplateM(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        ' Each setting sync also repeats its own gate internally, so the check here and the one
        ' inside the method must be changed together.
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2023.3 Build 0000" Then
            SyncDefaultValueForNewCustomer(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0006" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2023.3 Build 0000 Hotfix 0004" Then
            Sync_AcCompanySystemSetting_IsEnablePOSNewMemberInputMemberNumber(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0007" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
            Sync_AcCompanySystemSetting_IsEnablePosEReceipt(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
            Sync_AcCompanySystemSetting_IsEnableAutoNumberMemberCodeForPOS(pbarMaster, lblProgressStatus, eRscMaster)
        End If

        ' The status label is updated before each phase so the user sees which step is running
        ' while the phase blocks the calling thread.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Check master file dependency..."))
        ' Runs a local procedure after the lookup tables are refreshed and before any member is
        ' uploaded or downloaded. Its errors join the shared list and count against the member
        ' steps that test it.
        CheckMasterFileDependancy(eRscMaster)

        '-------------------------------------------------------------------------------
        'Handle new members created offline,
        '   so that their points earned can be distributed to the new code.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get local new members..."))
        ' Selects local member rows to send to the server. Each row is sent with its own script
        ' below and is passed to pfSyncAcCardUpdateSync only when sending it added no error.
        Dim rscMaster As New SmartSQLClientCommand("Exec pfSyncAcCardSelect")
        Dim dtServerData As DataTable = rscMaster.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The progress maximum is the number of local rows to upload. The position is reset to 0
        ' first, so the bar restarts for this phase.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying local new members to server..."))

        For Each drServerRow As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Pumps the message loop so the form repaints between rows while this loop runs on the
            ' calling thread. It also lets other UI events run re-entrantly in the middle of the
            ' sync.
            System.Windows.Forms.Application.DoEvents()

            ' A fresh builder per row. The customer script and the optional IN card script are
            ' appended to it and sent together as one batch.
            Dim sb As New System.Text.StringBuilder
            ' Base procedure call with @Name#tag tokens. SetParameter fills the values, and
            ' GenerateScript later renders them into the text.
            Dim strSQL As String = "Exec pfSyncAcCustomerAddNewOnly @AcCustomerID#s,@AcCustomerName#s,@AcTermID#s,@AcAreaID#s,@AcCusGroupID#s,@AcCusUDGroupID#s,@BillingAddress1#s,@BillingAddress2#s,@BillingAddress3#s,@BillingAddress4#s,@BillingTel1#s,@BillingTel2#s,@BillingFax1#s,@BillingFax2#s,@BillingPostalCode#s,@BillingContact1#s,@BillingContact2#s,@BillingEmail#s,@BillingHomePage#s,@IsActive#s,@Notes#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@AcCustomerNickName#s,@DateOfBirth#t,@IsMember#s,@Gender#s,@MemberNo#s,@MobileNo#s,@IdentityNo#s,@MemberJoinDate#t,@MemberExpireDate#t,@MemberMarriageDate#t,@AcMemberEthnicID#s,@AcMemberIncomeID#s,@AcMemberOccupationID#s,@MemberPointBalance#n,@MemberPointAccumulated#n,@PriceCode#s,@AcSalesmanID#s,@IsGSTRegister#s,@GSTRegisterNumber#s,@IsAllowCreditSalesForPOS#s, @BusinessRegisterNumber#s, @MemberNotes#s, @AcINCardPackageID#s"

            ' The _v02 procedure takes four extra e-receipt and WhatsApp tokens. The same
            ' condition is repeated where those four values are set, so the two places have to
            ' change together.
            If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
                strSQL = "Exec pfSyncAcCustomerAddNewOnly_v02 @AcCustomerID#s,@AcCustomerName#s,@AcTermID#s,@AcAreaID#s,@AcCusGroupID#s,@AcCusUDGroupID#s,@BillingAddress1#s,@BillingAddress2#s,@BillingAddress3#s,@BillingAddress4#s,@BillingTel1#s,@BillingTel2#s,@BillingFax1#s,@BillingFax2#s,@BillingPostalCode#s,@BillingContact1#s,@BillingContact2#s,@BillingEmail#s,@BillingHomePage#s,@IsActive#s,@Notes#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@AcCustomerNickName#s,@DateOfBirth#t,@IsMember#s,@Gender#s,@MemberNo#s,@MobileNo#s,@IdentityNo#s,@MemberJoinDate#t,@MemberExpireDate#t,@MemberMarriageDate#t,@AcMemberEthnicID#s,@AcMemberIncomeID#s,@AcMemberOccupationID#s,@MemberPointBalance#n,@MemberPointAccumulated#n,@PriceCode#s,@AcSalesmanID#s,@IsGSTRegister#s,@GSTRegisterNumber#s,@IsAllowCreditSalesForPOS#s, @BusinessRegisterNumber#s, @MemberNotes#s, @AcINCardPackageID#s, @IsOptInEReceipt#s, @IsOptInPOSEReceiptByEmail#s, @IsOptInPOSEReceiptByWhatsApp#s, @WhatsAppID#s"
            End If

            ' SmartCommand is used for the send, the class the server-side reads in this file also
            ' use. Local reads use SmartSQLClientCommand.
            Dim oSCC As New SmartCommand(strSQL)
            With oSCC
                .SetParameter("AcCustomerID", drServerRow("Code").ToString)
                .SetParameter("AcCustomerName", drServerRow("Name").ToString)
                ' A blank term is sent as CASH. For example, a member created locally with
                ' CustomerTermID "" reaches the server with AcTermID CASH. Any other value passes
                ' through unchanged.
                If drServerRow("CustomerTermID").ToString = "" Then
                    .SetParameter("AcTermID", "CASH")
                Else
                    .SetParameter("AcTermID", drServerRow("CustomerTermID").ToString)
                End If
                .SetParameter("AcAreaID", drServerRow("Area").ToString)
                .SetParameter("AcCusGroupID", drServerRow("CardGroup").ToString)
                ' Fixed values are sent for every uploaded member whatever the local row holds:
                ' user-defined group NA, IsActive Y, Stamp 0, and empty fax 2, postal code, home
                ' page and notes.
                .SetParameter("AcCusUDGroupID", "NA")
                .SetParameter("BillingAddress1", drServerRow("Address1").ToString)
                .SetParameter("BillingAddress2", drServerRow("Address2").ToString)
                .SetParameter("BillingAddress3", drServerRow("Address3").ToString)
                .SetParameter("BillingAddress4", drServerRow("Address4").ToString)
                .SetParameter("BillingTel1", drServerRow("Tel1").ToString)
                .SetParameter("BillingTel2", drServerRow("Tel2").ToString)
                .SetParameter("BillingFax1", drServerRow("Fax").ToString)
                .SetParameter("BillingFax2", String.Empty)
                .SetParameter("BillingPostalCode", String.Empty)
                .SetParameter("BillingContact1", drServerRow("Contact1").ToString)
                .SetParameter("BillingContact2", drServerRow("Contact2").ToString)
                .SetParameter("BillingEmail", drServerRow("Email").ToString)
                .SetParameter("BillingHomePage", String.Empty)
                .SetParameter("IsActive", "Y")
                .SetParameter("Notes", String.Empty)
                .SetParameter("CreateBy", drServerRow("CreateBy").ToString)
                .SetParameter("CreateDate", drServerRow("CreateDate").ToString)
                .SetParameter("EditBy", drServerRow("EditBy").ToString)
                .SetParameter("EditDate", drServerRow("EditDate").ToString)
                .SetParameter("Stamp", 0)
                ' The local Name1 column feeds the server nickname, and Name feeds the customer
                ' name.
                .SetParameter("AcCustomerNickName", [drServerRow]("Name1").ToString)

                ' A blank birth date becomes the string "1899-01-01" rather than an empty value.
                ' The marriage date below follows the same rule. Join and expiry dates are sent as
                ' they are.
                If drServerRow("DOB").ToString = String.Empty Then
                    .SetParameter("DateOfBirth", "1899-01-01")
                Else
                    .SetParameter("DateOfBirth", drServerRow("DOB").ToString)
                End If

                .SetParameter("IsMember", "Y")
                .SetParameter("Gender", drServerRow("Gender").ToString)
                .SetParameter("MemberNo", drServerRow("MemberNo").ToString)
                .SetParameter("MobileNo", drServerRow("HandPhone").ToString)
                .SetParameter("IdentityNo", drServerRow("IcNo").ToString)
                .SetParameter("MemberJoinDate", drServerRow("JoinDate").ToString)
                .SetParameter("MemberExpireDate", drServerRow("ExpireDate").ToString)

                If drServerRow("MarriageDate").ToString = String.Empty Then
                    .SetParameter("MemberMarriageDate", "1899-01-01")
                Else
                    .SetParameter("MemberMarriageDate", drServerRow("MarriageDate").ToString)
                End If

                .SetParameter("AcMemberEthnicID", drServerRow("Race").ToString)
                ' Blank income and occupation codes become NA, and blank point balances become 0.
                ' A row with IncomeCode "" and PointBal1 "" is therefore sent with
                ' AcMemberIncomeID NA and MemberPointBalance 0.
                If drServerRow("IncomeCode").ToString = String.Empty Then
                    .SetParameter("AcMemberIncomeID", "NA")
                Else
                    .SetParameter("AcMemberIncomeID", drServerRow("IncomeCode").ToString)
                End If
                If drServerRow("Occupation").ToString = String.Empty Then
                    .SetParameter("AcMemberOccupationID", "NA")
                Else
                    .SetParameter("AcMemberOccupationID", drServerRow("Occupation").ToString)
                End If
                If drServerRow("PointBal1").ToString = String.Empty Then
                    .SetParameter("MemberPointBalance", 0)
                Else
                    .SetParameter("MemberPointBalance", drServerRow("PointBal1").ToString)
                End If
                If drServerRow("PointBal2").ToString = String.Empty Then
                    .SetParameter("MemberPointAccumulated", 0)
                Else
                    .SetParameter("MemberPointAccumulated", drServerRow("PointBal2").ToString)
                End If
                ' A blank price code becomes 1; any other value is sent as its text.
                If drServerRow("PriceCode").ToString = String.Empty Then
                    .SetParameter("PriceCode", 1)
                Else
                    .SetParameter("PriceCode", drServerRow("PriceCode").ToString)
                End If

                .SetParameter("AcSalesmanID", [drServerRow]("SalesPerson").ToString)
                ' GST registration is derived, not copied. A non-blank GSTCode sends IsGSTRegister
                ' Y with that code as the number. A blank one sends N with an empty number.
                If [drServerRow]("GSTCode").ToString = String.Empty Then
                    .SetParameter("IsGSTRegister", "N")
                Else
                    .SetParameter("IsGSTRegister", "Y")
                End If
                .SetParameter("GSTRegisterNumber", [drServerRow]("GSTCode").ToString)
                ' These columns pass through unchanged, including empty text, so the server
                ' procedure decides what a blank means for them.
                .SetParameter("IsAllowCreditSalesForPOS", [drServerRow]("IsAllowCreditSalesForPOS").ToString)
                .SetParameter("BusinessRegisterNumber", [drServerRow]("BusinessRegisterNumber").ToString)
                .SetParameter("MemberNotes", [drServerRow]("Notes").ToString)
                .SetParameter("AcINCardPackageID", [drServerRow]("AcINCardPackageID").ToString)
                If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
                    ' Read only when the gate holds, because those four local columns are
                    ' referenced only then. The row must contain them whenever this condition is
                    ' true.
                    .SetParameter("IsOptInEReceipt", [drServerRow]("IsOptInEReceipt").ToString)
                    .SetParameter("IsOptInPOSEReceiptByEmail", [drServerRow]("IsOptInPOSEReceiptByEmail").ToString)
                    .SetParameter("IsOptInPOSEReceiptByWhatsApp", [drServerRow]("IsOptInPOSEReceiptByWhatsApp").ToString)
                    .SetParameter("WhatsAppID", [drServerRow]("WhatsAppID").ToString)
                End If
            End With
            ' GenerateScript renders the command with its parameter values as plain script text.
            ' That is what lets two commands be concatenated into one batch in the builder.
            sb.AppendLine(oSCC.GenerateScript(oSCC.SQL, False))

            ' For IN card members, an insert into AcINCardCustomer is appended, with the card
            ' number taken from the member Code. Its WHERE NOT EXISTS makes the insert do nothing
            ' when that card number is already present, so sending a member again adds no second
            ' row.
            If drServerRow("IsINCard").ToString = "Y" Then
                Dim oSCCINCARD As New SmartCommand("INSERT INTO AcINCardCustomer (CardNumber,IsRequestSync,LastSyncDate) Select @CardNumber#s,'N','1800-01-01' WHERE NOT EXISTS (SELECT 1 FROM AcINCardCustomer WHERE CardNumber=@CardNumber#s)")
                With oSCCINCARD
                    .SetParameter("CardNumber", [drServerRow]("Code").ToString)
                End With
                sb.AppendLine(oSCCINCARD.GenerateScript(oSCCINCARD.SQL, False))
            End If

            ' Created per row, so the text it passes to eRscMaster carries only this row's
            ' messages.
            Dim erscAllMaster As New SmartAccErrMsgList
            Try
                ' The batch built above, with one or two statements, runs as one command.
                Dim rscMaster1 As New SmartCommand(sb.ToString)
                Dim vErrCountBefore As Integer = eRscMaster.Count
                rscMaster1.ExecuteNonQueryCommand(eRscMaster)
                ' Only errors added by this row's call skip marking it as synced.
                If eRscMaster.Count = vErrCountBefore Then
                    ' Runs only after a clean send. It goes through SmartSQLClient.Instance, is
                    ' waited on with .Result so the next row starts after it finishes, and its
                    ' errors are copied into eRscMaster as one text entry.
                    Dim rscMaster2 As New SmartCommand("Exec pfSyncAcCardUpdateSync @Code#s")
                    rscMaster2.SetParameter("Code", [drServerRow]("Code").ToString)
                    erscAllMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster2.GenerateScript(rscMaster2.SQL, False)).Result
                    If erscAllMaster.Count > 0 Then
                        eRscMaster.Add(erscAllMaster.Text)
                    End If
                End If
            Catch ex As Exception
                ' An exception from either call is recorded as its full text, and the loop carries
                ' on with the next member.
                erscAllMaster.Add(ex.ToString)
                eRscMaster.Add(erscAllMaster.Text)
            End Try
        Next

        ' Member-settings phase: reads the server AcMemberSetting rows and applies each one
        ' locally through two typed stored-procedure calls.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member setting..."))

        Dim rscCommand4 As New SmartCommand(String.Empty)
        rscCommand4.SQL = "Select * From AcMemberSetting"
        ' Server read. If it fails, the error goes to eRscMaster and the loop below runs over
        ' whatever rows came back.
        Dim dtServerData4 As DataTable = rscCommand4.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying member setting..."))

        For Each drServerRow As DataRow In dtServerData4.Rows
            ' A new SqlCommand per row with CommandType StoredProcedure, so only the procedure
            ' name is set as text and the parameters are bound separately.
            Dim cmdToSQLClient4 As New SqlCommand
            cmdToSQLClient4.CommandType = CommandType.StoredProcedure
            cmdToSQLClient4.CommandText = "pfSyncAcCardUpdatePointMethod"

            Using cmdToSQLClient4
                With cmdToSQLClient4
                    'Add the parameters using explicit SQL datatype to prevent
                    '    implicit datatype conversion that gives the 
                    '    'String or binary data would be truncated' error.
                    .Parameters.Add("@PointMethod", SqlDbType.NVarChar).Value = [drServerRow]("PointMethod")
                    Dim dbReturn As New SmartAccErrMsgList

                    dbReturn = New SmartAccErrMsgList
                    ' .Result blocks until the asynchronous call finishes, keeping the rows
                    ' strictly sequential. The list created on the line above is replaced by the
                    ' returned one.
                    dbReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdToSQLClient4).Result

                    If dbReturn.Count > 0 Then
                        eRscMaster.Add(dbReturn.Text)
                    End If
                End With
            End Using
            ' Implicit conversion to Decimal. A DBNull or non-numeric PointMethod throws here, and
            ' the exception leaves SynchronizeData because nothing in this method catches it.
            PointMethod = [drServerRow]("PointMethod")

            Dim cmdToSQLClient5 As New SqlCommand
            cmdToSQLClient5.CommandType = CommandType.StoredProcedure
            cmdToSQLClient5.CommandText = "pfSyncAcDefAccMemberSetting"

            Using cmdToSQLClient5
                With cmdToSQLClient5
                    'Add the parameters using explicit SQL datatype to prevent
                    '    implicit datatype conversion that gives the 
                    '    'String or binary data would be truncated' error.
                    .Parameters.Add("@AllowPoint", SqlDbType.NChar).Value = [drServerRow]("PointCollectionEnabled")
                    ' Server column names differ from the procedure's parameter names: PointRate
                    ' goes to @Points and PointAmount to @PointAmount, both as Decimal. Renaming
                    ' either side means updating this mapping.
                    .Parameters.Add("@Points", SqlDbType.Decimal).Value = [drServerRow]("PointRate")
                    .Parameters.Add("@PointAmount", SqlDbType.Decimal).Value = [drServerRow]("PointAmount")
                    ' Flags go as NChar. PointCollectionEnabled maps to @AllowPoint and
                    ' PointExcludeDiscount to @PointExcludeDiscount.
                    .Parameters.Add("@PointExcludeDiscount", SqlDbType.NChar).Value = [drServerRow]("PointExcludeDiscount")
                    Dim dbReturn As New SmartAccErrMsgList

                    dbReturn = New SmartAccErrMsgList
                    dbReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdToSQLClient5).Result

                    If dbReturn.Count > 0 Then
                        eRscMaster.Add(dbReturn.Text)
                    End If
                End With
            End Using
        Next

        ' Must follow the settings loop so that PointMethod holds the server value when member
        ' rows are written. Run earlier, it would write the previous value, which is 0 on a new
        ' instance.
        SyncMember_V2(pbarMaster, lblProgressStatus, eRscMaster)
        ' Optical records run last. Their incremental filter reads this socket's Member sync date
        ' from the server.
        SyncOptical(pbarMaster, lblProgressStatus, eRscMaster)

        ' The label ends as "Status:" before the log entry is written.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))

        ' The end line carries every accumulated message, so one log entry holds all of the run's
        ' errors.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Member Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Member Download", SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Archive-based member download. On a fresh download, the server compresses the selection into
    ''' a zip; the client downloads and extracts it, bulk-copies it into DynaModAcCard, replaces
    ''' AcCard from there in one transaction, and returns. Otherwise it fetches the changed members
    ''' and applies each one with an add-or-update procedure followed by a price-book update.
    ''' </summary>
    Private Sub SyncMember_V1(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim rscMaster As New SmartCommand(String.Empty)

        ' IsUpdateOnly N asks for all members and Y for changes only, set from the fresh flag
        ' below. The same command serves both the archive and the per-row path.
        rscMaster.SQL = "Exec pfSyncAcCustomerSelect @AcClientSocketID#s, @IsUpdateOnly#s"

        rscMaster.SetParameter("AcClientSocketID", AcClientSocketID)

        If FIsFreshDownloadAll Then
            rscMaster.SetParameter("IsUpdateOnly", "N")
        Else
            rscMaster.SetParameter("IsUpdateOnly", "Y")
        End If

        ' The per-row path sets this label again later, so on an incremental run the label shows
        ' this text only briefly.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting member data...")
        'ßßßßß SQL BULK COPY ßßßßßß
        If FIsFreshDownloadAll Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Downloading member data...")

            ' Uses a fixed tag without the batch ID, unlike the start and end lines written by
            ' SynchronizeData.
            SmartFileLogger.Instance.WriteToLog("Start (Synchronize)", "Member Download", "", "")

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' Seven steps: the position is advanced seven times between here and the final insert,
            ' so the bar is full when the replace finishes. Finally then sets it to the maximum
            ' anyway, including after a failure.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)

            ' Bulk copy goes through the existing local connection object. A timeout of 18000
            ' seconds (five hours) applies to the staging write.
            Dim bulkCopy As New SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
            bulkCopy.BulkCopyTimeout = 18000
            bulkCopy.DestinationTableName = "DynaModAcCard"
            Try
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                ' A new GUID per run keeps this archive and its extracted XML distinct from any
                ' earlier run's files in the same folder and on the server.
                Me.FTargetDownloadFileID = "Member-" & System.Guid.NewGuid.ToString

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Generating compressed member data at server...")
                ' Sends the rendered selection script and a connection string to the server, which
                ' writes the result as "<ID>.zip". The string is rewritten from the login-service
                ' form: "MSSQL.NET?Server=" becomes "Data Source=", "Database=" becomes "Initial
                ' Catalog=", and "UserID=" becomes "User ID=".
                SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(rscMaster.GenerateScript(rscMaster.SQL, False), Me.FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                If Not Directory.Exists(Me.FTargetDownloadDirectory) Then
                    Directory.CreateDirectory(Me.FTargetDownloadDirectory)
                End If

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Downloading member data...")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()
                ' The whole archive arrives in one Binary rather than in chunks. When the server
                ' returns Nothing, no local file is written.
                Dim bin As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(Me.FTargetDownloadFileID & ".zip")
                If Not bin Is Nothing Then
                    ' FileMode.Create replaces any existing file. Using closes the stream even if
                    ' SaveToStream throws.
                    Using fs As New FileStream(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                        bin.SaveToStream(fs)
                        fs.Flush()
                        fs.Close()
                    End Using
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                ' Runs after the download and before extraction, ahead of the bulk copy into
                ' DynaModAcCard.
                SmartSQLClient.Instance.DropAndCreateTableAcCard()

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Extracting member data locally...")
                Using zip As New ComponentSoft.Compression.Zip(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                    ' Limits extraction to entries matching *.xml in the download directory. The
                    ' resolve actions are passed as integers cast to their enum types.
                    Dim opt As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
                    zip.ExtractAll(Me.FTargetDownloadDirectory, opt)
                    zip.Close()
                End Using

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Using dtsSyncLog As New System.Data.DataSet
                    ' The server names the XML after the same ID, so the extracted file sits next
                    ' to the zip as "<ID>.xml".
                    dtsSyncLog.ReadXml(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")

                    Try
                        ' Table 0 of the DataSet is copied into DynaModAcCard. No column mappings
                        ' are set, so SqlBulkCopy matches columns by ordinal.
                        bulkCopy.WriteToServer(dtsSyncLog.Tables(0))
                    Catch ex As Exception
                        ' A failure with zero rows is recorded as the fixed text "No member to
                        ' download.". With rows present, the full exception text is kept instead.
                        If dtsSyncLog.Tables(0).Rows.Count = 0 Then
                            erscMaster.Add("No member to download.")
                        Else
                            erscMaster.Add(ex.ToString)
                        End If
                    End Try
                End Using
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying member data...")
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                ' One transaction truncates AcCard and refills it from staging. With XACT_ABORT
                ' ON, any runtime error rolls back the whole transaction, including the truncate,
                ' so AcCard is not left empty by a failed insert.
                Dim sbInsertAllData As New System.Text.StringBuilder
                sbInsertAllData.AppendLine("SET NOCOUNT ON")
                sbInsertAllData.AppendLine("SET XACT_ABORT ON")
                sbInsertAllData.AppendLine("BEGIN TRAN")
                sbInsertAllData.AppendLine("Truncate Table AcCard")
                sbInsertAllData.AppendLine("Insert Into AcCard")
                sbInsertAllData.AppendLine("(Code,Name,Address1,Address2,Address3,Address4,Area,Tel1,Tel2,Fax,")
                sbInsertAllData.AppendLine("Email,Password,Race,DOB,Occupation,MaritalStatus,IncomeCode,CreateBy,")
                sbInsertAllData.AppendLine("CreateDate,EditBy,EditDate,SalesPerson,Gender,Name1,HandPhone,Contact1,")
                sbInsertAllData.AppendLine("Contact2,AllowExceed,IsNew,IsMember,ICNo,MemberNo,PointMethod,PriceCode,")
                sbInsertAllData.AppendLine("CustomerDiscount1,CustomerDiscount2,CustomerDiscount3,CustomerDiscount4,")
                sbInsertAllData.AppendLine("CardGroup,CustomerTermID,JoinDate,ExpireDate,MarriageDate,PointBal1,PointBal2,")
                sbInsertAllData.AppendLine("Notes,Active,CardGroupDiscValue,IsCardGroupDisc,IsINCard,sIsGST,GSTCode,")
                sbInsertAllData.AppendLine("IsAllowCreditSalesForPOS, BusinessRegisterNumber,AcINCardPackageID,INCardCardType,INCardStampEnable,AcStockPriceBookMID)")
                sbInsertAllData.AppendLine("Select AcCustomerID,AcCustomerName,BillingAddress1,BillingAddress2,BillingAddress3,")
                sbInsertAllData.AppendLine("BillingAddress4,AcAreaID,BillingTel1,BillingTel2,BillingFax1,BillingEmail,")
                ' Columns with no server source get fixed values: Password and MaritalStatus NULL,
                ' AllowExceed and IsNew N, four discounts 0, group discount 0 with IsCardGroupDisc
                ' N. PointMethod comes from the bound parameter.
                sbInsertAllData.AppendLine("NULL,AcMemberEthnicID,DateOfBirth,AcMemberOccupationID,NULL,AcMemberIncomeID,")
                sbInsertAllData.AppendLine("CreateBy,CreateDate,EditBy,EditDate,AcSalesmanID,Gender,AcCustomerNickName,")
                sbInsertAllData.AppendLine("MobileNo,BillingContact1,BillingContact2,'N','N',IsMember,IdentityNo,MemberNo,")
                sbInsertAllData.AppendLine("@PointMethod#n,PriceCode,'0','0','0','0',AcCusGroupID,AcTermID,MemberJoinDate,")
                sbInsertAllData.AppendLine("MemberExpireDate,MemberMarriageDate,MemberPointBalance,MemberPointAccumulated,")
                sbInsertAllData.AppendLine("Notes,IsActive,'0','N',IsINCard,IsGSTRegister,GSTRegisterNumber, IsAllowCreditSalesForPOS,")
                sbInsertAllData.AppendLine("BusinessRegisterNumber,AcINCardPackageID,INCardCardType,INCardStampEnable,AcStockPriceBookMID")
                sbInsertAllData.AppendLine("From DynaModAcCard")
                sbInsertAllData.AppendLine("COMMIT")

                Dim rscInsertAllData As New SmartSQLClientCommand(sbInsertAllData.ToString)
                rscInsertAllData.SetParameter("PointMethod", PointMethod)
                Dim erscInsertAllData As New SmartAccErrMsgList

                ' Guard: the replace runs only when staging holds at least one row and the error
                ' list is still empty, so an empty or failed download never truncates AcCard.
                Dim rscCheckData As New SmartSQLClientCommand("Select Top 1 * From DynaModAcCard")
                Dim dtCheckData As DataTable = rscCheckData.ExecuteDataTable(erscMaster)
                If erscMaster.Count = 0 And dtCheckData.Rows.Count > 0 Then
                    ' Insert errors go to a separate list and are copied into erscMaster after the
                    ' progress step.
                    rscInsertAllData.ExecuteNonQueryCommandAsync(erscInsertAllData)
                End If

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                If erscInsertAllData.Count > 0 Then
                    erscMaster.Add(erscInsertAllData.Text)
                End If
                ' Returning inside Try still runs Finally, which deletes the local zip and XML and
                ' asks the server to remove its copy. The per-row path below is not reached on a
                ' fresh download.
                Return

            Catch ex As Exception
                ' Any exception in the archive path is recorded, and the method returns after
                ' Finally has cleaned up.
                erscMaster.Add(ex.ToString)
                Return
            Finally
                bulkCopy.Close()

                bulkCopy = Nothing

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Cleaning local member data temp file...")
                ' Each temp file is checked before deleting, so cleanup also works when the run
                ' failed before download or extraction.
                If System.IO.File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip") Then System.IO.File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".zip")
                If System.IO.File.Exists(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml") Then System.IO.File.Delete(Me.FTargetDownloadDirectory & Me.FTargetDownloadFileID & ".xml")

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Cleaning server member data temp file...")
                ' Server-side removal runs on every fresh download, successful or not.
                SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(Me.FTargetDownloadFileID & ".zip")
                pbarMaster.Position = pbarMaster.Properties.Maximum
            End Try
        End If

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting member data...")

        ' Incremental path: the same selection command, with IsUpdateOnly Y, returned as a table.
        Dim dtServerData As DataTable = rscMaster.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying member data...")

        For Each drServerRow As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            ' The procedure is called without EXEC. SQL Server accepts that only when the call is
            ' the first statement of the batch.
            Dim rscMaster2 As New SmartSQLClientCommand("pfSyncAcCardAddNewUpdateExists @Code#s,@Name#s,@Address1#s,@Address2#s,@Address3#s,@Address4#s,@Area#s,@Tel1#s,@Tel2#s,@Fax#s,@Email#s,@Password#s,@Race#s,@DOB#t,@Occupation#s,@MaritalStatus#s,@IncomeCode#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@SalesPerson#s,@Gender#s,@Name1#s,@Handphone#s,@Contact1#s,@Contact2#s,@AllowExceed#s,@IsNew#s,@IsMember#s,@IcNo#s,@MemberNo#s,@PointMethod#s,@PriceCode#s,@CustomerDiscount1#s,@CustomerDiscount2#s,@CustomerDiscount3#s,@CustomerDiscount4#s,@CardGroup#s,@CustomerTermID#s,@JoinDate#t,@ExpireDate#t,@MarriageDate#t,@PointBal1#s,@PointBal2#s,@Notes#s,@Active#s,@CardGroupDiscValue#s,@IsCardGroupDisc#s,@IsINCard#s,@sIsGST#s,@GstCode#s, @IsAllowCreditSalesForPOS#s, @BusinessRegisterNumber#s,@AcINCardPackageID#s,@INCardCardType#s,@INCardStampEnable#s")

            With rscMaster2
                .SetParameter("Code", [drServerRow]("AcCustomerID").ToString)
                .SetParameter("Name", [drServerRow]("AcCustomerName").ToString)
                .SetParameter("Address1", [drServerRow]("BillingAddress1").ToString)
                .SetParameter("Address2", [drServerRow]("BillingAddress2").ToString)
                .SetParameter("Address3", [drServerRow]("BillingAddress3").ToString)
                .SetParameter("Address4", [drServerRow]("BillingAddress4").ToString)
                .SetParameter("Area", [drServerRow]("AcAreaID").ToString)
                .SetParameter("Tel1", [drServerRow]("BillingTel1").ToString)
                .SetParameter("Tel2", [drServerRow]("BillingTel2").ToString)
                .SetParameter("Fax", [drServerRow]("BillingFax1").ToString)
                .SetParameter("Email", [drServerRow]("BillingEmail").ToString)
                .SetParameter("Password", String.Empty)
                .SetParameter("Race", [drServerRow]("AcMemberEthnicID").ToString)
                ' Blank dates get Date placeholders: 1899-01-01 for birth, join and marriage
                ' dates, and 3000-01-01 for expiry. A member with no expiry date is thus stored
                ' with an expiry far in the future.
                If [drServerRow]("DateOfBirth").ToString = String.Empty Then
                    .SetParameter("DOB", New Date(1899, 1, 1))
                Else
                    .SetParameter("DOB", [drServerRow]("DateOfBirth").ToString)
                End If
                .SetParameter("Occupation", [drServerRow]("AcMemberOccupationID").ToString)
                .SetParameter("MaritalStatus", String.Empty)
                .SetParameter("IncomeCode", [drServerRow]("AcMemberIncomeID").ToString)
                .SetParameter("CreateBy", [drServerRow]("CreateBy").ToString)
                .SetParameter("CreateDate", [drServerRow]("CreateDate").ToString)
                .SetParameter("EditBy", [drServerRow]("EditBy").ToString)
                .SetParameter("EditDate", [drServerRow]("EditDate").ToString)
                .SetParameter("SalesPerson", [drServerRow]("AcSalesmanID").ToString)
                .SetParameter("Gender", [drServerRow]("Gender").ToString)
                .SetParameter("Name1", [drServerRow]("AcCustomerNickName").ToString)
                .SetParameter("Handphone", [drServerRow]("MobileNo").ToString)
                .SetParameter("Contact1", [drServerRow]("BillingContact1").ToString)
                .SetParameter("Contact2", [drServerRow]("BillingContact2").ToString)
                ' Local-only fields are set to fixed values for every synced member: AllowExceed
                ' N, IsNew N, empty password and marital status, four discounts "0", group
                ' discount "0" with IsCardGroupDisc N.
                .SetParameter("AllowExceed", "N")
                .SetParameter("IsNew", "N")
                .SetParameter("IsMember", [drServerRow]("IsMember").ToString)
                .SetParameter("IcNo", [drServerRow]("IdentityNo").ToString)
                .SetParameter("MemberNo", [drServerRow]("MemberNo").ToString)
                ' Every updated member takes the current PointMethod, not a value from the server
                ' row.
                .SetParameter("PointMethod", PointMethod)
                .SetParameter("PriceCode", [drServerRow]("PriceCode").ToString)
                .SetParameter("CustomerDiscount1", "0")
                .SetParameter("CustomerDiscount2", "0")
                .SetParameter("CustomerDiscount3", "0")
                .SetParameter("CustomerDiscount4", "0")
                .SetParameter("CardGroup", [drServerRow]("AcCusGroupID").ToString)
                .SetParameter("CustomerTermID", [drServerRow]("AcTermID").ToString)
                If [drServerRow]("MemberJoinDate").ToString = String.Empty Then
                    .SetParameter("JoinDate", New Date(1899, 1, 1))
                Else
                    .SetParameter("JoinDate", [drServerRow]("MemberJoinDate").ToString)
                End If
                If [drServerRow]("MemberExpireDate").ToString = String.Empty Then
                    .SetParameter("ExpireDate", New Date(3000, 1, 1))
                Else
                    .SetParameter("ExpireDate", [drServerRow]("MemberExpireDate").ToString)
                End If
                If [drServerRow]("MemberMarriageDate").ToString = String.Empty Then
                    .SetParameter("MarriageDate", New Date(1899, 1, 1))
                Else
                    .SetParameter("MarriageDate", [drServerRow]("MemberMarriageDate").ToString)
                End If
                .SetParameter("PointBal1", [drServerRow]("MemberPointBalance").ToString)
                .SetParameter("PointBal2", [drServerRow]("MemberPointAccumulated").ToString)
                .SetParameter("Notes", [drServerRow]("Notes").ToString)
                .SetParameter("Active", [drServerRow]("IsActive").ToString)
                .SetParameter("CardGroupDiscValue", "0")
                .SetParameter("IsCardGroupDisc", "N")
                .SetParameter("IsINCard", [drServerRow]("IsINCard").ToString)
                .SetParameter("sIsGST", [drServerRow]("IsGSTRegister").ToString)
                .SetParameter("GstCode", [drServerRow]("GSTRegisterNumber").ToString)
                .SetParameter("IsAllowCreditSalesForPOS", [drServerRow]("IsAllowCreditSalesForPOS").ToString)
                .SetParameter("BusinessRegisterNumber", [drServerRow]("BusinessRegisterNumber").ToString)
                .SetParameter("AcINCardPackageID", [drServerRow]("AcINCardPackageID").ToString)
                .SetParameter("INCardCardType", [drServerRow]("INCardCardType").ToString)
                .SetParameter("INCardStampEnable", [drServerRow]("INCardStampEnable").ToString)
                Dim rscMaster3 As New SmartAccErrMsgList

                .ExecuteNonQueryCommandAsync(rscMaster3)
                ' Errors from the add-or-update are copied as one text entry before the list is
                ' reused.
                If rscMaster3.Count > 0 Then erscMaster.Add(rscMaster3.Text)

                'Add "AcStockPriceBookMID" to sync
                Dim rscMaster4 As New SmartSQLClientCommand("Update AcCard Set AcStockPriceBookMID=@AcStockPriceBookMID#s Where Code=@Code#s")

                rscMaster4.SetParameter("AcStockPriceBookMID", [drServerRow]("AcStockPriceBookMID").ToString)
                rscMaster4.SetParameter("Code", [drServerRow]("AcCustomerID").ToString)

                ' Clearing the list before the second call makes the next check report only the
                ' price-book update's errors.
                rscMaster3.Clear()
                rscMaster4.ExecuteNonQueryCommandAsync(rscMaster3)

                If rscMaster3.Count > 0 Then erscMaster.Add(rscMaster3.Text)
            End With
        Next

    End Sub

    ''' <summary>
    ''' Paged member download. The server keeps result pages per client socket: GetPage lists them,
    ''' BuildPage creates them, GetResultByPage returns one page's members, and DeletePage removes a
    ''' page once it is applied. Each page is bulk-copied into DynaModAcCardByPage and merged into
    ''' AcCard, updating existing codes and inserting new ones. A run that stops on an error leaves
    ''' the remaining pages on the server, and the next incremental run processes them.
    ''' </summary>
    Private Sub SyncMember_V2(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' True only when pages were built for a full download. It gates collecting every
        ' AcCustomerID and the final delete of local members the server no longer has.
        Dim IsCollectCustomerId As Boolean = False
        Dim CustomerIdOnlyDataTable As New System.Data.DataTable
        ' Ends True only when the last page processed had no error. It also stays False when there
        ' were no pages at all, which skips the final delete.
        Dim IsNoError_Page As Boolean = False
        Dim ServerDataTable As DataTable = Nothing

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member data..."))

        '---GET MEMBER PAGE (X, 0, null)--------------------------------------------------------------------------
        Dim ScGetPage As New SmartCommand("EXEC pfSyncAcCustomerSelectGetPage @AcClientSocketID#s")
        ScGetPage.SetParameter("AcClientSocketID", AcClientSocketID)
        Dim DatatableGetPage As System.Data.DataTable = ScGetPage.ExecuteDataTable(eRscMaster)
        ' Any error already in the shared list, including one from an earlier step, skips the
        ' build logic. The loop then stops after its first page fetch because the list is not
        ' empty.
        If eRscMaster.Count = 0 Then
            If FIsFreshDownloadAll Then  'Clean up remaining Members pages 
                ' Clearing the fetched list locally makes the next check call BuildPage on a full
                ' download even when pages already exist on the server.
                DatatableGetPage.Rows.Clear()
            End If

            '---BUILD MEMBER PAGE (1, 1000, 1000)--------------------------------------------------------------------------
            If DatatableGetPage.Rows.Count = 0 Then
                Dim ScBuildPage As New SmartCommand("EXEC pfSyncAcCustomerSelectBuildPage @AcClientSocketID#s, @IsUpdateOnly#s")
                ScBuildPage.SetParameter("AcClientSocketID", AcClientSocketID)
                If FIsFreshDownloadAll Then
                    ScBuildPage.SetParameter("IsUpdateOnly", "N")
                    IsCollectCustomerId = True
                Else
                    ScBuildPage.SetParameter("IsUpdateOnly", "Y")
                    IsCollectCustomerId = False
                End If
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Building member data pages..."))
                ScBuildPage.ExecuteNonQueryCommand(eRscMaster)

                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member data pages..."))
                ' Re-reads the page list after building. Its row count sets the progress maximum
                ' and the loop length.
                DatatableGetPage = ScGetPage.ExecuteDataTable(eRscMaster)
            End If
        End If

        Dim PageRowMax As Integer = DatatableGetPage.Rows.Count
        Dim PageRowCount As Integer = 0
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, PageRowMax)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member data..."))
        '---GET MEMBER RESULT_BY_PAGE (1)----------------------------------------------------------
        For Each drPageRow As DataRow In DatatableGetPage.Rows
            PageRowCount += 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, PageRowCount)
            ' The maximum is set again on each pass, together with the position, so that the
            ' "[n/total pages]" label and the bar show the same count.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, PageRowMax)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting member data [{0}/{1} pages]...", PageRowCount.ToString, PageRowMax.ToString))

            ' PageNumber identifies the page both for the fetch and for the later delete.
            Dim PageNumber As Integer = Convert.ToInt32(drPageRow("PageNumber"))
            Dim scGetByPage As New SmartCommand("EXEC pfSyncAcCustomerSelectGetResultByPage @AcClientSocketID#s, @PageNumber#n")

            ' Newest tier first: the first matching condition picks the _v05, _v04, _v03 or _v02
            ' result procedure, and otherwise the base one stays in place. Later tiers return more
            ' columns.
            If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersion >= "2025.3 Build 0000" Then
                scGetByPage = New SmartCommand("EXEC pfSyncAcCustomerSelectGetResultByPage_v05 @AcClientSocketID#s, @PageNumber#n")
            ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.4 Build 0000" Then
                scGetByPage = New SmartCommand("EXEC pfSyncAcCustomerSelectGetResultByPage_v04 @AcClientSocketID#s, @PageNumber#n")
            ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.2 Build 0000" Then
                scGetByPage = New SmartCommand("EXEC pfSyncAcCustomerSelectGetResultByPage_v03 @AcClientSocketID#s, @PageNumber#n")
            ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
                scGetByPage = New SmartCommand("EXEC pfSyncAcCustomerSelectGetResultByPage_v02 @AcClientSocketID#s, @PageNumber#n")
            End If

            scGetByPage.SetParameter("AcClientSocketID", AcClientSocketID)
            scGetByPage.SetParameter("PageNumber", PageNumber)
            ServerDataTable = scGetByPage.ExecuteDataTable(eRscMaster)

            '---DOWNLOADDATA_CUSTOMERIDONLY---------------------------------------------------------------
            If IsCollectCustomerId = True Then
                ' ToTable(False, "AcCustomerID") projects only the ID column and keeps duplicates.
                ' Merge appends these rows, so the accumulator ends up holding every code seen
                ' across all pages.
                Dim BufferDataTable As System.Data.DataTable = ServerDataTable.DefaultView.ToTable(False, "AcCustomerID")
                CustomerIdOnlyDataTable.Merge(BufferDataTable)
            End If

            ' An error while fetching stops the loop before anything is written locally for this
            ' page, and the page stays on the server.
            If eRscMaster.Count > 0 Then
                IsNoError_Page = False
                Exit For
            End If

            '---DOWNLOADDATA-----------------------------------------------------------------------------
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Saving member records..."))

            ' A dedicated connection for the bulk copy, opened only after the staging table is
            ' rebuilt and the columns are trimmed.
            Using SqlConnGetResultByPage As New SqlConnection(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                Try
                    ' The staging table is recreated for every page in the schema of the matching
                    ' tier. This choice has to agree with the UPDATE and INSERT tiers below, which
                    ' use the same conditions and name the extra columns.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                        SmartSQLClient.Instance.DropAndCreateTableAcCardByPage_v05()
                    ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.4 Build 0000 Hotfix 0000" Then
                        SmartSQLClient.Instance.DropAndCreateTableAcCardByPage_v04()
                    ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
                        SmartSQLClient.Instance.DropAndCreateTableAcCardByPage_v03()
                    ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
                        SmartSQLClient.Instance.DropAndCreateTableAcCardByPage_v02()
                    Else
                        SmartSQLClient.Instance.DropAndCreateTableAcCardByPage()
                    End If

                    '--GET LOCALDB COLUMN WHERE NOT EXIST IN SERVER (POSVERSION EXCEPTION)-----------------------------------------
                    Dim LocalDatabaseColumnList As New List(Of String)

                    ' Collects the names of the columns the server returned for this page.
                    For Each LocalTableColumn As DataColumn In ServerDataTable.Columns
                        LocalDatabaseColumnList.Add(LocalTableColumn.ColumnName)
                    Next

                    ' Selecting from the freshly created staging table returns no rows but does
                    ' return its column list, which is all that is read here.
                    Dim scGetLocalTableColumn As New SmartSQLClientCommand("SELECT * FROM DynaModAcCardByPage")
                    Dim AllTableColumnDatatable As System.Data.DataTable = scGetLocalTableColumn.ExecuteDataTable(eRscMaster)

                    Dim LocalTableColumnList As New List(Of String)

                    For Each LocalTableColumn As DataColumn In AllTableColumnDatatable.Columns
                        LocalTableColumnList.Add(LocalTableColumn.ColumnName)
                    Next

                    ' Server columns missing from staging are removed before the copy. For
                    ' example, WhatsAppID is dropped when the base staging table lacks it.
                    Dim ExcludeColumnList As List(Of String) = LocalDatabaseColumnList.Except(LocalTableColumnList).ToList

                    For Each DataColumnToRemove As String In ExcludeColumnList
                        ' With no column mappings, SqlBulkCopy matches columns by ordinal, so the
                        ' source must not carry columns the staging table lacks. The remaining
                        ' columns also have to follow the staging table's order.
                        ServerDataTable.Columns.Remove(DataColumnToRemove)
                    Next
                    '--------------------------------------------------------------

                    SqlConnGetResultByPage.Open()
                    Dim bulkCopyGetResultByPage As New SqlBulkCopy(SqlConnGetResultByPage)

                    ' Allows 1800 seconds (30 minutes) for each page's copy.
                    bulkCopyGetResultByPage.BulkCopyTimeout = 1800
                    bulkCopyGetResultByPage.DestinationTableName = "DynaModAcCardByPage"
                    bulkCopyGetResultByPage.WriteToServer(ServerDataTable)
                    bulkCopyGetResultByPage.Close()

                    Dim sbUpdateMasterData As New System.Text.StringBuilder
                    With sbUpdateMasterData
                        .AppendLine("SET NOCOUNT ON")
                        .AppendLine("SET XACT_ABORT ON")
                        .AppendLine("BEGIN TRAN")
                        ' UPDATE ... FROM joins AcCard to staging on Code = AcCustomerID, so only
                        ' members already present locally are changed. New codes are handled by
                        ' the insert below.
                        .AppendLine("UPDATE AcCard")
                        .AppendLine("SET")
                        .AppendLine("Name = b.AcCustomerName, Address1 = b.BillingAddress1, Address2 = b.BillingAddress2, Address3 = b.BillingAddress3,Address4 = b.BillingAddress4, ")
                        .AppendLine("Area = b.AcAreaID, Tel1 = b.BillingTel1, Tel2 = b.BillingTel2, Fax = b.BillingFax1, ")
                        .AppendLine("Email = b.BillingEmail, Password = NULL, Race = b.AcMemberEthnicID, DOB = b.DateOfBirth, Occupation = b.AcMemberOccupationID, MaritalStatus = NULL, IncomeCode = b.AcMemberIncomeID, CreateBy = b.CreateBy, ")
                        .AppendLine("CreateDate = b.CreateDate, EditBy = b.EditBy, EditDate = b.EditDate, SalesPerson = b.AcSalesmanID, Gender = b.Gender, Name1 = b.AcCustomerNickName, HandPhone = b.MobileNo, Contact1 = b.BillingContact1, ")
                        ' Columns without a server source get fixed values. PointMethod comes from
                        ' the parameter bound below.
                        .AppendLine("Contact2 = b.BillingContact2, AllowExceed = 'N', IsNew = 'N', IsMember = b.IsMember, ICNo = b.IdentityNo, MemberNo = b.MemberNo, PointMethod = @PointMethod#n, PriceCode = b.PriceCode, ")
                        .AppendLine("CustomerDiscount1 = 0,CustomerDiscount2 = 0,CustomerDiscount3 = 0, CustomerDiscount4 = 0, ")
                        .AppendLine("CardGroup = b.AcCusGroupID, CustomerTermID = b.AcTermID, JoinDate = b.MemberJoinDate, ExpireDate = b.MemberExpireDate, MarriageDate = b.MemberMarriageDate, PointBal1 = b.MemberPointBalance, PointBal2 = b.MemberPointAccumulated, ")
                        .AppendLine("Notes = b.Notes, Active = b.IsActive, CardGroupDiscValue = 0, IsCardGroupDisc = 'N', IsINCard = b.IsINCard, sIsGST = b.IsGSTRegister, GSTCode = b.GSTRegisterNumber, ")
                        .AppendLine("IsAllowCreditSalesForPOS = b.IsAllowCreditSalesForPOS, BusinessRegisterNumber = b.BusinessRegisterNumber, AcINCardPackageID = b.AcINCardPackageID, INCardCardType = b.INCardCardType, INCardStampEnable = b.INCardStampEnable, AcStockPriceBookMID = b.AcStockPriceBookMID")
                        ' Each newer tier appends more SET columns. Each tier's first line starts
                        ' with a comma because the base list above ends without one.
                        If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                            .AppendLine(", IsOptInEReceipt = b.IsOptInEReceipt, IsOptInPOSEReceiptByEmail = b.IsOptInPOSEReceiptByEmail, IsOptInPOSEReceiptByWhatsApp = b.IsOptInPOSEReceiptByWhatsApp, WhatsAppID = b.WhatsAppID ")
                            .AppendLine(", EInvoiceRegName = b.EInvoiceRegName, EInvoiceRegTIN = b.EInvoiceRegTIN, EInvoiceRegNumber = b.EInvoiceRegNumber, EInvoiceIsMalaysian = b.EInvoiceIsMalaysian, ")
                            .AppendLine("EInvoiceRegType = b.EInvoiceRegType, EInvoiceRegNumber_NRIC = b.EInvoiceRegNumber_NRIC, EInvoiceRegNumber_PASSPORT = b.EInvoiceRegNumber_PASSPORT, EInvoiceRegNumber_BRN = b.EInvoiceRegNumber_BRN, ")
                            .AppendLine("EInvoiceRegNumber_ARMY = b.EInvoiceRegNumber_ARMY, EInvoiceRegSSTNumber = b.EInvoiceRegSSTNumber, EInvoiceRegTourismTaxRegNumber = b.EInvoiceRegTourismTaxRegNumber, EInvoiceRegEmail = b.EInvoiceRegEmail, ")
                            .AppendLine("AcEInvoiceSupplierMSICID = b.AcEInvoiceSupplierMSICID, EInvoiceRegBusinessActivityDescription = b.EInvoiceRegBusinessActivityDescription, EInvoiceRegContactNumber = b.EInvoiceRegContactNumber, EInvoiceAddressLine0 = b.EInvoiceAddressLine0, ")
                            .AppendLine("EInvoiceAddressLine1 = b.EInvoiceAddressLine1, EInvoiceAddressLine2 = b.EInvoiceAddressLine2, EInvoiceAddressPostalZone = b.EInvoiceAddressPostalZone, EInvoiceAddressCityName = b.EInvoiceAddressCityName, ")
                            .AppendLine("AcEInvoiceAddressStateID = b.AcEInvoiceAddressStateID, AcEInvoiceAddressCountryID = b.AcEInvoiceAddressCountryID ")
                            .AppendLine(", EInvoiceIsNotApplicable = b.EInvoiceIsNotApplicable ")
                            .AppendLine(", INCardRemarks = b.INCardRemarks ")
                        ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.4 Build 0000 Hotfix 0000" Then
                            .AppendLine(", IsOptInEReceipt = b.IsOptInEReceipt, IsOptInPOSEReceiptByEmail = b.IsOptInPOSEReceiptByEmail, IsOptInPOSEReceiptByWhatsApp = b.IsOptInPOSEReceiptByWhatsApp, WhatsAppID = b.WhatsAppID ")
                            .AppendLine(", EInvoiceRegName = b.EInvoiceRegName, EInvoiceRegTIN = b.EInvoiceRegTIN, EInvoiceRegNumber = b.EInvoiceRegNumber, EInvoiceIsMalaysian = b.EInvoiceIsMalaysian, ")
                            .AppendLine("EInvoiceRegType = b.EInvoiceRegType, EInvoiceRegNumber_NRIC = b.EInvoiceRegNumber_NRIC, EInvoiceRegNumber_PASSPORT = b.EInvoiceRegNumber_PASSPORT, EInvoiceRegNumber_BRN = b.EInvoiceRegNumber_BRN, ")
                            .AppendLine("EInvoiceRegNumber_ARMY = b.EInvoiceRegNumber_ARMY, EInvoiceRegSSTNumber = b.EInvoiceRegSSTNumber, EInvoiceRegTourismTaxRegNumber = b.EInvoiceRegTourismTaxRegNumber, EInvoiceRegEmail = b.EInvoiceRegEmail, ")
                            .AppendLine("AcEInvoiceSupplierMSICID = b.AcEInvoiceSupplierMSICID, EInvoiceRegBusinessActivityDescription = b.EInvoiceRegBusinessActivityDescription, EInvoiceRegContactNumber = b.EInvoiceRegContactNumber, EInvoiceAddressLine0 = b.EInvoiceAddressLine0, ")
                            .AppendLine("EInvoiceAddressLine1 = b.EInvoiceAddressLine1, EInvoiceAddressLine2 = b.EInvoiceAddressLine2, EInvoiceAddressPostalZone = b.EInvoiceAddressPostalZone, EInvoiceAddressCityName = b.EInvoiceAddressCityName, ")
                            .AppendLine("AcEInvoiceAddressStateID = b.AcEInvoiceAddressStateID, AcEInvoiceAddressCountryID = b.AcEInvoiceAddressCountryID ")
                            .AppendLine(", EInvoiceIsNotApplicable = b.EInvoiceIsNotApplicable ")
                        ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
                            .AppendLine(", IsOptInEReceipt = b.IsOptInEReceipt, IsOptInPOSEReceiptByEmail = b.IsOptInPOSEReceiptByEmail, IsOptInPOSEReceiptByWhatsApp = b.IsOptInPOSEReceiptByWhatsApp, WhatsAppID = b.WhatsAppID ")
                            .AppendLine(", EInvoiceRegName = b.EInvoiceRegName, EInvoiceRegTIN = b.EInvoiceRegTIN, EInvoiceRegNumber = b.EInvoiceRegNumber, EInvoiceIsMalaysian = b.EInvoiceIsMalaysian, ")
                            .AppendLine("EInvoiceRegType = b.EInvoiceRegType, EInvoiceRegNumber_NRIC = b.EInvoiceRegNumber_NRIC, EInvoiceRegNumber_PASSPORT = b.EInvoiceRegNumber_PASSPORT, EInvoiceRegNumber_BRN = b.EInvoiceRegNumber_BRN, ")
                            .AppendLine("EInvoiceRegNumber_ARMY = b.EInvoiceRegNumber_ARMY, EInvoiceRegSSTNumber = b.EInvoiceRegSSTNumber, EInvoiceRegTourismTaxRegNumber = b.EInvoiceRegTourismTaxRegNumber, EInvoiceRegEmail = b.EInvoiceRegEmail, ")
                            .AppendLine("AcEInvoiceSupplierMSICID = b.AcEInvoiceSupplierMSICID, EInvoiceRegBusinessActivityDescription = b.EInvoiceRegBusinessActivityDescription, EInvoiceRegContactNumber = b.EInvoiceRegContactNumber, EInvoiceAddressLine0 = b.EInvoiceAddressLine0, ")
                            .AppendLine("EInvoiceAddressLine1 = b.EInvoiceAddressLine1, EInvoiceAddressLine2 = b.EInvoiceAddressLine2, EInvoiceAddressPostalZone = b.EInvoiceAddressPostalZone, EInvoiceAddressCityName = b.EInvoiceAddressCityName, ")
                            .AppendLine("AcEInvoiceAddressStateID = b.AcEInvoiceAddressStateID, AcEInvoiceAddressCountryID = b.AcEInvoiceAddressCountryID")
                        ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
                            .AppendLine(", IsOptInEReceipt = b.IsOptInEReceipt, IsOptInPOSEReceiptByEmail = b.IsOptInPOSEReceiptByEmail, IsOptInPOSEReceiptByWhatsApp = b.IsOptInPOSEReceiptByWhatsApp, WhatsAppID = b.WhatsAppID")
                        End If
                        ' The FROM/JOIN line comes after every tier's columns, so each SET branch
                        ' has to end with a column, not a comma.
                        .AppendLine("FROM AcCard a JOIN DynaModAcCardByPage b ON b.AcCustomerID = a.Code ")
                        .AppendLine("COMMIT")
                    End With

                    Dim scUpdate As New SmartSQLClientCommand(sbUpdateMasterData.ToString)
                    scUpdate.SetParameter("PointMethod", PointMethod)
                    ' The update and insert run as separate transactions. An error in the update
                    ' is recorded, but the insert still runs.
                    scUpdate.ExecuteNonQueryCommand(eRscMaster)

                    ' The INSERT tiers mirror the UPDATE tiers. Each one names the same extra
                    ' columns, in the same order, in both the column list and the SELECT list.
                    Dim sbInsertNewData As New System.Text.StringBuilder
                    With sbInsertNewData
                        If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                            .AppendLine("SET NOCOUNT ON")
                            .AppendLine("SET XACT_ABORT ON")
                            .AppendLine("BEGIN TRAN")
                            .AppendLine("Insert Into AcCard")
                            .AppendLine("(Code,Name,Address1,Address2,Address3,Address4,Area,Tel1,Tel2,Fax,")
                            .AppendLine("Email,Password,Race,DOB,Occupation,MaritalStatus,IncomeCode,CreateBy,")
                            .AppendLine("CreateDate,EditBy,EditDate,SalesPerson,Gender,Name1,HandPhone,Contact1,")
                            .AppendLine("Contact2,AllowExceed,IsNew,IsMember,ICNo,MemberNo,PointMethod,PriceCode,")
                            .AppendLine("CustomerDiscount1,CustomerDiscount2,CustomerDiscount3,CustomerDiscount4,")
                            .AppendLine("CardGroup,CustomerTermID,JoinDate,ExpireDate,MarriageDate,PointBal1,PointBal2,")
                            .AppendLine("Notes,Active,CardGroupDiscValue,IsCardGroupDisc,IsINCard,sIsGST,GSTCode,")
                            .AppendLine("IsAllowCreditSalesForPOS, BusinessRegisterNumber,AcINCardPackageID,INCardCardType,INCardStampEnable,AcStockPriceBookMID,")
                            .AppendLine("IsOptInEReceipt,IsOptInPOSEReceiptByEmail,IsOptInPOSEReceiptByWhatsApp,WhatsAppID,")
                            .AppendLine("EInvoiceRegName,EInvoiceRegTIN,EInvoiceRegNumber,EInvoiceIsMalaysian, ")
                            .AppendLine("EInvoiceRegType,EInvoiceRegNumber_NRIC,EInvoiceRegNumber_PASSPORT,EInvoiceRegNumber_BRN, ")
                            .AppendLine("EInvoiceRegNumber_ARMY,EInvoiceRegSSTNumber,EInvoiceRegTourismTaxRegNumber,EInvoiceRegEmail, ")
                            .AppendLine("AcEInvoiceSupplierMSICID,EInvoiceRegBusinessActivityDescription,EInvoiceRegContactNumber,EInvoiceAddressLine0, ")
                            .AppendLine("EInvoiceAddressLine1,EInvoiceAddressLine2,EInvoiceAddressPostalZone,EInvoiceAddressCityName, ")
                            .AppendLine("AcEInvoiceAddressStateID,AcEInvoiceAddressCountryID, ")
                            .AppendLine("EInvoiceIsNotApplicable, ")
                            .AppendLine("INCardRemarks) ")
                            .AppendLine("Select a.AcCustomerID,a.AcCustomerName,a.BillingAddress1,a.BillingAddress2,a.BillingAddress3,")
                            .AppendLine("a.BillingAddress4,a.AcAreaID,a.BillingTel1,a.BillingTel2,a.BillingFax1,a.BillingEmail,")
                            .AppendLine("NULL,a.AcMemberEthnicID,a.DateOfBirth,a.AcMemberOccupationID,NULL,a.AcMemberIncomeID,")
                            .AppendLine("a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.AcSalesmanID,a.Gender,a.AcCustomerNickName,")
                            .AppendLine("a.MobileNo,a.BillingContact1,a.BillingContact2,'N','N',a.IsMember,a.IdentityNo,a.MemberNo,")
                            .AppendLine("@PointMethod#n,a.PriceCode,'0','0','0','0',a.AcCusGroupID,a.AcTermID,a.MemberJoinDate,")
                            .AppendLine("a.MemberExpireDate,a.MemberMarriageDate,a.MemberPointBalance,a.MemberPointAccumulated,")
                            .AppendLine("a.Notes,a.IsActive,'0','N',a.IsINCard,a.IsGSTRegister,a.GSTRegisterNumber, a.IsAllowCreditSalesForPOS,")
                            .AppendLine("a.BusinessRegisterNumber,a.AcINCardPackageID,a.INCardCardType,a.INCardStampEnable,a.AcStockPriceBookMID,")
                            .AppendLine("a.IsOptInEReceipt,a.IsOptInPOSEReceiptByEmail,a.IsOptInPOSEReceiptByWhatsApp,a.WhatsAppID, ")
                            .AppendLine("a.EInvoiceRegName,a.EInvoiceRegTIN,a.EInvoiceRegNumber,a.EInvoiceIsMalaysian, ")
                            .AppendLine("a.EInvoiceRegType,a.EInvoiceRegNumber_NRIC,a.EInvoiceRegNumber_PASSPORT,a.EInvoiceRegNumber_BRN, ")
                            .AppendLine("a.EInvoiceRegNumber_ARMY,a.EInvoiceRegSSTNumber,a.EInvoiceRegTourismTaxRegNumber,a.EInvoiceRegEmail, ")
                            .AppendLine("a.AcEInvoiceSupplierMSICID,a.EInvoiceRegBusinessActivityDescription,a.EInvoiceRegContactNumber,a.EInvoiceAddressLine0, ")
                            .AppendLine("a.EInvoiceAddressLine1,a.EInvoiceAddressLine2,a.EInvoiceAddressPostalZone,a.EInvoiceAddressCityName, ")
                            .AppendLine("a.AcEInvoiceAddressStateID,a.AcEInvoiceAddressCountryID, ")
                            .AppendLine("a.EInvoiceIsNotApplicable, ")
                            .AppendLine("a.INCardRemarks ")
                            .AppendLine("From DynaModAcCardByPage a ")
                            ' WHERE NOT EXISTS limits the insert to codes not yet in AcCard, so
                            ' applying a page again does not insert an existing member a second
                            ' time.
                            .AppendLine("WHERE NOT EXISTS(SELECT 1 FROM AcCard x WHERE x.Code = a.AcCustomerID)")
                            .AppendLine("COMMIT")

                        ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.4 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.4 Build 0000 Hotfix 0000" Then
                            .AppendLine("SET NOCOUNT ON")
                            .AppendLine("SET XACT_ABORT ON")
                            .AppendLine("BEGIN TRAN")
                            .AppendLine("Insert Into AcCard")
                            .AppendLine("(Code,Name,Address1,Address2,Address3,Address4,Area,Tel1,Tel2,Fax,")
                            .AppendLine("Email,Password,Race,DOB,Occupation,MaritalStatus,IncomeCode,CreateBy,")
                            .AppendLine("CreateDate,EditBy,EditDate,SalesPerson,Gender,Name1,HandPhone,Contact1,")
                            .AppendLine("Contact2,AllowExceed,IsNew,IsMember,ICNo,MemberNo,PointMethod,PriceCode,")
                            .AppendLine("CustomerDiscount1,CustomerDiscount2,CustomerDiscount3,CustomerDiscount4,")
                            .AppendLine("CardGroup,CustomerTermID,JoinDate,ExpireDate,MarriageDate,PointBal1,PointBal2,")
                            .AppendLine("Notes,Active,CardGroupDiscValue,IsCardGroupDisc,IsINCard,sIsGST,GSTCode,")
                            .AppendLine("IsAllowCreditSalesForPOS, BusinessRegisterNumber,AcINCardPackageID,INCardCardType,INCardStampEnable,AcStockPriceBookMID,")
                            .AppendLine("IsOptInEReceipt,IsOptInPOSEReceiptByEmail,IsOptInPOSEReceiptByWhatsApp,WhatsAppID,")
                            .AppendLine("EInvoiceRegName,EInvoiceRegTIN,EInvoiceRegNumber,EInvoiceIsMalaysian, ")
                            .AppendLine("EInvoiceRegType,EInvoiceRegNumber_NRIC,EInvoiceRegNumber_PASSPORT,EInvoiceRegNumber_BRN, ")
                            .AppendLine("EInvoiceRegNumber_ARMY,EInvoiceRegSSTNumber,EInvoiceRegTourismTaxRegNumber,EInvoiceRegEmail, ")
                            .AppendLine("AcEInvoiceSupplierMSICID,EInvoiceRegBusinessActivityDescription,EInvoiceRegContactNumber,EInvoiceAddressLine0, ")
                            .AppendLine("EInvoiceAddressLine1,EInvoiceAddressLine2,EInvoiceAddressPostalZone,EInvoiceAddressCityName, ")
                            .AppendLine("AcEInvoiceAddressStateID,AcEInvoiceAddressCountryID, ")
                            .AppendLine("EInvoiceIsNotApplicable) ")
                            .AppendLine("Select a.AcCustomerID,a.AcCustomerName,a.BillingAddress1,a.BillingAddress2,a.BillingAddress3,")
                            .AppendLine("a.BillingAddress4,a.AcAreaID,a.BillingTel1,a.BillingTel2,a.BillingFax1,a.BillingEmail,")
                            .AppendLine("NULL,a.AcMemberEthnicID,a.DateOfBirth,a.AcMemberOccupationID,NULL,a.AcMemberIncomeID,")
                            .AppendLine("a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.AcSalesmanID,a.Gender,a.AcCustomerNickName,")
                            .AppendLine("a.MobileNo,a.BillingContact1,a.BillingContact2,'N','N',a.IsMember,a.IdentityNo,a.MemberNo,")
                            .AppendLine("@PointMethod#n,a.PriceCode,'0','0','0','0',a.AcCusGroupID,a.AcTermID,a.MemberJoinDate,")
                            .AppendLine("a.MemberExpireDate,a.MemberMarriageDate,a.MemberPointBalance,a.MemberPointAccumulated,")
                            .AppendLine("a.Notes,a.IsActive,'0','N',a.IsINCard,a.IsGSTRegister,a.GSTRegisterNumber, a.IsAllowCreditSalesForPOS,")
                            .AppendLine("a.BusinessRegisterNumber,a.AcINCardPackageID,a.INCardCardType,a.INCardStampEnable,a.AcStockPriceBookMID,")
                            .AppendLine("a.IsOptInEReceipt,a.IsOptInPOSEReceiptByEmail,a.IsOptInPOSEReceiptByWhatsApp,a.WhatsAppID, ")
                            .AppendLine("a.EInvoiceRegName,a.EInvoiceRegTIN,a.EInvoiceRegNumber,a.EInvoiceIsMalaysian, ")
                            .AppendLine("a.EInvoiceRegType,a.EInvoiceRegNumber_NRIC,a.EInvoiceRegNumber_PASSPORT,a.EInvoiceRegNumber_BRN, ")
                            .AppendLine("a.EInvoiceRegNumber_ARMY,a.EInvoiceRegSSTNumber,a.EInvoiceRegTourismTaxRegNumber,a.EInvoiceRegEmail, ")
                            .AppendLine("a.AcEInvoiceSupplierMSICID,a.EInvoiceRegBusinessActivityDescription,a.EInvoiceRegContactNumber,a.EInvoiceAddressLine0, ")
                            .AppendLine("a.EInvoiceAddressLine1,a.EInvoiceAddressLine2,a.EInvoiceAddressPostalZone,a.EInvoiceAddressCityName, ")
                            .AppendLine("a.AcEInvoiceAddressStateID,a.AcEInvoiceAddressCountryID, ")
                            .AppendLine("a.EInvoiceIsNotApplicable ")
                            .AppendLine("From DynaModAcCardByPage a ")
                            .AppendLine("WHERE NOT EXISTS(SELECT 1 FROM AcCard x WHERE x.Code = a.AcCustomerID)")
                            .AppendLine("COMMIT")

                        ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000" Then
                            .AppendLine("SET NOCOUNT ON")
                            .AppendLine("SET XACT_ABORT ON")
                            .AppendLine("BEGIN TRAN")
                            .AppendLine("Insert Into AcCard")
                            .AppendLine("(Code,Name,Address1,Address2,Address3,Address4,Area,Tel1,Tel2,Fax,")
                            .AppendLine("Email,Password,Race,DOB,Occupation,MaritalStatus,IncomeCode,CreateBy,")
                            .AppendLine("CreateDate,EditBy,EditDate,SalesPerson,Gender,Name1,HandPhone,Contact1,")
                            .AppendLine("Contact2,AllowExceed,IsNew,IsMember,ICNo,MemberNo,PointMethod,PriceCode,")
                            .AppendLine("CustomerDiscount1,CustomerDiscount2,CustomerDiscount3,CustomerDiscount4,")
                            .AppendLine("CardGroup,CustomerTermID,JoinDate,ExpireDate,MarriageDate,PointBal1,PointBal2,")
                            .AppendLine("Notes,Active,CardGroupDiscValue,IsCardGroupDisc,IsINCard,sIsGST,GSTCode,")
                            .AppendLine("IsAllowCreditSalesForPOS, BusinessRegisterNumber,AcINCardPackageID,INCardCardType,INCardStampEnable,AcStockPriceBookMID,")
                            .AppendLine("IsOptInEReceipt,IsOptInPOSEReceiptByEmail,IsOptInPOSEReceiptByWhatsApp,WhatsAppID,")
                            .AppendLine("EInvoiceRegName,EInvoiceRegTIN,EInvoiceRegNumber,EInvoiceIsMalaysian, ")
                            .AppendLine("EInvoiceRegType,EInvoiceRegNumber_NRIC,EInvoiceRegNumber_PASSPORT,EInvoiceRegNumber_BRN, ")
                            .AppendLine("EInvoiceRegNumber_ARMY,EInvoiceRegSSTNumber,EInvoiceRegTourismTaxRegNumber,EInvoiceRegEmail, ")
                            .AppendLine("AcEInvoiceSupplierMSICID,EInvoiceRegBusinessActivityDescription,EInvoiceRegContactNumber,EInvoiceAddressLine0, ")
                            .AppendLine("EInvoiceAddressLine1,EInvoiceAddressLine2,EInvoiceAddressPostalZone,EInvoiceAddressCityName, ")
                            .AppendLine("AcEInvoiceAddressStateID,AcEInvoiceAddressCountryID)")
                            .AppendLine("Select a.AcCustomerID,a.AcCustomerName,a.BillingAddress1,a.BillingAddress2,a.BillingAddress3,")
                            .AppendLine("a.BillingAddress4,a.AcAreaID,a.BillingTel1,a.BillingTel2,a.BillingFax1,a.BillingEmail,")
                            .AppendLine("NULL,a.AcMemberEthnicID,a.DateOfBirth,a.AcMemberOccupationID,NULL,a.AcMemberIncomeID,")
                            .AppendLine("a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.AcSalesmanID,a.Gender,a.AcCustomerNickName,")
                            .AppendLine("a.MobileNo,a.BillingContact1,a.BillingContact2,'N','N',a.IsMember,a.IdentityNo,a.MemberNo,")
                            .AppendLine("@PointMethod#n,a.PriceCode,'0','0','0','0',a.AcCusGroupID,a.AcTermID,a.MemberJoinDate,")
                            .AppendLine("a.MemberExpireDate,a.MemberMarriageDate,a.MemberPointBalance,a.MemberPointAccumulated,")
                            .AppendLine("a.Notes,a.IsActive,'0','N',a.IsINCard,a.IsGSTRegister,a.GSTRegisterNumber, a.IsAllowCreditSalesForPOS,")
                            .AppendLine("a.BusinessRegisterNumber,a.AcINCardPackageID,a.INCardCardType,a.INCardStampEnable,a.AcStockPriceBookMID,")
                            .AppendLine("a.IsOptInEReceipt,a.IsOptInPOSEReceiptByEmail,a.IsOptInPOSEReceiptByWhatsApp,a.WhatsAppID, ")
                            .AppendLine("a.EInvoiceRegName,a.EInvoiceRegTIN,a.EInvoiceRegNumber,a.EInvoiceIsMalaysian, ")
                            .AppendLine("a.EInvoiceRegType,a.EInvoiceRegNumber_NRIC,a.EInvoiceRegNumber_PASSPORT,a.EInvoiceRegNumber_BRN, ")
                            .AppendLine("a.EInvoiceRegNumber_ARMY,a.EInvoiceRegSSTNumber,a.EInvoiceRegTourismTaxRegNumber,a.EInvoiceRegEmail, ")
                            .AppendLine("a.AcEInvoiceSupplierMSICID,a.EInvoiceRegBusinessActivityDescription,a.EInvoiceRegContactNumber,a.EInvoiceAddressLine0, ")
                            .AppendLine("a.EInvoiceAddressLine1,a.EInvoiceAddressLine2,a.EInvoiceAddressPostalZone,a.EInvoiceAddressCityName, ")
                            .AppendLine("a.AcEInvoiceAddressStateID,a.AcEInvoiceAddressCountryID")
                            .AppendLine("From DynaModAcCardByPage a ")
                            .AppendLine("WHERE NOT EXISTS(SELECT 1 FROM AcCard x WHERE x.Code = a.AcCustomerID)")
                            .AppendLine("COMMIT")
                        ElseIf SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
                            .AppendLine("SET NOCOUNT ON")
                            .AppendLine("SET XACT_ABORT ON")
                            .AppendLine("BEGIN TRAN")
                            .AppendLine("Insert Into AcCard")
                            .AppendLine("(Code,Name,Address1,Address2,Address3,Address4,Area,Tel1,Tel2,Fax,")
                            .AppendLine("Email,Password,Race,DOB,Occupation,MaritalStatus,IncomeCode,CreateBy,")
                            .AppendLine("CreateDate,EditBy,EditDate,SalesPerson,Gender,Name1,HandPhone,Contact1,")
                            .AppendLine("Contact2,AllowExceed,IsNew,IsMember,ICNo,MemberNo,PointMethod,PriceCode,")
                            .AppendLine("CustomerDiscount1,CustomerDiscount2,CustomerDiscount3,CustomerDiscount4,")
                            .AppendLine("CardGroup,CustomerTermID,JoinDate,ExpireDate,MarriageDate,PointBal1,PointBal2,")
                            .AppendLine("Notes,Active,CardGroupDiscValue,IsCardGroupDisc,IsINCard,sIsGST,GSTCode,")
                            .AppendLine("IsAllowCreditSalesForPOS, BusinessRegisterNumber,AcINCardPackageID,INCardCardType,INCardStampEnable,AcStockPriceBookMID,")
                            .AppendLine("IsOptInEReceipt,IsOptInPOSEReceiptByEmail,IsOptInPOSEReceiptByWhatsApp,WhatsAppID)")
                            .AppendLine("Select a.AcCustomerID,a.AcCustomerName,a.BillingAddress1,a.BillingAddress2,a.BillingAddress3,")
                            .AppendLine("a.BillingAddress4,a.AcAreaID,a.BillingTel1,a.BillingTel2,a.BillingFax1,a.BillingEmail,")
                            .AppendLine("NULL,a.AcMemberEthnicID,a.DateOfBirth,a.AcMemberOccupationID,NULL,a.AcMemberIncomeID,")
                            .AppendLine("a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.AcSalesmanID,a.Gender,a.AcCustomerNickName,")
                            .AppendLine("a.MobileNo,a.BillingContact1,a.BillingContact2,'N','N',a.IsMember,a.IdentityNo,a.MemberNo,")
                            .AppendLine("@PointMethod#n,a.PriceCode,'0','0','0','0',a.AcCusGroupID,a.AcTermID,a.MemberJoinDate,")
                            .AppendLine("a.MemberExpireDate,a.MemberMarriageDate,a.MemberPointBalance,a.MemberPointAccumulated,")
                            .AppendLine("a.Notes,a.IsActive,'0','N',a.IsINCard,a.IsGSTRegister,a.GSTRegisterNumber, a.IsAllowCreditSalesForPOS,")
                            .AppendLine("a.BusinessRegisterNumber,a.AcINCardPackageID,a.INCardCardType,a.INCardStampEnable,a.AcStockPriceBookMID,")
                            .AppendLine("a.IsOptInEReceipt,a.IsOptInPOSEReceiptByEmail,a.IsOptInPOSEReceiptByWhatsApp,a.WhatsAppID")
                            .AppendLine("From DynaModAcCardByPage a ")
                            .AppendLine("WHERE NOT EXISTS(SELECT 1 FROM AcCard x WHERE x.Code = a.AcCustomerID)")
                            .AppendLine("COMMIT")
                        Else
                            .AppendLine("SET NOCOUNT ON")
                            .AppendLine("SET XACT_ABORT ON")
                            .AppendLine("BEGIN TRAN")
                            .AppendLine("Insert Into AcCard")
                            .AppendLine("(Code,Name,Address1,Address2,Address3,Address4,Area,Tel1,Tel2,Fax,")
                            .AppendLine("Email,Password,Race,DOB,Occupation,MaritalStatus,IncomeCode,CreateBy,")
                            .AppendLine("CreateDate,EditBy,EditDate,SalesPerson,Gender,Name1,HandPhone,Contact1,")
                            .AppendLine("Contact2,AllowExceed,IsNew,IsMember,ICNo,MemberNo,PointMethod,PriceCode,")
                            .AppendLine("CustomerDiscount1,CustomerDiscount2,CustomerDiscount3,CustomerDiscount4,")
                            .AppendLine("CardGroup,CustomerTermID,JoinDate,ExpireDate,MarriageDate,PointBal1,PointBal2,")
                            .AppendLine("Notes,Active,CardGroupDiscValue,IsCardGroupDisc,IsINCard,sIsGST,GSTCode,")
                            .AppendLine("IsAllowCreditSalesForPOS, BusinessRegisterNumber,AcINCardPackageID,INCardCardType,INCardStampEnable,AcStockPriceBookMID)")
                            .AppendLine("Select a.AcCustomerID,a.AcCustomerName,a.BillingAddress1,a.BillingAddress2,a.BillingAddress3,")
                            .AppendLine("a.BillingAddress4,a.AcAreaID,a.BillingTel1,a.BillingTel2,a.BillingFax1,a.BillingEmail,")
                            .AppendLine("NULL,a.AcMemberEthnicID,a.DateOfBirth,a.AcMemberOccupationID,NULL,a.AcMemberIncomeID,")
                            .AppendLine("a.CreateBy,a.CreateDate,a.EditBy,a.EditDate,a.AcSalesmanID,a.Gender,a.AcCustomerNickName,")
                            .AppendLine("a.MobileNo,a.BillingContact1,a.BillingContact2,'N','N',a.IsMember,a.IdentityNo,a.MemberNo,")
                            .AppendLine("@PointMethod#n,a.PriceCode,'0','0','0','0',a.AcCusGroupID,a.AcTermID,a.MemberJoinDate,")
                            .AppendLine("a.MemberExpireDate,a.MemberMarriageDate,a.MemberPointBalance,a.MemberPointAccumulated,")
                            .AppendLine("a.Notes,a.IsActive,'0','N',a.IsINCard,a.IsGSTRegister,a.GSTRegisterNumber, a.IsAllowCreditSalesForPOS,")
                            .AppendLine("a.BusinessRegisterNumber,a.AcINCardPackageID,a.INCardCardType,a.INCardStampEnable,a.AcStockPriceBookMID ")
                            .AppendLine("From DynaModAcCardByPage a ")
                            .AppendLine("WHERE NOT EXISTS(SELECT 1 FROM AcCard x WHERE x.Code = a.AcCustomerID)")
                            .AppendLine("COMMIT")
                        End If
                    End With

                    Dim scInsert As New SmartSQLClientCommand(sbInsertNewData.ToString)
                    scInsert.SetParameter("PointMethod", PointMethod)
                    scInsert.ExecuteNonQueryCommand(eRscMaster)

                Finally
                    ' Closes the bulk-copy connection whether or not the copy or the SQL steps
                    ' failed. There is no Catch, so exceptions still propagate out of
                    ' SyncMember_V2 and SynchronizeData.
                    SqlConnGetResultByPage.Close()
                End Try
            End Using

            '---CLEAN UP REMAINING CUSTOMERS PAGE--------------------------------------------------------------------
            If eRscMaster.Count = 0 Then
                ' A page is deleted on the server only when no error has been recorded, so failed
                ' pages stay for the next run.
                Dim ScDeletePage As New SmartCommand("EXEC pfSyncAcCustomerSelectDeletePage @AcClientSocketID#s, @PageNumber#n")
                ScDeletePage.SetParameter("AcClientSocketID", AcClientSocketID)
                ScDeletePage.SetParameter("PageNumber", PageNumber)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Clean up member page [{0}/{1} pages]...", PageRowCount.ToString, PageRowMax.ToString))
                ScDeletePage.ExecuteNonQueryCommand(eRscMaster)
            End If

            ' IsNoError_Page reflects the last page processed. The loop exits at the first error,
            ' so reaching the end with True means every page succeeded.
            If eRscMaster.Count > 0 Then
                IsNoError_Page = False
                Exit For
            Else
                IsNoError_Page = True
            End If
        Next

        ' Runs only after a complete, error-free full download, because it removes every local
        ' member whose code did not appear on any page.
        If IsNoError_Page = True Then
            If IsCollectCustomerId Then
                Using SqlConnGetId As New SqlConnection(SmartSQLClient.Instance.SmartSQLClientConnectionString)
                    Try
                        ' Recreates the ID-list table empty before it is filled with the collected
                        ' codes.
                        SmartSQLClient.Instance.DropAndCreateTableAcCustomerIdOnly()

                        SqlConnGetId.Open()
                        Dim bulkCopyGetId As New SqlBulkCopy(SqlConnGetId)

                        bulkCopyGetId.BulkCopyTimeout = 1800
                        bulkCopyGetId.DestinationTableName = "DynaModAcCustomerIdDeleteSync"
                        bulkCopyGetId.WriteToServer(CustomerIdOnlyDataTable)
                        bulkCopyGetId.Close()

                        Dim sbDeleteMemberTempId As New System.Text.StringBuilder
                        With sbDeleteMemberTempId
                            .AppendLine("SET NOCOUNT ON")
                            .AppendLine("SET XACT_ABORT ON")
                            .AppendLine("BEGIN TRAN")
                            ' Deletes local members absent from the collected list unless AcCSM
                            ' still references them by CardID. Example: local A, B and C,
                            ' collected A and B; C is deleted unless an AcCSM row has CardID C.
                            .AppendLine("DELETE c FROM AcCard c")
                            .AppendLine("LEFT JOIN DynaModAcCustomerIdDeleteSync d ON c.Code = d.AcCustomerID")
                            .AppendLine("WHERE NOT EXISTS(SELECT 1 FROM AcCSM WHERE CardID = c.Code) AND d.AcCustomerID IS NULL")
                            .AppendLine("COMMIT")
                        End With

                        Dim scDeleteMember As New SmartSQLClientCommand(sbDeleteMemberTempId.ToString)
                        scDeleteMember.ExecuteNonQueryCommand(eRscMaster)

                    Finally
                        SqlConnGetId.Close()
                    End Try
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the server's AcMemberIncome list into local AcIncome. Each server row is upserted by
    ''' code, then every local code with no server row is deleted. AcMemberIncomeID and
    ''' AcMemberIncomeDesc map to Code and Description.
    ''' </summary>
    Private Sub SyncIncome(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (income) data...")

        Dim rscCommand1 As New SmartCommand("Select * From AcMemberIncome")
        Dim dtServerData1 As DataTable = rscCommand1.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData1.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (income) data...")

        For Each drServerRow As DataRow In dtServerData1.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            ' Rows are sent one at a time, each waited on with .Result, so a failure on one row is
            ' recorded and the next row still runs.
            Dim rscMaster As New SmartSQLClientCommand("Exec pfSyncAcIncomeAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")

            rscMaster.SetParameter("Code", [drServerRow]("AcMemberIncomeID").ToString)
            rscMaster.SetParameter("Description", [drServerRow]("AcMemberIncomeDesc").ToString)
            rscMaster.SetParameter("CreateBy", [drServerRow]("CreateBy").ToString)
            rscMaster.SetParameter("CreateDate", [drServerRow]("CreateDate").ToString)
            rscMaster.SetParameter("EditBy", [drServerRow]("EditBy").ToString)
            rscMaster.SetParameter("EditDate", [drServerRow]("EditDate").ToString)

            Dim erscAllMaster1 As New SmartAccErrMsgList

            erscAllMaster1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

            If erscAllMaster1.Count > 0 Then
                erscMaster.Add(erscAllMaster1.Text)
            End If
        Next

        Dim rscCommand3 As New SmartSQLClientCommand("Select Code From AcIncome")
        Dim dtServerData3 As DataTable = rscCommand3.ExecuteDataTable(erscMaster)

        ' The delete pass runs only while the shared list is empty. An error in the server read,
        ' in any upsert, or in any earlier step leaves all local codes in place.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData3.Rows.Count)

            For Each drServerRow As DataRow In dtServerData3.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows1() As DataRow

                ' Builds a DataTable.Select filter, not a server query. Once rendered with the
                ' local code, it tests AcMemberIncomeID against the server rows already in memory.
                Dim oSCC1 As New SmartCommand("AcMemberIncomeID = @Code#s")

                oSCC1.SetParameter("Code", [drServerRow]("Code").ToString)
                oDataRows1 = dtServerData1.Select(oSCC1.GenerateScript(oSCC1.SQL, False))

                ' Example: the server holds I1 and I2, local holds I1, I2 and I3. Only I3 finds no
                ' match and is deleted.
                If oDataRows1.Length = 0 Then
                    Dim rscMaster2 As New SmartSQLClientCommand("Delete From AcIncome Where Code = @Code#s")

                    rscMaster2.SetParameter("Code", [drServerRow]("Code").ToString)

                    Dim erscAllMaster1 As New SmartAccErrMsgList

                    erscAllMaster1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster2.GenerateScript(rscMaster2.SQL)).Result

                    If erscAllMaster1.Count > 0 Then
                        erscMaster.Add(erscAllMaster1.Text)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Interest lookup: server AcMemberInterest rows are upserted into local AcInterest,
    ''' AcMemberInterestID mapping to Code. Local codes the server did not return are then removed.
    ''' </summary>
    Private Sub SyncInterest(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (interest) data...")

        Dim rscCommand2 As New SmartCommand("Select * From AcMemberInterest")
        Dim dtServerData2 As DataTable = rscCommand2.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData2.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (interest) data...")

        For Each drServerRow As DataRow In dtServerData2.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim rscMaster As New SmartSQLClientCommand("Exec pfSyncAcInterestAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")

            rscMaster.SetParameter("Code", [drServerRow]("AcMemberInterestID").ToString)
            rscMaster.SetParameter("Description", [drServerRow]("AcMemberInterestDesc").ToString)
            rscMaster.SetParameter("CreateBy", [drServerRow]("CreateBy").ToString)
            rscMaster.SetParameter("CreateDate", [drServerRow]("CreateDate").ToString)
            rscMaster.SetParameter("EditBy", [drServerRow]("EditBy").ToString)
            rscMaster.SetParameter("EditDate", [drServerRow]("EditDate").ToString)

            Dim erscAllMaster2 As New SmartAccErrMsgList

            erscAllMaster2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

            If erscAllMaster2.Count > 0 Then
                erscMaster.Add(erscAllMaster2.Text)
            End If
        Next

        Dim rscCommand4 As New SmartSQLClientCommand("Select Code From AcInterest")
        Dim dtServerData4 As DataTable = rscCommand4.ExecuteDataTable(erscMaster)

        ' As for income, deletions wait for an empty shared list, so a failed server read cannot
        ' remove every local interest.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData4.Rows.Count)

            For Each drServerRow As DataRow In dtServerData4.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows1() As DataRow

                Dim oSCC1 As New SmartCommand("AcMemberInterestID = @Code#s")

                oSCC1.SetParameter("Code", [drServerRow]("Code").ToString)
                oDataRows1 = dtServerData2.Select(oSCC1.GenerateScript(oSCC1.SQL, False))

                If oDataRows1.Length = 0 Then
                    Dim rscMaster3 As New SmartSQLClientCommand("Delete From AcInterest Where Code = @Code#s")

                    rscMaster3.SetParameter("Code", [drServerRow]("Code").ToString)

                    Dim erscAllMaster2 As New SmartAccErrMsgList

                    erscAllMaster2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster3.GenerateScript(rscMaster3.SQL)).Result

                    If erscAllMaster2.Count > 0 Then
                        erscMaster.Add(erscAllMaster2.Text)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Ethnic lookup: server AcMemberEthnic rows go into local AcRace through
    ''' pfSyncAcRaceAddNewUpdateExists, and local race codes with no server ethnic row are deleted.
    ''' </summary>
    Private Sub SyncEthnic(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (ethnic) data...")

        Dim rscCommand1 As New SmartCommand("Select * From AcMemberEthnic")
        Dim dtServerData1 As DataTable = rscCommand1.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData1.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (ethnic) data...")

        For Each drServerRow As DataRow In dtServerData1.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim rscMaster As New SmartSQLClientCommand("Exec pfSyncAcRaceAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")

            rscMaster.SetParameter("Code", [drServerRow]("AcMemberEthnicID").ToString)
            rscMaster.SetParameter("Description", [drServerRow]("AcMemberEthnicDesc").ToString)
            rscMaster.SetParameter("CreateBy", [drServerRow]("CreateBy").ToString)
            rscMaster.SetParameter("CreateDate", [drServerRow]("CreateDate").ToString)
            rscMaster.SetParameter("EditBy", [drServerRow]("EditBy").ToString)
            rscMaster.SetParameter("EditDate", [drServerRow]("EditDate").ToString)

            Dim erscAllMaster1 As New SmartAccErrMsgList

            erscAllMaster1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

            If erscAllMaster1.Count > 0 Then
                erscMaster.Add(erscAllMaster1.Text)
            End If
        Next

        Dim rscCommand3 As New SmartSQLClientCommand("Select Code From AcRace")
        Dim dtServerData3 As DataTable = rscCommand3.ExecuteDataTable(erscMaster)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData3.Rows.Count)

            For Each drServerRow As DataRow In dtServerData3.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows1() As DataRow

                Dim oSCC1 As New SmartCommand("AcMemberEthnicID = @Code#s")

                oSCC1.SetParameter("Code", [drServerRow]("Code").ToString)
                ' The filter runs against the server rows in memory, so no extra server query is
                ' made per local code.
                oDataRows1 = dtServerData1.Select(oSCC1.GenerateScript(oSCC1.SQL, False))

                If oDataRows1.Length = 0 Then
                    Dim rscMaster2 As New SmartSQLClientCommand("Delete From AcRace Where Code = @Code#s")

                    rscMaster2.SetParameter("Code", [drServerRow]("Code").ToString)

                    Dim erscAllMaster1 As New SmartAccErrMsgList

                    erscAllMaster1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster2.GenerateScript(rscMaster2.SQL)).Result

                    If erscAllMaster1.Count > 0 Then
                        erscMaster.Add(erscAllMaster1.Text)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Customer-group lookup: server AcCusGroup rows become local AcCardGroup rows, keyed by
    ''' AcCusGroupID, and local groups the server dropped are deleted.
    ''' </summary>
    Private Sub SyncCusGroup(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (group) data...")

        Dim rscCommand2 As New SmartCommand("Select * From AcCusGroup")
        Dim dtServerData2 As DataTable = rscCommand2.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData2.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (applying) data...")

        For Each drServerRow As DataRow In dtServerData2.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim rscMaster As New SmartSQLClientCommand("Exec pfSyncAcCardGroupAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")

            rscMaster.SetParameter("Code", [drServerRow]("AcCusGroupID").ToString)
            rscMaster.SetParameter("Description", [drServerRow]("AcCusGroupDesc").ToString)
            rscMaster.SetParameter("CreateBy", [drServerRow]("CreateBy").ToString)
            rscMaster.SetParameter("CreateDate", [drServerRow]("CreateDate").ToString)
            rscMaster.SetParameter("EditBy", [drServerRow]("EditBy").ToString)
            rscMaster.SetParameter("EditDate", [drServerRow]("EditDate").ToString)

            Dim erscAllMaster2 As New SmartAccErrMsgList

            erscAllMaster2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

            If erscAllMaster2.Count > 0 Then
                erscMaster.Add(erscAllMaster2.Text)
            End If
        Next

        Dim rscCommand4 As New SmartSQLClientCommand("Select Code From AcCardGroup")
        Dim dtServerData4 As DataTable = rscCommand4.ExecuteDataTable(erscMaster)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData4.Rows.Count)

            For Each drServerRow As DataRow In dtServerData4.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows2() As DataRow

                Dim oSCC2 As New SmartCommand("AcCusGroupID = @Code#s")

                oSCC2.SetParameter("Code", [drServerRow]("Code").ToString)
                oDataRows2 = dtServerData2.Select(oSCC2.GenerateScript(oSCC2.SQL, False))

                If oDataRows2.Length = 0 Then
                    Dim rscMaster3 As New SmartSQLClientCommand("Delete From AcCardGroup Where Code = @Code#s")

                    rscMaster3.SetParameter("Code", [drServerRow]("Code").ToString)

                    Dim erscAllMaster2 As New SmartAccErrMsgList

                    erscAllMaster2 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster3.GenerateScript(rscMaster3.SQL)).Result

                    If erscAllMaster2.Count > 0 Then
                        erscMaster.Add(erscAllMaster2.Text)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Occupation lookup: server AcMemberOccupation rows go into local AcOccupation, and unmatched
    ''' local codes are deleted afterwards.
    ''' </summary>
    Private Sub SyncOccupation(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (occupation) data...")

        Dim rscCommand1 As New SmartCommand("Select * From AcMemberOccupation")
        Dim dtServerData1 As DataTable = rscCommand1.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData1.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (occupation) data...")

        For Each drServerRow As DataRow In dtServerData1.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim rscMaster As New SmartSQLClientCommand("Exec pfSyncAcOccupationAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")

            rscMaster.SetParameter("Code", [drServerRow]("AcMemberOccupationID").ToString)
            rscMaster.SetParameter("Description", [drServerRow]("AcMemberOccupationDesc").ToString)
            rscMaster.SetParameter("CreateBy", [drServerRow]("CreateBy").ToString)
            rscMaster.SetParameter("CreateDate", [drServerRow]("CreateDate").ToString)
            rscMaster.SetParameter("EditBy", [drServerRow]("EditBy").ToString)
            rscMaster.SetParameter("EditDate", [drServerRow]("EditDate").ToString)

            Dim erscAllMaster1 As New SmartAccErrMsgList

            erscAllMaster1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

            If erscAllMaster1.Count > 0 Then
                erscMaster.Add(erscAllMaster1.Text)
            End If
        Next

        Dim rscCommand3 As New SmartSQLClientCommand("Select Code From AcOccupation")
        Dim dtServerData3 As DataTable = rscCommand3.ExecuteDataTable(erscMaster)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData3.Rows.Count)

            For Each drServerRow As DataRow In dtServerData3.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows2() As DataRow

                Dim oSCC2 As New SmartCommand("AcMemberOccupationID = @Code#s")

                oSCC2.SetParameter("Code", [drServerRow]("Code").ToString)
                oDataRows2 = dtServerData1.Select(oSCC2.GenerateScript(oSCC2.SQL, False))

                If oDataRows2.Length = 0 Then
                    Dim rscMaster2 As New SmartSQLClientCommand("Delete From AcOccupation Where Code = @Code#s")

                    rscMaster2.SetParameter("Code", [drServerRow]("Code").ToString)

                    Dim erscAllMaster1 As New SmartAccErrMsgList

                    erscAllMaster1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster2.GenerateScript(rscMaster2.SQL)).Result

                    If erscAllMaster1.Count > 0 Then
                        erscMaster.Add(erscAllMaster1.Text)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Area lookup: the table is named AcArea on both sides, but the server key AcAreaID maps to
    ''' the local Code column.
    ''' </summary>
    Private Sub SyncArea(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Member Master (area) data...")

        Dim rscCommand1 As New SmartCommand("Select * From AcArea")
        Dim dtServerData1 As DataTable = rscCommand1.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData1.Rows.Count)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Member Master (area) data...")

        For Each drServerRow As DataRow In dtServerData1.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            Dim rscMaster As New SmartSQLClientCommand("Exec pfSyncAcAreaAddNewUpdateExists @Code#s, @Description#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t")

            rscMaster.SetParameter("Code", [drServerRow]("AcAreaID").ToString)
            rscMaster.SetParameter("Description", [drServerRow]("AcAreaDesc").ToString)
            rscMaster.SetParameter("CreateBy", [drServerRow]("CreateBy").ToString)
            rscMaster.SetParameter("CreateDate", [drServerRow]("CreateDate").ToString)
            rscMaster.SetParameter("EditBy", [drServerRow]("EditBy").ToString)
            rscMaster.SetParameter("EditDate", [drServerRow]("EditDate").ToString)

            Dim erscAllMaster1 As New SmartAccErrMsgList

            erscAllMaster1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

            If erscAllMaster1.Count > 0 Then
                erscMaster.Add(erscAllMaster1.Text)
            End If
        Next

        Dim rscCommand3 As New SmartSQLClientCommand("Select Code From AcArea")
        Dim dtServerData3 As DataTable = rscCommand3.ExecuteDataTable(erscMaster)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData3.Rows.Count)

            For Each drServerRow As DataRow In dtServerData3.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows2() As DataRow

                Dim oSCC2 As New SmartCommand("AcAreaID = @Code#s")

                oSCC2.SetParameter("Code", [drServerRow]("Code").ToString)
                oDataRows2 = dtServerData1.Select(oSCC2.GenerateScript(oSCC2.SQL, False))
                If oDataRows2.Length = 0 Then
                    Dim rscMaster2 As New SmartSQLClientCommand("Delete From AcArea Where Code = @Code#s")

                    rscMaster2.SetParameter("Code", [drServerRow]("Code").ToString)

                    Dim erscAllMaster1 As New SmartAccErrMsgList

                    erscAllMaster1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster2.GenerateScript(rscMaster2.SQL)).Result

                    If erscAllMaster1.Count > 0 Then
                        erscMaster.Add(erscAllMaster1.Text)
                    End If
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Brings server stock groups, with their point rate and amount, into local AcGroup through
    ''' typed parameters, then deletes local groups the server did not return. IsUpdateOnly is
    ''' always N, so the full list comes back each run. The delete pass depends on that: a
    ''' change-only list would make unchanged groups look missing.
    ''' </summary>
    Private Sub SyncStockGroup(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Stock Group Member Point data...")

        Dim rscCommand1 As New SmartCommand(String.Empty)

        rscCommand1.SQL = "Exec pfSyncAcStockGroupSelect @AcClientSocketID#s, @IsUpdateOnly#s"
        rscCommand1.SetParameter("AcClientSocketID", AcClientSocketID)

        rscCommand1.SetParameter("IsUpdateOnly", "N")

        Dim dtServerData1 As DataTable = rscCommand1.ExecuteDataTable(erscMaster)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Stock Group Member Point data...")

        ' This loop does not move the progress bar; only the delete pass below does.
        For Each drServerRow As DataRow In dtServerData1.Rows
            Dim cmdToSQLClient8 As New SqlCommand
            cmdToSQLClient8.CommandType = CommandType.StoredProcedure
            cmdToSQLClient8.CommandText = "pfSyncAcGroupAddNewUpdateExists"

            Using cmdToSQLClient8
                With cmdToSQLClient8
                    'Add the parameters using explicit SQL datatype to prevent
                    '    implicit datatype conversion that gives the 
                    '    'String or binary data would be truncated' error.
                    .Parameters.Add("@Code", SqlDbType.NVarChar).Value = [drServerRow]("AcStockGroupID")
                    .Parameters.Add("@Description", SqlDbType.NVarChar).Value = [drServerRow]("AcStockGroupDesc")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = [drServerRow]("CreateBy")
                    ' DateTime values come straight from the server columns. A DBNull in a column
                    ' is passed on as SQL NULL.
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = [drServerRow]("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = [drServerRow]("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = [drServerRow]("EditDate")
                    .Parameters.Add("@Points", SqlDbType.Decimal).Value = [drServerRow]("PointRate")
                    .Parameters.Add("@PointAmount", SqlDbType.Decimal).Value = [drServerRow]("PointAmount")
                    ' StockDefault is always N for synced groups.
                    .Parameters.Add("@StockDefault", SqlDbType.NChar).Value = "N"
                    Dim dbReturn As New SmartAccErrMsgList

                    dbReturn = New SmartAccErrMsgList
                    dbReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdToSQLClient8).Result

                    If dbReturn.Count > 0 Then
                        erscMaster.Add(dbReturn.Text)
                    End If


                End With
            End Using
        Next

        Dim rscCommand2 As New SmartSQLClientCommand("Select Code From AcGroup")
        Dim dtServerData2 As DataTable = rscCommand2.ExecuteDataTable(erscMaster)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData2.Rows.Count)

            For Each drServerRow As DataRow In dtServerData2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows1() As DataRow

                Dim oSCC1 As New SmartCommand("AcStockGroupID = @Code#s")

                oSCC1.SetParameter("Code", [drServerRow]("Code").ToString)
                oDataRows1 = dtServerData1.Select(oSCC1.GenerateScript(oSCC1.SQL, False))

                If oDataRows1.Length = 0 Then
                    Dim rscMaster As New SmartSQLClientCommand("Delete From AcGroup Where Code = @Code#s")

                    rscMaster.SetParameter("Code", [drServerRow]("Code").ToString)

                    Dim erscAllMaster As New SmartAccErrMsgList

                    erscAllMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

                    If erscAllMaster.Count > 0 Then
                        erscMaster.Add(erscAllMaster.Text)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Syncs the bookmark template headers assigned to this location, then deletes local headers
    ''' that are not in this location's set.
    ''' </summary>
    Private Sub DoSyncAcCustomerBookmarkTemplateM(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Customer Bookmark Template Header data...")

        ' The WHERE tests b.AcLocationID, so templates without an assignment never qualify and the
        ' LEFT JOIN returns only assigned ones. A template assigned to the location twice would
        ' appear once per assignment.
        Dim rscCommand1 As New SmartCommand("select a.* from AcCustomerBookmarkTemplateM a left join " &
                                            " AcCustomerBookmarkTemplateAs b on a.AcCustomerBookmarkTemplateMID= b.AcCustomerBookmarkTemplateMID" &
                                            " where b.AcLocationID=@AcLocationID#s")
        rscCommand1.SetParameter("AcLocationID", strLocationIDDown)
        Dim dtServerData1 As DataTable = rscCommand1.ExecuteDataTable(erscMaster)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Customer Bookmark Template Header data...")

        For Each drServerRow As DataRow In dtServerData1.Rows
            System.Windows.Forms.Application.DoEvents()
            Dim sbUpdateRemoteImages As New System.Text.StringBuilder
            Dim cmdToSQLClient8 As New SqlCommand
            cmdToSQLClient8.CommandType = CommandType.StoredProcedure
            cmdToSQLClient8.CommandText = "pfSyncAcCustomerBookmarkTemplateMAddNewUpdateExists"

            Using cmdToSQLClient8
                With cmdToSQLClient8
                    'Add the parameters using explicit SQL datatype to prevent
                    '    implicit datatype conversion that gives the 
                    '    'String or binary data would be truncated' error.

                    .Parameters.Add("@AcCustomerBookmarkTemplateMID", SqlDbType.NVarChar).Value = [drServerRow]("AcCustomerBookmarkTemplateMID")
                    .Parameters.Add("@AcCustomerBookmarkTemplateMDesc", SqlDbType.NVarChar).Value = [drServerRow]("AcCustomerBookmarkTemplateMDesc")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = [drServerRow]("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = [drServerRow]("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = [drServerRow]("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = [drServerRow]("EditDate")

                    Dim dbReturn As New SmartAccErrMsgList

                    dbReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdToSQLClient8).Result

                    If dbReturn.Count > 0 Then
                        erscMaster.Add(dbReturn.Text)
                    End If

                End With
            End Using
        Next

        Dim rscCommand2 As New SmartSQLClientCommand("Select AcCustomerBookmarkTemplateMID From AcCustomerBookmarkTemplateM")
        Dim dtServerData2 As DataTable = rscCommand2.ExecuteDataTable(erscMaster)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData2.Rows.Count)

            For Each drServerRow As DataRow In dtServerData2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows1() As DataRow

                Dim oSCC1 As New SmartCommand("AcCustomerBookmarkTemplateMID = @AcCustomerBookmarkTemplateMID#s")

                oSCC1.SetParameter("AcCustomerBookmarkTemplateMID", [drServerRow]("AcCustomerBookmarkTemplateMID").ToString)
                oDataRows1 = dtServerData1.Select(oSCC1.GenerateScript(oSCC1.SQL, False))

                ' A local header is deleted when it is not among this location's headers, even if
                ' the server still holds it for other locations.
                If oDataRows1.Length = 0 Then
                    Dim rscMaster As New SmartSQLClientCommand("Delete From AcCustomerBookmarkTemplateM Where AcCustomerBookmarkTemplateMID = @AcCustomerBookmarkTemplateMID#s")

                    rscMaster.SetParameter("AcCustomerBookmarkTemplateMID", [drServerRow]("AcCustomerBookmarkTemplateMID").ToString)

                    Dim erscAllMaster As New SmartAccErrMsgList

                    erscAllMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

                    If erscAllMaster.Count > 0 Then
                        erscMaster.Add(erscAllMaster.Text)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Detail-row counterpart, carrying customer, display order, active and visible flags, button
    ''' colour, text and image. SynchronizeData runs it before the header sync.
    ''' </summary>
    Private Sub DoSyncSysCustomerBookmarkTemplateD(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Getting Customer Bookmark Template Detail data...")

        Dim rscCommand1 As New SmartCommand("select a.* from AcCustomerBookmarkTemplateD a left join " &
                                           " AcCustomerBookmarkTemplateAs b on a.AcCustomerBookmarkTemplateMID= b.AcCustomerBookmarkTemplateMID" &
                                            " where b.AcLocationID=@AcLocationID#s")
        rscCommand1.SetParameter("AcLocationID", strLocationIDDown)
        Dim dtServerData1 As DataTable = rscCommand1.ExecuteDataTable(erscMaster)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, "Applying Customer Bookmark Template Detail data...")

        For Each drServerRow As DataRow In dtServerData1.Rows
            System.Windows.Forms.Application.DoEvents()
            Dim sbUpdateRemoteImages As New System.Text.StringBuilder
            Dim cmdToSQLClient8 As New SqlCommand
            cmdToSQLClient8.CommandType = CommandType.StoredProcedure
            cmdToSQLClient8.CommandText = "pfSyncAcCustomerBookmarkTemplateDAddNewUpdateExists"

            Using cmdToSQLClient8
                With cmdToSQLClient8
                    'Add the parameters using explicit SQL datatype to prevent
                    '    implicit datatype conversion that gives the 
                    '    'String or binary data would be truncated' error.
                    .Parameters.Add("@AcCustomerBookmarkTemplateDID", SqlDbType.NVarChar).Value = [drServerRow]("AcCustomerBookmarkTemplateDID")
                    .Parameters.Add("@AcCustomerBookmarkTemplateMID", SqlDbType.NVarChar).Value = [drServerRow]("AcCustomerBookmarkTemplateMID")
                    .Parameters.Add("@AcCustomerID", SqlDbType.NVarChar).Value = [drServerRow]("AcCustomerID")
                    .Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = [drServerRow]("DisplaySeq")
                    .Parameters.Add("@Active", SqlDbType.NVarChar).Value = [drServerRow]("Active")
                    .Parameters.Add("@Visible", SqlDbType.NVarChar).Value = [drServerRow]("Visible")
                    ' BigInt for the button colour and VarBinary for the image; the image bytes
                    ' pass through unchanged.
                    .Parameters.Add("@DisplayButtonBgColor", SqlDbType.BigInt).Value = [drServerRow]("DisplayButtonBgColor")
                    .Parameters.Add("@DisplayButtonText", SqlDbType.NVarChar).Value = [drServerRow]("DisplayButtonText")
                    .Parameters.Add("@DisplayButtonImage", SqlDbType.VarBinary).Value = [drServerRow]("DisplayButtonImage")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = [drServerRow]("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = [drServerRow]("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = [drServerRow]("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = [drServerRow]("EditDate")

                    Dim dbReturn As New SmartAccErrMsgList

                    dbReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdToSQLClient8).Result

                    If dbReturn.Count > 0 Then
                        erscMaster.Add(dbReturn.Text)
                    End If

                End With
            End Using
        Next

        Dim rscCommand2 As New SmartSQLClientCommand("Select AcCustomerBookmarkTemplateDID From AcCustomerBookmarkTemplateD")
        Dim dtServerData2 As DataTable = rscCommand2.ExecuteDataTable(erscMaster)

        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData2.Rows.Count)

            For Each drServerRow As DataRow In dtServerData2.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                Dim oDataRows1() As DataRow

                Dim oSCC1 As New SmartCommand("AcCustomerBookmarkTemplateDID = @AcCustomerBookmarkTemplateDID#s")

                oSCC1.SetParameter("AcCustomerBookmarkTemplateDID", [drServerRow]("AcCustomerBookmarkTemplateDID").ToString)
                oDataRows1 = dtServerData1.Select(oSCC1.GenerateScript(oSCC1.SQL, False))

                ' A local detail row is deleted when this location's server set lacks its ID.
                If oDataRows1.Length = 0 Then
                    Dim rscMaster As New SmartSQLClientCommand("Delete From AcCustomerBookmarkTemplateD Where AcCustomerBookmarkTemplateDID = @AcCustomerBookmarkTemplateDID#s")

                    rscMaster.SetParameter("AcCustomerBookmarkTemplateDID", [drServerRow]("AcCustomerBookmarkTemplateDID").ToString)

                    Dim erscAllMaster As New SmartAccErrMsgList

                    erscAllMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(rscMaster.GenerateScript(rscMaster.SQL)).Result

                    If erscAllMaster.Count > 0 Then
                        erscMaster.Add(erscAllMaster.Text)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the company's PriceCode from server AcCompanySystemSetting into local SysSetting. The
    ''' version check repeats the caller's, so calling this method without that outer check still
    ''' skips older versions.
    ''' </summary>
    Private Sub SyncDefaultValueForNewCustomer(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2023.3 Build 0000" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting customer default value..."))

            Dim erscGetPriceCode As New SmartAccErrMsgList
            Dim erscSyncPriceCode As New SmartAccErrMsgList

            Dim ScSelectPriceCode As New SmartCommand("SELECT PriceCode From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            ' Chooses the company by GetPOSCounterCompanyUpload.
            ScSelectPriceCode.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtgetPriceCode As DataTable = ScSelectPriceCode.ExecuteDataTable(erscGetPriceCode)

            If erscGetPriceCode.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying customer default value..."))

                For Each drServerRow As DataRow In dtgetPriceCode.Rows
                    ' The UPDATE has no WHERE, so every SysSetting row gets the value. With
                    ' several company rows the last one wins; with none, SysSetting is left
                    ' unchanged.
                    Dim ScUpdatePriceCode As New SmartSQLClientCommand("UPDATE SysSetting SET PriceCode = @PriceCode#s")
                    ScUpdatePriceCode.SetParameter("PriceCode", [drServerRow]("PriceCode").ToString)
                    ScUpdatePriceCode.ExecuteNonQueryCommandAsync(erscSyncPriceCode)

                    If erscSyncPriceCode.Count > 0 Then erscMaster.Add(erscSyncPriceCode.Text)
                Next
            Else
                ' A failed read is reported once, and nothing is updated.
                erscMaster.Add(erscGetPriceCode.Text)
            End If


        End If

    End Sub

    ''' <summary>
    ''' Same read-then-apply pattern for IsEnablePOSNewMemberInputMemberNumber, under its own
    ''' version pair and with its own two error lists.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnablePOSNewMemberInputMemberNumber(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0006" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2023.3 Build 0000 Hotfix 0004" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting system default value (IsEnablePOSNewMemberInputMemberNumber)..."))

            Dim erscGetIsEnablePOSNewMemberInputMemberNumber As New SmartAccErrMsgList
            Dim erscSyncIsEnablePOSNewMemberInputMemberNumber As New SmartAccErrMsgList

            Dim ScSelectIsEnablePOSNewMemberInputMemberNumber As New SmartCommand("SELECT IsEnablePOSNewMemberInputMemberNumber From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            ScSelectIsEnablePOSNewMemberInputMemberNumber.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtgetIsEnablePOSNewMemberInputMemberNumber As DataTable = ScSelectIsEnablePOSNewMemberInputMemberNumber.ExecuteDataTable(erscGetIsEnablePOSNewMemberInputMemberNumber)

            If erscGetIsEnablePOSNewMemberInputMemberNumber.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying system default value (IsEnablePOSNewMemberInputMemberNumber)..."))

                For Each drServerRow As DataRow In dtgetIsEnablePOSNewMemberInputMemberNumber.Rows
                    ' Every SysSetting row receives the flag, because the UPDATE has no filter.
                    Dim ScUpdateIsEnablePOSNewMemberInputMemberNumber As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnablePOSNewMemberInputMemberNumber = @IsEnablePOSNewMemberInputMemberNumber#s")
                    ScUpdateIsEnablePOSNewMemberInputMemberNumber.SetParameter("IsEnablePOSNewMemberInputMemberNumber", [drServerRow]("IsEnablePOSNewMemberInputMemberNumber").ToString)
                    ScUpdateIsEnablePOSNewMemberInputMemberNumber.ExecuteNonQueryCommandAsync(erscSyncIsEnablePOSNewMemberInputMemberNumber)

                    If erscSyncIsEnablePOSNewMemberInputMemberNumber.Count > 0 Then erscMaster.Add(erscSyncIsEnablePOSNewMemberInputMemberNumber.Text)
                Next
            Else
                erscMaster.Add(erscGetIsEnablePOSNewMemberInputMemberNumber.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies IsEnablePosEReceipt in the same way, copying the company's server value into all
    ''' local SysSetting rows.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnablePosEReceipt(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0007" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting system default value (IsEnablePosEReceipt)..."))

            Dim erscGetIsEnablePosEReceipt As New SmartAccErrMsgList
            Dim erscSyncIsEnablePosEReceipt As New SmartAccErrMsgList

            Dim ScSelectIsEnablePosEReceipt As New SmartCommand("SELECT IsEnablePosEReceipt From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            ScSelectIsEnablePosEReceipt.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtgetIsEnablePosEReceipt As DataTable = ScSelectIsEnablePosEReceipt.ExecuteDataTable(erscGetIsEnablePosEReceipt)

            If erscGetIsEnablePosEReceipt.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying system default value (IsEnablePosEReceipt)..."))

                For Each drServerRow As DataRow In dtgetIsEnablePosEReceipt.Rows
                    Dim ScUpdateIsEnablePosEReceipt As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnablePosEReceipt = @IsEnablePosEReceipt#s")
                    ScUpdateIsEnablePosEReceipt.SetParameter("IsEnablePosEReceipt", [drServerRow]("IsEnablePosEReceipt").ToString)
                    ScUpdateIsEnablePosEReceipt.ExecuteNonQueryCommandAsync(erscSyncIsEnablePosEReceipt)

                    If erscSyncIsEnablePosEReceipt.Count > 0 Then erscMaster.Add(erscSyncIsEnablePosEReceipt.Text)
                Next
            Else
                erscMaster.Add(erscGetIsEnablePosEReceipt.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies IsEnableAutoNumberMemberCodeForPOS in the same way, reading one company row and
    ''' writing the value to all local SysSetting rows.
    ''' </summary>
    Private Sub Sync_AcCompanySystemSetting_IsEnableAutoNumberMemberCodeForPOS(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting system default value (IsEnableAutoNumberMemberCodeForPOS)..."))

            Dim erscGetIsEnableAutoNumberMemberCodeForPOS As New SmartAccErrMsgList
            Dim erscSyncIsEnableAutoNumberMemberCodeForPOS As New SmartAccErrMsgList

            Dim ScSelectIsEnableAutoNumberMemberCodeForPOS As New SmartCommand("SELECT IsEnableAutoNumberMemberCodeForPOS From AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
            ScSelectIsEnableAutoNumberMemberCodeForPOS.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
            Dim dtgetIsEnableAutoNumberMemberCodeForPOS As DataTable = ScSelectIsEnableAutoNumberMemberCodeForPOS.ExecuteDataTable(erscGetIsEnableAutoNumberMemberCodeForPOS)

            If erscGetIsEnableAutoNumberMemberCodeForPOS.Count = 0 Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying system default value (IsEnableAutoNumberMemberCodeForPOS)..."))

                For Each drServerRow As DataRow In dtgetIsEnableAutoNumberMemberCodeForPOS.Rows
                    Dim ScUpdateIsEnableAutoNumberMemberCodeForPOS As New SmartSQLClientCommand("UPDATE SysSetting SET IsEnableAutoNumberMemberCodeForPOS = @IsEnableAutoNumberMemberCodeForPOS#s")
                    ScUpdateIsEnableAutoNumberMemberCodeForPOS.SetParameter("IsEnableAutoNumberMemberCodeForPOS", [drServerRow]("IsEnableAutoNumberMemberCodeForPOS").ToString)
                    ScUpdateIsEnableAutoNumberMemberCodeForPOS.ExecuteNonQueryCommandAsync(erscSyncIsEnableAutoNumberMemberCodeForPOS)

                    If erscSyncIsEnableAutoNumberMemberCodeForPOS.Count > 0 Then erscMaster.Add(erscSyncIsEnableAutoNumberMemberCodeForPOS.Text)
                Next
            Else
                erscMaster.Add(erscGetIsEnableAutoNumberMemberCodeForPOS.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Two-way optical sync inside one Try. It first uploads local lens and contact-lens records
    ''' with IsNew='Y' and flags each one sent without error, then downloads server records into the
    ''' local tables with add-or-update procedures. An exception outside the per-record handlers
    ''' ends the remaining optical steps and is recorded in erscMaster.
    ''' </summary>
    Private Sub SyncOptical(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Try
            If SmartUpdaterInfo.Instance.POSVersion >= "2025.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.2 Build 0000 Hotfix 0000" Then
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync Optical..."))

                Dim erscupload As New SmartAccErrMsgList
                Dim erscdownload As New SmartAccErrMsgList

                '-----POS2SERVER_UPLOAD_AcCustomerOpticalLens-----------------------------------------------------------
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get POS Optical lens history..."))

                ' Selects pending local lens records. A record is identified by AcCustomerID and
                ' ItemNo, the pair used when flagging it.
                Dim ScGetAcCustomerOpticalLens As New SmartSQLClientCommand("SELECT * FROM AcCustomerOpticalLens WHERE IsNew='Y'")
                Dim dtAcCustomerOpticalLens As DataTable = ScGetAcCustomerOpticalLens.ExecuteDataTable(erscMaster)

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcCustomerOpticalLens.Rows.Count)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying POS Optical lens history to server..."))

                For Each drLocalRow As DataRow In dtAcCustomerOpticalLens.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()

                    ' The upload sends creator and creation date but no edit date or stamp; the
                    ' download call below also sends those.
                    Dim ScSyncAcCustomerOpticalLens As New SmartCommand("Exec pfSyncAcCustomerOpticalLensAddNewOnly @AcCustomerID#s,@ItemNo#s,@RecordDate#d,@RightSPHSpec#s,@RightCYLSpec#s,@RightAXISSpec#s,@RightPRISMSpec#s,@RightVASpec#s,@RightNearAddSpec#s,@LeftSPHSpec#s,@LeftCYLSpec#s,@LeftAXISSpec#s,@LeftPRISMSpec#s,@LeftVASpec#s,@LeftNearAddSpec#s,@RightSPHRead#s,@RightCYLRead#s,@RightAXISRead#s,@RightPRISMRead#s,@RightVARead#s,@LeftSPHRead#s,@LeftCYLRead#s,@LeftAXISRead#s,@LeftPRISMRead#s,@LeftVARead#s,@PDDistanceRight#s,@PDDistanceLeft#s,@PDNearRight#s,@PDNearLeft#s,@SegmentRight#s,@SegmentLeft#s,@PupilRight#s,@PupilLeft#s,@LensIndex#s,@LensCoating#s,@LensTint#s,@LensDesignType#s,@LensMaterialType#s,@LensEdgingType#s,@Remark#s,@CreateBy#s,@CreateDate#t,@EditBy#s")
                    ScSyncAcCustomerOpticalLens.SetParameter("AcCustomerID", drLocalRow("AcCustomerID").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("ItemNo", drLocalRow("ItemNo").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RecordDate", drLocalRow("RecordDate").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightSPHSpec", drLocalRow("RightSPHSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightCYLSpec", drLocalRow("RightCYLSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightAXISSpec", drLocalRow("RightAXISSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightPRISMSpec", drLocalRow("RightPRISMSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightVASpec", drLocalRow("RightVASpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightNearAddSpec", drLocalRow("RightNearAddSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftSPHSpec", drLocalRow("LeftSPHSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftCYLSpec", drLocalRow("LeftCYLSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftAXISSpec", drLocalRow("LeftAXISSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftPRISMSpec", drLocalRow("LeftPRISMSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftVASpec", drLocalRow("LeftVASpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftNearAddSpec", drLocalRow("LeftNearAddSpec").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightSPHRead", drLocalRow("RightSPHRead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightCYLRead", drLocalRow("RightCYLRead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightAXISRead", drLocalRow("RightAXISRead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightPRISMRead", drLocalRow("RightPRISMRead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("RightVARead", drLocalRow("RightVARead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftSPHRead", drLocalRow("LeftSPHRead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftCYLRead", drLocalRow("LeftCYLRead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftAXISRead", drLocalRow("LeftAXISRead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftPRISMRead", drLocalRow("LeftPRISMRead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LeftVARead", drLocalRow("LeftVARead").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("PDDistanceRight", drLocalRow("PDDistanceRight").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("PDDistanceLeft", drLocalRow("PDDistanceLeft").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("PDNearRight", drLocalRow("PDNearRight").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("PDNearLeft", drLocalRow("PDNearLeft").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("SegmentRight", drLocalRow("SegmentRight").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("SegmentLeft", drLocalRow("SegmentLeft").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("PupilRight", drLocalRow("PupilRight").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("PupilLeft", drLocalRow("PupilLeft").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LensIndex", drLocalRow("LensIndex").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LensCoating", drLocalRow("LensCoating").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LensTint", drLocalRow("LensTint").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LensDesignType", drLocalRow("LensDesignType").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LensMaterialType", drLocalRow("LensMaterialType").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("LensEdgingType", drLocalRow("LensEdgingType").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("Remark", drLocalRow("Remark").ToString)
                    ScSyncAcCustomerOpticalLens.SetParameter("CreateBy", drLocalRow("CreateBy").ToString)
                    ' CreateDate is passed as the raw value rather than through ToString, unlike
                    ' the text fields.
                    ScSyncAcCustomerOpticalLens.SetParameter("CreateDate", drLocalRow("CreateDate"))
                    ScSyncAcCustomerOpticalLens.SetParameter("EditBy", drLocalRow("EditBy").ToString)

                    Dim erscAllMasterAcCustomerOpticalLens As New SmartAccErrMsgList
                    Try
                        Dim ScExecuteAcCustomerOpticalLens As New SmartCommand(ScSyncAcCustomerOpticalLens.GenerateScript(ScSyncAcCustomerOpticalLens.SQL, False))
                        Dim vErrCountBefore As Integer = erscMaster.Count
                        ScExecuteAcCustomerOpticalLens.ExecuteNonQueryCommand(erscMaster)
                        ' Only an error from this record's call leaves it flagged IsNew='Y', so the
                        ' next run sends it again.
                        If erscMaster.Count = vErrCountBefore Then
                            ' Marks the record as sent by setting IsNew N and IsSync Y for that
                            ' customer and item number.
                            Dim ScDeletePOSAcCustomerOpticalLens As New SmartCommand("UPDATE AcCustomerOpticalLens SET IsNew = 'N', IsSync = 'Y' WHERE AcCustomerID = @AcCustomerID#s AND ItemNo = @ItemNo#s")
                            ScDeletePOSAcCustomerOpticalLens.SetParameter("AcCustomerID", drLocalRow("AcCustomerID").ToString)
                            ScDeletePOSAcCustomerOpticalLens.SetParameter("ItemNo", drLocalRow("ItemNo").ToString)
                            erscAllMasterAcCustomerOpticalLens = SmartSQLClient.Instance.ExecuteNonQueryAsync(ScDeletePOSAcCustomerOpticalLens.GenerateScript(ScDeletePOSAcCustomerOpticalLens.SQL, False)).Result
                            If erscAllMasterAcCustomerOpticalLens.Count > 0 Then
                                erscMaster.Add(erscAllMasterAcCustomerOpticalLens.Text)
                            End If
                        End If

                    Catch ex As Exception
                        ' An exception is recorded as its full text, and the loop continues with
                        ' the next record, which stays IsNew='Y'.
                        erscAllMasterAcCustomerOpticalLens.Add(ex.ToString)
                        erscMaster.Add(erscAllMasterAcCustomerOpticalLens.Text)
                    End Try
                Next


                '-----POS2SERVER_UPLOAD_AcCustomerOpticalContactLens-----------------------------------------------------------
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Get POS Optical contact lens history..."))

                ' Contact-lens records follow the same upload-then-flag sequence, using their own
                ' procedure and field list.
                Dim ScGetAcCustomerOpticalContactLens As New SmartSQLClientCommand("SELECT * FROM AcCustomerOpticalContactLens WHERE IsNew='Y'")
                Dim dtAcCustomerOpticalContactLens As DataTable = ScGetAcCustomerOpticalContactLens.ExecuteDataTable(erscMaster)

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcCustomerOpticalContactLens.Rows.Count)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying POS Optical contact lens history to server..."))

                For Each drLocalRow As DataRow In dtAcCustomerOpticalContactLens.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()

                    Dim ScSyncAcCustomerOpticalContactLens As New SmartCommand("Exec pfSyncAcCustomerOpticalContactLensAddNewOnly @AcCustomerID#s,@ItemNo#s,@RecordDate#d,@RightSPHCL#s,@RightCYLCL#s,@RightAXISCL#s,@RightCOLCL#s,@RightBCCL#s,@RightDIACL#s,@RightNearAddCL#s,@LeftSPHCL#s,@LeftCYLCL#s,@LeftAXISCL#s,@LeftCOLCL#s,@LeftBCCL#s,@LeftDIACL#s,@LeftNearAddCL#s,@RightSPHReadCL#s,@RightCYLReadCL#s,@RightAXISReadCL#s,@RightCOLReadCL#s,@RightBCReadCL#s,@RightDIAReadCL#s,@LeftSPHReadCL#s,@LeftCYLReadCL#s,@LeftAXISReadCL#s,@LeftCOLReadCL#s,@LeftBCReadCL#s,@LeftDIAReadCL#s,@FinalRightSPHCL#s,@FinalRightCYLCL#s,@FinalRightAXISCL#s,@FinalRightCOLCL#s,@FinalRightBCCL#s,@FinalRightDIACL#s,@FinalRightNearAddCL#s,@FinalLeftSPHCL#s,@FinalLeftCYLCL#s,@FinalLeftAXISCL#s,@FinalLeftCOLCL#s,@FinalLeftBCCL#s,@FinalLeftDIACL#s,@FinalLeftNearAddCL#s,@CL_Type#s,@KReadingRight#s,@KReadingLeft#s,@CorneaDIA#s,@Remark#s,@CreateBy#s,@CreateDate#t,@EditBy#s")
                    ScSyncAcCustomerOpticalContactLens.SetParameter("AcCustomerID", drLocalRow("AcCustomerID").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("ItemNo", drLocalRow("ItemNo").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RecordDate", drLocalRow("RecordDate").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightSPHCL", drLocalRow("RightSPHCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightCYLCL", drLocalRow("RightCYLCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightAXISCL", drLocalRow("RightAXISCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightCOLCL", drLocalRow("RightCOLCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightBCCL", drLocalRow("RightBCCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightDIACL", drLocalRow("RightDIACL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightNearAddCL", drLocalRow("RightNearAddCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftSPHCL", drLocalRow("LeftSPHCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftCYLCL", drLocalRow("LeftCYLCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftAXISCL", drLocalRow("LeftAXISCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftCOLCL", drLocalRow("LeftCOLCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftBCCL", drLocalRow("LeftBCCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftDIACL", drLocalRow("LeftDIACL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftNearAddCL", drLocalRow("LeftNearAddCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightSPHReadCL", drLocalRow("RightSPHReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightCYLReadCL", drLocalRow("RightCYLReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightAXISReadCL", drLocalRow("RightAXISReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightCOLReadCL", drLocalRow("RightCOLReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightBCReadCL", drLocalRow("RightBCReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("RightDIAReadCL", drLocalRow("RightDIAReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftSPHReadCL", drLocalRow("LeftSPHReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftCYLReadCL", drLocalRow("LeftCYLReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftAXISReadCL", drLocalRow("LeftAXISReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftCOLReadCL", drLocalRow("LeftCOLReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftBCReadCL", drLocalRow("LeftBCReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("LeftDIAReadCL", drLocalRow("LeftDIAReadCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalRightSPHCL", drLocalRow("FinalRightSPHCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalRightCYLCL", drLocalRow("FinalRightCYLCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalRightAXISCL", drLocalRow("FinalRightAXISCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalRightCOLCL", drLocalRow("FinalRightCOLCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalRightBCCL", drLocalRow("FinalRightBCCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalRightDIACL", drLocalRow("FinalRightDIACL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalRightNearAddCL", drLocalRow("FinalRightNearAddCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalLeftSPHCL", drLocalRow("FinalLeftSPHCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalLeftCYLCL", drLocalRow("FinalLeftCYLCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalLeftAXISCL", drLocalRow("FinalLeftAXISCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalLeftCOLCL", drLocalRow("FinalLeftCOLCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalLeftBCCL", drLocalRow("FinalLeftBCCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalLeftDIACL", drLocalRow("FinalLeftDIACL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("FinalLeftNearAddCL", drLocalRow("FinalLeftNearAddCL").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("CL_Type", drLocalRow("CL_Type").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("KReadingRight", drLocalRow("KReadingRight").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("KReadingLeft", drLocalRow("KReadingLeft").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("CorneaDIA", drLocalRow("CorneaDIA").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("Remark", drLocalRow("Remark").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("CreateBy", drLocalRow("CreateBy").ToString)
                    ScSyncAcCustomerOpticalContactLens.SetParameter("CreateDate", drLocalRow("CreateDate"))
                    ScSyncAcCustomerOpticalContactLens.SetParameter("EditBy", drLocalRow("EditBy").ToString)

                    Dim erscAllMasterAcCustomerOpticalContactLens As New SmartAccErrMsgList
                    Try
                        Dim ScExecuteAcCustomerOpticalContactLens As New SmartCommand(ScSyncAcCustomerOpticalContactLens.GenerateScript(ScSyncAcCustomerOpticalContactLens.SQL, False))
                        Dim vErrCountBefore As Integer = erscMaster.Count
                        ScExecuteAcCustomerOpticalContactLens.ExecuteNonQueryCommand(erscMaster)
                        ' As with lenses, the flag update runs only when this record's send added
                        ' no error to erscMaster.
                        If erscMaster.Count = vErrCountBefore Then
                            Dim ScDeletePOSAcCustomerOpticalContactLens As New SmartCommand("UPDATE AcCustomerOpticalContactLens SET IsNew = 'N', IsSync = 'Y' WHERE AcCustomerID = @AcCustomerID#s AND ItemNo = @ItemNo#s")
                            ScDeletePOSAcCustomerOpticalContactLens.SetParameter("AcCustomerID", drLocalRow("AcCustomerID").ToString)
                            ScDeletePOSAcCustomerOpticalContactLens.SetParameter("ItemNo", drLocalRow("ItemNo").ToString)
                            erscAllMasterAcCustomerOpticalContactLens = SmartSQLClient.Instance.ExecuteNonQueryAsync(ScDeletePOSAcCustomerOpticalContactLens.GenerateScript(ScDeletePOSAcCustomerOpticalContactLens.SQL, False)).Result
                            If erscAllMasterAcCustomerOpticalContactLens.Count > 0 Then
                                erscMaster.Add(erscAllMasterAcCustomerOpticalContactLens.Text)
                            End If
                        End If

                    Catch ex As Exception
                        erscAllMasterAcCustomerOpticalContactLens.Add(ex.ToString)
                        erscMaster.Add(erscAllMasterAcCustomerOpticalContactLens.Text)
                    End Try
                Next

                'Download Sync Optical
                '-----SERVER2POS_DOWNLOAD_AcCustomerOpticalLens-----------------------------------------------------------
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting server optical lens data..."))
                Dim sSQL As String = String.Empty
                ' A full download takes every server record. Otherwise it takes only records with
                ' EditDate at or after this socket's Member sync date. With no such sync row, the
                ' subquery yields NULL, the comparison is never true, and nothing is fetched.
                If IsFreshDownloadAll = True Then
                    sSQL = "SELECT * FROM AcCustomerOpticalLens"
                Else
                    sSQL = "SELECT * FROM AcCustomerOpticalLens WHERE EditDate >= (SELECT TOP 1 SyncDate FROM   AcClientSocketSyncAs WHERE AcClientSocketID = @AcClientSocketID#s AND AcClientSocketSyncID = 'Member')"
                End If
                Dim ccSELECTOpticalLens As New SmartCommand(sSQL)
                'Add parameter AcClientSocketID used in sSQL
                If IsFreshDownloadAll = False Then
                    ccSELECTOpticalLens.SetParameter("AcClientSocketID", AcClientSocketID)
                End If
                Dim dtSynOpticalLenss As DataTable = ccSELECTOpticalLens.ExecuteDataTable(erscMaster)
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSynOpticalLenss.Rows.Count)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying server optical lens data..."))
                For Each drServerOpticalLenssData As DataRow In dtSynOpticalLenss.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()
                    ' Local add-or-update. Unlike the upload, this call also passes EditDate and
                    ' Stamp.
                    Dim ccAddOpticalLens As New SmartSQLClientCommand("pfSyncAcCustomerOpticalLensAddNewUpdateExists @AcCustomerID#s,@ItemNo#s,@RecordDate#d,@RightSPHSpec#s,@RightCYLSpec#s,@RightAXISSpec#s,@RightPRISMSpec#s,@RightVASpec#s,@RightNearAddSpec#s,@LeftSPHSpec#s,@LeftCYLSpec#s,@LeftAXISSpec#s,@LeftPRISMSpec#s,@LeftVASpec#s,@LeftNearAddSpec#s,@RightSPHRead#s,@RightCYLRead#s,@RightAXISRead#s,@RightPRISMRead#s,@RightVARead#s,@LeftSPHRead#s,@LeftCYLRead#s,@LeftAXISRead#s,@LeftPRISMRead#s,@LeftVARead#s,@PDDistanceRight#s,@PDDistanceLeft#s,@PDNearRight#s,@PDNearLeft#s,@SegmentRight#s,@SegmentLeft#s,@PupilRight#s,@PupilLeft#s,@LensIndex#s,@LensCoating#s,@LensTint#s,@LensDesignType#s,@LensMaterialType#s,@LensEdgingType#s,@Remark#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s")

                    ccAddOpticalLens.SetParameter("AcCustomerID", drServerOpticalLenssData("AcCustomerID").ToString)
                    ccAddOpticalLens.SetParameter("ItemNo", drServerOpticalLenssData("ItemNo").ToString)
                    ccAddOpticalLens.SetParameter("RecordDate", drServerOpticalLenssData("RecordDate").ToString)
                    ccAddOpticalLens.SetParameter("RightSPHSpec", drServerOpticalLenssData("RightSPHSpec").ToString)
                    ccAddOpticalLens.SetParameter("RightCYLSpec", drServerOpticalLenssData("RightCYLSpec").ToString)
                    ccAddOpticalLens.SetParameter("RightAXISSpec", drServerOpticalLenssData("RightAXISSpec").ToString)
                    ccAddOpticalLens.SetParameter("RightPRISMSpec", drServerOpticalLenssData("RightPRISMSpec").ToString)
                    ccAddOpticalLens.SetParameter("RightVASpec", drServerOpticalLenssData("RightVASpec").ToString)
                    ccAddOpticalLens.SetParameter("RightNearAddSpec", drServerOpticalLenssData("RightNearAddSpec").ToString)
                    ccAddOpticalLens.SetParameter("LeftSPHSpec", drServerOpticalLenssData("LeftSPHSpec").ToString)
                    ccAddOpticalLens.SetParameter("LeftCYLSpec", drServerOpticalLenssData("LeftCYLSpec").ToString)
                    ccAddOpticalLens.SetParameter("LeftAXISSpec", drServerOpticalLenssData("LeftAXISSpec").ToString)
                    ccAddOpticalLens.SetParameter("LeftPRISMSpec", drServerOpticalLenssData("LeftPRISMSpec").ToString)
                    ccAddOpticalLens.SetParameter("LeftVASpec", drServerOpticalLenssData("LeftVASpec").ToString)
                    ccAddOpticalLens.SetParameter("LeftNearAddSpec", drServerOpticalLenssData("LeftNearAddSpec").ToString)
                    ccAddOpticalLens.SetParameter("RightSPHRead", drServerOpticalLenssData("RightSPHRead").ToString)
                    ccAddOpticalLens.SetParameter("RightCYLRead", drServerOpticalLenssData("RightCYLRead").ToString)
                    ccAddOpticalLens.SetParameter("RightAXISRead", drServerOpticalLenssData("RightAXISRead").ToString)
                    ccAddOpticalLens.SetParameter("RightPRISMRead", drServerOpticalLenssData("RightPRISMRead").ToString)
                    ccAddOpticalLens.SetParameter("RightVARead", drServerOpticalLenssData("RightVARead").ToString)
                    ccAddOpticalLens.SetParameter("LeftSPHRead", drServerOpticalLenssData("LeftSPHRead").ToString)
                    ccAddOpticalLens.SetParameter("LeftCYLRead", drServerOpticalLenssData("LeftCYLRead").ToString)
                    ccAddOpticalLens.SetParameter("LeftAXISRead", drServerOpticalLenssData("LeftAXISRead").ToString)
                    ccAddOpticalLens.SetParameter("LeftPRISMRead", drServerOpticalLenssData("LeftPRISMRead").ToString)
                    ccAddOpticalLens.SetParameter("LeftVARead", drServerOpticalLenssData("LeftVARead").ToString)
                    ccAddOpticalLens.SetParameter("PDDistanceRight", drServerOpticalLenssData("PDDistanceRight").ToString)
                    ccAddOpticalLens.SetParameter("PDDistanceLeft", drServerOpticalLenssData("PDDistanceLeft").ToString)
                    ccAddOpticalLens.SetParameter("PDNearRight", drServerOpticalLenssData("PDNearRight").ToString)
                    ccAddOpticalLens.SetParameter("PDNearLeft", drServerOpticalLenssData("PDNearLeft").ToString)
                    ccAddOpticalLens.SetParameter("SegmentRight", drServerOpticalLenssData("SegmentRight").ToString)
                    ccAddOpticalLens.SetParameter("SegmentLeft", drServerOpticalLenssData("SegmentLeft").ToString)
                    ccAddOpticalLens.SetParameter("PupilRight", drServerOpticalLenssData("PupilRight").ToString)
                    ccAddOpticalLens.SetParameter("PupilLeft", drServerOpticalLenssData("PupilLeft").ToString)
                    ccAddOpticalLens.SetParameter("LensIndex", drServerOpticalLenssData("LensIndex").ToString)
                    ccAddOpticalLens.SetParameter("LensCoating", drServerOpticalLenssData("LensCoating").ToString)
                    ccAddOpticalLens.SetParameter("LensTint", drServerOpticalLenssData("LensTint").ToString)
                    ccAddOpticalLens.SetParameter("LensDesignType", drServerOpticalLenssData("LensDesignType").ToString)
                    ccAddOpticalLens.SetParameter("LensMaterialType", drServerOpticalLenssData("LensMaterialType").ToString)
                    ccAddOpticalLens.SetParameter("LensEdgingType", drServerOpticalLenssData("LensEdgingType").ToString)
                    ccAddOpticalLens.SetParameter("Remark", drServerOpticalLenssData("Remark").ToString)
                    ccAddOpticalLens.SetParameter("CreateBy", drServerOpticalLenssData("CreateBy").ToString)
                    ccAddOpticalLens.SetParameter("CreateDate", drServerOpticalLenssData("CreateDate"))
                    ccAddOpticalLens.SetParameter("EditBy", drServerOpticalLenssData("EditBy").ToString)
                    ccAddOpticalLens.SetParameter("EditDate", drServerOpticalLenssData("EditDate"))
                    ccAddOpticalLens.SetParameter("Stamp", drServerOpticalLenssData("Stamp").ToString)

                    Dim erscAllMaster4 As New SmartAccErrMsgList
                    ' Each record has its own error list, copied into erscMaster only when it is
                    ' not empty.
                    ccAddOpticalLens.ExecuteNonQueryCommandAsync(erscAllMaster4)
                    If erscAllMaster4.Count > 0 Then
                        erscMaster.Add(erscAllMaster4.Text)
                    End If

                Next
                '-----SERVER2POS_DOWNLOAD_AcCustomerOpticalContactLens-----------------------------------------------------------
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting server optical contactlens data..."))
                ' sSQL is reused for the contact-lens query with the same full-or-since-sync rule.
                If IsFreshDownloadAll = True Then
                    sSQL = "SELECT * FROM AcCustomerOpticalContactLens"
                Else
                    sSQL = "SELECT * FROM AcCustomerOpticalContactLens WHERE EditDate >= (SELECT TOP 1 SyncDate FROM   AcClientSocketSyncAs WHERE AcClientSocketID = @AcClientSocketID#s AND AcClientSocketSyncID = 'Member')"
                End If
                Dim ccSELECTOpticalContactLens As New SmartCommand(sSQL)
                'Add parameter AcClientSocketID used in sSQL
                If IsFreshDownloadAll = False Then
                    ccSELECTOpticalContactLens.SetParameter("AcClientSocketID", AcClientSocketID)
                End If
                Dim ServerDataTable4 As DataTable = ccSELECTOpticalContactLens.ExecuteDataTable(erscMaster)
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, ServerDataTable4.Rows.Count)
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Applying server optical contact lens data..."))
                For Each drServerRow4 As DataRow In ServerDataTable4.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    System.Windows.Forms.Application.DoEvents()
                    Dim scAddOpticalContactLens As New SmartSQLClientCommand("pfSyncAcCustomerOpticalContactLensAddNewUpdateExists @AcCustomerID#s,@ItemNo#s,@RecordDate#d,@RightSPHCL#s,@RightCYLCL#s,@RightAXISCL#s,@RightCOLCL#s,@RightBCCL#s,@RightDIACL#s,@RightNearAddCL#s,@LeftSPHCL#s,@LeftCYLCL#s,@LeftAXISCL#s,@LeftCOLCL#s,@LeftBCCL#s,@LeftDIACL#s,@LeftNearAddCL#s,@RightSPHReadCL#s,@RightCYLReadCL#s,@RightAXISReadCL#s,@RightCOLReadCL#s,@RightBCReadCL#s,@RightDIAReadCL#s,@LeftSPHReadCL#s,@LeftCYLReadCL#s,@LeftAXISReadCL#s,@LeftCOLReadCL#s,@LeftBCReadCL#s,@LeftDIAReadCL#s,@FinalRightSPHCL#s,@FinalRightCYLCL#s,@FinalRightAXISCL#s,@FinalRightCOLCL#s,@FinalRightBCCL#s,@FinalRightDIACL#s,@FinalRightNearAddCL#s,@FinalLeftSPHCL#s,@FinalLeftCYLCL#s,@FinalLeftAXISCL#s,@FinalLeftCOLCL#s,@FinalLeftBCCL#s,@FinalLeftDIACL#s,@FinalLeftNearAddCL#s,@CL_Type#s,@KReadingRight#s,@KReadingLeft#s,@CorneaDIA#s,@Remark#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s")

                    scAddOpticalContactLens.SetParameter("AcCustomerID", drServerRow4("AcCustomerID").ToString)
                    scAddOpticalContactLens.SetParameter("ItemNo", drServerRow4("ItemNo").ToString)
                    scAddOpticalContactLens.SetParameter("RecordDate", drServerRow4("RecordDate").ToString)
                    scAddOpticalContactLens.SetParameter("RightSPHCL", drServerRow4("RightSPHCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightCYLCL", drServerRow4("RightCYLCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightAXISCL", drServerRow4("RightAXISCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightCOLCL", drServerRow4("RightCOLCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightBCCL", drServerRow4("RightBCCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightDIACL", drServerRow4("RightDIACL").ToString)
                    scAddOpticalContactLens.SetParameter("RightNearAddCL", drServerRow4("RightNearAddCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftSPHCL", drServerRow4("LeftSPHCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftCYLCL", drServerRow4("LeftCYLCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftAXISCL", drServerRow4("LeftAXISCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftCOLCL", drServerRow4("LeftCOLCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftBCCL", drServerRow4("LeftBCCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftDIACL", drServerRow4("LeftDIACL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftNearAddCL", drServerRow4("LeftNearAddCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightSPHReadCL", drServerRow4("RightSPHReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightCYLReadCL", drServerRow4("RightCYLReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightAXISReadCL", drServerRow4("RightAXISReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightCOLReadCL", drServerRow4("RightCOLReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightBCReadCL", drServerRow4("RightBCReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("RightDIAReadCL", drServerRow4("RightDIAReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftSPHReadCL", drServerRow4("LeftSPHReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftCYLReadCL", drServerRow4("LeftCYLReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftAXISReadCL", drServerRow4("LeftAXISReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftCOLReadCL", drServerRow4("LeftCOLReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftBCReadCL", drServerRow4("LeftBCReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("LeftDIAReadCL", drServerRow4("LeftDIAReadCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalRightSPHCL", drServerRow4("FinalRightSPHCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalRightCYLCL", drServerRow4("FinalRightCYLCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalRightAXISCL", drServerRow4("FinalRightAXISCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalRightCOLCL", drServerRow4("FinalRightCOLCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalRightBCCL", drServerRow4("FinalRightBCCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalRightDIACL", drServerRow4("FinalRightDIACL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalRightNearAddCL", drServerRow4("FinalRightNearAddCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalLeftSPHCL", drServerRow4("FinalLeftSPHCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalLeftCYLCL", drServerRow4("FinalLeftCYLCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalLeftAXISCL", drServerRow4("FinalLeftAXISCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalLeftCOLCL", drServerRow4("FinalLeftCOLCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalLeftBCCL", drServerRow4("FinalLeftBCCL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalLeftDIACL", drServerRow4("FinalLeftDIACL").ToString)
                    scAddOpticalContactLens.SetParameter("FinalLeftNearAddCL", drServerRow4("FinalLeftNearAddCL").ToString)
                    scAddOpticalContactLens.SetParameter("CL_Type", drServerRow4("CL_Type").ToString)
                    scAddOpticalContactLens.SetParameter("KReadingRight", drServerRow4("KReadingRight").ToString)
                    scAddOpticalContactLens.SetParameter("KReadingLeft", drServerRow4("KReadingLeft").ToString)
                    scAddOpticalContactLens.SetParameter("CorneaDIA", drServerRow4("CorneaDIA").ToString)
                    scAddOpticalContactLens.SetParameter("Remark", drServerRow4("Remark").ToString)
                    scAddOpticalContactLens.SetParameter("CreateBy", drServerRow4("CreateBy").ToString)
                    scAddOpticalContactLens.SetParameter("CreateDate", drServerRow4("CreateDate"))
                    scAddOpticalContactLens.SetParameter("EditBy", drServerRow4("EditBy").ToString)
                    scAddOpticalContactLens.SetParameter("EditDate", drServerRow4("EditDate"))
                    scAddOpticalContactLens.SetParameter("Stamp", drServerRow4("Stamp").ToString)

                    Dim erscAllMaster5 As New SmartAccErrMsgList

                    scAddOpticalContactLens.ExecuteNonQueryCommandAsync(erscAllMaster5)

                    If erscAllMaster5.Count > 0 Then
                        erscMaster.Add(erscAllMaster5.Text)
                    End If
                Next
            End If
        Catch ex As Exception
            erscMaster.Add(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the local pfiCenterAcCardDependancyCheck procedure synchronously, through
    ''' ExecuteNonQuery rather than the async variant, and appends any error text to the shared
    ''' list. On success it adds nothing.
    ''' </summary>
    Private Sub CheckMasterFileDependancy(ByRef eRscMaster As SmartAccErrMsgList)
        Dim ScDynaModUpdateTempTable As New SmartSQLClientCommand("Exec pfiCenterAcCardDependancyCheck")
        Dim erscAllMasterFileDependancy As New SmartAccErrMsgList

        erscAllMasterFileDependancy = SmartSQLClient.Instance.ExecuteNonQuery(ScDynaModUpdateTempTable.GenerateScript(ScDynaModUpdateTempTable.SQL))

        If erscAllMasterFileDependancy.Count > 0 Then
            eRscMaster.Add(erscAllMasterFileDependancy.Text)
        End If
    End Sub

End Class
