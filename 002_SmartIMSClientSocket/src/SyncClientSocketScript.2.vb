' Runs the SQL scripts assigned to this client socket and records the outcome of each one. The
' script rows are read through SmartCommand. Each row's SQLScript text is cut into batches at GO
' lines, and the batches run in order through SmartSQLClient while their messages are gathered
' into one log. That log is written back with pfSyncAcClientSocketScriptDUpdateExists before the
' next row starts, and the progress bar advances one step per row.
Imports System.Data.SqlClient
Imports SmartAccLibrary.CommonLib
Imports DevExpress.XtraEditors
Imports System.Text.RegularExpressions

Public Class SyncClientSocketScript
    Inherits SmartSync

    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        Dim oCmd As SmartCommand

        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Client Socket Script Download", SyncProcessBatchID))

        oCmd = New SmartCommand("Exec pfSyncAcClientSocketScriptMSelect @AcClientSocketID#s")
        oCmd.SetParameter("AcClientSocketID", AcClientSocketID)
        dtServerData = oCmd.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each drMaster As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()

            ' A line holding only GO (with an optional count) ends a batch. SqlCommand cannot run
            ' GO, so the text is cut there and each batch is sent on its own.
            Dim oRegExSQLBreaker As New Regex("^[ \t]*GO(?:[ \t]+[0-9]+)?[ \t]*\r?$", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            ' Split drops the GO lines and keeps the text between them, so "A\r\nGO\r\nB" gives
            ' two batches. Blank pieces, such as the one after a trailing GO, are skipped below.
            Dim arrSqlScript As String() = oRegExSQLBreaker.Split(drMaster("SQLScript").ToString())

            Dim eRsc As New SmartAccErrMsgList

            For Each script As String In arrSqlScript
                If script.Trim <> String.Empty Then
                    Using cmdUpdate As New SqlCommand
                        With cmdUpdate
                            .CommandType = CommandType.Text
                            .CommandTimeout = 300
                            .CommandText = script
                        End With

                        Dim eRsc1 As New SmartAccErrMsgList
                        ' Result blocks until the batch finishes, so batches run one after another
                        ' in script order. No batch result is checked before the next batch is
                        ' sent.
                        eRsc1 = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdUpdate).Result
                        eRsc.Add(eRsc1.Text)
                    End Using
                End If
            Next

            'Update Execute Log and IsSync
            oCmd = New SmartCommand("Exec pfSyncAcClientSocketScriptDUpdateExists @AcClientSocketScriptDID#s, @LastExecuteLog#s")
            oCmd.SetParameter("AcClientSocketScriptDID", drMaster("AcClientSocketScriptDID").ToString)
            oCmd.SetParameter("LastExecuteLog", eRsc.Text)
            oCmd.ExecuteNonQueryCommand(eRscMaster)
        Next

        ' eRscMaster holds only errors from reading the rows and writing their logs. Batch
        ' messages went into each row's LastExecuteLog instead.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Client Socket Script Upload", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Client Socket Script Upload", SyncProcessBatchID))
        End If
    End Sub

End Class
