' Downloads the SQL scripts assigned to this client socket, runs each one batch by batch, and
' reports each script's outcome back through pfSyncAcClientSocketScriptDUpdateExists.
' SynchronizeData loads the script rows into the inherited dtServerData and moves the progress bar
' one step per script. It splits each script on GO lines and sends the pieces through
' SmartSQLClient. Batch messages are gathered per script into its execute log. Errors from the
' fetch and from the report go into eRscMaster, and that list decides which final log entry is
' written.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports RemObjects.DataAbstract.Server
Imports System.Text
Public Class SyncClientSocketScript : Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        MyBase.new()
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Overloads Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList)
        Dim oSyncFileCmd As SmartCommand
        Dim oAddUpdateSPCmd As SmartCommand
        Dim row As DataRow

        SmartFileLogger.Instance.WriteToLog("Start", $"Client Socket Script Download ({SyncProcessBatchID})")

        oSyncFileCmd = New SmartCommand("Exec pfSyncAcClientSocketScriptMSelect @AcClientSocketID#s")
        oSyncFileCmd.SetParameter("AcClientSocketID", AcClientSocketID)
        dtServerData = oSyncFileCmd.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        ' Each script runs in full before its outcome is reported. Errors returned by a batch are
        ' only collected, so later batches and later scripts still run.
        For Each row In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Splits the script wherever a line holds only "GO" (with an optional count), in any
            ' case. SqlCommand cannot run the GO batch separator, so each batch is sent as its own command.
            Dim re As New System.Text.RegularExpressions.Regex("^[ \t]*GO(?:[ \t]+[0-9]+)?[ \t]*\r?$", _
                        System.Text.RegularExpressions.RegexOptions.Multiline Or _
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' For example, "CREATE TABLE T (A INT)", a "GO" line, "INSERT T VALUES (1)" and a "GO
            ' 2" line give the two statements plus a trailing piece. The count after GO is
            ' dropped, so each batch runs once.
            Dim arrScript() As String = re.Split(row("SQLScript").ToString)

            Dim ErrString As SmartAccLibrary.SmartAccErrMsgList = New SmartAccLibrary.SmartAccErrMsgList

            For Each commandtext As String In arrScript
                ' Blank or whitespace-only pieces, such as the text after the last GO, are
                ' skipped.
                If commandtext.Trim <> String.Empty Then
                    Using cm As New SqlClient.SqlCommand
                        cm.CommandType = CommandType.Text
                        ' Each batch may run for up to 300 seconds.
                        cm.CommandTimeout = 300
                        cm.CommandText = commandtext

                        Dim erLoc As SmartAccLibrary.SmartAccErrMsgList = New SmartAccLibrary.SmartAccErrMsgList

                        erLoc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cm).Result

                        ErrString.Add(erLoc.Text)
                    End Using
                End If
            Next

            ' The collected batch messages become this script's LastExecuteLog. Errors from this
            ' report, unlike batch errors, are added to eRscMaster.
            oAddUpdateSPCmd = New SmartCommand("Exec pfSyncAcClientSocketScriptDUpdateExists @AcClientSocketScriptDID#s, @LastExecuteLog#s")
            oAddUpdateSPCmd.SetParameter("AcClientSocketScriptDID", row("AcClientSocketScriptDID").ToString)
            oAddUpdateSPCmd.SetParameter("LastExecuteLog", ErrString.Text)
            oAddUpdateSPCmd.ExecuteNonQueryCommand(eRscMaster)

        Next

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"Client Socket Script Upload ({SyncProcessBatchID})")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Client Socket Script Upload ({SyncProcessBatchID})")
        End If
    End Sub

End Class
