' Uploads cash count documents from the SmartSQLClient database to the SmartCommand database. Each
' header row from pfSyncAcCashCountHSelect and its detail rows are turned into one script of
' pfSyncAcCashCountHInsert and pfSyncAcCashCountDInsert calls, sent as one batch. Only when that
' script reports no error is the document passed to pfSyncAcCashCountUpdateSync on the
' SmartSQLClient side. Checks on the versions in SmartUpdaterInfo decide whether the
' original-amount parameters are added to both procedure calls. Errors of every document are
' gathered in the shared eRscMaster list, which shapes the closing log entry.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports System.Text
Imports System.Data.SqlClient
Imports RemObjects.DataAbstract

Public Class SyncCashCount
    Inherits SmartSync
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Only the progress bar is updated, one step per document header, and eRscMaster is only
    ''' appended to, never cleared.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start Cash Count", String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start Cash Count"), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

        ' The location ID is read once and stamped on every header and detail insert of this run.
        Dim locationID As String = SmartSQLClient.Instance.GetPOSCounterUpload

        'Cash Count
        Dim sqlClientCmd As New SmartSQLClientCommand("Exec pfSyncAcCashCountHSelect")

        ' The inherited dtServerData field holds the headers; with no rows the loop is skipped and
        ' only the closing log is written.
        dtServerData = sqlClientCmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' A new builder per document keeps each script to one header and its own details, so
            ' one document's failure does not affect another's.
            Dim strB As New StringBuilder
            Dim sqlCmdInsert As SmartCommand

            ' Both version checks must pass to use the longer parameter list, and the values are
            ' compared as strings, character by character. The same test is repeated for the
            ' header parameters, the detail SQL and the detail parameters, and all four must agree
            ' so the placeholders in the SQL text match the parameters set.
            If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0006" AndAlso
               SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then

                sqlCmdInsert = New SmartCommand("Exec pfSyncAcCashCountHInsert @AcLocationID#s, @DocumentNo#s, @AcPersonalID#s, @AcTerminalID#s, @DocumentDate#d, @DocumentTime#t, @StartDateTime#t, @EndDateTime#t, @CountCashAmount#n, @CountCardAmount#n, @CountOtherAmount#n, @CountTotalAmount#n, @ReceivedOpeningAmount#n, @ReceivedCashIn#n, @ReceivedCashOut#n, @ReceivedCashAmount#n, @ReceivedCardAmount#n, @ReceivedOtherAmount#n, @ReceivedTotalSalesAmount#n,@ReceivedCentBalance#n,@ReceivedBankChargeCard#n,@ReceivedBankChargeCash#n,@ReceivedNetTotalAmount#n,@ReceivedBalanceAmount#n,@IsCashCountVoid#s,@IsCashCountClosed#s,@CashCountType#s,@CashCountDefaultType#s, @ReceivedDepositCashAmount#n, @ReceivedDepositCardAmount#n, @ReceivedDepositOtherAmount#n, @ReceivedPreviousDepositAmount#n, @OriginalCountCashAmount#n, @OriginalCountCardAmount#n, @OriginalCountOtherAmount#n, @OriginalCountTotalAmount#n")
            Else
                sqlCmdInsert = New SmartCommand("Exec pfSyncAcCashCountHInsert @AcLocationID#s, @DocumentNo#s, @AcPersonalID#s, @AcTerminalID#s, @DocumentDate#d, @DocumentTime#t, @StartDateTime#t, @EndDateTime#t, @CountCashAmount#n, @CountCardAmount#n, @CountOtherAmount#n, @CountTotalAmount#n, @ReceivedOpeningAmount#n, @ReceivedCashIn#n, @ReceivedCashOut#n, @ReceivedCashAmount#n, @ReceivedCardAmount#n, @ReceivedOtherAmount#n, @ReceivedTotalSalesAmount#n,@ReceivedCentBalance#n,@ReceivedBankChargeCard#n,@ReceivedBankChargeCash#n,@ReceivedNetTotalAmount#n,@ReceivedBalanceAmount#n,@IsCashCountVoid#s,@IsCashCountClosed#s,@CashCountType#s,@CashCountDefaultType#s, @ReceivedDepositCashAmount#n, @ReceivedDepositCardAmount#n, @ReceivedDepositOtherAmount#n, @ReceivedPreviousDepositAmount#n")
            End If

            With sqlCmdInsert
                ' Parameters are set by name, so their order need not follow the SQL text
                ' (BankChargeCash is set before BankChargeCard here). Source columns are renamed,
                ' for example CashierId to AcPersonalID and CountTotalCashAmount to
                ' CountCashAmount.
                .SetParameter("AcLocationID", locationID)
                ' Every value is passed through ToString, so a DBNull column arrives as an empty
                ' string rather than a null.
                .SetParameter("DocumentNo", dr("DocumentNo").ToString)
                .SetParameter("AcPersonalID", dr("CashierId").ToString)
                .SetParameter("AcTerminalID", dr("Terminal").ToString)
                .SetParameter("DocumentDate", dr("DocumentDate").ToString)
                .SetParameter("DocumentTime", dr("DocumentTime").ToString)
                .SetParameter("StartDateTime", dr("StartDateTime").ToString)
                .SetParameter("EndDateTime", dr("EndDateTime").ToString)
                .SetParameter("CountCashAmount", dr("CountTotalCashAmount").ToString)
                .SetParameter("CountCardAmount", dr("CountTotalCardAmount").ToString)
                .SetParameter("CountOtherAmount", dr("CountTotalOtherAmount").ToString)
                .SetParameter("CountTotalAmount", dr("CountTotalAmount").ToString)
                .SetParameter("ReceivedOpeningAmount", dr("ReceivedOpeningAmount").ToString)
                .SetParameter("ReceivedCashIn", dr("ReceivedCashInAmount").ToString)
                .SetParameter("ReceivedCashOut", dr("ReceivedCashOutAmount").ToString)
                .SetParameter("ReceivedCashAmount", dr("ReceivedCashAmount").ToString)
                .SetParameter("ReceivedCardAmount", dr("ReceivedCardAmount").ToString)
                .SetParameter("ReceivedOtherAmount", dr("ReceivedOtherAmount").ToString)
                .SetParameter("ReceivedTotalSalesAmount", dr("ReceivedTotalSalesAmount").ToString)
                .SetParameter("ReceivedCentBalance", dr("ReceivedCentBalanceAmount").ToString)
                .SetParameter("ReceivedBankChargeCash", dr("ReceivedBankChargeCashAmount").ToString)
                .SetParameter("ReceivedBankChargeCard", dr("ReceivedBankChargeCardAmount").ToString)
                .SetParameter("ReceivedNetTotalAmount", dr("ReceivedNetTotalAmount").ToString)
                .SetParameter("ReceivedBalanceAmount", dr("ReceivedBalanceAmount").ToString)
                .SetParameter("IsCashCountVoid", dr("IsCashCountVoid").ToString)
                .SetParameter("IsCashCountClosed", dr("IsCashCountClosed").ToString)
                .SetParameter("CashCountType", dr("CashCountType").ToString)
                .SetParameter("CashCountDefaultType", dr("CashCountDefaultType").ToString)
                .SetParameter("ReceivedDepositCashAmount", dr("ReceivedDepositCashAmount").ToString)
                .SetParameter("ReceivedDepositCardAmount", dr("ReceivedDepositCardAmount").ToString)
                .SetParameter("ReceivedDepositOtherAmount", dr("ReceivedDepositOtherAmount").ToString)
                .SetParameter("ReceivedPreviousDepositAmount", dr("ReceivedPreviousDepositAmount").ToString)

                If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0006" AndAlso
                   SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                    ' The Original amounts are filled from the same counted columns, so at upload
                    ' the original and current counts are equal.
                    .SetParameter("OriginalCountCashAmount", dr("CountTotalCashAmount").ToString)
                    .SetParameter("OriginalCountCardAmount", dr("CountTotalCardAmount").ToString)
                    .SetParameter("OriginalCountOtherAmount", dr("CountTotalOtherAmount").ToString)
                    .SetParameter("OriginalCountTotalAmount", dr("CountTotalAmount").ToString)
                End If

                ' The header call comes first in the script, before any detail line.
                strB.AppendLine(sqlCmdInsert.GenerateScript(sqlCmdInsert.SQL))

                ' Details are fetched per document by number from the SmartSQLClient database; no
                ' error list is passed to this read.
                Dim sqlCmd As New SmartSQLClientCommand("Exec pfSyncAcCashCountDSelectByKey @DocumentNo#s")
                sqlCmd.SetParameter("DocumentNo", dr("DocumentNo").ToString)
                Dim dtD As DataTable = sqlCmd.ExecuteDataTable

                ' Each detail row adds one insert line; a document with no details uploads its
                ' header alone.
                For Each drD As DataRow In dtD.Rows
                    Dim sqlCmdInsertD As SmartCommand

                    If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0006" AndAlso
                       SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                        sqlCmdInsertD = New SmartCommand("Exec pfSyncAcCashCountDInsert @AcLocationID#s, @DocumentNo#s, @ItemNo#n, @Code#s, @Description#s, @Value#n, @Qty#n, @QtyValue#n, @OriginalQty#n, @OriginalQtyValue#n")
                    Else
                        sqlCmdInsertD = New SmartCommand("Exec pfSyncAcCashCountDInsert @AcLocationID#s, @DocumentNo#s, @ItemNo#n, @Code#s, @Description#s, @Value#n, @Qty#n, @QtyValue#n")
                    End If

                    With sqlCmdInsertD
                        .SetParameter("AcLocationID", locationID)
                        .SetParameter("DocumentNo", drD("DocumentNo").ToString)
                        .SetParameter("ItemNo", drD("ItemNo").ToString)
                        .SetParameter("Code", drD("Code").ToString)
                        .SetParameter("Description", drD("Description").ToString)
                        .SetParameter("Value", drD("Value").ToString)
                        .SetParameter("Qty", drD("Qty").ToString)
                        .SetParameter("QtyValue", drD("QtyValue").ToString)

                        If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0006" AndAlso
                           SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000" Then
                            ' OriginalQty and OriginalQtyValue copy Qty and QtyValue, matching the
                            ' header's original amounts.
                            .SetParameter("OriginalQty", drD("Qty").ToString)
                            .SetParameter("OriginalQtyValue", drD("QtyValue").ToString)
                        End If
                    End With

                    strB.AppendLine(sqlCmdInsertD.GenerateScript(sqlCmdInsertD.SQL))
                Next

                Dim eRscDetail As New SmartAccErrMsgList

                Try
                    ' Header and details go to the SmartCommand database as one batch in a single
                    ' call.
                    Dim sqlCmdScript As New SmartCommand(strB.ToString)
                    sqlCmdScript.ExecuteNonQueryCommand(eRscDetail)
                    ' eRscDetail holds the errors of this document's script only. They are added to
                    ' eRscMaster, and the document is marked as sent only when it has none.
                    If eRscDetail.Count > 0 Then
                        eRscMaster.Add(eRscDetail.Text)
                    Else

                        ' Result blocks until pfSyncAcCashCountUpdateSync finishes; if it fails,
                        ' its error is recorded though the document's inserts have already run.
                        Dim sqlCmdU As New SqlCommand
                        sqlCmdU.CommandType = Data.CommandType.StoredProcedure
                        sqlCmdU.CommandText = "pfSyncAcCashCountUpdateSync"
                        Using sqlCmdU
                            sqlCmdU.Parameters.Add("@DocumentNo", Data.SqlDbType.NVarChar).Value = dr("DocumentNo")
                            eRscDetail = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmdU).Result
                            If eRscDetail.Count > 0 Then
                                eRscMaster.Add(eRscDetail.Text)
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    ' Any exception in this document's upload or marking is caught here and
                    ' recorded with its full text, and the loop continues with the next header.
                    eRscDetail.Add(ex.ToString)
                    eRscMaster.Add(eRscDetail.Text)
                End Try
            End With

        Next

        ' Errors gathered from any document, and any already present when the method began, go
        ' into both closing log entries.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End Cash Count {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Cash Count {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            ' The file log writes a bare End, while the database log uses the same format as the
            ' error branch, whose error text is empty here.
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Cash Count {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash Count Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub


End Class
