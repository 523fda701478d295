' Uploads local terminal counter history rows that have not been sent yet, then flags each
' uploaded row as sent. SynchronizeData runs the work only when both version strings from
' SmartUpdaterInfo compare at or above fixed minimums. It wraps DoSyncSysTerminalHist in its own
' start and end log entries, so one run writes two nested log pairs. DoSyncSysTerminalHist reads
' rows where IsSync is 'N', builds and runs a pfSyncAcPOSSysTerminalHistAddNewUpdateExists script
' for each row, and on success sets that row's IsSync to 'Y'. Errors gather in the caller's
' eRscMaster and do not stop later rows.
Imports System.Data.SqlClient
Imports System.Text
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

Public Class SyncSysTerminalHist
    Inherits SmartSync
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The versions are compared as strings, so order follows the text. For example, "2025.2
        ' Build 0010" passes the first check because '1' sorts after '0' at the first character
        ' that differs. If either check fails, nothing is logged or uploaded.
        If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0006" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
            SmartFileLogger.Instance.WriteToLog("Start", $"Terminal History Upload ({SyncProcessBatchID})", "", "")
            DoSyncSysTerminalHist(pbarMaster, eRscMaster)
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"Terminal History Upload ({SyncProcessBatchID})", "", "")
                Exit Sub
            End If
            SmartFileLogger.Instance.WriteToLog("End", $"Terminal History Upload ({SyncProcessBatchID})", "", "")
        End If
    End Sub
    Private Sub DoSyncSysTerminalHist(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"POS Terminal History Download ({SyncProcessBatchID})", "", "")

        Dim DataCom As New SmartSQLClientCommand("Select * from SysTerminalCounterHist WHERE IsSync = 'N'")
        Dim dt = DataCom.ExecuteDataTable(eRscMaster)
        Dim POSCounter, POSCompany As String
        ' Rows are uploaded only if the select added no errors. The upload counter and company are
        ' fetched once and sent with every row as AcLocationID and AcCompanyID.
        If eRscMaster.Count = 0 Then
            POSCounter = SmartSQLClient.Instance.GetPOSCounterUpload
            POSCompany = SmartSQLClient.Instance.GetPOSCounterCompanyUpload
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

            For Each dr As DataRow In dt.Rows
                Application.DoEvents()
                Dim InsertQuery As New StringBuilder
                Dim cm As SmartCommand
                cm = New SmartCommand("Exec pfSyncAcPOSSysTerminalHistAddNewUpdateExists @AcClientSocketID#s, @AcTerminalID#s, @sCounterStatus#s, @CounterOpenBy#s, @CounterOpenTime#t, @CounterCloseBy#s, @CounterCloseTime#t, @CounterOpenAmount#n, @AcLocationID#s, @AcCompanyID#s")
                cm.SetParameter("AcClientSocketID", Me.AcClientSocketID)
                cm.SetParameter("AcTerminalID", dr("Terminal").ToString)
                cm.SetParameter("sCounterStatus", dr("sCounterStatus").ToString)
                cm.SetParameter("CounterOpenBy", dr("CounterOpenBy").ToString)
                cm.SetParameter("CounterOpenTime", dr("CounterOpenTime").ToString)
                cm.SetParameter("CounterCloseBy", dr("CounterCloseBy").ToString)
                cm.SetParameter("CounterCloseTime", dr("CounterCloseTime").ToString)
                cm.SetParameter("CounterOpenAmount", dr("CounterOpenAmount").ToString)
                cm.SetParameter("AcLocationID", POSCounter)
                cm.SetParameter("AcCompanyID", POSCompany)
                ' GenerateScript turns the parameterized command into script text, and a new
                ' SmartCommand runs that text below. The builder is recreated for each row, so
                ' each script holds one Exec.
                InsertQuery.AppendLine(cm.GenerateScript(cm.SQL, False))
                Dim erMsg As New SmartAccErrMsgList
                ' Counting errors before the upload lets each row be judged on its own, even when
                ' earlier rows already left errors. For example, 2 errors before and 2 after means
                ' this row succeeded.
                Dim vErrCountBefore As Integer = eRscMaster.Count
                Try
                    Dim scCmd As New SmartCommand(InsertQuery.ToString)
                    scCmd.ExecuteNonQueryCommand(eRscMaster)
                Catch ex As Exception
                    erMsg.Add(ex.ToString)
                    eRscMaster.Add(erMsg.Text)
                End Try
                ' A row is marked sent only when its own upload added no errors to eRscMaster.
                If eRscMaster.Count = vErrCountBefore Then
                    ' The row is matched on Terminal, CounterOpenTime and CounterOpenBy, the same
                    ' values that were uploaded, so only that history row is flagged. Rows left at
                    ' 'N' are read again on the next run.
                    Dim mCmd As New SmartSQLClientCommand("Update SysTerminalCounterHist Set IsSync='Y' Where Terminal = @Terminal#s AND CounterOpenTime = @CounterOpenTime#t AND [CounterOpenBy] = @CounterOpenBy#s")
                    mCmd.SetParameter("Terminal", dr("Terminal").ToString)
                    mCmd.SetParameter("CounterOpenTime", dr("CounterOpenTime").ToString)
                    mCmd.SetParameter("CounterOpenBy", dr("CounterOpenBy").ToString)
                    mCmd.ExecuteNonQueryCommandAsync(eRscMaster)
                Else
                    ' Naming the terminal lets the log show which row stayed unsent.
                    eRscMaster.Add("Terminal sync failed: " + dr("Terminal").ToString)
                End If
            Next
        End If
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"POS Terminal History Download ({SyncProcessBatchID})", "", "")
            Exit Sub
        End If
        SmartFileLogger.Instance.WriteToLog("End", $"POS Terminal History Download ({SyncProcessBatchID})", "", "")
    End Sub
End Class
