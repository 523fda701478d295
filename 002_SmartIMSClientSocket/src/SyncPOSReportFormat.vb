''' <summary>
''' Downloads report files for this client socket from the server and writes them to local paths,
''' one master row at a time. SynchronizeData first fetches the master list. For each master row it
''' then fetches that row's file rows, deletes matching local files in those files' folders when
''' asked to, writes each attachment's bytes to its FullFileName, and marks the row on the server.
''' Errors go into the caller's eRscMaster list, which decides whether the loop runs at all and what
''' the closing log line contains. The progress bar advances once per master row.
''' </summary>
Public Class SyncPOSReportFormat : Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", "POS Report Format Download" & " (" & SyncProcessBatchID & ")", "", "")
        Dim mComm As New SmartCommand("Exec pfSyncAcClientSocketReportMSelect @AcClientSocketID#s")
        mComm.SetParameter("AcClientSocketID", AcClientSocketID)
        ' The result is stored in the dtServerData member, not a local. A failure is recorded in
        ' eRscMaster, which the check below uses to skip all per-row work.
        dtServerData = mComm.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        ' Any error already in eRscMaster, including ones the caller passed in, skips every row.
        If eRscMaster.Count = 0 Then
            For Each dr As DataRow In dtServerData.Rows
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' Pumps pending window messages so the progress bar can repaint during the per-row
                ' work.
                System.Windows.Forms.Application.DoEvents()
                ' errMsg gathers this row's fetch and write failures and gates the final update.
                ' eLog collects only delete failures, which are sent as LastExecuteLog instead of
                ' failing the row.
                Dim errMsg As New SmartAccErrMsgList, eLog As New SmartAccErrMsgList
                Dim AcClientSocketReportMID As String = dr("AcClientSocketReportMID").ToString
                ' Deletion is enabled only by the exact text Y.
                Dim IsDelFile As Boolean = dr("IsDeleteFile").ToString.Equals("Y")
                ' The value is split on semicolons into search patterns, e.g. "*.rpt; old.frx"
                ' gives "*.rpt" and " old.frx". Each entry is trimmed where it is used.
                Dim arFile() As String = dr("FileNameToDelete").ToString.Split(";"c)
                Dim dtServerData_File As DataTable = Nothing

                Dim mCommFile As New SmartCommand("Exec pfSyncAcClientSocketReportFileSelect @AcClientSocketID#s, @AcClientSocketReportMID#s")
                mCommFile.SetParameter("AcClientSocketID", AcClientSocketID)
                mCommFile.SetParameter("AcClientSocketReportMID", AcClientSocketReportMID)
                dtServerData_File = mCommFile.ExecuteDataTable(errMsg)
                If errMsg.Count = 0 Then
                    If IsDelFile Then
                        ' Collects the distinct folders of the incoming files, so each folder is
                        ' cleaned once however many files share it.
                        Dim LoclDir As New List(Of String)

                        For Each drFile As DataRow In dtServerData_File.Rows
                            Dim LoclD As String = IO.Path.GetDirectoryName(drFile("FullFileName").ToString)
                            If LoclDir.IndexOf(LoclD) < 0 Then LoclDir.Add(LoclD)
                        Next

                        For Each sRoot As String In LoclDir
                            For Each sFile As String In arFile
                                Dim di As New IO.DirectoryInfo(sRoot)
                                ' A missing folder yields an empty array instead of throwing. Each
                                ' trimmed entry is matched as a search pattern within that folder
                                ' only.
                                Dim aryFi As IO.FileInfo() = If(di.Exists, di.GetFiles(sFile.Trim), New IO.FileInfo() {})
                                Dim fi As IO.FileInfo
                                For Each fi In aryFi
                                    Try
                                        IO.File.Delete(fi.FullName)
                                    Catch ex As Exception
                                        ' A failed delete is logged but doesn't stop the row, and
                                        ' the file writes below still run.
                                        eLog.Add("Failed to delete " & fi.FullName & ". " & ex.Message)
                                    End Try
                                Next
                            Next
                        Next
                    End If

                    ' Runs whether or not deletion happened. FileMode.Create truncates an existing
                    ' file, and a write that throws lands in the catch.
                    For Each drFile As DataRow In dtServerData_File.Rows
                        Dim FileName As String = drFile("FullFileName").ToString()
                        Try
                            ' FileAttachment must hold a byte array; a DBNull or any other type
                            ' makes the cast throw, which is reported as a failed extract.
                            Dim raw() As Byte = CType(drFile("FileAttachment"), Byte())
                            Dim sz As Long = raw.Length 'get the size of the bytes
                            Using fs As New IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write)
                                fs.Write(raw, 0, CInt(sz)) 'reconstruct the file
                                fs.Close()
                                raw = Nothing
                            End Using

                        Catch ex As Exception
                            ' The failure is recorded twice: in eRscMaster for the caller, and in
                            ' errMsg so this row's server update is withheld below.
                            eRscMaster.Add("Failed to extract/copy file " & FileName & vbCrLf & ex.Message)
                            errMsg.Add("Failed to extract/copy file " & FileName & vbCrLf & ex.Message)
                        End Try
                    Next

                    Dim mCommExist As New SmartCommand("Exec pfSyncAcClientSocketReportDUpdateExists @AcClientSocketReportDID#s, @LastExecuteLog#s")
                    mCommExist.SetParameter("AcClientSocketReportDID", dr("AcClientSocketReportDID").ToString)
                    mCommExist.SetParameter("LastExecuteLog", eLog.Text)
                    ' Only a row whose files were all written is marked on the server. A row with
                    ' any write failure is not marked.
                    If errMsg.Count = 0 Then mCommExist.ExecuteNonQueryCommand(eRscMaster)
                Else
                    ' A failed file query reports its error, and the loop moves on to the next
                    ' master row.
                    eRscMaster.Add(errMsg.Text)
                End If

            Next
        End If
        ' The closing log line carries every collected error text, including any the caller passed
        ' in.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" & vbCrLf & eRscMaster.Text, "POS Report Format Download" & " (" & SyncProcessBatchID & ")", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", "POS Report Format Download" & " (" & SyncProcessBatchID & ")", "", "")
        End If
    End Sub
End Class
