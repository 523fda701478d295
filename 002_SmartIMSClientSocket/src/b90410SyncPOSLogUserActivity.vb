' Uploads user-activity log rows that are not yet synced from the local POS database to the
' server, one row at a time. The form class sets its sync ID when it is built. StartProcess then
' gives a SyncPOSLogUserActivity worker the form's batch ID, sync ID, progress bar and error list.
' The worker checks the installed versions and reads every SysLogUserActivity row with IsSync =
' 'N' in RecordID order. It sends each row through the server insert procedure and marks the local
' row synced only when that send added no error. All errors collect in the shared list, which is
' written to the file log at the end.
Imports System.Text

Public Class cli90410SyncPOSLogUserActivity
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyBase.AcClientSocketSyncID = SmartSyncControl.AcClientSocketSyncIDEnum.POSLogUserActivity.ToString
    End Sub

    Protected Overrides Sub StartProcess()
        Call DoSyncJob()
    End Sub

    Private Sub DoSyncJob()
        Dim oSync As New SyncPOSLogUserActivity(ProcessIsDownloadAll)
        oSync.SyncProcessBatchID = Me.SyncProcessBatchID
        oSync.AcClientSocketSyncID = Me.AcClientSocketSyncID
        ' ProcessLog is passed ByRef, so errors from the worker stay in the form's own list.
        oSync.SynchronizeData(pbarMaster, ProcessLog)
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Call DoUploadNow()
    End Sub
End Class

Public Class SyncPOSLogUserActivity : Inherits SmartSync
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Versions are compared as strings with >=, so ordering follows text comparison. If either
        ' check fails, one message lists both current versions and nothing is uploaded.
        If Not (SmartUpdaterInfo.Instance().POSVersion >= "2023.2 Build 0009" And SmartUpdaterInfo.Instance().DynaModVersion >= "2023.1 Build 0014") Then
            eRscMaster.AddFmt("Required DynaMod 2023.1 Build 0014 or above, and POS with version 2023.2 Build 0009 or above.{0}Current version:{0}DynaMod: {1}{0}POS: {2}", vbCrLf, SmartUpdaterInfo.Instance.DynaModVersion, SmartUpdaterInfo.Instance.POSVersion)
            Exit Sub
        End If

        SmartFileLogger.Instance().WriteToLog("Start", $"POS Log User Activity Upload ({SyncProcessBatchID})", "", "")

        ' This is looked up once and sent as AcLocationID with every row.
        Dim strAcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload()

        Dim qry As String = "SELECT * FROM SysLogUserActivity WHERE IsSync = 'N' ORDER BY RecordID "
        Dim scQ As New SmartSQLClientCommand(qry)
        Dim dtUserActivity As DataTable = scQ.ExecuteDataTable(eRscMaster)

        ' Rows are uploaded only if the list is empty here, which also counts errors already in it
        ' when it was passed in.
        If eRscMaster.Count = 0 Then
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum equals the row count, so the bar ends full after the last row. With zero
            ' rows the loop does not run.
            Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtUserActivity.Rows.Count)
            For Each drUserActivity As DataRow In dtUserActivity.Rows
                Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' This keeps the UI responsive while rows are sent on this thread.
                Application.DoEvents()

                Dim sqlBuilder = New StringBuilder()
                Dim sqlCmdHD As New SmartCommand("Exec pfSyncAcPOSSysLogUserActivityInsert @AcLocationID#s, @AcTerminalID#s, @RecordID#n, @TrxDate#t, @TrxType#s, @UserCode#s, @TableName#s, @Description#s, @Trancode#n")
                sqlCmdHD.SetParameter("AcLocationID", strAcLocationID)
                sqlCmdHD.SetParameter("AcTerminalID", drUserActivity("Terminal").ToString)
                sqlCmdHD.SetParameter("RecordID", Convert.ToInt64(drUserActivity("RecordID")))
                sqlCmdHD.SetParameter("TrxDate", Convert.ToDateTime(drUserActivity("TrxDate")))
                sqlCmdHD.SetParameter("TrxType", drUserActivity("TrxType").ToString)
                sqlCmdHD.SetParameter("UserCode", drUserActivity("UserCode").ToString)
                sqlCmdHD.SetParameter("TableName", drUserActivity("TableName").ToString)
                sqlCmdHD.SetParameter("Description", drUserActivity("Description").ToString)
                sqlCmdHD.SetParameter("Trancode", Convert.ToInt64(drUserActivity("Trancode")))
                ' GenerateScript(False) turns the parameterized call into script text, which is
                ' then run as its own command.
                sqlBuilder.AppendLine(sqlCmdHD.GenerateScript(False))

                Dim resultInner = New SmartAccErrMsgList
                Try
                    Dim scUpdInner As New SmartCommand(sqlBuilder.ToString)
                    ' Success is judged by the error count staying the same, since failures are
                    ' recorded in eRscMaster.
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    scUpdInner.ExecuteNonQueryCommand(eRscMaster)

                    ' update processing date
                    If (eRscMaster.Count = vErrCountBefore) Then
                        ' Only a row whose server insert added no error is marked 'Y'. Otherwise
                        ' it stays 'N' and is read again on the next run.
                        Using sqlCmdLocal As New Data.SqlClient.SqlCommand With {
                                .CommandType = Data.CommandType.Text,
                                .CommandText = "UPDATE SysLogUserActivity SET IsSync = 'Y' WHERE RecordID = @RecordID"}

                            sqlCmdLocal.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = drUserActivity("RecordID")

                            ' .Result blocks until the local update finishes before the next row
                            ' starts.
                            resultInner = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmdLocal).Result

                            If resultInner.Count > 0 Then
                                eRscMaster.Add(resultInner.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' An exception for one row is recorded, and the loop goes on to the next row.
                    resultInner.Add(ex.ToString)
                    eRscMaster.Add(resultInner.Text)
                End Try
            Next
        End If
        ' Any error from the query or from any row is added to the End log entry.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"POS Log User Activity Upload ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", $"POS Log User Activity Upload ({SyncProcessBatchID})", "", "")
        End If
    End Sub
End Class
