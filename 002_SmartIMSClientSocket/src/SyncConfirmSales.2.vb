' Re-sends sales summaries for each terminal and date that has a resync request. For each request
' it reads the sales documents of that terminal and date and derives taxable, GST and final
' amounts. It renders insert statements for a sales record and, for GST deposit transactions, a
' deposit record, then runs each document's statements in one transaction. A request marked for
' reupload also has its AcCSM rows reset to unsynced before a SyncCashSales pass, and every
' processed request has its resync flag cleared. Any exception stops the remaining requests, is
' added to eRscMaster and moves the bar to its maximum.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary.CommonLib
Imports System.Text

Public Class SyncConfirmSales
    Inherits SmartSync
    Dim FAccountStock As DataTable
    Dim FAccountPayment As DataTable
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        Try
            Dim oCmd As SmartCommand
            Dim oCmdSQL As SmartSQLClientCommand
            Dim dr As DataRow
            Dim dtCSD As DataTable
            Dim dtCSM As DataTable
            Dim decAmountNet As Decimal
            Dim decAmountCentBalance As Decimal
            Dim decAmountServiceChargeGSTAmount As Decimal
            Dim decAmountServiceChargeWithoutGSTAmount As Decimal
            Dim decAmountGST As Decimal
            Dim decAmountTaxInclusive As Decimal
            Dim sCompanyID, sLocationID, sTerminalID, sValidStatus, sInvalidStatus, sIsWithClaimStatus, sIsWithClaim As String
            Dim sCSM As StringBuilder
            Dim oCmdReq As SmartCommand
            Dim dtPayment As DataTable
            Dim drNull As Object
            Dim oCmdCSMReq As SmartSQLClientCommand
            Dim drCSMReq As DataRow
            Dim sCSHAccountUpdate As StringBuilder
            SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Confirm Sales Upload", SyncProcessBatchID))

            'Get POS Counter
            sLocationID = SmartSQLClient.Instance.GetPOSCounterUpload
            ' Company and location come from the POS counter upload settings, and the terminal
            ' comes from the embedded client database. Together they select this terminal's resync
            ' requests.
            sCompanyID = SmartSQLClient.Instance.GetPOSCounterCompanyUpload
            sTerminalID = SmartClientEmbeddedDB.Instance.TerminalID
            ' sValidStatus, sInvalidStatus and sIsWithClaimStatus are reassigned for every
            ' document row before they are read, so these starting values reach no statement.
            sValidStatus = "N"
            sInvalidStatus = "N"
            sIsWithClaim = "N"
            sIsWithClaimStatus = "C"

            '-------------------------------cashsales---------------------------
            oCmd = New SmartCommand("Exec pfSyncAcPOSSalesRequestResyncSelect @AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s")
            oCmd.SetParameter("AcCompanyID", sCompanyID)

            oCmd.SetParameter("AcLocationID", sLocationID)
            oCmd.SetParameter("AcTerminalID", sTerminalID)

            ' Each returned row is one resync request for a terminal and document date. Its
            ' company, location and IsReupload columns are used further down.
            dtCSM = oCmd.ExecuteDataTable(eRscMaster)

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtCSM.Rows.Count)

            For Each dr In dtCSM.Rows

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                System.Windows.Forms.Application.DoEvents()

                'Load CSM - Dynamic Data
                oCmdCSMReq = New SmartSQLClientCommand("Exec pfSyncAcPOSSalesRequestResyncAcCSMSelect @AcTerminalID#s, @DocumentDate#d")
                ' Documents are selected by the request row's terminal and date alone. The result
                ' overwrites the shared dtServerData for each request.
                oCmdCSMReq.SetParameter("AcTerminalID", dr("AcTerminalID").ToString)
                oCmdCSMReq.SetParameter("DocumentDate", dr("DocumentDate").ToString)
                dtServerData = oCmdCSMReq.ExecuteDataTable(eRscMaster)
                SmartFileLogger.Instance.WriteToLog(String.Format("Start ({0} records)", dtServerData.Rows.Count.ToString), "Confirm Sales Upload")

                For Each drCSMReq In dtServerData.Rows

                    ' For each document, sValidStatus is Y for a deposit transaction and
                    ' sInvalidStatus is Y for a voided deposit. sIsWithClaimStatus stays C only
                    ' when DocumentStatus is C and becomes O for any other value.
                    If drCSMReq("IsDepositTransaction").ToString = "Y" Then
                        sValidStatus = "Y"
                    Else
                        sValidStatus = "N"
                    End If

                    If drCSMReq("DocumentStatus").ToString = "C" Then
                        sIsWithClaimStatus = "C"
                    Else
                        sIsWithClaimStatus = "O"
                    End If
                    If drCSMReq("IsDepositVoid").ToString = "Y" Then
                        sInvalidStatus = "Y"
                    Else
                        sInvalidStatus = "N"
                    End If

                    ' A DBNull in any of these amount columns makes Convert.ToDecimal throw, which
                    ' ends the whole pass in the Catch below.
                    decAmountNet = Convert.ToDecimal(drCSMReq("AmountNet"))
                    decAmountCentBalance = Convert.ToDecimal(drCSMReq("AmountCentBalance"))
                    ' IIf evaluates both arguments, so the service charge column is converted even
                    ' when GST is off; only the result is then zeroed.
                    decAmountServiceChargeWithoutGSTAmount = IIf(drCSMReq("IsEnableGST").ToString = "Y", Convert.ToDecimal(drCSMReq("AmountServiceChargeWithoutGSTAmount")), 0)
                    decAmountServiceChargeGSTAmount = Convert.ToDecimal(drCSMReq("AmountServiceChargeGSTAmount"))
                    decAmountGST = Convert.ToDecimal(drCSMReq("AmountGST"))

                    '-------------------Computation for TaxInclusive------------para------------
                    oCmdSQL = New SmartSQLClientCommand("Exec pfSyncAcCSDSelectByKey @DocumentNo#s")
                    oCmdSQL.SetParameter("DocumentNo", drCSMReq("DocumentNo").ToString)
                    dtCSD = oCmdSQL.ExecuteDataTable

                    decAmountTaxInclusive = 0
                    ' Compute returns DBNull when no detail line has a non-empty AcTaxID, which
                    ' leaves the total at 0; the total also stays 0 when GST is off. Example:
                    ' lines of 10.00 and 5.50 with a tax ID and 3.00 without give 15.50.
                    If Not IsDBNull(dtCSD.Compute("SUM(ItemTotal)", "AcTaxID <> ''")) Then
                        If drCSMReq("IsEnableGST").ToString = "Y" Then
                            decAmountTaxInclusive = dtCSD.Compute("SUM(ItemTotal)", "AcTaxID <> ''")
                        End If
                    End If

                    sCSM = New StringBuilder

                    ' A sales record is rendered only for a closed document (C) that is not a
                    ' voided deposit, so sCSM may stay empty.
                    If sIsWithClaimStatus = "C" And sInvalidStatus = "N" Then

                        'Post Data to Server
                        oCmdReq = New SmartCommand("Exec pfSyncAcPOSSalesDocumentInsert @DocumentNo#s,@ItemNo#n,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d,@AmountTaxable#n,@AmountGST#n,@AmountFinal#n,@DepositDate#d,@DepositNo#s,@IsDepositRecord#s,@DocumentStatus#s, @IsDepositVoid#s ")
                        With oCmdReq
                            .SetParameter("DocumentNo", drCSMReq("DocumentNo").ToString)
                            .SetParameter("ItemNo", 1)
                            .SetParameter("AcCompanyID", sCompanyID)
                            .SetParameter("AcLocationID", sLocationID)
                            .SetParameter("AcTerminalID", drCSMReq("AcTerminalID").ToString)
                            .SetParameter("DocumentDate", drCSMReq("DocumentDate").ToString)
                            ' Example: tax-inclusive items of 100.00 plus service charge of 10.00
                            ' give AmountTaxable 110.00. GST of 6.00 plus service charge GST of
                            ' 0.60 give AmountGST 6.60. Net 116.58 plus cent balance 0.02 give
                            ' AmountFinal 116.60.
                            .SetParameter("AmountTaxable", decAmountTaxInclusive + decAmountServiceChargeWithoutGSTAmount) '---------amount Taxable 
                            .SetParameter("AmountGST", decAmountGST + decAmountServiceChargeGSTAmount)
                            .SetParameter("AmountFinal", decAmountNet + decAmountCentBalance)
                            .SetParameter("DepositDate", Convert.ToDateTime("1900-01-01"))
                            .SetParameter("DepositNo", "")
                            .SetParameter("IsDepositRecord", "N")
                            .SetParameter("DocumentStatus", sIsWithClaimStatus)
                            .SetParameter("IsDepositVoid", sInvalidStatus)
                        End With

                        ' GenerateScript renders the command as text instead of running it, so it
                        ' can be placed inside the transaction built below.
                        sCSM.AppendLine(oCmdReq.GenerateScript(False))
                    End If

                    ' Deposit records are posted only for deposit transactions on GST-enabled
                    ' documents. One record is posted when a payment row matches, so no payment rows
                    ' means no deposit record.
                    If drCSMReq("IsEnableGST").ToString = "Y" And sValidStatus = "Y" Then
                        'Get Deposit  
                        oCmdSQL = New SmartSQLClientCommand("SELECT DepositNo, Amount, DepositDate FROM AcCSMPayment WHERE DepositNo=@DepositNo#s AND DepositNo IS NOT NULL")
                        ' Only DepositDate is taken from the payment row; every amount of the
                        ' deposit record comes from the document row.
                        oCmdSQL.SetParameter("DepositNo", drCSMReq("DepositNo").ToString)
                        dtPayment = oCmdSQL.ExecuteDataTable(eRscMaster)

                        For Each drNull In dtPayment.Rows
                            'Post Data to Server
                            oCmdReq = New SmartCommand("Exec pfSyncAcPOSSalesDocumentInsert @DocumentNo#s,@ItemNo#n,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d,@AmountTaxable#n,@AmountGST#n,@AmountFinal#n,@DepositDate#d,@DepositNo#s,@IsDepositRecord#s,@DocumentStatus#s, @IsDepositVoid#s ")
                            With oCmdReq
                                ' The deposit record reverses the keys: DocumentNo holds the
                                ' deposit number and DepositNo holds the sales document.
                                ' DocumentDate is the payment's deposit date and DepositDate is
                                ' the sales date. ItemNo 2 and IsDepositRecord Y set it apart from
                                ' the sales record's ItemNo 1 and N.
                                .SetParameter("DocumentNo", drCSMReq("DepositNo").ToString)
                                .SetParameter("ItemNo", 2)
                                .SetParameter("AcCompanyID", sCompanyID)
                                .SetParameter("AcLocationID", sLocationID)
                                .SetParameter("AcTerminalID", drCSMReq("AcTerminalID").ToString)
                                .SetParameter("DocumentDate", drNull("DepositDate").ToString)
                                ' Example: a deposit total of 106.00 with 6.00 GST gives
                                ' AmountTaxable 100.00 and AmountGST 6.00, while AmountFinal stays
                                ' 0.
                                .SetParameter("AmountTaxable", Convert.ToDecimal(drCSMReq("AmountDepositTotal")) - Convert.ToDecimal(drCSMReq("AmountDepositGSTAmount")))
                                .SetParameter("AmountGST", Convert.ToDecimal(drCSMReq("AmountDepositGSTAmount")))
                                .SetParameter("AmountFinal", 0)
                                .SetParameter("DepositDate", drCSMReq("DocumentDate").ToString)
                                .SetParameter("DepositNo", drCSMReq("DocumentNo").ToString)
                                .SetParameter("IsDepositRecord", "Y")
                                .SetParameter("DocumentStatus", sIsWithClaimStatus)
                                .SetParameter("IsDepositVoid", sInvalidStatus)
                            End With

                            sCSM.AppendLine(oCmdReq.GenerateScript(False))
                            ' One deposit record per deposit number; later payment rows add nothing.
                            Exit For
                        Next
                    End If

                    sCSHAccountUpdate = New StringBuilder

                    sCSHAccountUpdate.AppendLine("SET NOCOUNT ON")
                    ' With XACT_ABORT ON, a run-time error rolls back the open transaction. The
                    ' sales and deposit records of one document are therefore written together or
                    ' not at all, and each document gets its own transaction.
                    sCSHAccountUpdate.AppendLine("SET XACT_ABORT ON")
                    sCSHAccountUpdate.AppendLine("BEGIN TRAN")

                    Dim oCmdSales = New SmartCommand(sCSM.ToString)
                    sCSHAccountUpdate.AppendLine(oCmdSales.GenerateScript(oCmdSales.SQL, False))
                    sCSHAccountUpdate.AppendLine("COMMIT")

                    Call New SmartCommand(sCSHAccountUpdate.ToString).ExecuteNonQueryCommand(eRscMaster)

                Next

                ' IsReupload Y also resends the cash sales of this request's company, location,
                ' terminal and date. When no AcCSM rows are found, nothing is reset and no
                ' SyncCashSales pass runs.
                If dr("IsReupload").ToString = "Y" Then
                    Dim oCmdCSM = New SmartCommand("Exec pfSyncAcCSMSelect @AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d")
                    oCmdCSM.SetParameter("AcCompanyID", dr("AcCompanyID").ToString)
                    oCmdCSM.SetParameter("AcLocationID", dr("AcLocationID").ToString)
                    oCmdCSM.SetParameter("AcTerminalID", dr("AcTerminalID").ToString)
                    oCmdCSM.SetParameter("DocumentDate", dr("DocumentDate").ToString)

                    Dim dtCashSales = oCmdCSM.ExecuteDataTable(eRscMaster)
                    If dtCashSales.Rows.Count <> 0 Then
                        Dim sCashSales As New StringBuilder
                        For Each drCSM2 As DataRow In dtCashSales.Rows
                            pbarMaster.Position = pbarMaster.Position + 1
                            System.Windows.Forms.Application.DoEvents()

                            Dim oCmdUpd = New SmartCommand("Update AcCSM Set IsSync = 'N' WHERE DocumentNo=@DocumentNo#s")
                            oCmdUpd.SetParameter("DocumentNo", drCSM2("DocumentNo").ToString)
                            sCashSales.AppendLine(oCmdUpd.GenerateScript)
                        Next
                        ' The per-document IsSync updates are joined into one script and sent in a
                        ' single call.
                        Dim oCmdCash = New SmartSQLClientCommand(sCashSales.ToString)
                        oCmdCash.ExecuteNonQueryCommandAsync(eRscMaster)

                        ' SyncCashSales runs with the same bar, label and error list, so its
                        ' progress and errors show up in this pass too.
                        Dim sync As New SyncCashSales(False)
                        sync.SynchronizeData(pbarMaster, lblProgressStatus, eRscMaster)
                    End If
                End If

                ' The request is cleared whether or not earlier steps recorded errors in
                ' eRscMaster. Only an exception skips this update and leaves the request flagged.
                oCmd = New SmartCommand("Update AcPOSSalesRequestResync SET IsRequestResync='N' WHERE AcCompanyID=@AcCompanyID#s AND AcLocationID=@AcLocationID#s AND AcTerminalID=@AcTerminalID#s AND DocumentDate=@DocumentDate#d")
                With oCmd
                    .SetParameter("AcCompanyID", dr("AcCompanyID").ToString)
                    .SetParameter("AcLocationID", dr("AcLocationID").ToString)
                    .SetParameter("AcTerminalID", dr("AcTerminalID").ToString)
                    .SetParameter("DocumentDate", dr("DocumentDate").ToString)
                    .ExecuteNonQueryCommand(eRscMaster)
                End With

            Next

        Catch ex As Exception
            ' The caught message joins any errors gathered so far, and requests after the failing
            ' one are not processed.
            eRscMaster.Add(ex.Message)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        End Try

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Confirm Sales Upload", SyncProcessBatchID))

        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Confirm Sales Upload", SyncProcessBatchID))
        End If
    End Sub

End Class
