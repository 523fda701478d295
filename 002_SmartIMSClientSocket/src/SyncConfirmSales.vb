' Uploads confirmed sales totals for each terminal day with a pending resync request, and can
' re-send that day's cash sales. SynchronizeData reads the pending requests, then loads each one's
' sales documents and totals the taxable amount from their detail lines. For every document it
' builds pfSyncAcPOSSalesDocumentInsert calls for the sale (ItemNo 1) and, for GST deposits, for
' the deposit (ItemNo 2), and runs them in one transaction. Requests flagged for reupload reset
' IsSync on that day's AcCSM documents and run SyncCashSales, after which the request is cleared.
' Any exception ends the whole run, is added to eRscMaster and fills the progress bar.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports RemObjects.DataAbstract.Server
Imports System.Text
Public Class SyncConfirmSales : Inherits SmartSync
    Private FAccountStock As DataTable
    Private FAccountPayment As DataTable
    

    Public Sub New(ByVal DownloadAll As Boolean)
        MyBase.new()
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' lblProgressStatus is used only when it is handed on to SyncCashSales during a reupload.
    ''' </summary>
    Public Overloads Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccLibrary.SmartAccErrMsgList)
        Try
            SmartFileLogger.Instance.WriteToLog("Start", $"Confirm Sales Upload ({SyncProcessBatchID})")

            Dim sCounterID As String
            Dim sCompanyID As String
            Dim sTerminalID As String
            Dim sTypeDeposit As String
            Dim sIsDepositVoid As String
            Dim sIsDocumentStatus As String
            Dim dTotalAmountNet As Decimal
            Dim dAmountCentBalance As Decimal
            Dim dAmountServiceCharge As Decimal
            Dim dAmountServiceChargeGSTAmount As Decimal
            Dim dAmountGST As Decimal
            Dim dtCS As DataTable
            Dim dTotalAmountTaxable As Decimal

            ' Company and location come from SmartSQLClient and the terminal from the embedded DB.
            ' They select the pending requests and fill AcCompanyID and AcLocationID on every
            ' record built below, while each record's AcTerminalID comes from its own sales row.
            sCounterID = SmartSQLClient.Instance.GetPOSCounterUpload
            sCompanyID = SmartSQLClient.Instance.GetPOSCounterCompanyUpload
            sTerminalID = SmartClientEmbeddedDB.Instance.TerminalID
            ' These starting values are overwritten for each sales row before they are used.
            sTypeDeposit = "N"
            sIsDepositVoid = "N"
            sIsDocumentStatus = "C"

            Dim oGetSalesRequestSQLCmd As New SmartCommand("Exec pfSyncAcPOSSalesRequestResyncSelect @AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s")
            oGetSalesRequestSQLCmd.SetParameter("AcCompanyID", sCompanyID)
            oGetSalesRequestSQLCmd.SetParameter("AcLocationID", sCounterID)
            oGetSalesRequestSQLCmd.SetParameter("AcTerminalID", sTerminalID)
            Dim dtListSalesResyncheck As DataTable = oGetSalesRequestSQLCmd.ExecuteDataTable(eRscMaster)

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar counts requests, so it moves one step per request whatever number of
            ' documents each request holds.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtListSalesResyncheck.Rows.Count)

            For Each ListSalesResync As DataRow In dtListSalesResyncheck.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' Loads the sales documents for the request's terminal and document date. Every
                ' request reuses the inherited dtServerData.
                Dim oGetSalesSQLCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSSalesRequestResyncAcCSMSelect @AcTerminalID#s, @DocumentDate#d")
                oGetSalesSQLCmd.SetParameter("AcTerminalID", ListSalesResync("AcTerminalID").ToString)
                oGetSalesSQLCmd.SetParameter("DocumentDate", ListSalesResync("DocumentDate").ToString)
                dtServerData = oGetSalesSQLCmd.ExecuteDataTable(eRscMaster)

                SmartFileLogger.Instance.WriteToLog($"Start ({dtServerData.Rows.Count.ToString} records)", "Confirm Sales Upload")

                For Each row As DataRow In dtServerData.Rows

                    ' Each flag is reduced to two values, and any other content counts as the
                    ' second one. For example, a DocumentStatus of "V" becomes "O", so no ItemNo 1
                    ' record is built for that document.
                    If row("IsDepositTransaction").ToString = "Y" Then
                        sTypeDeposit = "Y"
                    Else
                        sTypeDeposit = "N"
                    End If

                    If row("DocumentStatus").ToString = "C" Then
                        sIsDocumentStatus = "C"
                    Else
                        sIsDocumentStatus = "O"
                    End If

                    If row("IsDepositVoid").ToString = "Y" Then
                        sIsDepositVoid = "Y"
                    Else
                        sIsDepositVoid = "N"
                    End If


                    dTotalAmountNet = Convert.ToDecimal(row("AmountNet"))

                    dAmountCentBalance = Convert.ToDecimal(row("AmountCentBalance"))

                    ' IIf evaluates both branches, so AmountServiceChargeWithoutGSTAmount must
                    ' convert to Decimal on every row, even when GST is off. When GST is off, the
                    ' service charge counts as 0.
                    dAmountServiceCharge = IIf(row("IsEnableGST").ToString = "Y", Convert.ToDecimal(row("AmountServiceChargeWithoutGSTAmount")), 0)

                    ' Unlike the service charge, the GST amounts are taken as stored, whatever
                    ' IsEnableGST holds.
                    dAmountServiceChargeGSTAmount = Convert.ToDecimal(row("AmountServiceChargeGSTAmount"))

                    dAmountGST = Convert.ToDecimal(row("AmountGST"))

                    Dim oCSDCmd As New SmartSQLClientCommand("Exec pfSyncAcCSDSelectByKey @DocumentNo#s")
                    oCSDCmd.SetParameter("DocumentNo", row("DocumentNo").ToString)
                    dtCS = oCSDCmd.ExecuteDataTable

                    dTotalAmountTaxable = 0

                    ' Compute returns DBNull when no detail line has a non-empty AcTaxID, and then
                    ' the taxable total stays 0. Only GST-enabled documents receive the sum of the
                    ' taxed lines.
                    If Not IsDBNull(dtCS.Compute("SUM(ItemTotal)", "AcTaxID <> ''")) Then
                        If row("IsEnableGST").ToString = "Y" Then
                            dTotalAmountTaxable = dtCS.Compute("SUM(ItemTotal)", "AcTaxID <> ''")
                        End If
                    End If

                    Dim oTarget As New Text.StringBuilder
                    ' Worked example: taxed lines summing to 100, a service charge of 10 with GST
                    ' 0.70, AmountGST 7, AmountNet 117.68 and AmountCentBalance 0.02. These give
                    ' AmountTaxable 110, AmountGST 7.70 and AmountFinal 117.70.
                    If sIsDocumentStatus = "C" And sIsDepositVoid = "N" Then
                        With New SmartCommand("Exec pfSyncAcPOSSalesDocumentInsert @DocumentNo#s,@ItemNo#n,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d,@AmountTaxable#n,@AmountGST#n,@AmountFinal#n,@DepositDate#d,@DepositNo#s,@IsDepositRecord#s,@DocumentStatus#s, @IsDepositVoid#s ")
                            .SetParameter("DocumentNo", row("DocumentNo").ToString)
                            .SetParameter("ItemNo", 1)
                            .SetParameter("AcCompanyID", sCompanyID)
                            .SetParameter("AcLocationID", sCounterID)
                            .SetParameter("AcTerminalID", row("AcTerminalID").ToString)
                            .SetParameter("DocumentDate", row("DocumentDate").ToString)
                            .SetParameter("AmountTaxable", dTotalAmountTaxable + dAmountServiceCharge)
                            .SetParameter("AmountGST", dAmountGST + dAmountServiceChargeGSTAmount)
                            .SetParameter("AmountFinal", dTotalAmountNet + dAmountCentBalance)
                            ' A sale record carries 1900-01-01 and an empty DepositNo in place of
                            ' deposit details, and IsDepositRecord N.
                            .SetParameter("DepositDate", Convert.ToDateTime("1900-01-01"))
                            .SetParameter("DepositNo", "")
                            .SetParameter("IsDepositRecord", "N")
                            .SetParameter("DocumentStatus", sIsDocumentStatus)
                            .SetParameter("IsDepositVoid", sIsDepositVoid)
                            oTarget.AppendLine(.GenerateScript)
                        End With
                    End If

                    ' A GST deposit document adds one ItemNo 2 record when a local payment row holds
                    ' its deposit number. It adds none if there is no such row.
                    If row("IsEnableGST").ToString = "Y" And sTypeDeposit = "Y" Then


                        ' Only a payment row whose DepositNo matches the document's DepositNo lets
                        ' the deposit record be built.
                        Dim oCheckSalesPayment As New SmartSQLClientCommand("SELECT DepositNo, Amount, DepositDate FROM AcCSMPayment WHERE DepositNo=@DepositNo#s AND DepositNo IS NOT NULL")
                        oCheckSalesPayment.SetParameter("DepositNo", row("DepositNo").ToString)
                        Dim dtAcCSMPayment As DataTable = oCheckSalesPayment.ExecuteDataTable(eRscMaster)
                        For Each rowPayment In dtAcCSMPayment.Rows

                            With New SmartCommand("Exec pfSyncAcPOSSalesDocumentInsert @DocumentNo#s,@ItemNo#n,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d,@AmountTaxable#n,@AmountGST#n,@AmountFinal#n,@DepositDate#d,@DepositNo#s,@IsDepositRecord#s,@DocumentStatus#s, @IsDepositVoid#s ")
                                ' The deposit record swaps roles. Its DocumentNo is the sale's
                                ' DepositNo and its date is the payment's DepositDate, while
                                ' DepositNo and DepositDate point back to the sale document.
                                .SetParameter("DocumentNo", row("DepositNo").ToString)
                                .SetParameter("ItemNo", 2)
                                .SetParameter("AcCompanyID", sCompanyID)
                                .SetParameter("AcLocationID", sCounterID)
                                .SetParameter("AcTerminalID", row("AcTerminalID").ToString)
                                .SetParameter("DocumentDate", rowPayment("DepositDate").ToString)

                                ' Example: AmountDepositTotal 53.50 with AmountDepositGSTAmount
                                ' 3.50 gives AmountTaxable 50 and AmountGST 3.50. AmountFinal is
                                ' 0, so the deposit adds nothing to the final total.
                                .SetParameter("AmountTaxable", Convert.ToDecimal(row("AmountDepositTotal")) - Convert.ToDecimal(row("AmountDepositGSTAmount")))
                                .SetParameter("AmountGST", Convert.ToDecimal(row("AmountDepositGSTAmount")))
                                .SetParameter("AmountFinal", 0)
                                .SetParameter("DepositDate", row("DocumentDate").ToString)
                                .SetParameter("DepositNo", row("DocumentNo").ToString)
                                .SetParameter("IsDepositRecord", "Y")
                                .SetParameter("DocumentStatus", sIsDocumentStatus)
                                .SetParameter("IsDepositVoid", sIsDepositVoid)
                                oTarget.AppendLine(.GenerateScript)
                            End With
                            ' One deposit record per deposit number; later payment rows add nothing.
                            Exit For
                        Next
                    End If

                    ' With XACT_ABORT ON, a runtime error rolls back the whole transaction, so a
                    ' document's sale and deposit records are stored together or not at all. When
                    ' neither record applies, the batch holds only this wrapper.
                    Dim oTargetinner As New Text.StringBuilder
                    oTargetinner.AppendLine("SET NOCOUNT ON")
                    oTargetinner.AppendLine("SET XACT_ABORT ON")
                    oTargetinner.AppendLine("BEGIN TRAN")

                    Dim oCommand As New SmartCommand(oTarget.ToString)

                    ' The inserts already rendered by GenerateScript are placed between BEGIN TRAN
                    ' and COMMIT as one script.
                    oTargetinner.AppendLine(oCommand.GenerateScript(oCommand.SQL))
                    oTargetinner.AppendLine("COMMIT")
                    '| Execute Command
                    Call New SmartCommand(oTargetinner.ToString).ExecuteNonQueryCommand(eRscMaster)

                Next

                'Reupload start
                If ListSalesResync("IsReupload").ToString = "Y" Then
                    ' For a reupload, every AcCSM document of the request's company, location,
                    ' terminal and date is fetched.
                    Dim oGetAcCSM As New SmartCommand("Exec pfSyncAcCSMSelect @AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d")
                    oGetAcCSM.SetParameter("AcCompanyID", ListSalesResync("AcCompanyID").ToString)
                    oGetAcCSM.SetParameter("AcLocationID", ListSalesResync("AcLocationID").ToString)
                    oGetAcCSM.SetParameter("AcTerminalID", ListSalesResync("AcTerminalID").ToString)
                    oGetAcCSM.SetParameter("DocumentDate", ListSalesResync("DocumentDate").ToString)

                    Dim dtGetAcCSM As DataTable = oGetAcCSM.ExecuteDataTable(eRscMaster)
                    If dtGetAcCSM.Rows.Count <> 0 Then
                        Dim oAcCSMCmd As New StringBuilder
                        For Each rowGet As DataRow In dtGetAcCSM.Rows
                            ' These steps go on from where the bar stands, beyond the request
                            ' count used as its maximum.
                            pbarMaster.Position += 1
                            Application.DoEvents()
                            Dim oCmd As New SmartCommand("Update AcCSM Set IsSync = 'N' WHERE DocumentNo=@DocumentNo#s")
                            oCmd.SetParameter("DocumentNo", rowGet("DocumentNo").ToString)

                            oAcCSMCmd.AppendLine(oCmd.GenerateScript)
                        Next
                        ' All IsSync resets are sent as one batch built from the rendered updates.
                        Dim oSQLCmd As New SmartSQLClientCommand(oAcCSMCmd.ToString)
                        oSQLCmd.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' SyncCashSales runs with DownloadAll False and shares the bar, the label
                        ' and eRscMaster, so its errors also appear in this method's final log.
                        Dim oSyncCashSales As New SyncCashSales(False)
                        oSyncCashSales.SynchronizeData(pbarMaster, lblProgressStatus, eRscMaster)
                    End If
                End If

                ' The request is cleared even when this iteration recorded errors in eRscMaster.
                ' Only an exception leaves it pending.
                Dim oCmdUpdate As New SmartCommand("Update AcPOSSalesRequestResync SET IsRequestResync='N' WHERE AcCompanyID=@AcCompanyID#s AND AcLocationID=@AcLocationID#s AND AcTerminalID=@AcTerminalID#s AND DocumentDate=@DocumentDate#d")
                oCmdUpdate.SetParameter("AcCompanyID", ListSalesResync("AcCompanyID").ToString)
                oCmdUpdate.SetParameter("AcLocationID", ListSalesResync("AcLocationID").ToString)
                oCmdUpdate.SetParameter("AcTerminalID", ListSalesResync("AcTerminalID").ToString)
                oCmdUpdate.SetParameter("DocumentDate", ListSalesResync("DocumentDate").ToString)
                oCmdUpdate.ExecuteNonQueryCommand(eRscMaster)
            Next
        Catch ex As Exception
            ' The first exception skips all remaining requests, and the bar is set to full so the
            ' screen does not show partial progress.
            eRscMaster.Add(ex.Message)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        End Try

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"Confirm Sales Upload ({SyncProcessBatchID})")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Confirm Sales Upload ({SyncProcessBatchID})")
        End If
    End Sub

End Class
