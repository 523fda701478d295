' Synchronizes promotion data for a POS client. SynchronizeData first copies the promotion
' settings from the server through DoPromotionSetting, then reads the active ones back with
' LoadPromotionSetting. For each promotion type it then either runs that type's sync routine or
' truncates that type's tables. The class also has a chunked parallel file download. ChunkCount
' sizes the job from the server's file list and resets the shared counter AsyncOpsCount.
' StartDownloadFile queues one thread-pool item per chunk, and each DownloadFilePart writes its
' chunk into one shared FileStream under MyLock. Whichever worker brings the counter to zero
' closes the stream.
Imports SmartIMSClientSocket.SmartIMSLibrary
Imports SmartIMSClientSocket.SmartCard.SmartCardLib.SmartCardLibrary
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports RemObjects.SDK
Imports System.IO
Imports System.Threading
Imports DevExpress.XtraGrid
Imports Atp.Ftp

Partial Public Class SyncStockPromotion
    Inherits SmartSync
    ''' <summary>
    ''' One flag per promotion type, set only by LoadPromotionSetting and read by SynchronizeData to
    ''' choose between syncing that type and truncating its tables.
    ''' </summary>
    Private FIsPromotionStockActivate As Boolean
    Private FIsPromotionCashRebateActivate As Boolean
    Private FIsPromotionMemberGroupActivate As Boolean
    Private FIsPromotionMixAndMatchActivate As Boolean
    Private FIsPromotionRangeQuantityDiscountActivate As Boolean
    Private FIsPromotionBuyAndFreeActivate As Boolean
    Private FIsPromotionAddOnActivate As Boolean
    Private FIsPromotionPWPActivate As Boolean

    ''' <summary>
    ''' A new GUID per instance, so the file this instance looks for is named
    ''' "Promotion-&lt;guid&gt;.zip" and differs between instances.
    ''' </summary>
    Private FTargetDownloadFileID As String = "Promotion-" & System.Guid.NewGuid.ToString

    ''' <summary>
    ''' DownloadAll is stored in the inherited IsFreshDownloadAll and is not read anywhere in this
    ''' class.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub
    Dim FMyUI As cli90090SyncPromotion
    ''' <summary>
    ''' Shared across all instances, so writes to any download stream from any instance are
    ''' serialized through this one lock.
    ''' </summary>
    Private Shared MyLock As New Object()
    Private FTargetDownloadDirectory As String = My.Application.Info.DirectoryPath & "\Download\"

    Public ReadOnly Property ChunkSize As Integer
        Get
            ' The size text is a number with an optional B, K or M suffix; the suffix picks the
            ' multiplier and is then stripped before the number is converted.
            Dim vChunkSizeBase As String = "64K"
            If vChunkSizeBase.Trim.Length = 0 Then
                Throw New Exception("Chunk size should be specified.")
            End If

            Dim vMultiplier = 1
            ' The multiplier stays 1 for "B" or for no suffix, so "512B" and "512" both give 512
            ' bytes.
            If vChunkSizeBase.EndsWith("K") Then vMultiplier = 1024
            If vChunkSizeBase.EndsWith("M") Then vMultiplier = 1024 * 1024

            Dim vSuffix As String = vChunkSizeBase.Substring(vChunkSizeBase.Length - 1)
            If vSuffix = "B" OrElse vSuffix = "K" OrElse vSuffix = "M" Then
                vChunkSizeBase = vChunkSizeBase.Remove(vChunkSizeBase.Length - 1)
            End If

            ' For "64K" this returns 64 * 1024 = 65536. The text is parsed again on every read,
            ' but the result is always the same.
            Return Convert.ToInt32(vChunkSizeBase) * vMultiplier
        End Get
    End Property
    Public ReadOnly Property ChunkCount As Integer
        Get
            ' Returns 0 when the server has no file with this name or the file lookup failed.
            Dim vFileInfo As TFileInfo = SelectedFile(FTargetDownloadFileID & ".zip")
            If vFileInfo Is Nothing Then
                Return 0
            Else
                ' Rounds up so a partial last chunk still counts. A 150000-byte file gives 150000
                ' \ 65536 = 2 with a remainder of 18928, so 3 chunks.
                Dim vChunkCount As Integer = vFileInfo.Size \ Me.ChunkSize
                If vFileInfo.Size Mod Me.ChunkSize <> 0 Then vChunkCount += 1
                ' Reading this property has side effects: it sets the progress bar maximum and
                ' resets the shared AsyncOpsCount to the chunk total. It must therefore be read
                ' before any worker starts decrementing.
                FMyUI.pbarMaster.Properties.Maximum = vChunkCount
                AsyncOpsCount = vChunkCount
                Return vChunkCount
            End If
        End Get
    End Property

    ''' <summary>
    ''' Looks up the server file list for an exact name match and builds a list item for it. Any
    ''' exception is shown in a message box instead of being thrown.
    ''' </summary>
    Private Sub ShowSharedFolderContent(ByVal sFileName As String)
        Try
            Dim aFiles As TFileInfo()
            Dim aFile As TFileInfo
            aFiles = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
            For Each aFile In aFiles
                If aFile.FileName = sFileName Then
                    Dim aLvwItem As New ListViewItem(New String() {aFile.FileName, aFile.Size.ToString, aFile.TypeName})
                    aLvwItem.Tag = aFile
                    Exit For
                End If
            Next
        Catch Excp As Exception
            MessageBox.Show("The following exception occured:" & ControlChars.Lf & ControlChars.Lf & Excp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Default indexer that finds a server file by exact, case-sensitive name. If several entries
    ''' share the name, the first match wins because of Exit For.
    ''' </summary>
    Default Public ReadOnly Property SelectedFile(ByVal sFileName As String) As TFileInfo
        Get
            Dim aItem As ListViewItem = Nothing
            Try
                Dim aFiles As TFileInfo()
                Dim aFile As TFileInfo
                aFiles = SmartConnectionLib.Instance.SmartDynamicSQL.GetFileList()
                For Each aFile In aFiles
                    If aFile.FileName = sFileName Then
                        aItem = New ListViewItem(New String() {aFile.FileName, aFile.Size.ToString, aFile.TypeName})
                        aItem.Tag = aFile
                        Exit For
                    End If
                Next
            Catch Excp As Exception
                MessageBox.Show("The following exception occured:" & ControlChars.Lf & ControlChars.Lf & Excp.Message)
            End Try
            ' Returns Nothing both when no file matches and when the file list call threw, since
            ' both leave aItem unset.
            If aItem Is Nothing Then
                Return Nothing
            Else
                Return DirectCast(aItem.Tag, TFileInfo)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Runs on the UI thread through Invoke. It only advances the progress bar, by one step per
    ''' successful chunk.
    ''' </summary>
    Private Sub AddToLog(ByVal aValue As String, aIsPartJobDone As Boolean, ByVal aIsAllJobDone As Boolean)
        If aIsPartJobDone = True Then FMyUI.pbarMaster.Position += 1
    End Sub
    Private Shared AsyncOpsCount As Integer = 0 ' this field will be used for indicating the number of chunks remained
    ''' <summary>
    ''' Set by whichever worker finishes the last chunk. Because it is an AutoResetEvent, it
    ''' releases a single waiter and then resets.
    ''' </summary>
    Private Shared AsyncOpsAreDoneEvent As New AutoResetEvent(False)
    ''' <summary>
    ''' Thread-pool worker for one chunk. It fetches the chunk from the server, writes it into the
    ''' shared stream at the chunk's offset, and reports progress to the UI thread.
    ''' </summary>
    Private Sub DownloadFilePart(ByVal aState As Object)
        Dim vDownloadThreadState As DownloadThreadState = CType(aState, DownloadThreadState)
        Dim vFileChunk As Types.Binary = Nothing
        Dim vDownloadBeginTime As DateTime = DateTime.Now
        Dim vMsg As String = String.Format("{0}: Downloading chunk#{1} has been started...", vDownloadBeginTime.ToString("HH:mm:ss:ffff"), vDownloadThreadState.ChunkNo)
        ' Workers run off the UI thread, so every progress call goes through FMyUI.Invoke and
        ' blocks until the UI thread runs AddToLog.
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), vMsg, False, False)
        Try
        vFileChunk = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFilePart(vDownloadThreadState.FileName, vDownloadThreadState.ChunkNo, vDownloadThreadState.ChunkSize)
        ' The buffer holds exactly the bytes returned, so a short last chunk writes only its real
        ' length.
        Dim vBuf(CInt((vFileChunk.Length - 1))) As Byte
        vFileChunk.Read(vBuf, vBuf.Length)
        ' Setting Position and calling Write must happen as one unit on the shared stream. Without
        ' the lock, another worker could move Position between the two calls and the chunk would
        ' land at the wrong offset.
        SyncLock MyLock
            ' Write to local file
            vDownloadThreadState.FileStream.Position = vDownloadThreadState.ChunkSize * (vDownloadThreadState.ChunkNo - 1)
            vDownloadThreadState.FileStream.Write(vBuf, 0, vBuf.Length)
        End SyncLock
        Dim vDownloadDoneTime As DateTime = DateTime.Now
        Dim vDownloadTime As TimeSpan = vDownloadDoneTime - vDownloadBeginTime
        Dim vMsg_DoneDownload As String = String.Format("{0}: Chunk #{1} was downloaded successfully, download takes {2} ms.", vDownloadDoneTime.ToString("HH:mm:ss:ffff"), vDownloadThreadState.ChunkNo, CLng(vDownloadTime.TotalMilliseconds).ToString)
        FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), vMsg_DoneDownload, True, False)
        Catch ex As Exception
            ' A failed chunk is logged with aIsPartJobDone False, so the progress bar does not
            ' advance. The counter below is still decremented, so the download still finishes and
            ' closes the stream.
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), String.Format("Chunk #{0} failed: {1}", vDownloadThreadState.ChunkNo, ex.Message), False, False)
        End Try
        ' The worker whose decrement reaches zero is the last one to finish, in any order. Only
        ' that worker closes the stream, so no other worker is still writing to it.
        If Interlocked.Decrement(AsyncOpsCount) <= 0 Then
            AsyncOpsAreDoneEvent.Set()
            ' Close file explicitly to make it immediately usable
            vDownloadThreadState.FileStream.Flush()
            vDownloadThreadState.FileStream.Close()
            FMyUI.Invoke(New AddToLogCallback(AddressOf AddToLog), "Done.", False, True)
        End If
    End Sub
    ''' <summary>
    ''' Starts an asynchronous download and returns right after queuing the chunks. Completion is
    ''' signalled only by AsyncOpsAreDoneEvent and the final "Done." progress call.
    ''' </summary>
    Private Sub StartDownloadFile()
        Dim vFileInfo As SmartIMSLibrary.TFileInfo = SelectedFile(FTargetDownloadFileID & ".zip")
        ' Nothing is created or queued when the server has no matching file.
        If vFileInfo Is Nothing Then Exit Sub
        Dim vFileName As String = vFileInfo.FileName
        Dim vTargetDirectory As String = My.Application.Info.DirectoryPath & "\Download"
        If Not Directory.Exists(vTargetDirectory) Then
            Directory.CreateDirectory(vTargetDirectory)
        End If
        ' FileMode.Create truncates any existing file with the same name. This single stream is
        ' shared by all chunk workers and is closed by the last one.
        Dim vFileStream As New FileStream(vTargetDirectory & "\" & vFileName, FileMode.Create, FileAccess.Write)
        ' This caps worker threads for the whole process's thread pool, not just this download.
        ThreadPool.SetMaxThreads(10, 512)
        ' ChunkCount is read only once per download. With no chunks no worker closes the stream,
        ' so it is closed here.
        Dim vChunkCount As Integer = ChunkCount
        If vChunkCount = 0 Then vFileStream.Close()
        For ICount As Integer = 1 To vChunkCount
            ' Each work item gets its own state holding its 1-based chunk number and the shared
            ' stream, so workers share nothing but the stream, MyLock and the counter.
            Dim vDownloadThreadState As New DownloadThreadState(String.Empty, vFileName, vTargetDirectory, vFileStream, ChunkSize, ICount)
            ThreadPool.QueueUserWorkItem(AddressOf DownloadFilePart, vDownloadThreadState)
        Next
    End Sub
    ''' <summary>
    ''' Runs the full promotion sync in a fixed order: write settings, load the active flags, then
    ''' process each promotion type.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Promotion Download", Me.SyncProcessBatchID), "", "")
        Dim vPOSCounterCode As String = SmartSQLClient.Instance.GetPOSCounterDownload
        ' The sync window runs from one month before today to two months after. For example, a run
        ' on 15 March covers 15 February to 15 May.
        Dim vSyncStartDate As DateTime = (Now.Date).AddMonths(-1)
        Dim vSyncEndDate As DateTime = (Now.Date).AddMonths(2)

        'Call DoPromotionSetting
        DoPromotionSetting(pbarMaster, eRscMaster)
        ' This must run after DoPromotionSetting so the flags reflect the settings just saved.
        LoadPromotionSetting(pbarMaster, eRscMaster)

        ' If any step has added an error so far, no promotion type is synced or truncated.
        If eRscMaster.Count = 0 Then
            'Stock Promotion
            If FIsPromotionStockActivate = True Then
                DoPromotionStock(pbarMaster, eRscMaster, vPOSCounterCode, vSyncStartDate, vSyncEndDate)
            Else
                ' An inactive promotion type has its tables cleared through its truncate
                ' procedure, so leftover plans of that type are removed.
                Dim vCmd As New SmartSQLClientCommand("exec pfSyncAcPromotionPlanTruncateAllTables ")
                vCmd.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
            'Cash Rebate
            If FIsPromotionCashRebateActivate = True Then
                DoPromotionCashRebate(pbarMaster, eRscMaster, vPOSCounterCode, vSyncStartDate, vSyncEndDate)
            Else
                Dim vCmd2 As New SmartSQLClientCommand("exec pfSyncAcPromotionCashRebatePlanTruncateAllTables ")
                vCmd2.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
            'Member Group
            If FIsPromotionMemberGroupActivate = True Then
                DoPromotionMemberGroup(pbarMaster, eRscMaster, vPOSCounterCode, vSyncStartDate, vSyncEndDate)
                ' For member groups, limited quantities are uploaded to the POS server before they
                ' are downloaded, in that order.
                DoUploadMemberGroupLimitedQtyPOSServer(pbarMaster, eRscMaster)
                DoDownloadMemberGroupLimitedQtyPOSServer(pbarMaster, eRscMaster)
            Else
                Dim vCmd2 As New SmartSQLClientCommand("exec pfSyncAcPromotionMemberGroupPlanTruncateAllTables ")
                vCmd2.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
            'Mix And Match
            If FIsPromotionMixAndMatchActivate = True Then
                DoPromotionMixAndMatch(pbarMaster, eRscMaster, vPOSCounterCode, vSyncStartDate, vSyncEndDate)
            Else
                Dim vCmd3 As New SmartSQLClientCommand("exec pfSyncAcPromotionMixMatchPlanTruncateAllTables ")
                vCmd3.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
            'Range Quantity Discount
            If FIsPromotionRangeQuantityDiscountActivate = True Then
                DoPromotionRangeQuantityDiscount(pbarMaster, eRscMaster, vPOSCounterCode, vSyncStartDate, vSyncEndDate)
            Else
                Dim vCmd4 As New SmartSQLClientCommand("exec pfSyncAcPromotionRangeDiscPlanTruncateAllTables ")
                vCmd4.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
            'Buy And Free
            If FIsPromotionBuyAndFreeActivate = True Then
                DoPromotionBuyAndFree(pbarMaster, eRscMaster, vPOSCounterCode, vSyncStartDate, vSyncEndDate)
            Else
                Dim vCmd5 As New SmartSQLClientCommand("exec pfSyncAcPromotionBuyAndFreePlanTruncateAllTables ")
                vCmd5.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
            'Add On
            If FIsPromotionAddOnActivate = True Then
                DoPromotionAddOn(pbarMaster, eRscMaster, vPOSCounterCode, vSyncStartDate, vSyncEndDate)
            Else
                Dim vCmd6 As New SmartSQLClientCommand("exec pfSyncAcPromotionAddOnPlanTruncateAllTables ")
                vCmd6.ExecuteNonQueryCommandAsync(eRscMaster)
            End If

            'Purchase With Purchase
            If FIsPromotionPWPActivate = True Then
                DoPromotionPWP(pbarMaster, eRscMaster, vPOSCounterCode, vSyncStartDate, vSyncEndDate)
            Else
                Dim vCmd As New SmartSQLClientCommand("exec pfSyncAcPromotionPwpPlanTruncateAllTables ")
                vCmd.ExecuteNonQueryCommandAsync(eRscMaster)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Fetches this client's promotion settings from the server with IsUpdateOnly "Y" and writes
    ''' each row locally through pfSyncAcPromotionSettingAddNewUpdateExists.
    ''' </summary>
    Public Sub DoPromotionSetting(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim sClientAcPromotionSetting As New SmartCommand("Exec pfSyncAcPromotionSettingSelect @AcClientSocketID#s, @IsUpdateOnly#s ")
        sClientAcPromotionSetting.SetParameter("AcClientSocketID", AcClientSocketID)
        sClientAcPromotionSetting.SetParameter("IsUpdateOnly", "Y")
        dtServerData = sClientAcPromotionSetting.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The progress bar runs from 0 to the number of rows returned and advances once per row.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, (pbarMaster.Position + 1))
            ' DoEvents lets the UI repaint during the loop, which runs on the caller's thread.
            Application.DoEvents()

            Dim cmd As New SqlClient.SqlCommand
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcPromotionSettingAddNewUpdateExists"
            Using cmd
                cmd.Parameters.Add("@AcPromotionSettingID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionSettingID")
                cmd.Parameters.Add("@AcPromotionSettingDesc", SqlDbType.NVarChar).Value = dr.Item("AcPromotionSettingDesc")
                cmd.Parameters.Add("@Remark", SqlDbType.NVarChar).Value = dr.Item("Remark")
                cmd.Parameters.Add("@Active", SqlDbType.NVarChar).Value = dr.Item("Active")
                cmd.Parameters.Add("@DisplaySeq", SqlDbType.Decimal).Value = dr.Item("DisplaySeq")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr.Item("Stamp")

                Dim rsNonQuery As New SmartAccErrMsgList
                ' .Result blocks until each row's write finishes, so the rows are written one at a
                ' time in order.
                rsNonQuery = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result

                If rsNonQuery.Count > 0 Then
                    ' Row errors are collected rather than thrown. Any of them makes
                    ' SynchronizeData skip every promotion type.
                    eRscMaster.Add(rsNonQuery.Text)
                End If
            End Using
        Next

    End Sub
    ''' <summary>
    ''' Reads the active setting IDs and turns them into the per-type flags that SynchronizeData
    ''' checks.
    ''' </summary>
    Private Sub LoadPromotionSetting(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim sSmartCommand As New SmartSQLClientCommand("Select AcPromotionSettingID From AcPromotionSetting Where Active = 'Y'")
        dtServerData = sSmartCommand.ExecuteDataTable(eRscMaster)
        ' All flags are cleared first, so a type that is no longer active is not left enabled from
        ' an earlier run on the same instance.
        FIsPromotionStockActivate = False
        FIsPromotionCashRebateActivate = False
        FIsPromotionMemberGroupActivate = False
        FIsPromotionMixAndMatchActivate = False
        FIsPromotionRangeQuantityDiscountActivate = False
        FIsPromotionBuyAndFreeActivate = False
        FIsPromotionAddOnActivate = False
        FIsPromotionPWPActivate = False
        For Each dr As DataRow In dtServerData.Rows
            ' Matching is exact and case-sensitive. An ID that matches none of these eight names
            ' is ignored.
            If dr("AcPromotionSettingID").ToString.Equals("ADD ON") = True Then
                FIsPromotionAddOnActivate = True
            ElseIf dr("AcPromotionSettingID").ToString.Equals("BUY AND FREE") = True Then
                FIsPromotionBuyAndFreeActivate = True
            ElseIf dr("AcPromotionSettingID").ToString.Equals("CASH REBATE") = True Then
                FIsPromotionCashRebateActivate = True
            ElseIf dr("AcPromotionSettingID").ToString.Equals("MEMBER GROUP") = True Then
                FIsPromotionMemberGroupActivate = True
            ElseIf dr("AcPromotionSettingID").ToString.Equals("MIX AND MATCH") = True Then
                FIsPromotionMixAndMatchActivate = True
            ElseIf dr("AcPromotionSettingID").ToString.Equals("PURCHASE WITH PURCHASE") = True Then
                FIsPromotionPWPActivate = True
            ElseIf dr("AcPromotionSettingID").ToString.Equals("RANGE QUANTITY DISCOUNT") = True Then
                FIsPromotionRangeQuantityDiscountActivate = True
            ElseIf dr("AcPromotionSettingID").ToString.Equals("STOCK") = True Then
                FIsPromotionStockActivate = True
            End If
        Next
    End Sub
End Class
