''' <summary>
''' Uploads unsent credit-card terminal log rows to the server one at a time, then flags each
''' uploaded row so it is not sent again. SynchronizeData first checks the installed POS and DynaMod
''' versions. It then reads every row still marked 'N', builds and runs one stored-procedure call
''' per row, and sets that row to 'Y' only if the call added no new error. All errors, from this run
''' and any passed in, collect in the shared eRscMaster list, which also decides the final log
''' entry.
''' </summary>
Public Class SyncPOSLogCreditCard
    Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Both versions are compared as strings, and both must meet their minimum; otherwise an
        ' error naming the current versions is added and the method returns before any Start or
        ' End log entry is written.
        If SmartUpdaterInfo.Instance.POSVersion >= "2022.2 Build 0002" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.2 Build 0000 Hotfix 0003" Then
            SmartFileLogger.Instance.WriteToLog("Start", $"{"POS Log Credit Card Upload"} ({SyncProcessBatchID})", "", "")
        Else
            eRscMaster.AddFmt("Required DynaMod 2022.2 Build 0000 Hotfix 0003 or above, and POS with version 2022.2 Build 0002 or above.{0}Current version:{0}DynaMod: {1}{0}POS: {2}", vbCrLf, SmartUpdaterInfo.Instance.DynaModVersionWithHotfix, SmartUpdaterInfo.Instance.POSVersion)
            Exit Sub
        End If

        Dim mstAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()

        Dim cmdHead As SmartSQLClientCommand
        Dim dtbHead As DataTable
        Dim drwHead As DataRow

        ' Ordering by RecordID uploads older entries first, so a run stopped midway leaves only
        ' later rows unsent.
        cmdHead = New SmartSQLClientCommand("SELECT * FROM SysLogCreditCardTerminal WHERE IsSync = 'N' ORDER BY RecordID ")
        dtbHead = cmdHead.ExecuteDataTable(eRscMaster)

        ' Tests the whole list rather than a change in it, so an error already in eRscMaster when
        ' the method is called also skips every row; with zero rows the maximum is 0 and the loop
        ' does nothing.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtbHead.Rows.Count)

            For Each drwHead In dtbHead.Rows
                ' Advanced before the row is sent, so after the last of n rows the position equals
                ' the maximum n.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                Application.DoEvents()

                Dim sbStringBuilder As New System.Text.StringBuilder

                Dim cmdSync As New SmartCommand("Exec pfSyncAcPOSSysLogCreditCardTerminalInsert @AcLocationID#s, @AcTerminalID#s, @RecordID#n, @IntegrationType#s, " _
                                                 & "@DocumentNo#s, @MessageData#s, @MessageDataType#s, @AcPersonalID#s, @TrxDate#t ")

                cmdSync.SetParameter("AcLocationID", mstAcLocationID)
                cmdSync.SetParameter("AcTerminalID", drwHead.Item("TerminalID").ToString())
                ' RecordID and TrxDate are converted with no DBNull check and outside the Try
                ' below, so a null in either ends the method with an exception rather than an
                ' entry in eRscMaster.
                cmdSync.SetParameter("RecordID", Convert.ToInt64(drwHead.Item("RecordID")))
                cmdSync.SetParameter("IntegrationType", drwHead.Item("IntegrationType").ToString())
                cmdSync.SetParameter("DocumentNo", drwHead.Item("DocumentNo").ToString())
                cmdSync.SetParameter("MessageData", drwHead.Item("MessageData").ToString())
                cmdSync.SetParameter("MessageDataType", drwHead.Item("MessageDataType").ToString())
                cmdSync.SetParameter("AcPersonalID", drwHead.Item("UserCode").ToString())
                cmdSync.SetParameter("TrxDate", Convert.ToDateTime(drwHead.Item("TrxDate")))
                sbStringBuilder.AppendLine(cmdSync.GenerateScript(False))

                Dim eReturn As New SmartAccErrMsgList
                Try
                    Dim cmdScript As New SmartCommand(sbStringBuilder.ToString())
                    Dim vErrCountBefore As Integer = eRscMaster.Count
                    cmdScript.ExecuteNonQueryCommand(eRscMaster)

                    ' A row is marked only when its own upload added no error to eRscMaster. If
                    ' marking fails, the row stays 'N' and is sent again on the next run.
                    If eRscMaster.Count = vErrCountBefore Then
                        Dim cmdCommand As New SqlClient.SqlCommand()
                        cmdCommand.CommandType = CommandType.Text
                        cmdCommand.CommandText = "UPDATE SysLogCreditCardTerminal SET IsSync = 'Y' WHERE RecordID = @RecordID"

                        Using cmdCommand
                            cmdCommand.Parameters.Add("@RecordID", SqlDbType.BigInt).Value = drwHead.Item("RecordID")
                            ' .Result waits for the update to finish, so rows are marked strictly
                            ' in order.
                            eReturn = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdCommand).Result

                            If eReturn.Count > 0 Then
                                eRscMaster.Add(eReturn.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' The full exception text is stored and the loop goes on to the next row.
                    eReturn.Add(ex.ToString)
                    eRscMaster.Add(eReturn.Text)
                End Try
            Next
        End If

        If eRscMaster.Count > 0 Then
            ' The text holds every error in the list, including any present before this method was
            ' called.
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"POS Log Credit Card Upload"} ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"{"POS Log Credit Card Upload"} ({SyncProcessBatchID})", "", "")
        End If
    End Sub


End Class
