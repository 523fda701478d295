' Downloads the SQL scripts that the server returns for this instance's AcClientSocketID, runs
' each of them against the database used by SmartSQLClient, and reports each script's collected
' execution messages back to the server. Each server row supplies an SQLScript and an
' AcClientSocketScriptDID. The script is split into batches that run one at a time, and their
' messages are gathered and sent back for that row. Errors from the server calls build up in
' eRscMaster and decide the text of the closing log entry.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Public Class SyncClientSocketScript
    Inherits SmartSync
    Public Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Client Socket Script Download", SyncProcessBatchID), "", "")
        Dim sCommand As New SmartCommand("Exec pfSyncAcClientSocketScriptMSelect @AcClientSocketID#s")
        sCommand.SetParameter("AcClientSocketID", Me.AcClientSocketID)
        dtServerData = sCommand.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar is reset to 0 and its maximum set to the row count, so it advances one step per
        ' script row.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each docMRow As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            ' GO is a batch separator for SQL tools, not a T-SQL statement, so each script is
            ' split into batches at every line that holds only GO (with an optional count), in
            ' any case.
            Dim goSplitter As Regex = New Regex("^[ \t]*GO(?:[ \t]+[0-9]+)?[ \t]*\r?$", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            ' Split drops the GO lines themselves. For example, "A" + newline + "GO" + newline +
            ' "B" yields the pieces "A" + newline and newline + "B".
            Dim lines As String() = goSplitter.Split(docMRow("SQLScript").ToString)
            ' Holds the messages of this script's batches only. Its text becomes LastExecuteLog,
            ' so batch errors are reported per script and are never added to eRscMaster.
            Dim rsc As New SmartAccErrMsgList
            For Each line As String In lines
                ' Blank pieces, such as the one left after a trailing GO, are skipped.
                If line.Trim() <> String.Empty Then
                    Dim sqlCmd As New SqlClient.SqlCommand
                    sqlCmd.CommandType = CommandType.Text
                    sqlCmd.CommandTimeout = 300
                    Using cmd As SqlClient.SqlCommand = sqlCmd
                        cmd.CommandText = line
                        Dim eRsc As New SmartAccErrMsgList
                        ' Result blocks until the batch finishes, so batches run in script order.
                        ' The text of every batch is added, and a failing batch does not stop the
                        ' batches after it.
                        eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
                        rsc.Add(eRsc.Text)
                    End Using
                End If
            Next
            Dim sCommand2 As New SmartCommand("Exec pfSyncAcClientSocketScriptDUpdateExists @AcClientSocketScriptDID#s, @LastExecuteLog#s")
            sCommand2.SetParameter("AcClientSocketScriptDID", docMRow("AcClientSocketScriptDID").ToString)
            sCommand2.SetParameter("LastExecuteLog", rsc.Text)
            sCommand2.ExecuteNonQueryCommand(eRscMaster)
        Next
        ' The closing log entry carries the accumulated error text only when something was
        ' recorded.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Client Socket Script Upload", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Client Socket Script Upload", SyncProcessBatchID), "", "")
        End If
    End Sub

End Class
