' Uploads local time-attendance swipes to the server and marks finished ones as synced.
' SynchronizeData reads rows from pfSyncAcTimeAttendSelect and maps local columns such as Code,
' SwapDate and SwapTimeIn to the server's parameter names. For each row it builds and runs a
' pfSyncAcTimeAttendAddNewUpdateExists script, then calls pfSyncAcTimeAttendUpdateSync by Code and
' SwapDate for rows that qualify. The upload counter and company are read once and attached to
' every row. Errors gather in the caller's eRscMaster without stopping the loop, and the final log
' entry includes them.
Imports SmartAccLibrary
Imports System.Text
Imports System.Data.SqlClient
Imports RemObjects.SDK
Imports Atp.Ftp
Imports DevExpress.XtraEditors

Public Class SyncTimeAttendance
    Inherits SmartSync
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"Time Attendance Upload ({SyncProcessBatchID})", "", "")
        ' select data from local which force out from client
        Dim POSCounter, POSCompany As String
        ' The counter value is sent as AcLocationID and the company as AcCompanyID for every swipe
        ' uploaded in this run.
        POSCounter = SmartSQLClient.Instance.GetPOSCounterUpload
        POSCompany = SmartSQLClient.Instance.GetPOSCounterCompanyUpload

        Dim DataCom As New SmartSQLClientCommand("Exec pfSyncAcTimeAttendSelect")
        ' The inherited dtServerData holds the local rows to upload here, not server rows.
        dtServerData = DataCom.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim InsertQuery As New StringBuilder
            Dim cm As SmartCommand
            cm = New SmartCommand("Exec pfSyncAcTimeAttendAddNewUpdateExists @AcCompanyID#s, @AcLocationID#s, @AcPersonalID#s, @SwipeDateTime#t, @SwipeDate#d, @SwipeTimeIn#t, @SwipeTimeOut#t, @SwipeType#s, @LastSwipeDate#t, @ForceOutBy#s, @ForceOutDate#d, @IsForceOut#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
            cm.SetParameter("AcCompanyID", POSCompany)
            cm.SetParameter("AcLocationID", POSCounter)
            cm.SetParameter("AcPersonalID", dr("Code").ToString)
            cm.SetParameter("SwipeDateTime", dr("SwapDate").ToString) ' combined date & time
            ' .Date drops the time of day, so a swipe at 14:35 is sent as that day at midnight.
            ' SwipeDateTime above keeps the full value.
            cm.SetParameter("SwipeDate", Convert.ToDateTime(dr("SwapDate")).Date) ' date
            cm.SetParameter("SwipeTimeIn", dr("SwapTimeIn").ToString) ' time
            cm.SetParameter("SwipeTimeOut", dr("SwapTimeOut").ToString) ' time
            cm.SetParameter("SwipeType", dr("SwapType").ToString)
            cm.SetParameter("LastSwipeDate", dr("LastSwapDate").ToString)
            cm.SetParameter("ForceOutBy", dr("ForceOutBy").ToString)
            cm.SetParameter("ForceOutDate", dr("ForceOutDate").ToString)
            cm.SetParameter("IsForceOut", dr("IsForceOut").ToString)
            cm.SetParameter("CreateBy", dr("CreateBy").ToString)
            cm.SetParameter("CreateDate", dr("CreateDate").ToString)
            cm.SetParameter("EditBy", dr("EditBy").ToString)
            cm.SetParameter("EditDate", dr("EditDate").ToString)
            ' Stamp is always sent as 0, whatever the local row holds.
            cm.SetParameter("Stamp", 0)
            ' The script text from GenerateScript is what actually runs. A fresh builder per row
            ' keeps each script to a single Exec.
            InsertQuery.AppendLine(cm.GenerateScript(cm.SQL, False))
            Dim erMsg As New SmartAccErrMsgList
            Dim Err As Exception
            Try
                Dim scCmd As New SmartCommand(InsertQuery.ToString)
                ' Taking the count just before this row's upload keeps errors from earlier rows
                ' from blocking this row's marking.
                Dim errCountBefore As Integer = eRscMaster.Count
                scCmd.ExecuteNonQueryCommand(eRscMaster)
                ' The row is marked synced only when the swipe is complete, meaning both in and
                ' out times are present, or it was forced out. Swipes with only a time in stay
                ' unmarked. An error from this row's upload also stops the marking.
                If eRscMaster.Count = errCountBefore AndAlso ((dr("SwapTimeIn").ToString <> String.Empty And dr("SwapTimeOut").ToString <> String.Empty) Or dr("IsForceOut").ToString = "Y") Then
                    Dim Com As New SqlCommand
                    Com.CommandType = CommandType.StoredProcedure
                    Com.CommandText = "pfSyncAcTimeAttendUpdateSync"
                    Using Com
                        Com.Parameters.Add("@Code", SqlDbType.NVarChar).Value = dr("Code")
                        Com.Parameters.Add("@SwapDate", SqlDbType.DateTime).Value = dr("SwapDate")
                        ' Result waits for the mark call. Its errors go into eRscMaster, but the
                        ' upload for this row has already been applied.
                        erMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(Com).Result
                        If erMsg.Count > 0 Then eRscMaster.Add(erMsg.Text)
                    End Using
                End If
            Catch ex As Exception
                ' Any exception from the upload or the marking is recorded and the loop continues.
                ' A row that threw before marking stays unmarked.
                Err = ex
                erMsg.Add(Err.ToString)
                eRscMaster.Add(erMsg.Text)
            End Try
        Next
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"Time Attendance Upload ({SyncProcessBatchID})", "", "")
            Exit Sub
        End If
        SmartFileLogger.Instance.WriteToLog("End", $"Time Attendance Upload ({SyncProcessBatchID})", "", "")
    End Sub

End Class
