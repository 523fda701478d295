' Uploads credit card terminal log rows still flagged IsSync = 'N' and flags each one 'Y' after
' its own upload succeeds, gated on minimum POS and DynaMod versions. Rows are read from
' SysLogCreditCardTerminal in RecordID order. Each row goes in its own call to
' pfSyncAcPOSSysLogCreditCardTerminalInsert, tagged with the counter code from
' GetPOSCounterUpload. A failure on one row is recorded in eRscMaster and the loop moves on, so
' later rows are still tried and failed rows stay 'N' for the next run.
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Store
Imports RemObjects.DataAbstract.Linq
Imports System.Data.SqlClient

Public Class SyncPOSLogCreditCard
    Inherits SmartSync

    ''' <summary>
    ''' Stores the flag only; which rows are sent depends solely on IsSync.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance().POSVersion >= "2022.2 Build 0002" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2022.2 Build 0000 Hotfix 0003" Then
            SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS Log Credit Card Upload", SyncProcessBatchID), "", "")

            ' Read once and sent as AcLocationID on every row of this run.
            Dim StoreCode As String = SmartSQLClient.Instance().GetPOSCounterUpload()

            Dim qLogCr As New SmartSQLClientCommand("SELECT * FROM SysLogCreditCardTerminal WHERE IsSync = 'N' ORDER BY RecordID ")
            Dim RcdLogCreditCard As DataTable = qLogCr.ExecuteDataTable(eRscMaster)

            ' A failed read skips the loop, but the End log entry is still written with the error.
            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, RcdLogCreditCard.Rows.Count)
                For Each RCD As DataRow In RcdLogCreditCard.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Built fresh for each row, so each upload is a separate command and a bad row
                    ' does not undo rows already sent.
                    Dim TSQL As New System.Text.StringBuilder
                    Dim ProcCmd As New SmartCommand("Exec pfSyncAcPOSSysLogCreditCardTerminalInsert @AcLocationID#s, @AcTerminalID#s, @RecordID#n, @IntegrationType#s, @DocumentNo#s, @MessageData#s, @MessageDataType#s, @AcPersonalID#s, @TrxDate#t ")
                    ProcCmd.SetParameter("AcLocationID", StoreCode)
                    ' The local TerminalID and UserCode columns are sent under the AcTerminalID
                    ' and AcPersonalID parameter names.
                    ProcCmd.SetParameter("AcTerminalID", RCD("TerminalID").ToString)
                    ' Converted to Int64, matching the BigInt binding used when the row is marked.
                    ProcCmd.SetParameter("RecordID", Convert.ToInt64(RCD("RecordID")))
                    ProcCmd.SetParameter("IntegrationType", RCD("IntegrationType").ToString)
                    ProcCmd.SetParameter("DocumentNo", RCD("DocumentNo").ToString)
                    ProcCmd.SetParameter("MessageData", RCD("MessageData").ToString)
                    ProcCmd.SetParameter("MessageDataType", RCD("MessageDataType").ToString)
                    ProcCmd.SetParameter("AcPersonalID", RCD("UserCode").ToString)
                    ProcCmd.SetParameter("TrxDate", Convert.ToDateTime(RCD("TrxDate")))
                    TSQL.AppendLine(ProcCmd.GenerateScript(False))

                    Dim ermSub As New SmartAccErrMsgList
                    Try
                        Dim qCmd As New SmartCommand(TSQL.ToString())
                        Dim vErrCountBefore As Integer = eRscMaster.Count
                        qCmd.ExecuteNonQueryCommand(eRscMaster)
                        ' Marking only after a successful upload means a failed mark leaves the
                        ' row at 'N', and it is sent again on the next run. A row is marked only
                        ' when its own upload added no error to the list.
                        If eRscMaster.Count = vErrCountBefore Then
                            Using CmdUdate As New SqlCommand With {.CommandType = CommandType.Text, .CommandText = "UPDATE SysLogCreditCardTerminal SET IsSync = 'Y' WHERE RecordID = @RecordID"}
                                With CmdUdate
                                    .Parameters.Add("@RecordID", SqlDbType.BigInt).Value = RCD("RecordID")
                                    ' .Result blocks until the update finishes, so the next row
                                    ' starts only after this one is marked.
                                    ermSub = SmartSQLClient.Instance().ExecuteNonQueryAsync(CmdUdate).Result
                                    If ermSub.Count > 0 Then
                                        eRscMaster.Add(ermSub.Text)
                                    End If
                                End With
                            End Using
                        End If

                    Catch ex As Exception
                        ' Exceptions from building, uploading or marking a row are recorded with
                        ' their full text, and the loop continues with the next row.
                        ermSub.Add(ex.ToString)
                        eRscMaster.Add(ermSub.Text)
                    End Try
                Next
            End If

            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS Log Credit Card Upload", SyncProcessBatchID), "", "")
            Else
                SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS Log Credit Card Upload", SyncProcessBatchID), "", "")
            End If
        Else
            ' Unlike the e-receipt sync, a failed version gate is reported as an error that lists
            ' the required and current versions on separate lines.
            eRscMaster.AddFmt("Required DynaMod 2022.2 Build 0000 Hotfix 0003 or above, and POS with version 2022.2 Build 0002 or above.{0}Current version:{0}DynaMod: {1}{0}POS: {2}", vbCrLf, SmartUpdaterInfo.Instance().DynaModVersionWithHotfix, SmartUpdaterInfo.Instance().POSVersion)
        End If
    End Sub

End Class
