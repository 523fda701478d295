' Uploads pending cash-count documents. Each header read locally through pfSyncAcCashCountHSelect
' is sent together with its detail lines as one script through SmartCommand. The document is
' flagged as synced through pfSyncAcCashCountUpdateSync only when that script added no error.
' Every header and detail row is tagged with the counter's upload location rather than a value
' from the source row. Errors are gathered in the caller's list, and each document is handled on
' its own, so one failure does not stop the rest. Progress advances one step per header.
Imports SmartAccLibrary
Imports SmartAccServerClass
Imports RemObjects.SDK
Public Class SyncCashCount
    Inherits SmartSync
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' eRscMaster is passed ByRef and shared with the caller; entries already in it are kept and
    ''' appear in the end log.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance.WriteToLog("Start Cash Count", String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start Cash Count"), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

        ' The location is read once and reused for every header and detail row in this run.
        Dim AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        Dim cmd As New SmartSQLClientCommand("Exec pfSyncAcCashCountHSelect")

        dtServerData = cmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each rowSource As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            ' A new builder for each document keeps each upload script to one header and its own
            ' detail lines.
            Dim sb As New System.Text.StringBuilder
            ' Source column names differ from the parameter names: CashierId feeds AcPersonalID,
            ' Terminal feeds AcTerminalID, and CountTotalCashAmount feeds CountCashAmount. Every
            ' value is passed as text and rendered into the script by GenerateScript.
            Dim cmdHeader As New SmartCommand("Exec pfSyncAcCashCountHInsert @AcLocationID#s, @DocumentNo#s, @AcPersonalID#s, @AcTerminalID#s, @DocumentDate#d, @DocumentTime#t, @StartDateTime#t, @EndDateTime#t, @CountCashAmount#n, @CountCardAmount#n, @CountOtherAmount#n, @CountTotalAmount#n, @ReceivedOpeningAmount#n, @ReceivedCashIn#n, @ReceivedCashOut#n, @ReceivedCashAmount#n, @ReceivedCardAmount#n, @ReceivedOtherAmount#n, @ReceivedTotalSalesAmount#n,@ReceivedCentBalance#n,@ReceivedBankChargeCard#n,@ReceivedBankChargeCash#n,@ReceivedNetTotalAmount#n,@ReceivedBalanceAmount#n,@IsCashCountVoid#s,@IsCashCountClosed#s,@CashCountType#s,@CashCountDefaultType#s, @ReceivedDepositCashAmount#n, @ReceivedDepositCardAmount#n, @ReceivedDepositOtherAmount#n, @ReceivedPreviousDepositAmount#n")
            With cmdHeader
                .SetParameter("AcLocationID", AcLocationID)
                .SetParameter("DocumentNo", rowSource("DocumentNo").ToString)
                .SetParameter("AcPersonalID", rowSource("CashierId").ToString)
                .SetParameter("AcTerminalID", rowSource("Terminal").ToString)
                .SetParameter("DocumentDate", rowSource("DocumentDate").ToString)
                .SetParameter("DocumentTime", rowSource("DocumentTime").ToString)
                .SetParameter("StartDateTime", rowSource("StartDateTime").ToString)
                .SetParameter("EndDateTime", rowSource("EndDateTime").ToString)
                .SetParameter("CountCashAmount", rowSource("CountTotalCashAmount").ToString)
                .SetParameter("CountCardAmount", rowSource("CountTotalCardAmount").ToString)
                .SetParameter("CountOtherAmount", rowSource("CountTotalOtherAmount").ToString)
                .SetParameter("CountTotalAmount", rowSource("CountTotalAmount").ToString)
                .SetParameter("ReceivedOpeningAmount", rowSource("ReceivedOpeningAmount").ToString)
                .SetParameter("ReceivedCashIn", rowSource("ReceivedCashInAmount").ToString)
                .SetParameter("ReceivedCashOut", rowSource("ReceivedCashOutAmount").ToString)
                .SetParameter("ReceivedCashAmount", rowSource("ReceivedCashAmount").ToString)
                .SetParameter("ReceivedCardAmount", rowSource("ReceivedCardAmount").ToString)
                .SetParameter("ReceivedOtherAmount", rowSource("ReceivedOtherAmount").ToString)
                .SetParameter("ReceivedTotalSalesAmount", rowSource("ReceivedTotalSalesAmount").ToString)
                .SetParameter("ReceivedCentBalance", rowSource("ReceivedCentBalanceAmount").ToString)
                .SetParameter("ReceivedBankChargeCash", rowSource("ReceivedBankChargeCashAmount").ToString)
                .SetParameter("ReceivedBankChargeCard", rowSource("ReceivedBankChargeCardAmount").ToString)
                .SetParameter("ReceivedNetTotalAmount", rowSource("ReceivedNetTotalAmount").ToString)
                .SetParameter("ReceivedBalanceAmount", rowSource("ReceivedBalanceAmount").ToString)
                .SetParameter("IsCashCountVoid", rowSource("IsCashCountVoid").ToString)
                .SetParameter("IsCashCountClosed", rowSource("IsCashCountClosed").ToString)
                .SetParameter("CashCountType", rowSource("CashCountType").ToString)
                .SetParameter("CashCountDefaultType", rowSource("CashCountDefaultType").ToString)
                .SetParameter("ReceivedDepositCashAmount", rowSource("ReceivedDepositCashAmount").ToString)
                .SetParameter("ReceivedDepositCardAmount", rowSource("ReceivedDepositCardAmount").ToString)
                .SetParameter("ReceivedDepositOtherAmount", rowSource("ReceivedDepositOtherAmount").ToString)
                .SetParameter("ReceivedPreviousDepositAmount", rowSource("ReceivedPreviousDepositAmount").ToString)
            End With
            sb.AppendLine(cmdHeader.GenerateScript(cmdHeader.SQL, False))

            ' Detail lines are fetched by document number and appended after the header, so the
            ' header insert always runs first in the script.
            Dim cmdSelectDetail As New SmartSQLClientCommand("Exec pfSyncAcCashCountDSelectByKey @DocumentNo#s")
            cmdSelectDetail.SetParameter("DocumentNo", rowSource("DocumentNo").ToString)
            Dim dtRec = cmdSelectDetail.ExecuteDataTable()
            For Each drDetail As DataRow In dtRec.Rows()
                Dim cmdDetail As New SmartCommand("Exec pfSyncAcCashCountDInsert @AcLocationID#s, @DocumentNo#s, @ItemNo#n, @Code#s, @Description#s, @Value#n, @Qty#n, @QtyValue#n")
                With cmdDetail
                    .SetParameter("AcLocationID", AcLocationID)
                    .SetParameter("DocumentNo", drDetail("DocumentNo").ToString)
                    .SetParameter("ItemNo", drDetail("ItemNo").ToString)
                    .SetParameter("Code", drDetail("Code").ToString)
                    .SetParameter("Description", drDetail("Description").ToString)
                    .SetParameter("Value", drDetail("Value").ToString)
                    .SetParameter("Qty", drDetail("Qty").ToString)
                    .SetParameter("QtyValue", drDetail("QtyValue").ToString)
                End With
                sb.AppendLine(cmdDetail.GenerateScript(cmdDetail.SQL, False))
            Next

            Dim eRscMasterDetail As New SmartAccErrMsgList
            ' An exception from sending the script or from the sync-flag update is recorded in
            ' both lists, and the loop continues with the next document.
            Try


                Dim cmd2 As New SmartCommand(sb.ToString())
                Dim errCountBefore As Integer = eRscMaster.Count
                ' The header and detail inserts go out in one call, and their errors are appended
                ' to eRscMaster.
                cmd2.ExecuteNonQueryCommand(eRscMaster)

                ' The sync flag is set only when this document's upload added no error to
                ' eRscMaster. Errors from earlier documents in this run do not block it.
                If eRscMaster.Count = errCountBefore Then
                    ' The procedure receives only the document number. .Result waits for it, so
                    ' the flag is set before the next document starts.
                    Dim psCom As New SqlClient.SqlCommand
                    psCom.CommandType = CommandType.StoredProcedure
                    psCom.CommandText = "pfSyncAcCashCountUpdateSync"
                    Using psCom
                        With psCom
                            .Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = rowSource("DocumentNo")
                            eRscMasterDetail = SmartSQLClient.Instance.ExecuteNonQueryAsync(psCom).Result
                            If eRscMasterDetail.Count > 0 Then
                                eRscMaster.Add(eRscMasterDetail.Text)
                            End If
                        End With
                    End Using
                End If
            Catch ex As Exception
                eRscMasterDetail.Add(ex.ToString)
                eRscMaster.Add(eRscMasterDetail.Text)
            End Try
        Next

        ' When errors were recorded, the end entries include their accumulated text.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End Cash Count {0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Cash Count {0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance.WriteToLog(String.Format("End"), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Cash Count {0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub


End Class
