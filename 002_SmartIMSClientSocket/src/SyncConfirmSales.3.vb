' Handles the resync requests that the server returns for this company, location and terminal. For
' each request it re-reads that terminal's sales headers for the request date through
' SmartSQLClientCommand and sends summary records to pfSyncAcPOSSalesDocumentInsert. A sale record
' (ItemNo 1) is sent for closed documents whose deposit is not voided. A deposit record (ItemNo 2)
' is sent for GST deposit transactions that have a matching payment. The records for each document
' are rendered to SQL text and executed together in one transaction. When a request is flagged
' IsReupload, that date's AcCSM rows are marked IsSync N and SyncCashSales is run again. The
' request's IsRequestResync flag is cleared last. An exception ends all processing and is added to
' eRscMaster.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports System.Text
Public Class SyncConfirmSales
    Inherits SmartSync

#Region "Variable Declarations"
    Private FAccountStock As DataTable
    Private FAccountPayment As DataTable

#End Region

#Region "Functions - New method"
    Public Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub
#End Region
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        Try

            SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Confirm Sales Upload", SyncProcessBatchID), "", "")
            ' The location and company come from SmartSQLClient, and the terminal comes from the
            ' embedded database. Together they select which resync requests apply.
            Dim AcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload
            Dim AcCompanyID As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload
            Dim AcTerminalID As String = SmartClientEmbeddedDB.Instance.TerminalID
            ' These three flags are overwritten for every document row, so no value carries over
            ' from the previous document.
            Dim IsDepositTransaction = "N"
            Dim IsDepositVoid = "N"
            Dim DocumentStatus = "C"
            Dim oCommand As New SmartCommand("Exec pfSyncAcPOSSalesRequestResyncSelect @AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s")
            oCommand.SetParameter("AcCompanyID", AcCompanyID)
            oCommand.SetParameter("AcLocationID", AcLocationID)
            oCommand.SetParameter("AcTerminalID", AcTerminalID)
            Dim dtPS As DataTable = oCommand.ExecuteDataTable(eRscMaster)
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtPS.Rows.Count)

            For Each drPS As DataRow In dtPS.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                ' The terminal and date come from the request row, not from the local TerminalID.
                Dim oCommand_CSM As New SmartSQLClientCommand("Exec pfSyncAcPOSSalesRequestResyncAcCSMSelect @AcTerminalID#s, @DocumentDate#d")
                oCommand_CSM.SetParameter("AcTerminalID", drPS("AcTerminalID").ToString)
                oCommand_CSM.SetParameter("DocumentDate", drPS("DocumentDate").ToString)
                ' dtServerData is reused here to hold this query's rows and is replaced on each
                ' request.
                dtServerData = oCommand_CSM.ExecuteDataTable(eRscMaster)
                SmartFileLogger.Instance.WriteToLog(String.Format("Start ({0} records)", dtServerData.Rows.Count.ToString), "Confirm Sales Upload", "", "")
                For Each drCSM As DataRow In dtServerData.Rows
                    ' Only "Y" counts as a deposit transaction, and any other value, including an
                    ' empty one, means N.
                    If drCSM("IsDepositTransaction").ToString = "Y" Then
                        IsDepositTransaction = "Y"
                    Else
                        IsDepositTransaction = "N"
                    End If
                    ' Any status other than "C" is treated as "O", which suppresses the sale
                    ' record below.
                    If drCSM("DocumentStatus").ToString = "C" Then
                        DocumentStatus = "C"
                    Else
                        DocumentStatus = "O"
                    End If
                    If drCSM("IsDepositVoid").ToString = "Y" Then
                        IsDepositVoid = "Y"
                    Else
                        IsDepositVoid = "N"
                    End If

                    Dim dTotal As Decimal = Convert.ToDecimal(drCSM("AmountNet")) ' Total Amount - deposit amount + deposit service charge
                    Dim dSVC As Decimal = Convert.ToDecimal(drCSM("AmountCentBalance")) 'Rounding Adjustment Amount
                    ' The service charge without GST counts only when GST is enabled; otherwise 0
                    ' is used. IIf returns Object, which is converted back to Decimal here.
                    Dim dServiceChargeWithoutGSTAmount As Decimal = IIf(drCSM("IsEnableGST").ToString = "Y", Convert.ToDecimal(drCSM("AmountServiceChargeWithoutGSTAmount")), 0) 'Service Charger Amount without GST
                    Dim dServiceChargeGSTAmount As Decimal = Convert.ToDecimal(drCSM("AmountServiceChargeGSTAmount")) 'Service Charge Tax Amount
                    Dim dGSTAmount As Decimal = Convert.ToDecimal(drCSM("AmountGST")) 'GST Amount

                    Dim CSD As New SmartSQLClientCommand("Exec pfSyncAcCSDSelectByKey @DocumentNo#s")
                    CSD.SetParameter("DocumentNo", drCSM("DocumentNo").ToString)
                    Dim dtCSD As DataTable = CSD.ExecuteDataTable
                    Dim dAmountTotalRM As Decimal = 0
                    ' Compute sums ItemTotal over detail lines that have a tax code. It returns
                    ' DBNull when no line matches, which leaves 0. For example, a taxed line of
                    ' 10.00 plus an untaxed line of 5.00 gives 10.00. Non-GST documents always
                    ' keep 0.
                    If Not IsDBNull(dtCSD.Compute("SUM(ItemTotal)", "AcTaxID <> ''")) AndAlso drCSM("IsEnableGST").ToString = "Y" Then
                        dAmountTotalRM = dtCSD.Compute("SUM(ItemTotal)", "AcTaxID <> ''")
                    End If

                    ' Collects the insert scripts for this one document, so they can be sent in a
                    ' single transaction.
                    Dim SB As New StringBuilder

                    ' The sale record is written only for closed documents whose deposit is not
                    ' voided.
                    If DocumentStatus = "C" And IsDepositVoid = "N" Then

                        Dim oCommand_AcPOSSalesDocumentInsert = New SmartCommand("Exec pfSyncAcPOSSalesDocumentInsert @DocumentNo#s,@ItemNo#n,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d,@AmountTaxable#n,@AmountGST#n,@AmountFinal#n,@DepositDate#d,@DepositNo#s,@IsDepositRecord#s,@DocumentStatus#s, @IsDepositVoid#s ")
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("DocumentNo", drCSM("DocumentNo").ToString)
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("ItemNo", 1)
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("AcCompanyID", AcCompanyID)
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("AcLocationID", AcLocationID)
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("AcTerminalID", drCSM("AcTerminalID").ToString)
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("DocumentDate", drCSM("DocumentDate").ToString)
                        ' The taxable amount is the taxed item total plus the service charge
                        ' without GST. For example, 100.00 + 10.00 gives 110.00.
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("AmountTaxable", dAmountTotalRM + dServiceChargeWithoutGSTAmount)
                        ' The GST on items and on the service charge is combined. For example,
                        ' 6.00 + 0.60 gives 6.60.
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("AmountGST", dGSTAmount + dServiceChargeGSTAmount)
                        ' The net amount plus the rounding adjustment. For example, 116.58 + 0.02
                        ' gives 116.60.
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("AmountFinal", dTotal + dSVC)
                        ' The sale record carries the fixed date 1900-01-01, an empty DepositNo
                        ' and IsDepositRecord N.
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("DepositDate", Convert.ToDateTime("1900-01-01"))
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("DepositNo", "")
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("IsDepositRecord", "N")
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("DocumentStatus", DocumentStatus)
                        oCommand_AcPOSSalesDocumentInsert.SetParameter("IsDepositVoid", IsDepositVoid)
                        ' GenerateScript renders the call with its parameter values as SQL text;
                        ' nothing is executed at this point.
                        SB.AppendLine(oCommand_AcPOSSalesDocumentInsert.GenerateScript(False))
                    End If

                    ''Write deposit record into AcPOSSalesDocument Table
                    If drCSM("IsEnableGST").ToString = "Y" And IsDepositTransaction = "Y" Then
                        ' One deposit record (ItemNo 2) is written when a payment row has this
                        ' DepositNo. If there are none, no deposit record is written.
                        Dim oAcCSMPayment As New SmartSQLClientCommand("SELECT DepositNo, Amount, DepositDate FROM AcCSMPayment WHERE DepositNo=@DepositNo#s AND DepositNo IS NOT NULL")
                        ' Only the first matching payment row is used, and it supplies the deposit
                        ' record's DocumentDate.
                        oAcCSMPayment.SetParameter("DepositNo", drCSM("DepositNo").ToString)
                        Dim dtAcCSMPayment As DataTable = oAcCSMPayment.ExecuteDataTable(eRscMaster)

                        For Each drAcCSMPayment In dtAcCSMPayment.Rows
                            Dim oCommand_AcPOSSalesDocumentInsert_Deposit = New SmartCommand("Exec pfSyncAcPOSSalesDocumentInsert @DocumentNo#s,@ItemNo#n,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d,@AmountTaxable#n,@AmountGST#n,@AmountFinal#n,@DepositDate#d,@DepositNo#s,@IsDepositRecord#s,@DocumentStatus#s, @IsDepositVoid#s ")
                            With oCommand_AcPOSSalesDocumentInsert_Deposit
                                ' The numbers are swapped against the sale record. DocumentNo
                                ' holds the deposit number and DepositNo holds the sale's document
                                ' number, and the two dates are swapped the same way.
                                .SetParameter("DocumentNo", drCSM("DepositNo").ToString)
                                .SetParameter("ItemNo", 2)
                                .SetParameter("AcCompanyID", AcCompanyID)
                                .SetParameter("AcLocationID", AcLocationID)
                                .SetParameter("AcTerminalID", drCSM("AcTerminalID").ToString)
                                .SetParameter("DocumentDate", drAcCSMPayment("DepositDate").ToString)
                                ' The taxable amount is the deposit total minus its GST. For
                                ' example, 53.00 - 3.00 gives 50.00, and AmountFinal is 0.
                                .SetParameter("AmountTaxable", Convert.ToDecimal(drCSM("AmountDepositTotal")) - Convert.ToDecimal(drCSM("AmountDepositGSTAmount")))
                                .SetParameter("AmountGST", Convert.ToDecimal(drCSM("AmountDepositGSTAmount")))
                                .SetParameter("AmountFinal", 0)
                                .SetParameter("DepositDate", drCSM("DocumentDate").ToString)
                                .SetParameter("DepositNo", drCSM("DocumentNo").ToString)
                                .SetParameter("IsDepositRecord", "Y")
                                .SetParameter("DocumentStatus", DocumentStatus)
                                .SetParameter("IsDepositVoid", IsDepositVoid)
                            End With
                            SB.AppendLine(oCommand_AcPOSSalesDocumentInsert_Deposit.GenerateScript(False))
                            ' One deposit record per deposit number; later payment rows add nothing.
                            Exit For
                        Next drAcCSMPayment
                    End If

                    Dim sbPS As New StringBuilder
                    ' NOCOUNT suppresses row-count messages. With XACT_ABORT, a runtime error in
                    ' either insert rolls back both records of the document. If neither condition
                    ' held, an empty transaction still runs.
                    sbPS.AppendLine("SET NOCOUNT ON")
                    sbPS.AppendLine("SET XACT_ABORT ON")
                    sbPS.AppendLine("BEGIN TRAN")
                    Dim cmd2 As SmartCommand = New SmartCommand(SB.ToString)
                    sbPS.AppendLine(cmd2.GenerateScript(cmd2.SQL, False))
                    sbPS.AppendLine("COMMIT")
                    Dim cmdPS As SmartCommand = New SmartCommand(sbPS.ToString)
                    ' One execution per document, so an error affects only that document, and the
                    ' loop moves on.
                    cmdPS.ExecuteNonQueryCommand(eRscMaster)

                Next drCSM

                ' A reupload first marks that date's AcCSM rows as IsSync N and then reruns
                ' SyncCashSales with the same progress bar and error list.
                If drPS("IsReupload").ToString = "Y" Then

                    Dim CSM_Reupload As New SmartCommand("Exec pfSyncAcCSMSelect @AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d")
                    CSM_Reupload.SetParameter("AcCompanyID", drPS("AcCompanyID").ToString)
                    CSM_Reupload.SetParameter("AcLocationID", drPS("AcLocationID").ToString)
                    CSM_Reupload.SetParameter("AcTerminalID", drPS("AcTerminalID").ToString)
                    CSM_Reupload.SetParameter("DocumentDate", drPS("DocumentDate").ToString)
                    Dim dtCSM_Reupload As DataTable = CSM_Reupload.ExecuteDataTable(eRscMaster)
                    ' With no rows found, nothing is marked and SyncCashSales is not called.
                    If dtCSM_Reupload.Rows.Count <> 0 Then
                        Dim SB As New StringBuilder
                        For Each drCSM As DataRow In dtCSM_Reupload.Rows
                            pbarMaster.Position = pbarMaster.Position + 1
                            Application.DoEvents()

                            ' The update for each document is rendered into SB, so all of them go
                            ' out as one script.
                            Dim oComm As New SmartCommand("Update AcCSM Set IsSync = 'N' WHERE DocumentNo=@DocumentNo#s")
                            oComm.SetParameter("DocumentNo", drCSM("DocumentNo").ToString)
                            SB.AppendLine(oComm.GenerateScript(False))

                        Next drCSM

                        Dim sCommand As New SmartSQLClientCommand(SB.ToString)
                        sCommand.ExecuteNonQueryCommandAsync(eRscMaster)

                        Dim cfs As New SyncCashSales(False)
                        cfs.SynchronizeData(pbarMaster, lblProgressStatus, eRscMaster)
                    End If
                End If

                ' The request flag is cleared even when earlier calls added errors to eRscMaster;
                ' only an exception skips this step.
                Dim Command As New SmartCommand("Update AcPOSSalesRequestResync SET IsRequestResync='N' WHERE AcCompanyID=@AcCompanyID#s AND AcLocationID=@AcLocationID#s AND AcTerminalID=@AcTerminalID#s AND DocumentDate=@DocumentDate#d")
                Command.SetParameter("AcCompanyID", drPS("AcCompanyID").ToString)
                Command.SetParameter("AcLocationID", drPS("AcLocationID").ToString)
                Command.SetParameter("AcTerminalID", drPS("AcTerminalID").ToString)
                Command.SetParameter("DocumentDate", drPS("DocumentDate").ToString)
                Command.ExecuteNonQueryCommand(eRscMaster)


            Next drPS

        Catch ex As Exception
            eRscMaster.Add(ex.Message)
            ' The bar jumps to its maximum, so the UI shows the run as finished.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        End Try


        ' This runs after the Try block, so the closing log entry is written even after an
        ' exception.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Confirm Sales Upload", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Confirm Sales Upload", SyncProcessBatchID), "", "")
        End If
    End Sub

End Class
