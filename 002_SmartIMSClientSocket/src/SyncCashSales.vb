Imports System.Data.SqlClient
Imports System.Text
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

''' <summary>
''' Uploads POS cash sales and related data for the counter's company. The order is new members,
''' then two passes over pending sales, then payment links, survey results and full tax invoices.
''' Each sale goes up as one script, and failures are gathered in the caller's error list and in
''' AcCSMFailUploadLog.
''' </summary>
Public Class SyncCashSales
    Inherits SmartSync

    ''' <summary>
    ''' The constructor only stores the flag in IsFreshDownloadAll. No table, cache or error list is
    ''' prepared here; SynchronizeData builds the account caches and takes the caller's error list
    ''' at the start of every run.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Backing field for ProcessLog. It stays unset until SynchronizeData assigns the caller's list
    ''' as its first step, and each later run assigns it again.
    ''' </summary>
    Private FProcessLog As SmartAccErrMsgList
    ''' <summary>
    ''' Exposes the error list handed to the most recent SynchronizeData call. After a run, a caller
    ''' can read the same entries that the end-of-run log text was built from.
    ''' </summary>
    Public ReadOnly Property ProcessLog As SmartAccErrMsgList
        Get
            Return FProcessLog
        End Get
    End Property

    ''' <summary>
    ''' Creates the account cache afresh. SynchronizeData calls this once per run, so accounts
    ''' cached in an earlier run are not reused.
    ''' </summary>
    Private Sub DoBuildAccountTable()
        ' A new table replaces any earlier one instead of being cleared, which drops every account
        ' cached by a previous run. All four columns are strings, so the cache holds the text form
        ' of whatever the posting procedure returned.
        FAccountStock = New DataTable
        ' These column names are used in three places: here, in the filter text the two lookups
        ' pass to Select, and in the assignments in DoAddAccountStock. All three must use the same
        ' names.
        Dim dcAcStockID As DataColumn = New DataColumn("AcStockID", GetType(String))
        Dim dcAcStockUOMID As DataColumn = New DataColumn("AcStockUOMID", GetType(String))
        Dim dcAccountNoSales As DataColumn = New DataColumn("AccountNoSales", GetType(String))
        Dim dcAccountNoSalesReturn As DataColumn = New DataColumn("AccountNoSalesReturn", GetType(String))

        With FAccountStock.Columns
            .Add(dcAcStockID)
            .Add(dcAcStockUOMID)
            .Add(dcAccountNoSales)
            .Add(dcAccountNoSalesReturn)
        End With

        ' The payment-account table is recreated on the same schedule as the stock cache. Its key
        ' column is a payment code and it holds one account column.
        FAccountPayment = New DataTable
        Dim dcAcPaymentCode As DataColumn = New DataColumn("AcPaymentCode", GetType(String))
        Dim dcAccountPayment As DataColumn = New DataColumn("AccountPayment", GetType(String))

        With FAccountPayment.Columns
            .Add(dcAcPaymentCode)
            .Add(dcAccountPayment)
        End With
    End Sub

    ''' <summary>
    ''' Both caches are Nothing until DoBuildAccountTable first runs. The stock lookups call Select
    ''' on FAccountStock directly, so they may only run after SynchronizeData has built the tables.
    ''' </summary>
    Private FAccountStock As DataTable
    Private FAccountPayment As DataTable

    ''' <summary>
    ''' Adds one cached row. The table is only read with Select, so AcceptChanges just leaves every
    ''' row unchanged.
    ''' </summary>
    Private Sub DoAddAccountStock(paramAcStockID As String, paramAcStockUOMID As String, paramAccountNoSales As String, paramAccountNoSalesReturn As String)
        ' NewRow gives a detached row with the table's four string columns. Select cannot see it
        ' until it is added to Rows below.
        Dim dr = FAccountStock.NewRow
        dr("AcStockID") = paramAcStockID
        dr("AcStockUOMID") = paramAcStockUOMID
        dr("AccountNoSales") = paramAccountNoSales
        dr("AccountNoSalesReturn") = paramAccountNoSalesReturn
        ' Once the row is added, the next Select for the same stock and UOM finds it and no second
        ' procedure call is made.
        FAccountStock.Rows.Add(dr)
        FAccountStock.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Returns the sales account for a stock and UOM. FAccountStock is read first; otherwise
    ''' pfGetStockGLPostingAccount is called and its first row is cached with both accounts. The key
    ''' is stock and UOM only, so the cache holds for one company per run. When the procedure
    ''' returns no row the result is empty, and the miss is not cached, so the procedure is called
    ''' again on the next lookup. A failed call throws, which ends the run in its outer Catch.
    ''' </summary>
    Private Function DoFindStockAccountNoSales(paramAcStockID As String, paramAcStockUOMID As String, paramAcCompanyID As String) As String
        ' The result stays empty when the procedure returns no row. An empty result tells the
        ' caller to fall back to the company-setting sales account.
        Dim result As String = String.Empty
        Dim SmartCommand As SmartCommand
        Dim dataTable As DataTable
        Dim dataRow As DataRow
        ' This error list belongs to the one procedure call, so the lookup judges failure by its
        ' own count. None of these errors reach the run's error list; only the fixed exception
        ' message below does, through the outer Catch.
        Dim resultError As SmartAccErrMsgList = New SmartAccErrMsgList

        ' The filter uses the same parameter syntax as the SQL commands, so SmartCommand places
        ' the stock and UOM values into the expression and this method concatenates nothing
        ' itself.
        SmartCommand = New SmartCommand("AcStockID=@AcStockID#s AND AcStockUOMID = @AcStockUOMID#s")
        SmartCommand.SetParameter("AcStockID", paramAcStockID)
        SmartCommand.SetParameter("AcStockUOMID", paramAcStockUOMID)
        ' GenerateScript(False) produces the filter expression that DataTable.Select expects.
        Dim rowsFound As DataRow() = FAccountStock.Select(SmartCommand.GenerateScript(False))
        ' A hit returns the first matching row. Rows are only added after a miss, so one stock and
        ' UOM pair normally has a single cached row.
        If rowsFound.Length > 0 Then
            result = rowsFound(0)("AccountNoSales").ToString
        Else
            ' On a miss, the company, stock and UOM are passed to pfGetStockGLPostingAccount in
            ' that order, and its first row supplies both posting accounts.
            SmartCommand = New SmartCommand("EXEC dbo.pfGetStockGLPostingAccount @AcCompanyID#s, @AcStockID#s, @AcStockUOMID#s")
            SmartCommand.SetParameter("AcCompanyID", paramAcCompanyID)
            SmartCommand.SetParameter("AcStockID", paramAcStockID)
            SmartCommand.SetParameter("AcStockUOMID", paramAcStockUOMID)
            dataTable = SmartCommand.ExecuteDataTable(resultError)
            ' A missing table and a non-empty error list are both failures. An empty table is not
            ' a failure: it leaves the result empty and nothing is cached.
            If dataTable Is Nothing OrElse resultError.Count > 0 Then
                ' The exception is raised while the sale's script is still being built, so nothing
                ' for that sale has been sent. Sales uploaded earlier in the run stay stored. No
                ' later sale, payment link, survey or tax invoice of the run is attempted.
                Throw New ApplicationException("Unable to get the sales account for stock " & paramAcStockID & ".")
            End If
            If dataTable.Rows.Count > 0 Then
                ' Only the first result row is used. Its own AcStockID and AcStockUOMID columns,
                ' not the arguments, become the cache key, so a later hit depends on the procedure
                ' returning the same stock and UOM it was given.
                dataRow = dataTable.Rows(0)
                ' Both accounts are cached, so a later lookup of either account for the same item
                ' needs no second call.
                DoAddAccountStock(dataRow("AcStockID").ToString, dataRow("AcStockUOMID").ToString, dataRow("AccountNoSales").ToString, dataRow("AccountNoSalesReturn").ToString)
                ' The value returned comes from the same row that was just cached, so this first
                ' lookup and any later cached lookup give the same text.
                result = dataRow("AccountNoSales").ToString
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same lookup and cache as DoFindStockAccountNoSales, returning the sales-return account
    ''' instead. A miss returns an empty string.
    ''' </summary>
    Private Function DoFindStockAccountNoSalesReturn(paramAcStockID As String, paramAcStockUOMID As String, paramAcCompanyID As String) As String
        ' An empty result makes the caller fall back to the company-setting sales-return account.
        Dim result As String = String.Empty
        Dim SmartCommand As SmartCommand
        Dim dataTable As DataTable
        Dim dataRow As DataRow
        Dim resultError As SmartAccErrMsgList = New SmartAccErrMsgList

        SmartCommand = New SmartCommand("AcStockID=@AcStockID#s AND AcStockUOMID = @AcStockUOMID#s")
        SmartCommand.SetParameter("AcStockID", paramAcStockID)
        SmartCommand.SetParameter("AcStockUOMID", paramAcStockUOMID)
        ' Both lookups read the same cache. An item first looked up for a sale already has its
        ' return account cached, and the reverse also holds.
        Dim rowsFound As DataRow() = FAccountStock.Select(SmartCommand.GenerateScript(False))
        If rowsFound.Length > 0 Then
            result = rowsFound(0)("AccountNoSalesReturn").ToString
        Else
            SmartCommand = New SmartCommand("EXEC dbo.pfGetStockGLPostingAccount @AcCompanyID#s, @AcStockID#s, @AcStockUOMID#s")
            SmartCommand.SetParameter("AcCompanyID", paramAcCompanyID)
            SmartCommand.SetParameter("AcStockID", paramAcStockID)
            SmartCommand.SetParameter("AcStockUOMID", paramAcStockUOMID)
            dataTable = SmartCommand.ExecuteDataTable(resultError)
            ' Failure follows the same rule as the sales lookup: no table or any reported error
            ' throws, while zero rows returns empty and caches nothing.
            If dataTable Is Nothing OrElse resultError.Count > 0 Then
                Throw New ApplicationException("Unable to get the sales return account for stock " & paramAcStockID & ".")
            End If
            If dataTable.Rows.Count > 0 Then
                dataRow = dataTable.Rows(0)
                ' Both accounts from the first result row are cached, keyed by the stock and UOM
                ' columns the procedure returned.
                DoAddAccountStock(dataRow("AcStockID").ToString, dataRow("AcStockUOMID").ToString, dataRow("AccountNoSales").ToString, dataRow("AccountNoSalesReturn").ToString)
                result = dataRow("AccountNoSalesReturn").ToString
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Runs the whole cash-sales upload. eRscMaster collects errors from every step, and its
    ''' contents decide the final log text. A non-empty list at the end means at least one record
    ''' failed or a step raised an error.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' This is assigned before the Try, so ProcessLog refers to the caller's list even when the
        ' run ends in the Catch.
        FProcessLog = eRscMaster
        ' One Try spans the whole run. Per-record failures are caught and listed further in. An
        ' exception anywhere outside those inner handlers skips every remaining step, and this
        ' Catch only records its message.
        Try

            ' The label is set to its idle text at the start, and the Finally below sets the same
            ' text again at the end.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            ' DoEvents processes pending window messages, so other UI handlers can run in the
            ' middle of this work. It appears after every progress update for the same reason.
            Application.DoEvents()

            ' Members go up before any sale. Errors from this step stay in eRscMaster and are
            ' repeated in the final cash-sales log.
            SyncNewMember(pbarMaster, lblProgressStatus, eRscMaster)

            ' The location and company come from local settings and apply to every sale in this
            ' run.
            Dim POSCounter As String = SmartSQLClient.Instance.GetPOSCounterUpload()
            ' The company read here is passed to every lookup, tax query and insert in the run.
            ' The stock account cache relies on it staying the same for the whole run.
            Dim POSCounterCompany As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload()
            ' The three flags start at 'N' and the status at 'C'. Each pass reassigns, from the
            ' current header row, whichever of these values it reads before reading it.
            Dim IsDeposit As String = "N"
            Dim IsVoidDeposit As String = "N"
            Dim IsDepositRefund As String = "N"
            Dim DepositCollectionDate As DateTime = New DateTime(1899, 1, 1)
            Dim DocumentStatus As String = "C"
            ' Company settings are loaded once. They supply the account numbers, department, job
            ' and batch-posting switch used for every sale.
            Dim s As SmartIMSClientSocket.SmartCompanySystemSetting = New SmartIMSClientSocket.SmartCompanySystemSetting(POSCounterCompany)
            ' JobNoCash stays empty when the location has no job mapping. The header and every
            ' detail row then take the job from the company settings.
            Dim JobNoCash As String = String.Empty
            ' Only the first JobNo mapped to this location is used. When there is none, the
            ' company-setting job applies.
            Dim smCmd As SmartCommand = New SmartCommand("SELECT a.JobNo FROM AcLocationJobAs a WHERE a.AcLocationID = @AcLocationID#s")
            ' The location key is the counter from local settings, so the same job is chosen for
            ' every sale in the run.
            smCmd.SetParameter("AcLocationID", POSCounter)
            Dim dtJob As DataTable = smCmd.ExecuteDataTable(eRscMaster)
            ' The query has no ORDER BY. When a location has several mappings, the job taken is
            ' whichever row the server returns first.
            If dtJob.Rows.Count > 0 Then
                JobNoCash = dtJob.Rows(0).Item("JobNo").ToString
            End If

            ' build AcStock table
            Me.DoBuildAccountTable()

            ' Only SUPPLY taxes of this company are mapped. A detail tax ID outside this set
            ' cannot be resolved to an account.
            smCmd = New SmartCommand("SELECT AcTaxID, AccountNo FROM Acvw_AcTax WITH (NOLOCK) WHERE AcCompanyID = @AcCompanyID#s AND TaxOption = 'SUPPLY'")
            ' The company parameter limits the tax map to the company read from local settings.
            smCmd.SetParameter("AcCompanyID", POSCounterCompany)
            Dim dtTaxAccount = smCmd.ExecuteDataTable(eRscMaster)
            ' Keys are compared exactly and case-sensitively by the default string comparer, so a
            ' detail AcTaxID must match the view's AcTaxID text character for character.
            Dim dicTaxAccount As Dictionary(Of String, String) = New Dictionary(Of String, String)
            ' An empty result leaves the map empty. Every detail row with a non-blank tax ID then
            ' fails at its account lookup.
            For Each datarow As DataRow In dtTaxAccount.Rows
                ' Dictionary.Add throws on a repeated AcTaxID, which ends the run in the outer
                ' Catch before any sale is sent.
                dicTaxAccount.Add(datarow("AcTaxID").ToString, datarow("AccountNo").ToString)
            Next

            ' The select procedure is called with no arguments, so it alone decides which sales
            ' are pending.
            Dim sqlcmd As SmartSQLClientCommand = New SmartSQLClientCommand("Exec dbo.pfSyncAcCSMSelect")
            ' dtServerData is a shared field. SyncNewMember filled it with member rows just before
            ' this, and this call replaces them with sales headers. Both sales passes below walk
            ' this same table, so no call between them may reassign it.
            dtServerData = sqlcmd.ExecuteDataTable(eRscMaster)

            ' The sale count is taken once from the headers read below. It sets the progress
            ' maximum and the first pass's status text.
            Dim cnt As Integer = dtServerData.Rows.Count
            Dim rowno As Integer = 0

            ' The bar restarts here because the member step left its own position and maximum on
            ' it.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, cnt)

            ' The file log and the database log get the same start text, and both titles name the
            ' batch. The database entry is also given AcClientSocketSyncID and SyncProcessBatchID.
            SmartFileLogger.Instance.WriteToLog(String.Format("Start Cash Sales ({0}) records", dtServerData.Rows.Count.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("Start Cash Sales ({0}) records", dtServerData.Rows.Count.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

            ' First pass: the sales document records for every pending sale are written before the
            ' second pass uploads the sales themselves.
            For Each headerrow As DataRow In dtServerData.Rows
                ' rowno numbers the headers for the first pass's status text only. The second pass
                ' shows the bar position instead.
                rowno = rowno + 1
                ' The position advances per sale and is reset to 0 before the second pass. The
                ' maximum stays at the sale count.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                ' The first pass shows "Preparing", which sets it apart from the "Sync" text of
                ' the second pass.
                InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Preparing [{0}]..{1}/{2}", headerrow("DocumentNo").ToString, rowno.ToString, cnt.ToString))
                Application.DoEvents()

                ' Flags are normalised: anything other than 'Y' becomes 'N', and any status other
                ' than 'C' becomes 'O'.
                IsDeposit = If(headerrow("IsDepositTransaction").ToString = "Y", "Y", "N")
                DocumentStatus = If(headerrow("DocumentStatus").ToString = "C", "C", "O")
                IsVoidDeposit = If(headerrow("IsDepositVoid").ToString = "Y", "Y", "N")

                ' Convert.ToDateTime throws on a null DepositVoidDate. That ends the run in the
                ' outer Catch.
                DepositCollectionDate = Convert.ToDateTime(headerrow("DepositVoidDate"))

                ' Convert.ToDecimal throws on a null amount, so these header amounts must be
                ' present for every sale.
                Dim AmountNet As Decimal = Convert.ToDecimal(headerrow("AmountNet"))
                ' Like AmountNet, a null cent balance throws. Both are read here only to form the
                ' final amount of the sales document record.
                Dim AmountCentBalance As Decimal = Convert.ToDecimal(headerrow("AmountCentBalance"))
                ' Service charge without GST counts toward the taxable amount only for GST-enabled
                ' sales. The service-charge GST amount on the next line is always taken as stored.
                Dim AmountServiceChargeWithoutGSTAmount As Decimal = CDec(IIf(headerrow("IsEnableGST").ToString = "Y", Convert.ToDecimal(headerrow("AmountServiceChargeWithoutGSTAmount")), 0))
                ' A null service-charge GST or item GST amount throws here for every sale, before
                ' any of its records are written.
                Dim AmountServiceChargeGSTAmount As Decimal = Convert.ToDecimal(headerrow("AmountServiceChargeGSTAmount"))
                Dim AmountGST As Decimal = Convert.ToDecimal(headerrow("AmountGST"))
                ' The detail rows are fetched here only to total the taxed items. The second pass
                ' fetches them again and uses that copy.
                Dim sqlcmd2 As SmartSQLClientCommand = New SmartSQLClientCommand("Exec dbo.pfSyncAcCSDSelectByKey @DocumentNo#s")
                sqlcmd2.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                ' Unlike most reads in this method, this fetch passes no error list.
                Dim DtDetail As DataTable = sqlcmd2.ExecuteDataTable
                ' The taxable item amount stays 0 whenever the sale is not GST-enabled or has no
                ' taxed item.
                Dim TotalItemAmount As Decimal = 0
                ' Compute returns DBNull when no detail row has a non-empty AcTaxID, and then the
                ' total stays 0. It also stays 0 for sales without GST enabled. For example, items
                ' of 40.00 with a tax ID and 10.00 without give 40.00.
                If Not IsDBNull(DtDetail.Compute("SUM(ItemTotal)", "AcTaxID <> ''")) Then
                    ' For a taxed GST sale Compute runs twice: once to test for DBNull and once to
                    ' fetch the value.
                    If headerrow("IsEnableGST").ToString = "Y" Then
                        ' The Object returned by Compute is converted to Decimal on assignment.
                        TotalItemAmount = DtDetail.Compute("SUM(ItemTotal)", "AcTaxID <> ''")
                    End If
                End If

                'this is to insert sales
                Dim MySqlScript = New StringBuilder
                ' Only a completed sale that is not a voided deposit gets its own sales document
                ' record in this first pass.
                If DocumentStatus = "C" And IsVoidDeposit = "N" Then

                    ' The sales document procedure takes its values by position, so the
                    ' placeholders must stay in the order of its parameter list. The deposit
                    ' record below uses identical text.
                    Dim smScriptNonGST As SmartCommand = New SmartCommand("Exec dbo.pfSyncAcPOSSalesDocumentInsert @DocumentNo#s,@ItemNo#n,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d,@AmountTaxable#n,@AmountGST#n,@AmountFinal#n,@DepositDate#d,@DepositNo#s,@IsDepositRecord#s,@DocumentStatus#s, @IsDepositVoid#s")
                    With smScriptNonGST
                        .SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                        .SetParameter("ItemNo", 1)
                        .SetParameter("AcCompanyID", POSCounterCompany)
                        ' Company and location come from the local settings, not from the header,
                        ' for every record written in this pass.
                        .SetParameter("AcLocationID", POSCounter)
                        .SetParameter("AcTerminalID", headerrow("AcTerminalID").ToString)
                        ' The date is sent as its text form, as read from the header row.
                        .SetParameter("DocumentDate", headerrow("DocumentDate").ToString)
                        ' Taxable is the taxed item total plus service charge without GST; GST
                        ' adds service-charge GST; final adds the cent balance. Example: items
                        ' 100.00 and service charge 10.00 give 110.00. GST 6.00 plus 0.60 gives
                        ' 6.60. Net 116.58 with cent balance 0.02 gives 116.60.
                        .SetParameter("AmountTaxable", Convert.ToDouble(TotalItemAmount + AmountServiceChargeWithoutGSTAmount))
                        .SetParameter("AmountGST", Convert.ToDouble(AmountGST + AmountServiceChargeGSTAmount))
                        .SetParameter("AmountFinal", Convert.ToDouble(AmountNet + AmountCentBalance))
                        ' The sale record carries a fixed placeholder deposit date, an empty
                        ' deposit number and IsDepositRecord 'N'.
                        .SetParameter("DepositDate", Convert.ToDateTime("1900-01-01"))
                        .SetParameter("DepositNo", "")
                        .SetParameter("IsDepositRecord", "N")
                        ' Status and void flag are the normalised values. Given the surrounding
                        ' condition, they are always 'C' and 'N' here.
                        .SetParameter("DocumentStatus", DocumentStatus)
                        .SetParameter("IsDepositVoid", IsVoidDeposit)
                    End With
                    ' Each statement is turned into text with its values already in place. The
                    ' builder therefore collects ready-to-run SQL, and the wrapper command later
                    ' needs no parameters.
                    MySqlScript.AppendLine(smScriptNonGST.GenerateScript(True))
                End If

                'this is to insert Deposit
                If headerrow("IsEnableGST").ToString = "Y" And IsDeposit = "Y" Then
                    ' The deposit's payment rows are looked up in the local payment table by the
                    ' header's DepositNo. Only the first row is used, and only for its
                    ' DepositDate.
                    Dim sqlcmd3 As SmartSQLClientCommand = New SmartSQLClientCommand("SELECT DepositNo, Amount, DepositDate FROM AcCSMPayment WHERE DepositNo=@DepositNo#s AND DepositNo IS NOT NULL")
                    sqlcmd3.SetParameter("DepositNo", headerrow("DepositNo").ToString)
                    ' Errors from this read go into the run's error list. An empty result means
                    ' this sale gets no deposit record.
                    Dim dt1 As DataTable = sqlcmd3.ExecuteDataTable(eRscMaster)
                    ' With no matching payment row, no deposit record is written, even for a GST
                    ' deposit sale.
                    For Each drDeposit In dt1.Rows
                        Dim smScriptDeposit As SmartCommand = New SmartCommand("Exec dbo.pfSyncAcPOSSalesDocumentInsert @DocumentNo#s,@ItemNo#n,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,@DocumentDate#d,@AmountTaxable#n,@AmountGST#n,@AmountFinal#n,@DepositDate#d,@DepositNo#s,@IsDepositRecord#s,@DocumentStatus#s, @IsDepositVoid#s")
                        With smScriptDeposit
                            ' In this record the two numbers swap roles: DocumentNo holds the
                            ' deposit number and DepositNo holds the sale's own number.
                            .SetParameter("DocumentNo", headerrow("DepositNo").ToString)
                            .SetParameter("ItemNo", 2)
                            .SetParameter("AcCompanyID", POSCounterCompany)
                            .SetParameter("AcLocationID", POSCounter)
                            .SetParameter("AcTerminalID", headerrow("AcTerminalID").ToString)
                            ' The record's DocumentDate is the payment's deposit date, while its
                            ' DepositDate is the sale's document date.
                            .SetParameter("DocumentDate", drDeposit("DepositDate").ToString)
                            ' The taxable part is the deposit total less its GST, for example
                            ' 106.00 − 6.00 = 100.00. AmountFinal is 0 for deposit records, and
                            ' ItemNo 2 separates them from the sale record, which has ItemNo 1.
                            .SetParameter("AmountTaxable", Convert.ToDouble(Convert.ToDecimal(headerrow("AmountDepositTotal")) - Convert.ToDecimal(headerrow("AmountDepositGSTAmount"))))
                            ' GST is the header's stored deposit GST amount. It is not recomputed
                            ' from the deposit percent read later.
                            .SetParameter("AmountGST", Convert.ToDouble(Convert.ToDecimal(headerrow("AmountDepositGSTAmount"))))
                            .SetParameter("AmountFinal", 0)
                            .SetParameter("DepositDate", headerrow("DocumentDate").ToString)
                            .SetParameter("DepositNo", headerrow("DocumentNo").ToString)
                            .SetParameter("IsDepositRecord", "Y")
                            ' Unlike the sale record, a deposit record is also written for open
                            ' sales and voided deposits, and it carries their normalised status
                            ' and void flag.
                            .SetParameter("DocumentStatus", DocumentStatus)
                            .SetParameter("IsDepositVoid", IsVoidDeposit)
                        End With
                        MySqlScript.AppendLine(smScriptDeposit.GenerateScript(True))
                        ' One deposit record per deposit number; later payment rows add nothing.
                        Exit For
                    Next
                End If

                ' The wrapper puts an unnamed transaction around whatever the two blocks above
                ' produced. The sale record and its deposit record are therefore written together
                ' or not at all.
                Dim MySqlScript0 = New StringBuilder
                ' NOCOUNT suppresses row-count messages. XACT_ABORT makes any runtime error roll
                ' back the open transaction.
                MySqlScript0.AppendLine("SET NOCOUNT ON")
                MySqlScript0.AppendLine("SET XACT_ABORT ON")
                MySqlScript0.AppendLine("BEGIN TRAN")
                ' The wrapper command gets no parameters of its own, because its text is already
                ' complete.
                Dim myCommand0 As SmartCommand = New SmartCommand(MySqlScript.ToString)
                MySqlScript0.AppendLine(myCommand0.GenerateScript(myCommand0.SQL, True))
                MySqlScript0.AppendLine("COMMIT")
                ' The call is skipped when nothing was appended, as for an open sale without
                ' deposit rows. Each sale's records go in a separate call.
                If myCommand0.GenerateScript(False).Length > 0 Then
                    Dim myCommandTran0 As SmartCommand = New SmartCommand(MySqlScript0.ToString)
                    ' Errors from this call go into the run's list but do not stop the run. The
                    ' second pass still uploads the same sale, whether or not its document record
                    ' was stored.
                    myCommandTran0.ExecuteNonQueryCommand(eRscMaster)
                End If
            Next

            ' Restarts the progress bar for the second pass over the same headers.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The deposit tax code and compound flag are fixed for every deposit. Only the percent
            ' is read from AcGstTax.
            Dim AcGSTTaxCode As String = "SR"
            ' Both fixed values are sent with every sale header in the second pass, whether or not
            ' the sale is a deposit.
            Dim IsCompoundTax As String = "Y"
            ' This is the fallback percent used when AcGstTax has no row for code SR. The percent
            ' that results is applied to every deposit in this run, together with the fixed code
            ' SR and compound flag Y.
            Dim DepositGSTPercent As Decimal = 6
            ' Only the percent comes from AcGstTax, and the query looks it up by the fixed code
            ' set above.
            Dim GSTsmCmd As New SmartSQLClientCommand("SELECT GSTTax FROM AcGstTax WITH (NOLOCK) WHERE AcGSTTaxCode = @AcGSTTaxCode#s")
            GSTsmCmd.SetParameter("AcGSTTaxCode", AcGSTTaxCode)
            ' Errors from this read go into the run's list, and the fallback percent then stays in
            ' effect.
            Dim GSTdt As DataTable = GSTsmCmd.ExecuteDataTable(eRscMaster)
            ' When several rows share the code, the first row returned sets the percent.
            If GSTdt.Rows.Count > 0 Then
                ' GSTTax is expected in percent units, for example 6 for six percent, because the
                ' deposit formula divides by 100 plus this value.
                DepositGSTPercent = Convert.ToDecimal(GSTdt.Rows(0).Item("GSTTax"))
            End If

            Dim listOfDocumentNo As New List(Of String)
            Dim listOfErrorDocumentNo As New List(Of String)

            Dim AmountDeposit As Decimal = 0
            ' Second pass: each sale's header, details, payments, loyalty data and postings are
            ' built into one script. The script is sent in one transaction, and only when both
            ' tally checks pass.
            For Each headerrow As DataRow In dtServerData.Rows
                ' The position was reset to 0 after the first pass, so it counts the sales again
                ' from 1 up to the same maximum.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' The same normalisation as in the first pass, plus the refund flag.
                IsDeposit = If(headerrow("IsDepositTransaction").ToString = "Y", "Y", "N")
                ' Together with the void flag, this status decides below whether member points,
                ' promotions and serials are uploaded.
                DocumentStatus = If(headerrow("DocumentStatus").ToString = "C", "C", "O")
                IsVoidDeposit = If(headerrow("IsDepositVoid").ToString = "Y", "Y", "N")
                ' Only this pass reads the refund flag, and only the header carries it.
                IsDepositRefund = If(headerrow("IsDepositRefund").ToString = "Y", "Y", "N")
                DepositCollectionDate = Convert.ToDateTime(headerrow("DepositVoidDate"))

                Dim MySqlScript = New StringBuilder
                ' The sale's script opens with these settings and a named transaction. The
                ' matching COMMIT is appended only after every block has been added.
                MySqlScript.AppendLine("SET NOCOUNT ON")
                MySqlScript.AppendLine("SET XACT_ABORT ON")
                ' With XACT_ABORT ON, any runtime error rolls back the whole named transaction.
                ' The header, details, payments, bonus points, remarks, member points, promotions,
                ' serials, InCard rows, the fail-log update and the posting procedures are
                ' therefore stored together or not at all.
                MySqlScript.AppendLine("BEGIN TRAN POS_CASH_SALES")

                '------------------------------------------------------------------------------
                ' POS CASH SALES HEADER
                '------------------------------------------------------------------------------
                Dim sb As New System.Text.StringBuilder
                ' Each Append adds one slice of a single EXEC statement. The leading commas join
                ' the slices into one argument list.
                With sb
                    'this is to insert cash
                    .Append("Exec dbo.pfSyncAcCSMInsert @DocumentNo#s, @AcCompanyID#s, @AcLocationID#s, @AcTerminalID#s, @AcCustomerID#s, @AcSalesmanID#s, @DocumentDate#d ,@DocumentTime#t ,@DocumentStatus#s, @AcPersonalID#s ")
                    ' EXEC passes its arguments by position, so a new placeholder must be inserted
                    ' where the procedure expects it, not just added anywhere.
                    .Append(" ,@DocumentRemark#s,@TableNo#s,@PaxCount#n,@AmountCash#n,@AmountCard#n,@AmountOther#n,@AmountChange#n,@AmountGross#n,@AmountDiscount#n,@AmountGovernmentTax#n ")
                    .Append(" ,@AmountServiceCharge#n ,@AmountBankCharge#n,@AmountCentBalance#n,@AmountNet#n,@AcDiscountCode#s,@DiscountReason#s,@RefundReceiptNo#s,@CreateBy#s,@CreateDate#t,@EditBy#s ")
                    .Append(" ,@EditDate#t,@Stamp#n,@ReceiptNo#s,@IsDepositTransaction#s,@DepositCollectionDate#t,@IsDepositVoid#s,@IsDepositRefund#s,@DepositRemark#s,@AcCountryID#s,@IsEnableGST#s ")
                    .Append(" ,@AmountGST#n,@AmountLocalGST#n,@AmountGSTExclusive#n,@AmountLocalGSTExclusive#n,@AcTaxIDServiceCharge#s,@IsServiceChargeCompoundTax#s,@AmountServiceChargeGSTAmount#n,@AmountServiceChargeWithGSTAmount#n,@AmountServiceChargeWithoutGSTAmount#n,@AmountItemAmountTotal#n ")
                    .Append(" ,@AmountItemDiscountTotal#n,@AmountGSTTotal#n,@AmountOtherBalance#n,@AcAccountDepartmentID#s,@AcAccountJobID#s,@AccountNoBankCharge#s,@AccountNoServiceCharge#s,@AccountNoDiscount#s,@AccountNoTax#s,@AccountNoRoundCent#s ")
                    .Append(" ,@AccountNoOtherBalance#s,@AccountNoSalesCashCollect#s,@AccountNoServiceChargeGST#s,@AmountDepositGSTAmount#n, @AmountDepositTotal#n, @AcTaxIDDeposit#s, @IsDepositCompoundTax#s, @DepositGSTPercent#s, @AmountDepositWithGSTAmount#s, @AmountDepositWithoutGSTAmount#s ")
                    ' The procedure sees the arguments in the order these appends give, not in the
                    ' order of the SetParameter calls below.
                    .Append(" ,@AccountNoDepositGST#s, @DepositNo#s, @AcDocumentChannelID#s, @AcDocumentChannelOrderID#s, @IsEnableSLT#s, @IsEnableSVT#s, @ShipToShipVia#s, @ShipToAddress1#s, @ShipToAddress2#s, @ShipToAddress3#s, @ShipToAddress4#s, @ShipToPhone1#s, @ShipToPhone2#s, @ShipToAttention#s, @POSMallCustCardNo#s, @POSMallCustMobile#s, @AcReferralID#s ")
                    .Append(" ,@IsStaffPurchase#s, @StaffPurchaseLimitLogin#s, @PointCollect#n, @InCard_MXP#n, @InCard_OXP#n, @InCard_BXP#n, @TotalItemBasePoint#n, @TotalItemBonusPoint#n, @InCardNo#s, @InCardName#s ")
                    .Append(" ,@InCardOpenPointBalance#n, @InCardPointCollect#n, @InCardPointBalance#n, @InCardAmountAvailable#n, @InCardSaleApprovalNo#s, @InCardRedeemApprovalNo#s, @InCardRedeemAmount#n, @InCardPointRedeem#n, @InCardOpenCreditBalance#n ")
                    .Append(" ,@IncardRemark1#s, @IncardRemark2#s, @MAPPurchaseLimit#n, @MAPPercent#n, @MAPAmountTotal#n, @DepositVoidDate#d, @IsQuotation#s, @AcINCardPackageID#s, @AcTerminalIDRetrieveBy#s, @ParcelHandlingMethod#s")
                    ' Versions are compared as text, which orders correctly only while both sides
                    ' keep this fixed-width layout. The same condition guards the matching
                    ' SetParameter calls further down, so placeholders and parameters must be
                    ' added or removed together.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000" Then
                        ' These are appended after the parcel method, so the version-gated
                        ' arguments always end the list.
                        .Append(" ,@RefundReason#s ")
                        .Append(" ,@RefundReasonRemark#s, @DiscountReasonRemark#s ")
                        .Append(" ,@IsBulkPurchase#s ")
                    End If
                End With

                ' Every @name in the text above needs a SetParameter call in this block, including
                ' the version-gated ones.
                Dim smcmdCSM As SmartCommand = New SmartCommand(sb.ToString)
                ' SetParameter matches placeholders by name. The order of the calls here differs
                ' from the order in the text, and only the names have to agree.
                With smcmdCSM
                    .SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                    .SetParameter("AcCompanyID", POSCounterCompany)
                    .SetParameter("AcLocationID", POSCounter)
                    ' The terminal comes from the header, while company and location come from the
                    ' local settings.
                    .SetParameter("AcTerminalID", headerrow("AcTerminalID").ToString)
                    .SetParameter("AcCustomerID", headerrow("AcCustomerID").ToString)
                    .SetParameter("AcSalesmanID", headerrow("AcSalesmanID").ToString)
                    .SetParameter("DocumentDate", headerrow("DocumentDate").ToString)
                    .SetParameter("DocumentTime", headerrow("DocumentTime").ToString)
                    ' This is the raw header status, not the normalised C/O value that the
                    ' details, payments and remarks receive.
                    .SetParameter("DocumentStatus", headerrow("DocumentStatus").ToString)
                    .SetParameter("AcPersonalID", headerrow("AcPersonalID").ToString)
                    .SetParameter("DocumentRemark", headerrow("DocumentRemark").ToString)
                    ' Ship-to and mall-card fields are sent as text. A null column becomes empty
                    ' text through ToString.
                    .SetParameter("ShipToShipVia", headerrow("ShipToShipVia").ToString)
                    .SetParameter("ShipToAddress1", headerrow("ShipToAddress1").ToString)
                    .SetParameter("ShipToAddress2", headerrow("ShipToAddress2").ToString)
                    .SetParameter("ShipToAddress3", headerrow("ShipToAddress3").ToString)
                    .SetParameter("ShipToAddress4", headerrow("ShipToAddress4").ToString)
                    .SetParameter("ShipToPhone1", headerrow("ShipToPhone1").ToString)
                    .SetParameter("ShipToPhone2", headerrow("ShipToPhone2").ToString)
                    .SetParameter("ShipToAttention", headerrow("ShipToAttention").ToString)
                    .SetParameter("POSMallCustCardNo", headerrow("POSMallCustCardNo").ToString)
                    .SetParameter("POSMallCustMobile", headerrow("POSMallCustMobile").ToString)
                    .SetParameter("AcReferralID", headerrow("AcReferralID").ToString)
                    .SetParameter("IsStaffPurchase", headerrow("IsStaffPurchase").ToString)
                    .SetParameter("StaffPurchaseLimitLogin", headerrow("StaffPurchaseLimitLogin").ToString)
                    ' These point and InCard amounts go through Decimal to Double. A null in any
                    ' of them throws, unlike the two point totals just below, which fall back to
                    ' 0.
                    .SetParameter("PointCollect", Convert.ToDouble(Convert.ToDecimal(headerrow("PointCollect"))))
                    .SetParameter("InCard_MXP", Convert.ToDouble(Convert.ToDecimal(headerrow("InCard_MXP"))))
                    .SetParameter("InCard_OXP", Convert.ToDouble(Convert.ToDecimal(headerrow("InCard_OXP"))))
                    .SetParameter("InCard_BXP", Convert.ToDouble(Convert.ToDecimal(headerrow("InCard_BXP"))))
                    ' A null point total is sent as 0 rather than failing the conversion.
                    If IsDBNull(headerrow("TotalItemBasePoint")) = False Then
                        .SetParameter("TotalItemBasePoint", Convert.ToDouble(Convert.ToDecimal(headerrow("TotalItemBasePoint"))))
                    Else
                        .SetParameter("TotalItemBasePoint", 0)
                    End If
                    If IsDBNull(headerrow("TotalItemBonusPoint")) = False Then
                        .SetParameter("TotalItemBonusPoint", Convert.ToDouble(Convert.ToDecimal(headerrow("TotalItemBonusPoint"))))
                    Else
                        .SetParameter("TotalItemBonusPoint", 0)
                    End If
                    ' Card number and name go as text. A non-empty card number also triggers the
                    ' InCard uploads further down.
                    .SetParameter("InCardNo", headerrow("InCardNo").ToString)
                    .SetParameter("InCardName", headerrow("InCardName").ToString)
                    .SetParameter("InCardOpenPointBalance", Convert.ToDouble(Convert.ToDecimal(headerrow("InCardOpenPointBalance"))))
                    .SetParameter("InCardPointCollect", Convert.ToDouble(Convert.ToDecimal(headerrow("InCardPointCollect"))))
                    .SetParameter("InCardPointBalance", Convert.ToDouble(Convert.ToDecimal(headerrow("InCardPointBalance"))))
                    .SetParameter("InCardAmountAvailable", Convert.ToDouble(Convert.ToDecimal(headerrow("InCardAmountAvailable"))))
                    .SetParameter("InCardSaleApprovalNo", headerrow("InCardSaleApprovalNo").ToString)
                    .SetParameter("InCardRedeemApprovalNo", headerrow("InCardRedeemApprovalNo").ToString)
                    .SetParameter("InCardRedeemAmount", Convert.ToDouble(Convert.ToDecimal(headerrow("InCardRedeemAmount"))))
                    .SetParameter("InCardPointRedeem", Convert.ToDouble(Convert.ToDecimal(headerrow("InCardPointRedeem"))))
                    .SetParameter("InCardOpenCreditBalance", Convert.ToDouble(Convert.ToDecimal(headerrow("InCardOpenCreditBalance"))))
                    .SetParameter("IncardRemark1", headerrow("IncardRemark1").ToString)
                    .SetParameter("IncardRemark2", headerrow("IncardRemark2").ToString)
                    ' A null in any of the three MAP values throws in the same way.
                    .SetParameter("MAPPurchaseLimit", Convert.ToDouble(Convert.ToDecimal(headerrow("MAPPurchaseLimit"))))
                    .SetParameter("MAPPercent", Convert.ToDouble(Convert.ToDecimal(headerrow("MAPPercent"))))
                    .SetParameter("MAPAmountTotal", Convert.ToDouble(Convert.ToDecimal(headerrow("MAPAmountTotal"))))
                    ' When the source table has no IsQuotation column, 'N' is sent.
                    If headerrow.Table.Columns.IndexOf("IsQuotation") >= 0 Then
                        ' The column test is made on the header table's schema, so it gives the
                        ' same answer for every sale in the run.
                        .SetParameter("IsQuotation", headerrow("IsQuotation").ToString)
                    Else
                        .SetParameter("IsQuotation", "N")
                    End If
                    ' Below this POS version the three columns are not read and empty strings are
                    ' sent.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0137" Then
                        ' These three columns are read only under the version test. Below it, the
                        ' header table need not have them at all.
                        .SetParameter("AcINCardPackageID", headerrow("AcINCardPackageID").ToString)
                        .SetParameter("AcTerminalIDRetrieveBy", headerrow("AcTerminalIDRetrieveBy").ToString)
                        .SetParameter("ParcelHandlingMethod", headerrow("ParcelHandlingMethod").ToString)
                    Else
                        .SetParameter("AcINCardPackageID", String.Empty)
                        .SetParameter("AcTerminalIDRetrieveBy", String.Empty)
                        .SetParameter("ParcelHandlingMethod", String.Empty)
                    End If
                    ' This is the same condition that appended the four placeholders to the header
                    ' text, so exactly these four names are added under it.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000" Then
                        .SetParameter("RefundReason", headerrow("RefundReason").ToString)
                        .SetParameter("RefundReasonRemark", headerrow("RefundReasonRemark").ToString)
                        .SetParameter("DiscountReasonRemark", headerrow("DiscountReasonRemark").ToString)
                        .SetParameter("IsBulkPurchase", headerrow("IsBulkPurchase").ToString)
                    End If
                    ' The table number goes as text, as stored.
                    .SetParameter("TableNo", headerrow("TableNo").ToString)
                    ' These amounts go up as their text. The tally checks and the other-balance
                    ' computation below parse the same columns as decimals.
                    .SetParameter("PaxCount", headerrow("PaxCount").ToString)
                    ' A null amount becomes empty text here. A null cash, card, other, change, net
                    ' or cent-balance value is caught first by the decimal conversions further
                    ' down, which throw. A null AmountGross instead makes the gross check's
                    ' Decimal.Parse throw.
                    .SetParameter("AmountCash", headerrow("AmountCash").ToString)
                    .SetParameter("AmountCard", headerrow("AmountCard").ToString)
                    .SetParameter("AmountOther", headerrow("AmountOther").ToString)
                    .SetParameter("AmountChange", headerrow("AmountChange").ToString)
                    .SetParameter("AmountGross", headerrow("AmountGross").ToString)
                    .SetParameter("AmountDiscount", headerrow("AmountDiscount").ToString)
                    .SetParameter("AmountGovernmentTax", headerrow("AmountGovernmentTax").ToString)
                    .SetParameter("AmountServiceCharge", headerrow("AmountServiceCharge").ToString)
                    .SetParameter("AmountBankCharge", headerrow("AmountBankCharge").ToString)
                    .SetParameter("AmountCentBalance", headerrow("AmountCentBalance").ToString)
                    .SetParameter("AmountNet", headerrow("AmountNet").ToString)
                    .SetParameter("AcDiscountCode", headerrow("AcDiscountCode").ToString)
                    .SetParameter("DiscountReason", headerrow("DiscountReason").ToString)
                    .SetParameter("RefundReceiptNo", headerrow("RefundReceiptNo").ToString)
                    ' Creation and edit details are copied from the local header unchanged.
                    .SetParameter("CreateBy", headerrow("CreateBy").ToString)
                    .SetParameter("CreateDate", headerrow("CreateDate").ToString)
                    .SetParameter("EditBy", headerrow("EditBy").ToString)
                    .SetParameter("EditDate", headerrow("EditDate").ToString)
                    ' Every uploaded header and detail row is sent with Stamp 0.
                    .SetParameter("Stamp", 0)
                    ' The receipt number goes as stored and is sent again with the InCard point
                    ' row further down.
                    .SetParameter("ReceiptNo", headerrow("ReceiptNo").ToString)
                    ' This is the normalised deposit flag, so any value other than 'Y' is sent as
                    ' 'N'.
                    .SetParameter("IsDepositTransaction", IsDeposit)
                    ' An empty collection date is sent as the fixed placeholder date in the code
                    ' rather than null.
                    If headerrow("DepositCollectionDate").ToString = String.Empty Then
                        ' The fallback is a far-future date given as text, while the other branch
                        ' sends a converted DateTime.
                        .SetParameter("DepositCollectionDate", "3000-01-01")
                    Else
                        .SetParameter("DepositCollectionDate", Convert.ToDateTime(headerrow("DepositCollectionDate")))
                    End If
                    ' The void and refund flags are the normalised values computed at the top of
                    ' this pass.
                    .SetParameter("IsDepositVoid", IsVoidDeposit)
                    .SetParameter("IsDepositRefund", IsDepositRefund)
                    ' The variable DepositCollectionDate holds the row's DepositVoidDate, read at
                    ' the top of the loop. Convert.ToDateTime throws when that column is null.
                    .SetParameter("DepositVoidDate", DepositCollectionDate)
                    ' The deposit remark goes as text, with null becoming empty.
                    .SetParameter("DepositRemark", headerrow("DepositRemark").ToString)
                    ' Blank SLT, SVT and GST flags are sent as 'N'.
                    If headerrow("IsEnableSLT").ToString.Equals("") Then
                        ' Comparing ToString with "" catches blank and null together, since a null
                        ' column's text is empty.
                        .SetParameter("IsEnableSLT", "N")
                    Else
                        .SetParameter("IsEnableSLT", headerrow("IsEnableSLT").ToString)
                    End If
                    If headerrow("IsEnableSVT").ToString.Equals("") Then
                        .SetParameter("IsEnableSVT", "N")
                    Else
                        .SetParameter("IsEnableSVT", headerrow("IsEnableSVT").ToString)
                    End If
                    ' The country is always sent empty.
                    .SetParameter("AcCountryID", String.Empty)
                    ' The GST flag sent here is the raw value unless blank, while the taxable and
                    ' deposit computations test for an exact 'Y'.
                    If headerrow("IsEnableGST").ToString.Equals("") Then
                        .SetParameter("IsEnableGST", "N")
                    Else
                        .SetParameter("IsEnableGST", headerrow("IsEnableGST").ToString)
                    End If
                    ' The GST amounts go as text here; the GST total below is computed from two of
                    ' them as decimals.
                    .SetParameter("AmountGST", headerrow("AmountGST").ToString)
                    .SetParameter("AmountLocalGST", headerrow("AmountLocalGST").ToString)
                    .SetParameter("AmountGSTExclusive", headerrow("AmountGSTExclusive").ToString)
                    .SetParameter("AmountLocalGSTExclusive", headerrow("AmountLocalGSTExclusive").ToString)
                    .SetParameter("AcTaxIDServiceCharge", headerrow("AcTaxIDServiceCharge").ToString)
                    .SetParameter("IsServiceChargeCompoundTax", headerrow("IsServiceChargeCompoundTax").ToString)
                    .SetParameter("AmountServiceChargeGSTAmount", headerrow("AmountServiceChargeGSTAmount").ToString)
                    ' The with-GST and without-GST service-charge amounts go up as stored. Only
                    ' the without-GST amount is also used in the first pass's taxable total.
                    .SetParameter("AmountServiceChargeWithGSTAmount", headerrow("AmountServiceChargeWithGSTAmount").ToString)
                    .SetParameter("AmountServiceChargeWithoutGSTAmount", headerrow("AmountServiceChargeWithoutGSTAmount").ToString)
                    ' AmountItemAmountTotal takes the header's AmountGross, which the tally check
                    ' below requires to equal the sum of ItemTotal.
                    .SetParameter("AmountItemAmountTotal", headerrow("AmountGross").ToString)
                    ' The item discount total is copied as stored and is not checked against the
                    ' details.
                    .SetParameter("AmountItemDiscountTotal", headerrow("AmountItemDiscountTotal").ToString)
                    Dim tAmountGSTTotal As Decimal
                    ' The GST total is recomputed from the two stored amounts, not read from a
                    ' header column.
                    Dim tAmountGST As Decimal = Convert.ToDecimal(headerrow("AmountGST"))
                    Dim tAmountServiceChargeGSTAmount As Decimal = Convert.ToDecimal(headerrow("AmountServiceChargeGSTAmount"))
                    ' The GST total is item GST plus service-charge GST, for example 6.00 + 0.60 =
                    ' 6.60.
                    tAmountGSTTotal = tAmountGST + tAmountServiceChargeGSTAmount
                    .SetParameter("AmountGSTTotal", Convert.ToDouble(tAmountGSTTotal))
                    ' These six values are parsed again as decimals for the other-balance figure.
                    ' A null in any of them throws before anything for the sale is sent.
                    Dim AmountCash As Decimal = Convert.ToDecimal(headerrow("AmountCash"))
                    Dim AmountCard As Decimal = Convert.ToDecimal(headerrow("AmountCard"))
                    Dim AmountOther As Decimal = Convert.ToDecimal(headerrow("AmountOther"))
                    Dim AmountChange As Decimal = Convert.ToDecimal(headerrow("AmountChange"))
                    Dim AmountNet As Decimal = Convert.ToDecimal(headerrow("AmountNet"))
                    Dim AmountCentBalance As Decimal = Convert.ToDecimal(headerrow("AmountCentBalance"))
                    ' Whatever is tendered beyond the net amount, change and rounding goes to the
                    ' other-balance account. Example: cash 50.00, change 4.95, net 45.10 and cent
                    ' balance −0.05 give 50.00 − 4.95 − 45.10 + 0.05 = 0.00.
                    Dim AmountOtherBalance As Decimal = (AmountCash + AmountCard + AmountOther - AmountChange - AmountNet - AmountCentBalance)
                    ' The difference is sent as computed; a negative result is passed unchanged.
                    .SetParameter("AmountOtherBalance", Convert.ToDouble(AmountOtherBalance))
                    ' The department always comes from the company settings; there is no
                    ' per-location override as there is for the job.
                    .SetParameter("AcAccountDepartmentID", s.AcAccountDepartmentID)
                    ' A job number mapped to this location in AcLocationJobAs takes precedence
                    ' over the company setting. Detail rows follow the same rule.
                    If (JobNoCash <> String.Empty) Then
                        .SetParameter("AcAccountJobID", JobNoCash)
                    Else
                        .SetParameter("AcAccountJobID", s.AcAccountJobID)
                    End If
                    ' All posting accounts come from the company settings loaded once before the
                    ' passes, so every sale in the run uses the same set.
                    .SetParameter("AccountNoBankCharge", s.AccountNoBankCharge)
                    .SetParameter("AccountNoServiceCharge", s.AccountNoServiceCharge)
                    .SetParameter("AccountNoDiscount", s.AccountNoSalesDiscount)
                    .SetParameter("AccountNoTax", s.AccountNoSalesTax)
                    .SetParameter("AccountNoRoundCent", s.AccountNoRoundCent)
                    .SetParameter("AccountNoOtherBalance", s.AccountNoOtherBalance)
                    .SetParameter("AccountNoSalesCashCollect", s.AccountNoSalesCashCollect)
                    ' When SLT or SVT is enabled, service-charge tax goes to the SVT
                    ' service-charge account instead of the GST one.
                    If headerrow("IsEnableSLT").ToString = "Y" Or headerrow("IsEnableSVT").ToString = "Y" Then
                        .SetParameter("AccountNoServiceChargeGST", s.AccountNoServiceChargeSVT)
                    Else
                        .SetParameter("AccountNoServiceChargeGST", s.AccountNoServiceChargeGST)
                    End If

                    ' A null deposit GST amount throws, just like the deposit total read next.
                    .SetParameter("AmountDepositGSTAmount", Convert.ToDouble(Convert.ToDecimal(headerrow("AmountDepositGSTAmount"))))
                    ' AmountDeposit lives outside the loop but is reassigned for every sale before
                    ' it is used.
                    AmountDeposit = Convert.ToDecimal(headerrow("AmountDepositTotal"))
                    Dim AmountDepositWithGSTAmount As Decimal = 0
                    Dim AmountDepositWithoutGSTAmount As Decimal = 0
                    If headerrow("IsEnableGST").ToString.Equals("Y") Then
                        ' With or without GST, the with-GST amount is the whole deposit; only the
                        ' without-GST amount depends on the flag.
                        AmountDepositWithGSTAmount = AmountDeposit
                        ' Backs GST out of a GST-inclusive deposit. At 6 percent, 106.00 − 106.00
                        ' × 6 / 106 = 100.00. Without GST, both the with-GST and without-GST
                        ' amounts equal the deposit total.
                        AmountDepositWithoutGSTAmount = AmountDeposit - (AmountDeposit * DepositGSTPercent / (100 + DepositGSTPercent))
                    Else
                        AmountDepositWithGSTAmount = AmountDeposit
                        AmountDepositWithoutGSTAmount = AmountDeposit
                    End If
                    ' The fixed code and compound flag are sent with every sale, including sales
                    ' that carry no deposit.
                    .SetParameter("AcTaxIDDeposit", AcGSTTaxCode)
                    .SetParameter("IsDepositCompoundTax", IsCompoundTax)
                    ' This is the percent read once before this pass. A change in AcGstTax during
                    ' the run is not picked up.
                    .SetParameter("DepositGSTPercent", Convert.ToDouble(DepositGSTPercent))
                    .SetParameter("AmountDepositTotal", Convert.ToDouble(AmountDeposit))
                    .SetParameter("AmountDepositWithGSTAmount", Convert.ToDouble(AmountDepositWithGSTAmount))
                    .SetParameter("AmountDepositWithoutGSTAmount", Convert.ToDouble(AmountDepositWithoutGSTAmount))
                    ' Deposit GST posts to the company's GST output control account.
                    .SetParameter("AccountNoDepositGST", s.AccountNoGSTOutputControl)
                    ' The deposit number goes as stored. The deposit posting further down uses the
                    ' same column.
                    .SetParameter("DepositNo", headerrow("DepositNo").ToString)
                    ' The header channel goes from the header's own columns, while each detail row
                    ' sends its own channel column.
                    .SetParameter("AcDocumentChannelID", headerrow("AcDocumentChannelID").ToString)
                    .SetParameter("AcDocumentChannelOrderID", headerrow("AcDocumentChannelOrderID").ToString)
                End With
                ' The finished header statement is the first statement inside the named
                ' transaction, so every later block of this sale follows it.
                MySqlScript.AppendLine(smcmdCSM.GenerateScript(smcmdCSM.SQL, True))
                '------------------------------------------------------------------------------

                ' checking cash sales item total and header gross amount
                Dim sqlcmdCsd As SmartSQLClientCommand = New SmartSQLClientCommand("Exec dbo.pfSyncAcCSDSelectByKey @DocumentNo#s")
                ' The sale is fetched by its own document number, the same key the first pass
                ' used.
                sqlcmdCsd.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                ' The detail rows fetched here feed both the gross check and the detail inserts.
                ' This is the second fetch per sale; the first pass read them separately.
                Dim dtSumItemTotal As DataTable = sqlcmdCsd.ExecuteDataTable()
                ' Compute over no rows returns DBNull, whose text is empty, and the check then
                ' treats it as 0.
                Dim ItemTotal As Object = dtSumItemTotal.Compute("SUM(ItemTotal)", "")
                If ItemTotal.ToString = String.Empty Then
                    ItemTotal = "0"
                End If
                ' A header whose AmountGross differs from the sum of all its detail ItemTotal
                ' values is not uploaded at all. A failure row is logged, and the reason carries
                ' the difference. For example, a gross of 100.00 against items summing to 99.90
                ' reports (0.10). A sale with no detail rows is checked against 0.
                If Decimal.Parse(headerrow("AmountGross").ToString) <> Decimal.Parse(ItemTotal.ToString) Then
                    ' The figure is header gross minus item total, so a header below its items
                    ' gives a negative number. The same text is the caller's error entry and the
                    ' logged reason below.
                    Dim sqlError As String = String.Format("{0} is not upload due to gross amount is not tally ({1}).{2}", headerrow("DocumentNo").ToString, (Decimal.Parse(headerrow("AmountGross").ToString) - Decimal.Parse(ItemTotal.ToString)), vbCr)
                    eRscMaster.Add(sqlError)

                    ' The fail-log script runs in its own short transaction, so the delete and the
                    ' insert either both apply or neither does.
                    Dim MySqlScriptCSMFailUploadLog = New StringBuilder
                    MySqlScriptCSMFailUploadLog.AppendLine("SET NOCOUNT ON")
                    MySqlScriptCSMFailUploadLog.AppendLine("SET XACT_ABORT ON")
                    MySqlScriptCSMFailUploadLog.AppendLine("BEGIN TRAN")
                    With MySqlScriptCSMFailUploadLog
                        ' Delete-then-insert keeps a single log row per document, holding the
                        ' latest reason. SuccessDate stays at the fixed placeholder and IsSuccess
                        ' stays 'N' until a later upload of the document commits.
                        .AppendLine("Delete AcCSMFailUploadLog Where DocumentNo=@DocumentNo#s ")
                        .AppendLine("Insert Into AcCSMFailUploadLog (DocumentNo,DocumentDate,AcCompanyID,AcLocationID,AcTerminalID,FailureDate,SuccessDate,IsSuccess,Reason)")
                        ' FailureDate takes the database server's clock through GETDATE, not the
                        ' local machine's time.
                        .AppendLine("Values (@DocumentNo#s,@DocumentDate#d,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,GETDATE(),'1900-01-01','N',@Reason#s)")
                    End With
                    MySqlScriptCSMFailUploadLog.AppendLine("COMMIT")
                    Dim myCommandCSMFailUploadLog As SmartCommand = New SmartCommand(MySqlScriptCSMFailUploadLog.ToString)
                    With myCommandCSMFailUploadLog
                        .SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                        ' Company and location in the log row come from the local settings;
                        ' document date and terminal come from the header.
                        .SetParameter("DocumentDate", headerrow("DocumentDate").ToString)
                        .SetParameter("AcCompanyID", POSCounterCompany)
                        .SetParameter("AcLocationID", POSCounter)
                        .SetParameter("AcTerminalID", headerrow("AcTerminalID").ToString)
                        .SetParameter("Reason", sqlError)
                    End With

                    ' This runs on its own, outside any sale transaction, so the failure is
                    ' recorded even though the sale itself is not sent.
                    myCommandCSMFailUploadLog.ExecuteNonQueryCommand(eRscMaster)
                Else
                    '------------------------------------------------------------------------------
                    ' POS CASH SALES DETAIL
                    '------------------------------------------------------------------------------
                    For Each drCsd As DataRow In dtSumItemTotal.Rows
                        ' Each detail row gets a fresh builder, since the version tests below
                        ' decide which placeholders its text contains.
                        Dim sbCsd As New System.Text.StringBuilder
                        With sbCsd
                            ' Like the header, the detail procedure takes its arguments by
                            ' position, so placeholder order must follow its parameter list.
                            .Append("Exec dbo.pfSyncAcCSDInsert @DocumentNo#s,@ItemNo#n,@RecNo#s,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@StockBarcode#s,@ItemNotes#s,@ItemCost#n,@ItemQuantity#n, ")
                            .Append("@ItemPrice#n,@ItemAmount#n,@ItemDiscount1Amount#n,@ItemTotal#n,@ItemPromotionPrice#n,@AcSalesmanID#s,@AcDiscountCode#s,@DiscountReason#s,@VoidReason#s,@CreateBy#s, ")
                            .Append("@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@IsTradeIn#s,@MatchIsActive#s,@MatchType#s,@MatchDocumentNo#s,@MatchItemNo#n,@ItemDisplaySeq#n, ")
                            .Append("@AcTaxID#s,@ItemIsGSTExclusive#s,@ItemIsGSTInclusive#s,@ItemIsCapitalGoods#s,@ItemGSTPercent#n,@ItemPriceInput#n,@ItemPriceWithGST#n,@ItemPriceWithoutGST#n,@ItemDiscountType#s,@ItemDiscountAmount#n, ")
                            .Append("@ItemDiscountAmountWithGST#n,@ItemDiscountAmountWithoutGST#n,@ItemTotalWithGST#n,@ItemTotalWithoutGST#n,@ItemGSTAmount#n,@ItemLocalGSTAmount#n,@AcAccountJobID#s, @AcAccountDepartmentID#s, ")
                            .Append("@AccountNoItem#s,@AccountNoGST#s,@IsDepositTransaction#s, @IsDepositVoid#s, @DocumentStatus#s, @AcDocumentChannelID#s, @PositionNo#n, @StockPriceGlobal#n, @StockPriceGlobalTotal#n, ")
                            .Append("@IsManualDiscount#s,@IsManualChangePrice#s,@ItemPriceDefault#n, @PosCost#n, @PosPrice#n, @RefundQty#n ")
                            ' The loyalty point arguments come first, then one block per promotion
                            ' field prefix, each block in its fixed order.
                            .Append(" ,@ItemBasePoint#n, @ItemBonusPoint#n, @ItemBonusPointMultiplier#n, @AcINCardBonusPointPlanMID#s")
                            .Append(" ,@Z001#s, @Z001DiscPerQty#n, @Z001PromoPrice#n")
                            .Append(" ,@Z002#s, @Z002DiscPerQty#n, @Z002PromoPrice#n")
                            .Append(" ,@Z003#s, @Z003BuyID#s, @Z003GetID#s, @Z003DiscPerQty#n, @Z003PromoPrice#n, @Z003PromoQty#n")
                            .Append(" ,@Z004#s, @Z004FixDiscAmt#n, @Z004HighestPromoPrice#n, @Z004PromoQty#n")
                            .Append(" ,@Z004Tier#s, @Z004TierDiscPerQty#n, @Z004TierPromoPrice#n, @Z004TierPromoQty#n")
                            .Append(" ,@Z005#s, @Z005BuyID#s, @Z005GetID#s, @Z005DiscPerQty#n, @Z005PromoPrice#n, @Z005PromoQty#n")
                            .Append(" ,@Z006#s, @Z006BuyID#s, @Z006GetID#s, @Z006PromoQty#n")
                            .Append(" ,@ItemPromoQty#n, @PromotionType#s")
                            .Append(", @Z007#s, @Z007FixDiscAmt#n")
                            .Append(", @Z007Auto#s, @Z007AutoFixDiscAmt#n")
                            .Append(", @Z008#s, @Z008GetID#s, @Z008DiscPerQty#n, @Z008PromoPrice#n, @Z008PromoQty#n")
                            .Append(", @Z004GetID#s, @Z003BuyQty#n, @Z006BuyQty#n, @IsRefund#s")
                            ' AcINCardPointExemptID is appended only when both versions pass. The
                            ' same condition guards its SetParameter below, and the two must stay
                            ' identical.
                            If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0164" Then
                                .Append(", @AcINCardPointExemptID#s")
                            End If
                            If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000" Then
                                .Append(" ,@RefundReason#s ")
                                .Append(" ,@RefundReasonRemark#s ,@DiscountReasonRemark#s ")
                            End If
                            ' PriceChangeReason and its remark go up only when both versions reach
                            ' this build. The parameter block below uses the same condition.
                            If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0002" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0002" Then
                                .Append(" ,@PriceChangeReason#s ,@PriceChangeReasonRemark#s ")
                            End If
                        End With
                        ' Each detail row becomes its own statement, appended to the sale's script
                        ' in the order the rows were fetched.
                        Dim smcmdCsd1 As SmartCommand = New SmartCommand(sbCsd.ToString)
                        With smcmdCsd1
                            ' The detail's own DocumentNo column is used. It equals the header's,
                            ' because the rows were fetched by that number.
                            .SetParameter("DocumentNo", drCsd("DocumentNo").ToString)
                            ' ItemNo goes as text into a numeric slot. The display sequence below
                            ' converts the same column to a number instead.
                            .SetParameter("ItemNo", drCsd("ItemNo").ToString)
                            .SetParameter("RecNo", drCsd("RecNo").ToString)
                            .SetParameter("AcCompanyID", POSCounterCompany)
                            ' Stock and UOM also serve as the key for the posting-account lookup
                            ' further down.
                            .SetParameter("AcStockID", drCsd("AcStockID").ToString)
                            .SetParameter("AcStockUOMID", drCsd("AcStockUOMID").ToString)
                            .SetParameter("StockBarcode", drCsd("StockBarcode").ToString)
                            .SetParameter("ItemNotes", drCsd("ItemNotes").ToString)
                            ' Cost, quantity, price and amount columns are sent as text, so a null
                            ' here becomes empty rather than throwing.
                            .SetParameter("ItemCost", drCsd("ItemCost").ToString)
                            .SetParameter("ItemQuantity", drCsd("ItemQuantity").ToString)
                            .SetParameter("ItemPrice", drCsd("ItemPrice").ToString)
                            .SetParameter("ItemAmount", drCsd("ItemAmount").ToString)
                            .SetParameter("ItemDiscount1Amount", drCsd("ItemDiscount1Amount").ToString)
                            .SetParameter("ItemTotal", drCsd("ItemTotal").ToString)
                            .SetParameter("ItemPromotionPrice", drCsd("ItemPromotionPrice").ToString)
                            .SetParameter("AcSalesmanID", drCsd("AcSalesmanID").ToString)
                            .SetParameter("AcDiscountCode", drCsd("AcDiscountCode").ToString)
                            .SetParameter("DiscountReason", drCsd("DiscountReason").ToString)
                            .SetParameter("VoidReason", drCsd("VoidReason").ToString)
                            .SetParameter("CreateBy", drCsd("CreateBy").ToString)
                            .SetParameter("CreateDate", drCsd("CreateDate").ToString)
                            .SetParameter("EditBy", drCsd("EditBy").ToString)
                            .SetParameter("EditDate", drCsd("EditDate").ToString)
                            .SetParameter("Stamp", 0)
                            ' Any value other than 'Y', null included, is sent as 'N'.
                            If drCsd("IsTradeIn").ToString = "Y" Then
                                .SetParameter("IsTradeIn", "Y")
                            Else
                                .SetParameter("IsTradeIn", "N")
                            End If
                            ' Match fields always go up blank and inactive, whatever the source
                            ' row holds.
                            .SetParameter("MatchIsActive", "N")
                            .SetParameter("MatchType", String.Empty)
                            .SetParameter("MatchDocumentNo", String.Empty)
                            .SetParameter("MatchItemNo", 0)
                            ' ItemDisplaySeq reuses ItemNo, so display order follows item numbers.
                            .SetParameter("ItemDisplaySeq", Convert.ToDouble(Convert.ToDecimal(drCsd("ItemNo"))))
                            ' The tax ID goes as stored. Below, it also selects the GST account
                            ' through the SUPPLY tax map.
                            .SetParameter("AcTaxID", drCsd("AcTaxID").ToString)
                            .SetParameter("ItemIsGSTExclusive", drCsd("ItemIsGSTExclusive").ToString)
                            .SetParameter("ItemIsGSTInclusive", drCsd("ItemIsGSTInclusive").ToString)
                            .SetParameter("ItemIsCapitalGoods", drCsd("ItemIsCapitalGoods").ToString)
                            ' The GST percent and the price and total splits go as text, copied
                            ' from the detail row without recomputation.
                            .SetParameter("ItemGSTPercent", drCsd("ItemGSTPercent").ToString)
                            .SetParameter("ItemPriceInput", drCsd("ItemPriceInput").ToString)
                            .SetParameter("ItemPriceWithGST", drCsd("ItemPriceWithGST").ToString)
                            .SetParameter("ItemPriceWithoutGST", drCsd("ItemPriceWithoutGST").ToString)
                            .SetParameter("ItemDiscountType", drCsd("ItemDiscountType").ToString)
                            .SetParameter("ItemDiscountAmount", drCsd("ItemDiscountAmount").ToString)
                            .SetParameter("ItemDiscountAmountWithGST", drCsd("ItemDiscountAmountWithGST").ToString)
                            .SetParameter("ItemDiscountAmountWithoutGST", drCsd("ItemDiscountAmountWithoutGST").ToString)
                            .SetParameter("ItemTotalWithGST", drCsd("ItemTotalWithGST").ToString)
                            .SetParameter("ItemTotalWithoutGST", drCsd("ItemTotalWithoutGST").ToString)
                            .SetParameter("ItemGSTAmount", drCsd("ItemGSTAmount").ToString)
                            .SetParameter("ItemLocalGSTAmount", drCsd("ItemLocalGSTAmount").ToString)
                            ' 2021.11.03 - Get stock account based on item quantity
                            Dim AccountNoItem As String = String.Empty
                            ' A zero or positive quantity posts to the sales account and a
                            ' negative one to the sales-return account. Each falls back to the
                            ' company-setting account when the stock lookup returns nothing.
                            If Convert.ToDecimal(drCsd("ItemQuantity")) >= Decimal.Zero Then
                                ' The quantity is converted from the raw column, so a null
                                ' quantity throws here and ends the run.
                                AccountNoItem = DoFindStockAccountNoSales(drCsd("AcStockID").ToString, drCsd("AcStockUOMID").ToString, POSCounterCompany)
                                If AccountNoItem = String.Empty Then
                                    AccountNoItem = s.AccountNoSales
                                End If
                            Else
                                AccountNoItem = DoFindStockAccountNoSalesReturn(drCsd("AcStockID").ToString, drCsd("AcStockUOMID").ToString, POSCounterCompany)
                                If AccountNoItem = String.Empty Then
                                    AccountNoItem = s.AccountNoSalesReturn
                                End If
                            End If
                            ' The job follows the same rule as the header: the location mapping
                            ' wins, otherwise the company setting applies.
                            If (JobNoCash <> String.Empty) Then
                                .SetParameter("AcAccountJobID", JobNoCash)
                            Else
                                .SetParameter("AcAccountJobID", s.AcAccountJobID)
                            End If
                            .SetParameter("AcAccountDepartmentID", s.AcAccountDepartmentID)
                            ' The account is resolved per row, since one sale can mix sold and
                            ' returned items.
                            .SetParameter("AccountNoItem", AccountNoItem)
                            ' A blank tax ID posts its tax to the SVT output control account from
                            ' the company settings instead of a SUPPLY tax account.
                            If drCsd("AcTaxID").ToString.Equals("") Then
                                .SetParameter("AccountNoGST", s.AccountNoSVTOutputControl)
                            Else
                                ' A tax ID that is not a SUPPLY tax of this company throws
                                ' KeyNotFoundException here. That is outside the per-sale Try, so
                                ' it ends the run in the outer Catch.
                                .SetParameter("AccountNoGST", dicTaxAccount.Item(drCsd("AcTaxID").ToString))
                            End If
                            ' These header-level flags are repeated on every detail row in their
                            ' normalised form.
                            .SetParameter("IsDepositTransaction", IsDeposit)
                            .SetParameter("IsDepositVoid", IsVoidDeposit)
                            .SetParameter("DocumentStatus", DocumentStatus)
                            ' The channel comes from the detail's ItemAcDocumentChannelID column,
                            ' not from the header's channel.
                            .SetParameter("AcDocumentChannelID", drCsd("ItemAcDocumentChannelID").ToString)
                            .SetParameter("PositionNo", drCsd("PositionNo").ToString)
                            ' StockPriceGlobal and its total are passed as raw column values,
                            ' without the text or decimal conversion used elsewhere.
                            .SetParameter("StockPriceGlobal", drCsd("StockPriceGlobal"))
                            .SetParameter("StockPriceGlobalTotal", drCsd("StockPriceGlobalTotal"))
                            ' The manual-discount and manual-price flags go as stored, without the
                            ' Y/N normalisation used for IsTradeIn.
                            .SetParameter("IsManualDiscount", drCsd("IsManualDiscount").ToString)
                            .SetParameter("IsManualChangePrice", drCsd("IsManualChangePrice").ToString)
                            .SetParameter("ItemPriceDefault", drCsd("ItemPriceDefault").ToString)
                            ' Null POS cost, price and refund quantity are sent as 0.
                            If IsDBNull(drCsd("PosCost")) = False Then
                                .SetParameter("PosCost", Convert.ToDouble(Convert.ToDecimal(drCsd("PosCost"))))
                            Else
                                .SetParameter("PosCost", 0)
                            End If

                            If IsDBNull(drCsd("PosPrice")) = False Then
                                .SetParameter("PosPrice", Convert.ToDouble(Convert.ToDecimal(drCsd("PosPrice"))))
                            Else
                                .SetParameter("PosPrice", 0)
                            End If

                            If IsDBNull(drCsd("RefundQty")) = False Then
                                .SetParameter("RefundQty", Convert.ToDouble(Convert.ToDecimal(drCsd("RefundQty"))))
                            Else
                                .SetParameter("RefundQty", 0)
                            End If

                            ' The point and promotion values from here on go through Decimal. A
                            ' null among them throws and stops the run.
                            .SetParameter("ItemBasePoint", Convert.ToDouble(Convert.ToDecimal(drCsd("ItemBasePoint"))))
                            .SetParameter("ItemBonusPoint", Convert.ToDouble(Convert.ToDecimal(drCsd("ItemBonusPoint"))))
                            .SetParameter("ItemBonusPointMultiplier", Convert.ToDouble(Convert.ToDecimal(drCsd("ItemBonusPointMultiplier"))))
                            .SetParameter("AcINCardBonusPointPlanMID", drCsd("AcINCardBonusPointPlanMID").ToString)
                            ' Each promotion prefix has a flag column sent as text and numeric
                            ' columns sent as Double.
                            .SetParameter("Z001", drCsd("Z001").ToString)
                            .SetParameter("Z001DiscPerQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z001DiscPerQty"))))
                            .SetParameter("Z001PromoPrice", Convert.ToDouble(Convert.ToDecimal(drCsd("Z001PromoPrice"))))
                            .SetParameter("Z002", drCsd("Z002").ToString)
                            .SetParameter("Z002DiscPerQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z002DiscPerQty"))))
                            .SetParameter("Z002PromoPrice", Convert.ToDouble(Convert.ToDecimal(drCsd("Z002PromoPrice"))))
                            .SetParameter("Z003", drCsd("Z003").ToString)
                            .SetParameter("Z003BuyID", drCsd("Z003BuyID").ToString)
                            .SetParameter("Z003GetID", drCsd("Z003GetID").ToString)
                            .SetParameter("Z003DiscPerQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z003DiscPerQty"))))
                            .SetParameter("Z003PromoPrice", Convert.ToDouble(Convert.ToDecimal(drCsd("Z003PromoPrice"))))
                            .SetParameter("Z003PromoQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z003PromoQty"))))
                            .SetParameter("Z004", drCsd("Z004").ToString)
                            .SetParameter("Z004FixDiscAmt", Convert.ToDouble(Convert.ToDecimal(drCsd("Z004FixDiscAmt"))))
                            .SetParameter("Z004HighestPromoPrice", Convert.ToDouble(Convert.ToDecimal(drCsd("Z004HighestPromoPrice"))))
                            .SetParameter("Z004PromoQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z004PromoQty"))))
                            .SetParameter("Z004Tier", drCsd("Z004Tier").ToString)
                            .SetParameter("Z004TierDiscPerQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z004TierDiscPerQty"))))
                            .SetParameter("Z004TierPromoPrice", Convert.ToDouble(Convert.ToDecimal(drCsd("Z004TierPromoPrice"))))
                            .SetParameter("Z004TierPromoQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z004TierPromoQty"))))
                            .SetParameter("Z005", drCsd("Z005").ToString)
                            .SetParameter("Z005BuyID", drCsd("Z005BuyID").ToString)
                            .SetParameter("Z005GetID", drCsd("Z005GetID").ToString)
                            .SetParameter("Z005DiscPerQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z005DiscPerQty"))))
                            .SetParameter("Z005PromoPrice", Convert.ToDouble(Convert.ToDecimal(drCsd("Z005PromoPrice"))))
                            .SetParameter("Z005PromoQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z005PromoQty"))))
                            .SetParameter("Z006", drCsd("Z006").ToString)
                            .SetParameter("Z006BuyID", drCsd("Z006BuyID").ToString)
                            .SetParameter("Z006GetID", drCsd("Z006GetID").ToString)
                            .SetParameter("Z006PromoQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z006PromoQty"))))
                            .SetParameter("ItemPromoQty", Convert.ToDouble(Convert.ToDecimal(drCsd("ItemPromoQty"))))
                            .SetParameter("PromotionType", drCsd("PromotionType").ToString)
                            .SetParameter("Z007", drCsd("Z007").ToString)
                            .SetParameter("Z007FixDiscAmt", Convert.ToDouble(Convert.ToDecimal(drCsd("Z007FixDiscAmt"))))
                            .SetParameter("Z007Auto", drCsd("Z007Auto").ToString)
                            .SetParameter("Z007AutoFixDiscAmt", Convert.ToDouble(Convert.ToDecimal(drCsd("Z007AutoFixDiscAmt"))))
                            .SetParameter("Z008", drCsd("Z008").ToString)
                            .SetParameter("Z008GetID", drCsd("Z008GetID").ToString)
                            .SetParameter("Z008DiscPerQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z008DiscPerQty"))))
                            .SetParameter("Z008PromoPrice", Convert.ToDouble(Convert.ToDecimal(drCsd("Z008PromoPrice"))))
                            .SetParameter("Z008PromoQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z008PromoQty"))))
                            .SetParameter("Z004GetID", drCsd("Z004GetID").ToString)
                            .SetParameter("Z003BuyQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z003BuyQty"))))
                            .SetParameter("Z006BuyQty", Convert.ToDouble(Convert.ToDecimal(drCsd("Z006BuyQty"))))
                            ' When the detail table has no IsRefund column, 'N' is sent.
                            If drCsd.Table.Columns.IndexOf("IsRefund") >= 0 Then
                                ' The column test reads the detail table's schema, so it gives the
                                ' same answer for every row of the sale.
                                .SetParameter("IsRefund", drCsd("IsRefund").ToString)
                            Else
                                .SetParameter("IsRefund", "N")
                            End If
                            If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0009" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0164" Then
                                ' When the column is missing, an empty exempt ID is sent, because
                                ' the placeholder is present under this version condition.
                                If drCsd.Table.Columns.IndexOf("AcINCardPointExemptID") >= 0 Then
                                    .SetParameter("AcINCardPointExemptID", drCsd("AcINCardPointExemptID").ToString)
                                Else
                                    .SetParameter("AcINCardPointExemptID", "")
                                End If
                            End If
                            If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0000" Then
                                .SetParameter("RefundReason", drCsd("RefundReason").ToString)
                                .SetParameter("RefundReasonRemark", drCsd("RefundReasonRemark").ToString)
                                .SetParameter("DiscountReasonRemark", drCsd("DiscountReasonRemark").ToString)
                            End If
                            If SmartUpdaterInfo.Instance.POSVersion >= "2024.3 Build 0002" And SmartUpdaterInfo.Instance.DynaModVersion >= "2024.3 Build 0002" Then
                                ' These are set only under the same version test that appended
                                ' their placeholders.
                                .SetParameter("PriceChangeReason", drCsd("PriceChangeReason").ToString)
                                .SetParameter("PriceChangeReasonRemark", drCsd("PriceChangeReasonRemark").ToString)
                            End If
                        End With
                        ' Detail statements follow the header statement in the order the detail
                        ' procedure returned them.
                        MySqlScript.AppendLine(smcmdCsd1.GenerateScript(smcmdCsd1.SQL, True))
                        '------------------------------------------------------------------------------
                    Next

                    '------------------------------------------------------------------------------
                    ' POS CASH SALES PAYMENT
                    '------------------------------------------------------------------------------
                    Dim sqlcmdPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Exec dbo.pfSyncAcCSMPaymentSelectByKey @DocumentNo#s")
                    ' Payments are read only after the gross check has passed.
                    sqlcmdPayment.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                    Dim dtPayment As DataTable = sqlcmdPayment.ExecuteDataTable()
                    ' Compute over no rows gives DBNull. Its empty text is replaced by 0, just as
                    ' for the item total above.
                    Dim TotalPayment As Object = dtPayment.Compute("SUM(Amount)", "")
                    If TotalPayment.ToString = String.Empty Then
                        TotalPayment = "0"
                    End If
                    ' The payment rows must add up to cash plus card plus other tendered, and
                    ' change is not deducted here. For example, cash 50.00 and card 30.00 need
                    ' payment rows summing to 80.00. On a mismatch the sale is skipped and logged
                    ' the same way as a failed gross check.
                    If (Decimal.Parse(headerrow("AmountCash").ToString) +
                        Decimal.Parse(headerrow("AmountCard").ToString) +
                        Decimal.Parse(headerrow("AmountOther").ToString)) <> Decimal.Parse(TotalPayment) Then
                        ' The figure is tendered minus payment rows, so missing payment rows give
                        ' a positive number.
                        Dim sqlError As String = String.Format("{0} is not upload due to payment amount is not tally ({1}).{2}", headerrow("DocumentNo").ToString, Decimal.Parse(headerrow("AmountCash").ToString) + Decimal.Parse(headerrow("AmountCard").ToString) + Decimal.Parse(headerrow("AmountOther").ToString) - Decimal.Parse(TotalPayment), vbCr)
                        eRscMaster.Add(sqlError)

                        ' This is the same delete-then-insert fail-log script as for the gross
                        ' check, with the payment message as its reason.
                        Dim MySqlScriptCSMFailUploadLog = New StringBuilder
                        MySqlScriptCSMFailUploadLog.AppendLine("SET NOCOUNT ON")
                        MySqlScriptCSMFailUploadLog.AppendLine("SET XACT_ABORT ON")
                        MySqlScriptCSMFailUploadLog.AppendLine("BEGIN TRAN")
                        With MySqlScriptCSMFailUploadLog
                            .AppendLine("Delete AcCSMFailUploadLog Where DocumentNo=@DocumentNo#s ")
                            .AppendLine("Insert Into AcCSMFailUploadLog (DocumentNo,DocumentDate,AcCompanyID,AcLocationID,AcTerminalID,FailureDate,SuccessDate,IsSuccess,Reason)")
                            .AppendLine("Values (@DocumentNo#s,@DocumentDate#d,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,GETDATE(),'1900-01-01','N',@Reason#s)")
                        End With
                        MySqlScriptCSMFailUploadLog.AppendLine("COMMIT")
                        Dim myCommandCSMFailUploadLog As SmartCommand = New SmartCommand(MySqlScriptCSMFailUploadLog.ToString)
                        With myCommandCSMFailUploadLog
                            .SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                            .SetParameter("DocumentDate", headerrow("DocumentDate").ToString)
                            .SetParameter("AcCompanyID", POSCounterCompany)
                            .SetParameter("AcLocationID", POSCounter)
                            .SetParameter("AcTerminalID", headerrow("AcTerminalID").ToString)
                            .SetParameter("Reason", sqlError)
                        End With

                        myCommandCSMFailUploadLog.ExecuteNonQueryCommand(eRscMaster)
                    Else
                        ' Payment rows are sent only after the tally above passes, so the stored
                        ' payments always sum to the tendered amounts.
                        For Each drPayment As DataRow In dtPayment.Rows
                            ' The payment procedure also takes its arguments by position, so
                            ' placeholder order must follow its parameter list.
                            Dim smcmdPayment As SmartCommand = New SmartCommand("Exec dbo.pfSyncAcCSMPaymentInsert @DocumentNo#s, @ItemNo#n, @AcPaymentCode#s, @Amount#n, @CardNo#s, @ApprovalCode#s, @BankCharges#n, @BankName#s, @CardName#s, @IsDepositTransaction#s, @IsDepositVoid#s, @DocumentStatus#s, @DepositNo#s, @DepositDate#t, @DepositTime#t, @CreateBy#s, @EWalletPaymentType#s,@AcStockIDVoucher#s,@AcStockUOMIDVoucher#s,@PaymentInfoDesc#s,@AcTerminalID#s")
                            With smcmdPayment
                                .SetParameter("DocumentNo", drPayment("DocumentNo").ToString)
                                .SetParameter("ItemNo", drPayment("ItemNo").ToString)
                                .SetParameter("AcPaymentCode", drPayment("AcPaymentCode").ToString)
                                ' The amount goes as text, as stored locally.
                                .SetParameter("Amount", drPayment("Amount").ToString)
                                .SetParameter("CardNo", drPayment("CardNo").ToString)
                                .SetParameter("ApprovalCode", drPayment("ApprovalCode").ToString)
                                .SetParameter("BankCharges", drPayment("BankCharges").ToString)
                                .SetParameter("BankName", drPayment("BankName").ToString)
                                .SetParameter("CardName", drPayment("CardName").ToString)
                                ' The sale's normalised flags, not any flags on the payment row,
                                ' are sent with every payment.
                                .SetParameter("IsDepositTransaction", IsDeposit)
                                .SetParameter("IsDepositVoid", IsVoidDeposit)
                                .SetParameter("DocumentStatus", DocumentStatus)
                                .SetParameter("DepositNo", drPayment("DepositNo").ToString)
                                ' An empty deposit date or time goes up as a fixed placeholder
                                ' date rather than null.
                                If drPayment("DepositDate").ToString = String.Empty Then
                                    ' A payment's empty deposit date becomes 1900-01-01, unlike
                                    ' the 3000-01-01 used for an empty collection date on the
                                    ' header.
                                    .SetParameter("DepositDate", "1900-01-01")
                                Else
                                    .SetParameter("DepositDate", drPayment("DepositDate").ToString)
                                End If
                                If drPayment("DepositTime").ToString = String.Empty Then
                                    .SetParameter("DepositTime", "1900-01-01")
                                Else
                                    .SetParameter("DepositTime", drPayment("DepositTime").ToString)
                                End If
                                .SetParameter("CreateBy", drPayment("CreateBy").ToString)
                                ' The e-wallet type and voucher stock fields go as stored.
                                .SetParameter("EWalletPaymentType", drPayment("EWalletPaymentType").ToString)
                                .SetParameter("AcStockIDVoucher", drPayment("AcStockIDVoucher").ToString)
                                .SetParameter("AcStockUOMIDVoucher", drPayment("AcStockUOMIDVoucher").ToString)
                                ' Below this POS version PaymentInfoDesc and the terminal are sent
                                ' empty. Otherwise the terminal comes from the row's Terminal
                                ' column, not from the header.
                                If SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0137" Then
                                    .SetParameter("PaymentInfoDesc", drPayment("PaymentInfoDesc").ToString)
                                    .SetParameter("AcTerminalID", drPayment("Terminal").ToString)
                                Else
                                    .SetParameter("PaymentInfoDesc", String.Empty)
                                    .SetParameter("AcTerminalID", String.Empty)
                                End If
                            End With
                            ' Payment statements follow the details inside the same named
                            ' transaction.
                            MySqlScript.AppendLine(smcmdPayment.GenerateScript(smcmdPayment.SQL, True))
                        Next
                        '------------------------------------------------------------------------------

                        '------------------------------------------------------------------------------
                        ' POS CASH SALES ITEM BONUS POINT PLAN
                        '------------------------------------------------------------------------------
                        Dim sqlcmdBonusPoint As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSDItemBonusPointPlan Where DocumentNo=@DocumentNo#s")
                        ' Bonus point rows are read by document number alone, after the payment
                        ' tally has passed.
                        sqlcmdBonusPoint.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                        Dim dtBonusPoint As DataTable = sqlcmdBonusPoint.ExecuteDataTable
                        For Each drBonusPoint As DataRow In dtBonusPoint.Rows
                            Dim smcmdBonusPoint As New SmartCommand("Exec dbo.pfSyncAcCSDItemBonusPointPlanInsert @DocumentNo#s,@ItemNo#n,@ItemNoD#n,@AcINCardBonusPointPlanMID#s,@ItemBonusPointMultiplier#n ")
                            With smcmdBonusPoint
                                .SetParameter("DocumentNo", drBonusPoint("DocumentNo").ToString)
                                ' Both item numbers are converted to Int32, so a null in either
                                ' throws and stops the run.
                                .SetParameter("ItemNo", Convert.ToInt32(drBonusPoint("ItemNo")))
                                .SetParameter("ItemNoD", Convert.ToInt32(drBonusPoint("ItemNoD")))
                                .SetParameter("AcINCardBonusPointPlanMID", drBonusPoint("AcINCardBonusPointPlanMID").ToString)
                                .SetParameter("ItemBonusPointMultiplier", Convert.ToDouble(Convert.ToDecimal(drBonusPoint("ItemBonusPointMultiplier"))))
                            End With
                            ' Bonus point statements follow the payments in the sale's script.
                            MySqlScript.AppendLine(smcmdBonusPoint.GenerateScript(smcmdBonusPoint.SQL, True))
                        Next

                        '------------------------------------------------------------------------------
                        ' POS CASH SALES STOCK REMARK
                        '------------------------------------------------------------------------------
                        Dim sqlcmdStockRemark As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSDStockRemark Where DocumentNo=@DocumentNo#s")
                        sqlcmdStockRemark.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                        Dim dtStockRemark As DataTable = sqlcmdStockRemark.ExecuteDataTable
                        For Each drStockRemark As DataRow In dtStockRemark.Rows
                            ' Here ItemNo goes into a text slot, unlike the numeric ItemNo of the
                            ' detail and bonus statements.
                            Dim smcmdStockRemark As New SmartCommand("Exec dbo.pfSyncAcCSDStockRemarkInsert @DocumentNo#s,@ItemNo#s,@AcStockRemarkTemplateDID#s,@AcStockRemarkTemplateMID#s,@ParamValue#s,@IsDepositTransaction#s,@DocumentStatus#s,@IsDepositVoid#s")
                            With smcmdStockRemark
                                .SetParameter("DocumentNo", drStockRemark("DocumentNo").ToString)
                                .SetParameter("ItemNo", drStockRemark("ItemNo").ToString)
                                .SetParameter("AcStockRemarkTemplateDID", drStockRemark("AcStockRemarkTemplateDID").ToString)
                                .SetParameter("AcStockRemarkTemplateMID", drStockRemark("AcStockRemarkTemplateMID").ToString)
                                .SetParameter("ParamValue", drStockRemark("ParamValue").ToString)
                                ' Remark rows carry the sale's normalised deposit flag, status and
                                ' void flag.
                                .SetParameter("IsDepositTransaction", IsDeposit)
                                .SetParameter("DocumentStatus", DocumentStatus)
                                .SetParameter("IsDepositVoid", IsVoidDeposit)
                            End With
                            MySqlScript.AppendLine(smcmdStockRemark.GenerateScript(smcmdStockRemark.SQL, True))
                        Next

                        '------------------------------------------------------------------------------
                        ' POS CASH SALES MEMBER POINT
                        '------------------------------------------------------------------------------
                        If DocumentStatus = "C" And IsVoidDeposit <> "Y" Then
                            ' Sales under the customer code CASH carry no member points.
                            If headerrow("AcCustomerID").ToString = "CASH" Then
                                'do nothing
                            Else
                                ' Member point rows are fetched by document number only. The
                                ' header's customer is tested above but not passed.
                                Dim sqlcmdMemberPoint As SmartSQLClientCommand = New SmartSQLClientCommand("Exec pfSyncAcCSMMemberPointSelectByKey @DocumentNo#s")
                                sqlcmdMemberPoint.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                                Dim dtMemberPoint As DataTable = sqlcmdMemberPoint.ExecuteDataTable
                                For Each drMemberPoint As DataRow In dtMemberPoint.Rows
                                    ' Positional arguments again; the text order must match the
                                    ' member point procedure.
                                    Dim smcmdMemberPoint As New SmartCommand("Exec pfSyncAcCSMMemberPointInsert @DocumentNo#s, @AcCustomerID#s, @DocumentDate#t, @Point1#n, @Point2#n, @Point3#n, @Point4#n, @PointMethod#s, @AllowPoint#s,  @PointExcludeDiscount#s, @PointAmount#n, @PointRate#n, @PointCollect#n")
                                    With smcmdMemberPoint
                                        ' The member point row's own DocumentNo and dates are
                                        ' used, not the header's.
                                        .SetParameter("DocumentNo", drMemberPoint("DocumentNo").ToString)
                                        ' The source column CardId fills AcCustomerID, and Points
                                        ' fills PointRate.
                                        .SetParameter("AcCustomerID", drMemberPoint("CardId").ToString)
                                        .SetParameter("DocumentDate", drMemberPoint("DocumentDate").ToString)
                                        .SetParameter("Point1", drMemberPoint("Point1").ToString)
                                        .SetParameter("Point2", drMemberPoint("Point2").ToString)
                                        .SetParameter("Point3", drMemberPoint("Point3").ToString)
                                        .SetParameter("Point4", drMemberPoint("Point4").ToString)
                                        .SetParameter("PointMethod", drMemberPoint("PointMethod").ToString)
                                        .SetParameter("AllowPoint", drMemberPoint("AllowPoint").ToString)
                                        .SetParameter("PointExcludeDiscount", drMemberPoint("PointExcludeDiscount").ToString)
                                        ' The point amount and collect values go as text, copied
                                        ' from the local row.
                                        .SetParameter("PointAmount", drMemberPoint("PointAmount").ToString)
                                        .SetParameter("PointRate", drMemberPoint("Points").ToString)
                                        .SetParameter("PointCollect", drMemberPoint("PointCollect").ToString)
                                    End With
                                    MySqlScript.AppendLine(smcmdMemberPoint.GenerateScript(smcmdMemberPoint.SQL, True))
                                Next
                            End If

                            '------------------------------------------------------------------------------
                            ' POS CASH SALES PROMOTION
                            '------------------------------------------------------------------------------
                            Dim sqlcmd4 As SmartSQLClientCommand = New SmartSQLClientCommand("Exec pfSyncAcCSDPromotionTypeSelectByKey @DocumentNo#s")
                            ' Promotion and serial rows sit inside the completed, non-voided
                            ' branch. Customer CASH still gets them; open sales and voided
                            ' deposits do not.
                            sqlcmd4.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                            Dim dt4 As DataTable = sqlcmd4.ExecuteDataTable
                            For Each dr4 As DataRow In dt4.Rows
                                ' Promotion rows go through their insert procedure by position,
                                ' with the voucher fields last.
                                Dim smcmd4 As SmartCommand = New SmartCommand("Exec pfSyncAcCSDPromotionTypeInsert @DocumentNo#s, @ItemNo#n, @AcPromotionSettingID#s, @PromotionPlanID#s, @PromotionSchID#s, @PromotionBatchID#s, @DiscountValue#n, @AcStockIDVoucher#s, @AcStockUOMIDVoucher#s, @VoucherValue#n")
                                With smcmd4
                                    .SetParameter("DocumentNo", dr4("DocumentNo").ToString)
                                    .SetParameter("ItemNo", dr4("ItemNo").ToString)
                                    .SetParameter("AcPromotionSettingID", dr4("AcPromotionSettingID").ToString)
                                    .SetParameter("PromotionPlanID", dr4("PromotionPlanID").ToString)
                                    .SetParameter("PromotionSchID", dr4("PromotionSchID").ToString)
                                    .SetParameter("PromotionBatchID", dr4("PromotionBatchID").ToString)
                                    .SetParameter("DiscountValue", dr4("DiscountValue").ToString)
                                    .SetParameter("AcStockIDVoucher", dr4("AcStockIDVoucher").ToString)
                                    .SetParameter("AcStockUOMIDVoucher", dr4("AcStockUOMIDVoucher").ToString)
                                    .SetParameter("VoucherValue", dr4("VoucherValue").ToString)
                                End With
                                MySqlScript.AppendLine(smcmd4.GenerateScript(smcmd4.SQL, True))
                            Next

                            '------------------------------------------------------------------------------
                            ' POS CASH SALES SERIAL
                            '------------------------------------------------------------------------------
                            Dim sqlcmd6 As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSDSerial Where DocumentNo = @DocumentNo#s")
                            ' Serial rows are selected straight from AcCSDSerial by document
                            ' number.
                            sqlcmd6.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                            Dim dt6 As DataTable = sqlcmd6.ExecuteDataTable
                            For Each dr6 As DataRow In dt6.Rows
                                Dim smcmd6 As SmartCommand = New SmartCommand("Exec pfSyncAcCSDSerialInsert @DocumentNo#s,@ItemNo#n,@ItemDisplaySeq#n,@AcCompanyID#s,@AcStockID#s,@AcStockUOMID#s,@StockSerialNumber#s,@ItemQuantity#n,@ItemRemark1#s,@ItemRemark2#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n")
                                With smcmd6
                                    .SetParameter("DocumentNo", dr6("DocumentNo").ToString)
                                    .SetParameter("ItemNo", dr6("ItemNo").ToString)
                                    .SetParameter("ItemDisplaySeq", dr6("ItemDisplaySeq").ToString)
                                    ' The company again comes from the local settings, not from
                                    ' the serial row.
                                    .SetParameter("AcCompanyID", POSCounterCompany)
                                    .SetParameter("AcStockID", dr6("AcStockID").ToString)
                                    .SetParameter("AcStockUOMID", dr6("AcStockUOMID").ToString)
                                    .SetParameter("StockSerialNumber", dr6("StockSerialNumber").ToString)
                                    .SetParameter("ItemQuantity", dr6("ItemQuantity").ToString)
                                    .SetParameter("ItemRemark1", dr6("ItemRemark1").ToString)
                                    .SetParameter("ItemRemark2", dr6("ItemRemark2").ToString)
                                    .SetParameter("CreateBy", dr6("CreateBy").ToString)
                                    ' CreateDate and EditDate are passed as raw column values
                                    ' rather than as text.
                                    .SetParameter("CreateDate", dr6("CreateDate"))
                                    .SetParameter("EditBy", dr6("EditBy").ToString)
                                    .SetParameter("EditDate", dr6("EditDate"))
                                    ' Unlike the header and detail rows, the serial row keeps its
                                    ' own Stamp value.
                                    .SetParameter("Stamp", dr6("Stamp").ToString)
                                End With
                                MySqlScript.AppendLine(smcmd6.GenerateScript(True))
                            Next
                        End If

                        '------------------------------------------------------------------------------
                        ' INCARD POINTS UPLOAD
                        '------------------------------------------------------------------------------
                        If headerrow("InCardNo").ToString <> String.Empty Then
                            ' This statement is sent for every sale with a card number, whatever
                            ' its status or deposit state, because this block sits outside the
                            ' completed-sale branch.
                            Dim smcmdIncardPoint As SmartCommand = New SmartCommand("Exec pfSyncAcCSMINCardPointInsert @DocumentNo#s,@AcCustomerID#s,@DocumentDate#t,@InCardNo#s,@InCardName#s,@InCardOpenPointBalance#n,@InCardPointCollect#n,@InCardPointBalance#n,@InCardAmountAvailable#n,@InCardSaleApprovalNo#s,@InCardRedeemApprovalNo#s,@InCardRedeemAmount#n,@InCardPointRedeem#n,@ReceiptNo#s")
                            With smcmdIncardPoint
                                .SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                                .SetParameter("AcCustomerID", headerrow("AcCustomerID").ToString)
                                .SetParameter("DocumentDate", headerrow("DocumentDate").ToString)
                                .SetParameter("InCardNo", headerrow("InCardNo").ToString)
                                .SetParameter("InCardName", headerrow("InCardName").ToString)
                                ' The InCard balances go as text here, while the header statement
                                ' sent the same columns converted to Double.
                                .SetParameter("InCardOpenPointBalance", headerrow("InCardOpenPointBalance").ToString)
                                .SetParameter("InCardPointCollect", headerrow("InCardPointCollect").ToString)
                                .SetParameter("InCardPointBalance", headerrow("InCardPointBalance").ToString)
                                .SetParameter("InCardAmountAvailable", headerrow("InCardAmountAvailable").ToString)
                                .SetParameter("InCardSaleApprovalNo", headerrow("InCardSaleApprovalNo").ToString)
                                .SetParameter("InCardRedeemApprovalNo", headerrow("InCardRedeemApprovalNo").ToString)
                                .SetParameter("InCardRedeemAmount", headerrow("InCardRedeemAmount").ToString)
                                .SetParameter("InCardPointRedeem", headerrow("InCardPointRedeem").ToString)
                                .SetParameter("ReceiptNo", headerrow("ReceiptNo").ToString)
                            End With
                            MySqlScript.AppendLine(smcmdIncardPoint.GenerateScript(smcmdIncardPoint.SQL, True))

                            ' Renewal rows must match both the invoice number and the header's
                            ' card number, so renewals for another card on the same document are
                            ' not sent.
                            Dim sqlcmdInCardRenew As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcInCardRenew Where InvoiceNo=@DocumentNo#s And CardNo=@InCardNo#s")
                            sqlcmdInCardRenew.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                            sqlcmdInCardRenew.SetParameter("InCardNo", headerrow("InCardNo").ToString)
                            Dim dtInCardRenew As DataTable = sqlcmdInCardRenew.ExecuteDataTable
                            For Each drInCardRenew As DataRow In dtInCardRenew.Rows
                                ' This is a direct INSERT into the target table rather than a
                                ' procedure call; each local row becomes one new row there.
                                Dim smcmdInCardRenew As New SmartCommand("Insert Into AcInCardRenew (MerchantID,TerminalID,SecureCode,InvoiceNo,CardNo,StaffId,RenewalYear,RegDate,ApprovalNo,Name,Expiry)Values (@MerchantID#s,@TerminalID#s,@SecureCode#s,@InvoiceNo#s,@CardNo#s,@StaffId#s,@RenewalYear#s,@RegDate#t,@ApprovalNo#s,@Name#s,@Expiry#t)")
                                With smcmdInCardRenew
                                    .SetParameter("MerchantID", drInCardRenew("MerchantID").ToString)
                                    .SetParameter("TerminalID", drInCardRenew("TerminalID").ToString)
                                    .SetParameter("SecureCode", drInCardRenew("SecureCode").ToString)
                                    .SetParameter("InvoiceNo", drInCardRenew("InvoiceNo").ToString)
                                    .SetParameter("CardNo", drInCardRenew("CardNo").ToString)
                                    .SetParameter("StaffId", drInCardRenew("StaffId").ToString)
                                    .SetParameter("RenewalYear", drInCardRenew("RenewalYear").ToString)
                                    .SetParameter("RegDate", drInCardRenew("RegDate").ToString)
                                    .SetParameter("ApprovalNo", drInCardRenew("ApprovalNo").ToString)
                                    .SetParameter("Name", drInCardRenew("Name").ToString)
                                    .SetParameter("Expiry", drInCardRenew("Expiry").ToString)
                                    .SetParameter("MerchantID", drInCardRenew("MerchantID").ToString)
                                End With
                                MySqlScript.AppendLine(smcmdInCardRenew.GenerateScript(smcmdInCardRenew.SQL, True))
                            Next

                            ' Prepaid and stamp rows are selected by document number alone, with
                            ' no card-number filter.
                            Dim sqlcmdInCardPrePaidTrx As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSMInCardPrePaidTrx Where DocumentNo=@DocumentNo#s")
                            sqlcmdInCardPrePaidTrx.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                            Dim dtInCardPrePaidTrx As DataTable = sqlcmdInCardPrePaidTrx.ExecuteDataTable
                            For Each drInCardPrePaid As DataRow In dtInCardPrePaidTrx.Rows
                                ' All credit values go into text slots.
                                Dim smcmdInCardPrePaid As New SmartCommand("Insert Into AcCSMInCardPrePaidTrx(DocumentNo,InCardTrxType,InCardNo,InCardOpenCredit,InCardCredit,InCardCreditBalance,InCardCreditApprovalNo)Values (@DocumentNo#s,@InCardTrxType#s,@InCardNo#s,@InCardOpenCredit#s,@InCardCredit#s,@InCardCreditBalance#s,@InCardCreditApprovalNo#s)")
                                With smcmdInCardPrePaid
                                    .SetParameter("DocumentNo", drInCardPrePaid("DocumentNo").ToString)
                                    .SetParameter("InCardTrxType", drInCardPrePaid("InCardTrxType").ToString)
                                    .SetParameter("InCardNo", drInCardPrePaid("InCardNo").ToString)
                                    .SetParameter("InCardOpenCredit", drInCardPrePaid("InCardOpenCredit").ToString)
                                    .SetParameter("InCardCredit", drInCardPrePaid("InCardCredit").ToString)
                                    .SetParameter("InCardCreditBalance", drInCardPrePaid("InCardCreditBalance").ToString)
                                    .SetParameter("InCardCreditApprovalNo", drInCardPrePaid("InCardCreditApprovalNo").ToString)
                                End With
                                MySqlScript.AppendLine(smcmdInCardPrePaid.GenerateScript(smcmdInCardPrePaid.SQL, True))
                            Next

                            Dim sqlcmdInCardStampTrx As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSMInCardStampTrx Where DocumentNo=@DocumentNo#s")
                            sqlcmdInCardStampTrx.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                            Dim dtInCardStampTrx As DataTable = sqlcmdInCardStampTrx.ExecuteDataTable
                            For Each drInCardStamp As DataRow In dtInCardStampTrx.Rows
                                ' The stamp ID is the last column and is copied as stored.
                                Dim smcmdInCardStamp As New SmartCommand("Insert Into AcCSMInCardStampTrx(DocumentNo,InCardTrxType,InCardNo,InCardOpenStamp,InCardStamp,InCardStampBalance,InCardStampApprovalNo,AcINCardStampID)Values (@DocumentNo#s,@InCardTrxType#s,@InCardNo#s,@InCardOpenStamp#s,@InCardStamp#s,@InCardStampBalance#s,@InCardStampApprovalNo#s,@AcINCardStampID#s)")
                                With smcmdInCardStamp
                                    .SetParameter("DocumentNo", drInCardStamp("DocumentNo").ToString)
                                    .SetParameter("InCardTrxType", drInCardStamp("InCardTrxType").ToString)
                                    .SetParameter("InCardNo", drInCardStamp("InCardNo").ToString)
                                    .SetParameter("InCardOpenStamp", drInCardStamp("InCardOpenStamp").ToString)
                                    .SetParameter("InCardStamp", drInCardStamp("InCardStamp").ToString)
                                    .SetParameter("InCardStampBalance", drInCardStamp("InCardStampBalance").ToString)
                                    .SetParameter("InCardStampApprovalNo", drInCardStamp("InCardStampApprovalNo").ToString)
                                    .SetParameter("AcINCardStampID", drInCardStamp("AcINCardStampID").ToString)
                                End With
                                MySqlScript.AppendLine(smcmdInCardStamp.GenerateScript(smcmdInCardStamp.SQL, True))
                            Next


                        End If

                        '------------------------------------------------------------------------------
                        ' Update Success Upload in AcCSMFailUploadLog
                        Dim smcmdUpdateAcCSMFailUploadLogSuccessDate As SmartCommand = New SmartCommand("Update AcCSMFailUploadLog Set SuccessDate=GETDATE(),IsSuccess='Y' Where DocumentNo=@DocumentNo#s")
                        ' Only the document number is needed: the update targets the failure log
                        ' row written by an earlier failed attempt.
                        smcmdUpdateAcCSMFailUploadLogSuccessDate.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                        ' When no failure row exists for the document, this update changes
                        ' nothing, so a sale that never failed leaves no log row.
                        MySqlScript.AppendLine(smcmdUpdateAcCSMFailUploadLogSuccessDate.GenerateScript(False))

                        '------------------------------------------------------------------------------
                        If IsDeposit = "Y" Then
                            ' Deposit posting is added for any deposit sale, voided or not, and
                            ' always ahead of the cash-sales posting calls.
                            Dim smScriptPostCusDepositCashSales As SmartCommand = New SmartCommand("Exec pfPostCusDepositCashSales @DocumentNo#s")
                            ' The deposit number, not the sale number, fills this procedure's
                            ' @DocumentNo.
                            smScriptPostCusDepositCashSales.SetParameter("DocumentNo", headerrow("DepositNo").ToString)
                            MySqlScript.AppendLine(smScriptPostCusDepositCashSales.GenerateScript(False))
                        End If

                        ' The posting calls are collected in a separate builder, so that one
                        ' SetParameter below fills @DocumentNo in all of them at once.
                        Dim mySqlScriptPostCashSales = New StringBuilder
                        ' A voided deposit gets no posting. For other sales the posting state is
                        ' always reset. The posting procedures themselves run here only when batch
                        ' posting of POS cash sales is off, and then in this order within the same
                        ' transaction.
                        If IsVoidDeposit = "N" Then
                            ' 'RESET' is written into the text as a literal, so it is not a
                            ' parameter.
                            mySqlScriptPostCashSales.AppendLine("Exec dbo.pfPostCusCashSalesPostingState @DocumentNo#s, 'RESET'")
                            ' With batch posting enabled, only the reset goes into the script and
                            ' the other posting calls are left out.
                            If s.IsEnabledBatchPostingPOSCashSales = False Then
                                mySqlScriptPostCashSales.AppendLine("Exec dbo.pfPostCusCashSalesMatching @DocumentNo#s")
                                mySqlScriptPostCashSales.AppendLine("Exec dbo.pfPostCusCashSalesAccount @DocumentNo#s")
                                mySqlScriptPostCashSales.AppendLine("Exec dbo.pfPostCusCashSalesAccountGST @DocumentNo#s")
                                mySqlScriptPostCashSales.AppendLine("Exec dbo.pfPostCusCashSalesGST @DocumentNo#s")
                                mySqlScriptPostCashSales.AppendLine("Exec dbo.pfPostCusCashSalesMemberPoint @DocumentNo#s")
                                mySqlScriptPostCashSales.AppendLine("Exec dbo.pfPostCusCashSalesCaringSAP @DocumentNo#s")
                            End If
                        End If
                        ' The posting text is empty only for a voided deposit, and then nothing is
                        ' appended.
                        If mySqlScriptPostCashSales.Length > 0 Then
                            Dim myCommand As SmartCommand = New SmartCommand(mySqlScriptPostCashSales.ToString)
                            ' This fills every @DocumentNo in the posting text with the sale
                            ' number, unlike the deposit posting above.
                            myCommand.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                            MySqlScript.AppendLine(myCommand.GenerateScript(False))
                        End If

                        ' COMMIT is appended only on this path. A sale that fails the gross or
                        ' payment tally never gets a complete script, and its script is never
                        ' sent.
                        MySqlScript.AppendLine("COMMIT TRAN POS_CASH_SALES")

                        ' The counter shows the bar position over its maximum, so for the third of
                        ' ten sales it reads 3/10.
                        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync [{0}]..{1}/{2}", headerrow("DocumentNo").ToString, pbarMaster.Position.ToString, pbarMaster.Properties.Maximum))
                        Application.DoEvents()

                        ' Only the sending below is guarded per sale. Any exception while building
                        ' this sale's script, such as a null amount or an unresolved tax ID, would
                        ' have reached the outer Catch instead.
                        Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
                        Try
                            ' The whole sale, from the settings lines to the COMMIT, goes to the
                            ' server as one batch.
                            Dim scmd = New SmartCommand(MySqlScript.ToString)
                            ' A fresh list per sale, so the duplicate-key check reads only this
                            ' sale's error text.
                            Dim callError As SmartAccErrMsgList = New SmartAccErrMsgList
                            scmd.ExecuteNonQueryCommand(callError)
                            ' pfSyncAcCSMUpdateSync runs only when the whole upload script
                            ' reported no error, and outside its transaction. Its own errors are
                            ' reported against the document without undoing the upload.
                            If callError.Count = 0 Then
                                ' The update-sync call is a plain SqlCommand of type
                                ' StoredProcedure run through SmartSQLClient, not a generated
                                ' script.
                                Dim sql0 As New SqlCommand
                                sql0.CommandType = CommandType.StoredProcedure
                                sql0.CommandText = "pfSyncAcCSMUpdateSync"
                                Using sqlcmd0 As SqlCommand = sql0
                                    ' The parameter value is the raw column object, not its text.
                                    sqlcmd0.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = headerrow("DocumentNo")
                                    ' eRsc is replaced by the error list this call returns.
                                    eRsc = SmartSQLClient.Instance.ExecuteNonQuery(sqlcmd0)
                                    ' An entry is added only on error, prefixed with the document
                                    ' number.
                                    If eRsc.Count > 0 Then
                                        eRscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRsc.Text & vbCr)
                                    End If
                                End Using
                            Else
                                ' A primary key clash on AcCSM means a header with this DocumentNo
                                ' is already stored at the target. This path is chosen by finding
                                ' the constraint name PK_AcCSM in the error text, so a different
                                ' constraint name on the server sends every duplicate down the
                                ' generic failure branch below.
                                If callError.Text.Contains("Violation of PRIMARY KEY constraint 'PK_AcCSM'") Then
                                    Dim eRsc2 As SmartAccErrMsgList = New SmartAccErrMsgList
                                    ' Reads the stored header through SmartCommand to compare its
                                    ' DocumentTime with the local row.
                                    Dim SmartCommand As SmartCommand = New SmartCommand("Select DocumentTime From AcCSM Where DocumentNo=@DocumentNo#s")
                                    SmartCommand.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                                    ' Errors from this read go into eRsc2 and are never added to
                                    ' the run's list.
                                    Dim dtAcCSM As DataTable = SmartCommand.ExecuteDataTable(eRsc2)
                                    ' When the stored header cannot be read back, nothing is
                                    ' logged or added to the error list for this sale.
                                    If dtAcCSM.Rows.Count > 0 Then
                                        ' The same DocumentNo with the same DocumentTime is taken
                                        ' as this very sale already uploaded, so only
                                        ' pfSyncAcCSMUpdateSync runs and nothing is re-sent. A
                                        ' different time means another sale holds this number;
                                        ' that case is logged as a failure and the stored sale is
                                        ' left untouched. Both times are compared as text.
                                        If dtAcCSM.Rows(0)("DocumentTime").ToString = headerrow("DocumentTime").ToString Then
                                            ' This is the same update-sync call as on the success
                                            ' path, with its errors reported the same way.
                                            Dim sql0 As New SqlCommand
                                            sql0.CommandType = CommandType.StoredProcedure
                                            sql0.CommandText = "pfSyncAcCSMUpdateSync"
                                            Using sqlcmd0 As SqlCommand = sql0
                                                sqlcmd0.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = headerrow("DocumentNo")
                                                eRsc = SmartSQLClient.Instance.ExecuteNonQuery(sqlcmd0)
                                                If eRsc.Count > 0 Then
                                                    eRscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRsc.Text & vbCr)
                                                End If
                                            End Using
                                        Else
                                            ' The stored sale stays untouched; only the failure
                                            ' log is rewritten, in its own transaction.
                                            Dim MySqlScriptCSMFailUploadLog = New StringBuilder
                                            MySqlScriptCSMFailUploadLog.AppendLine("SET NOCOUNT ON")
                                            MySqlScriptCSMFailUploadLog.AppendLine("SET XACT_ABORT ON")
                                            MySqlScriptCSMFailUploadLog.AppendLine("BEGIN TRAN")
                                            With MySqlScriptCSMFailUploadLog
                                                .AppendLine("Delete AcCSMFailUploadLog Where DocumentNo=@DocumentNo#s ")
                                                .AppendLine("Insert Into AcCSMFailUploadLog (DocumentNo,DocumentDate,AcCompanyID,AcLocationID,AcTerminalID,FailureDate,SuccessDate,IsSuccess,Reason)")
                                                .AppendLine("Values (@DocumentNo#s,@DocumentDate#d,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,GETDATE(),'1900-01-01','N',@Reason#s)")
                                            End With
                                            MySqlScriptCSMFailUploadLog.AppendLine("COMMIT")
                                            Dim myCommandCSMFailUploadLog As SmartCommand = New SmartCommand(MySqlScriptCSMFailUploadLog.ToString)
                                            With myCommandCSMFailUploadLog
                                                .SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                                                .SetParameter("DocumentDate", headerrow("DocumentDate").ToString)
                                                .SetParameter("AcCompanyID", POSCounterCompany)
                                                .SetParameter("AcLocationID", POSCounter)
                                                .SetParameter("AcTerminalID", headerrow("AcTerminalID").ToString)
                                                ' The reason here is the server's error text rather
                                                ' than a composed message.
                                                .SetParameter("Reason", callError.Text)
                                            End With
                                            myCommandCSMFailUploadLog.ExecuteNonQueryCommand(eRscMaster)

                                            ' The server error text becomes both the logged reason
                                            ' and the entry in the caller's list.
                                            eRscMaster.Add(headerrow("DocumentNo").ToString & " - " & callError.Text & vbCr)
                                        End If
                                    End If
                                Else
                                    ' Any other server error is logged to AcCSMFailUploadLog with
                                    ' its text as the reason, and the sale's whole transaction has
                                    ' already been rolled back.
                                    Dim tempFailedDocument = headerrow("DocumentNo").ToString & " - " & callError.Text & vbCr

                                    ' The log is written after the sale's transaction has already
                                    ' ended, so it is stored even though the sale is not.
                                    Dim MySqlScriptCSMFailUploadLog = New StringBuilder
                                    MySqlScriptCSMFailUploadLog.AppendLine("SET NOCOUNT ON")
                                    MySqlScriptCSMFailUploadLog.AppendLine("SET XACT_ABORT ON")
                                    MySqlScriptCSMFailUploadLog.AppendLine("BEGIN TRAN")
                                    With MySqlScriptCSMFailUploadLog
                                        .AppendLine("Delete AcCSMFailUploadLog Where DocumentNo=@DocumentNo#s ")
                                        .AppendLine("Insert Into AcCSMFailUploadLog (DocumentNo,DocumentDate,AcCompanyID,AcLocationID,AcTerminalID,FailureDate,SuccessDate,IsSuccess,Reason)")
                                        .AppendLine("Values (@DocumentNo#s,@DocumentDate#d,@AcCompanyID#s,@AcLocationID#s,@AcTerminalID#s,GETDATE(),'1900-01-01','N',@Reason#s)")
                                    End With
                                    MySqlScriptCSMFailUploadLog.AppendLine("COMMIT")
                                    Dim myCommandCSMFailUploadLog As SmartCommand = New SmartCommand(MySqlScriptCSMFailUploadLog.ToString)
                                    With myCommandCSMFailUploadLog
                                        .SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                                        .SetParameter("DocumentDate", headerrow("DocumentDate").ToString)
                                        .SetParameter("AcCompanyID", POSCounterCompany)
                                        .SetParameter("AcLocationID", POSCounter)
                                        .SetParameter("AcTerminalID", headerrow("AcTerminalID").ToString)
                                        ' The server's error text is stored as the reason, just as
                                        ' in the duplicate branch.
                                        .SetParameter("Reason", callError.Text)
                                    End With

                                    myCommandCSMFailUploadLog.ExecuteNonQueryCommand(eRscMaster)

                                    eRscMaster.Add(tempFailedDocument)
                                End If
                            End If
                        Catch ex As Exception
                            ' The full exception text, with its stack trace, becomes part of the
                            ' entry, prefixed with the document number.
                            eRsc.Add(ex.ToString)
                            eRscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRsc.Text & vbCr)
                        End Try
                    End If  ' Check payment amount tally
                End If
            Next

            ' These three steps run only when both sales passes finished without an exception
            ' reaching the outer Catch.
            SyncRazerDirectPaymentLink(pbarMaster, lblProgressStatus, eRscMaster)

            SyncSurveyResult(pbarMaster, lblProgressStatus, eRscMaster)

            ' Each of these steps writes its end log from the whole list, so errors from members
            ' and sales appear again in their end entries.
            SyncFullTaxInvoice(pbarMaster, lblProgressStatus, eRscMaster)

            '------------------------------------------------------------------------------
            If eRscMaster.Count > 0 Then
                ' The end entry repeats every error gathered in the run, including those the
                ' earlier steps already logged.
                SmartFileLogger.Instance.WriteToLog(String.Format("End Cash Sales {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog(String.Format("End Cash Sales {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
            Else
                SmartFileLogger.Instance.WriteToLog("End Cash Sales", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog("End Cash Sales", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
            End If

        Catch ex As Exception
            ' Only the message is kept here, without the stack trace that the per-sale handler
            ' records.
            eRscMaster.Add(ex.Message)
            If eRscMaster.Count > 0 Then
                ' The text starts with End alone, which sets an aborted run apart from the End
                ' Cash Sales text of a finished run.
                SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
            End If
            ' The bar is moved to its maximum, so it shows the run as finished even though later
            ' records were skipped.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        Finally
            ' This runs on both paths, so the label is back to its idle text whenever the method
            ' returns.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Uploads members returned by pfSyncAcCardSelect one at a time. An InCard customer row is
    ''' added first for InCard members, and pfSyncAcCardUpdateSync is called after each member is
    ''' sent. Errors are added to the list passed in by the caller.
    ''' </summary>
    Private Sub SyncNewMember(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        ' The label changes at once, before the member query runs.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Prepare new members upload..."))

        Dim sqlcmd As SmartSQLClientCommand = New SmartSQLClientCommand("Exec pfSyncAcCardSelect")
        ' The member rows overwrite dtServerData, and SynchronizeData overwrites it again with
        ' sales headers once this method returns.
        dtServerData = sqlcmd.ExecuteDataTable(erscMaster)

        Dim cnt As Integer = dtServerData.Rows.Count
        Dim rowno As Integer = 0

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, cnt)

        ' The start entry gives the member count under the cash-sales batch title, so member and
        ' sales entries share one batch.
        SmartFileLogger.Instance.WriteToLog(String.Format("Start New Member ({0}) records", cnt.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start New Member ({0}) records", cnt.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each headerrow As DataRow In dtServerData.Rows
            rowno = rowno + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' The status names the member by its Code column. Code is also sent as the customer ID
            ' and, for InCard members, as the card number.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync member [{0}]..{1}/{2}", headerrow("Code").ToString, rowno.ToString, cnt.ToString))
            Application.DoEvents()

            ' Each member gets one script: an optional card row followed by the customer
            ' statement.
            Dim MySqlScript = New StringBuilder
            ' The procedure takes its arguments by position, so the placeholder order must follow
            ' its parameter list.
            Dim sycmd As SmartCommand = New SmartCommand("Exec pfSyncAcCustomerAddNewOnly @AcCustomerID#s,@AcCustomerName#s,@AcTermID#s,@AcAreaID#s,@AcCusGroupID#s,@AcCusUDGroupID#s,@BillingAddress1#s,@BillingAddress2#s,@BillingAddress3#s,@BillingAddress4#s,@BillingTel1#s,@BillingTel2#s,@BillingFax1#s,@BillingFax2#s,@BillingPostalCode#s,@BillingContact1#s,@BillingContact2#s,@BillingEmail#s,@BillingHomePage#s,@IsActive#s,@Notes#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@AcCustomerNickName#s,@DateOfBirth#t,@IsMember#s,@Gender#s,@MemberNo#s,@MobileNo#s,@IdentityNo#s,@MemberJoinDate#t,@MemberExpireDate#t,@MemberMarriageDate#t,@AcMemberEthnicID#s,@AcMemberIncomeID#s,@AcMemberOccupationID#s,@MemberPointBalance#n,@MemberPointAccumulated#n,@PriceCode#s,@AcSalesmanID#s,@IsGSTRegister#s,@GSTRegisterNumber#s, @IsAllowCreditSalesForPOS#s, @BusinessRegisterNumber#s, @MemberNotes#s, @AcINCardPackageID#s, @IsOptInEReceipt#s, @Salutation#s, @LastName#s ")
            With sycmd
                .SetParameter("AcCustomerID", headerrow("Code").ToString)
                .SetParameter("AcCustomerName", headerrow("Name").ToString)
                ' A member with no term gets the term CASH.
                If (headerrow("CustomerTermID").ToString = "") Then
                    ' An empty term is replaced; any other term goes as stored.
                    .SetParameter("AcTermID", "CASH")
                Else
                    .SetParameter("AcTermID", headerrow("CustomerTermID").ToString)
                End If
                .SetParameter("AcAreaID", headerrow("Area").ToString)
                .SetParameter("AcCusGroupID", headerrow("CardGroup").ToString)
                ' The user-defined group is always NA. Active and member are always 'Y', Stamp is
                ' 0, and the second fax, postal code, home page and notes are always blank.
                .SetParameter("AcCusUDGroupID", "NA")
                .SetParameter("BillingAddress1", headerrow("Address1").ToString)
                .SetParameter("BillingAddress2", headerrow("Address2").ToString)
                .SetParameter("BillingAddress3", headerrow("Address3").ToString)
                .SetParameter("BillingAddress4", headerrow("Address4").ToString)
                .SetParameter("BillingTel1", headerrow("Tel1").ToString)
                .SetParameter("BillingTel2", headerrow("Tel2").ToString)
                .SetParameter("BillingFax1", headerrow("Fax").ToString)
                .SetParameter("BillingFax2", String.Empty)
                .SetParameter("BillingPostalCode", String.Empty)
                .SetParameter("BillingContact1", headerrow("Contact1").ToString)
                .SetParameter("BillingContact2", headerrow("Contact2").ToString)
                .SetParameter("BillingEmail", headerrow("Email").ToString)
                .SetParameter("BillingHomePage", String.Empty)
                .SetParameter("IsActive", "Y")
                .SetParameter("Notes", String.Empty)
                .SetParameter("CreateBy", headerrow("CreateBy").ToString)
                .SetParameter("CreateDate", headerrow("CreateDate").ToString)
                .SetParameter("EditBy", headerrow("EditBy").ToString)
                .SetParameter("EditDate", headerrow("EditDate").ToString)
                .SetParameter("Stamp", 0)
                ' Name1 becomes the nickname. The member's Notes column goes to MemberNotes
                ' further down, while Notes here is blank.
                .SetParameter("AcCustomerNickName", headerrow("Name1").ToString)
                ' An empty birth date or marriage date is sent as a fixed placeholder date.
                If headerrow("DOB").ToString = String.Empty Then
                    .SetParameter("DateOfBirth", "1899-01-01")
                Else
                    .SetParameter("DateOfBirth", headerrow("DOB").ToString)
                End If
                .SetParameter("IsMember", "Y")
                .SetParameter("Gender", headerrow("Gender").ToString)
                .SetParameter("MemberNo", headerrow("MemberNo").ToString)
                .SetParameter("MobileNo", headerrow("HandPhone").ToString)
                .SetParameter("IdentityNo", headerrow("IcNo").ToString)
                ' Join and expiry dates have no placeholder, so an empty value goes up as empty
                ' text.
                .SetParameter("MemberJoinDate", headerrow("JoinDate").ToString)
                .SetParameter("MemberExpireDate", headerrow("ExpireDate").ToString)
                If headerrow("MarriageDate").ToString = String.Empty Then
                    .SetParameter("MemberMarriageDate", "1899-01-01")
                Else
                    .SetParameter("MemberMarriageDate", headerrow("MarriageDate").ToString)
                End If
                ' The race column fills the ethnic ID as stored, with no NA fallback.
                .SetParameter("AcMemberEthnicID", headerrow("Race").ToString)
                ' An empty income or occupation code is sent as NA.
                If headerrow("IncomeCode").ToString = String.Empty Then
                    .SetParameter("AcMemberIncomeID", "NA")
                Else
                    .SetParameter("AcMemberIncomeID", headerrow("IncomeCode").ToString)
                End If
                If headerrow("Occupation").ToString = String.Empty Then
                    .SetParameter("AcMemberOccupationID", "NA")
                Else
                    .SetParameter("AcMemberOccupationID", headerrow("Occupation").ToString)
                End If
                ' Empty point balances are sent as 0, and an empty price code as 1.
                If headerrow("PointBal1").ToString = String.Empty Then
                    ' The fallback 0 is numeric, while a present balance goes as its text.
                    .SetParameter("MemberPointBalance", 0)
                Else
                    .SetParameter("MemberPointBalance", headerrow("PointBal1").ToString)
                End If
                If headerrow("PointBal2").ToString = String.Empty Then
                    .SetParameter("MemberPointAccumulated", 0)
                Else
                    .SetParameter("MemberPointAccumulated", headerrow("PointBal2").ToString)
                End If
                If headerrow("PriceCode").ToString = String.Empty Then
                    ' An empty price code is sent as the number 1.
                    .SetParameter("PriceCode", 1)
                Else
                    .SetParameter("PriceCode", headerrow("PriceCode").ToString)
                End If


                .SetParameter("AcSalesmanID", headerrow("SalesPerson").ToString)
                ' A non-empty GSTCode marks the customer as GST-registered, and the code itself is
                ' passed as the registration number.
                If headerrow("GSTCode").ToString = String.Empty Then
                    .SetParameter("IsGSTRegister", "N")
                Else
                    .SetParameter("IsGSTRegister", "Y")
                End If
                ' The number is sent even when empty, so a non-registered customer gets a blank
                ' number.
                .SetParameter("GSTRegisterNumber", headerrow("GSTCode").ToString)
                .SetParameter("IsAllowCreditSalesForPOS", headerrow("IsAllowCreditSalesForPOS").ToString)
                .SetParameter("BusinessRegisterNumber", headerrow("BusinessRegisterNumber").ToString)
                .SetParameter("MemberNotes", headerrow("Notes").ToString)
                .SetParameter("AcINCardPackageID", headerrow("AcINCardPackageID").ToString)
                .SetParameter("IsOptInEReceipt", headerrow("IsOptInEReceipt").ToString)
                .SetParameter("Salutation", headerrow("Salutation").ToString)
                .SetParameter("LastName", headerrow("LastName").ToString)
            End With
            ' Only an exact 'Y' adds the card row.
            If headerrow("IsINCard").ToString = "Y" Then
                ' WHERE NOT EXISTS keeps the card row from being duplicated when the card number
                ' is already present, so re-sending a member inserts nothing new here.
                Dim sqlcmd0 As SmartCommand = New SmartCommand("INSERT INTO AcINCardCustomer (CardNumber,IsRequestSync,LastSyncDate) SELECT @CardNumber#s,'N','1800-01-01' WHERE NOT EXISTS (SELECT 1 FROM AcINCardCustomer WHERE CardNumber=@CardNumber#s)")
                sqlcmd0.SetParameter("CardNumber", headerrow("Code").ToString)
                ' The card statement is appended before the customer statement, so it runs first.
                ' This script opens no transaction of its own.
                MySqlScript.AppendLine(sqlcmd0.GenerateScript(sqlcmd0.SQL, True))
            End If
            MySqlScript.AppendLine(sycmd.GenerateScript(sycmd.SQL, True))
            Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
            Try
                Dim scmd = New SmartCommand(MySqlScript.ToString)
                ' Errors go into a list for this member and are then added to the caller's list.
                ' The update-sync call is made only when this member's upload reported no error.
                Dim memberError As SmartAccErrMsgList = New SmartAccErrMsgList
                ' The member's script runs in a single call, with its errors kept apart from the
                ' caller's list until checked.
                scmd.ExecuteNonQueryCommand(memberError)
                If memberError.Count = 0 Then
                    ' The update-sync call names the member by Code, the same value sent as the
                    ' customer ID.
                    Dim sql0 As SmartCommand = New SmartCommand("Exec pfSyncAcCardUpdateSync @Code#s")
                    sql0.SetParameter("Code", headerrow("Code").ToString)
                    ' Result blocks until the asynchronous call completes.
                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(sql0.GenerateScript(sql0.SQL, False)).Result
                    If eRsc.Count > 0 Then
                        erscMaster.Add(eRsc.Text)
                    End If
                Else
                    ' A failed member is reported and not marked by the update-sync call, so the
                    ' loop moves on to the next member.
                    erscMaster.Add(memberError.Text)
                End If
            Catch ex As Exception
                eRsc.Add(ex.ToString)
                erscMaster.Add(eRsc.Text)
            End Try
        Next

        ' The end entry lists the whole list, so any entries the caller passed in appear as well.
        If erscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End New Memebr {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End New Member {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance.WriteToLog("End New Member", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog("End New Member", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub

    ''' <summary>
    ''' Uploads unsynced payment-link rows in document and invoice order, then flags them synced
    ''' locally.
    ''' </summary>
    Private Sub SyncRazerDirectPaymentLink(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Prepare payment link upload..."))

        ' Rows come grouped by document and ordered by invoice within each document.
        Dim cmdLink As SmartSQLClientCommand = New SmartSQLClientCommand("SELECT * FROM AcCSMRazerDirectPaymentLink WHERE IsSync = 'N' ORDER BY DocumentNo, invoiceId")
        ' Errors from this read go into the caller's list. An empty result skips the loop, leaving
        ' only the start and end entries.
        Dim dtLink As DataTable = cmdLink.ExecuteDataTable(erscMaster)

        Dim cnt As Integer = dtLink.Rows.Count
        Dim rowno As Integer = 0
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, cnt)

        SmartFileLogger.Instance.WriteToLog(String.Format("Start AcCSMRazerDirectPaymentLink ({0}) records", cnt), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start AcCSMRazerDirectPaymentLink ({0}) records", cnt), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)


        For Each headerrow As DataRow In dtLink.Rows
            rowno = rowno + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync payment link [{0}]..{1}/{2}", headerrow("DocumentNo").ToString, rowno.ToString, cnt.ToString))
            Application.DoEvents()

            ' scriptBuilder ends up holding only the single insert statement for this row.
            Dim scriptBuilder = New StringBuilder
            Dim sb As New System.Text.StringBuilder
            With sb
                ' AppendLine breaks the EXEC text over lines, and the leading commas keep it one
                ' argument list.
                .AppendLine("EXEC pfSyncAcCSMRazerDirectPaymentLinkInsert @DocumentNo#s, @invoiceId#s, @AcLocationID#s, @AcTerminalID#s, @AcPersonalID#s, @PaymentLink#s ")
                .AppendLine(" ,@SmsSendStatus#s, @ErrorCode#s, @ErrorDescription#s, @MsgID#s, @ResponseChecksum#s, @PaymentLinkCreatedDateTime#t, @PaymentLinkExpiredDateTime#t ")
                .AppendLine(" ,@PaymentStatus#s, @PaymentAmount#n, @IsSync#s, @ResponseJson#s, @CreateDate#t, @CreateBy#s, @EditDate#t, @EditBy#s")
            End With
            Dim cmd = New SmartCommand(sb.ToString)
            With cmd
                .SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                .SetParameter("invoiceId", headerrow("invoiceId").ToString)
                .SetParameter("AcLocationID", headerrow("AcLocationID").ToString)
                .SetParameter("AcTerminalID", headerrow("AcTerminalID").ToString)
                .SetParameter("AcPersonalID", headerrow("AcPersonalID").ToString)
                .SetParameter("PaymentLink", headerrow("PaymentLink").ToString)
                .SetParameter("SmsSendStatus", headerrow("SmsSendStatus").ToString)
                .SetParameter("ErrorCode", headerrow("ErrorCode").ToString)
                .SetParameter("ErrorDescription", headerrow("ErrorDescription").ToString)
                .SetParameter("MsgID", headerrow("MsgID").ToString)
                .SetParameter("ResponseChecksum", headerrow("ResponseChecksum").ToString)
                ' An empty created time is sent as one fixed placeholder date, and an empty expiry
                ' as a far-later one.
                If headerrow("PaymentLinkCreatedDateTime").ToString = String.Empty Then
                    .SetParameter("PaymentLinkCreatedDateTime", "1899-01-01")
                Else
                    ' A non-empty value must convert to DateTime. This runs outside the row's Try,
                    ' so a failed conversion ends the whole run.
                    .SetParameter("PaymentLinkCreatedDateTime", Convert.ToDateTime(headerrow("PaymentLinkCreatedDateTime")))
                End If
                If headerrow("PaymentLinkExpiredDateTime").ToString = String.Empty Then
                    .SetParameter("PaymentLinkExpiredDateTime", "3000-01-01")
                Else
                    .SetParameter("PaymentLinkExpiredDateTime", Convert.ToDateTime(headerrow("PaymentLinkExpiredDateTime")))
                End If
                .SetParameter("PaymentStatus", headerrow("PaymentStatus").ToString)
                ' A null amount throws here, also outside the row's Try, and ends the run in
                ' SynchronizeData's Catch.
                .SetParameter("PaymentAmount", Convert.ToDouble(Convert.ToDecimal(headerrow("PaymentAmount"))))
                ' IsSync is sent as stored locally, and the selection limits it to 'N'.
                .SetParameter("IsSync", headerrow("IsSync").ToString)
                .SetParameter("ResponseJson", headerrow("ResponseJson").ToString)
                .SetParameter("CreateBy", headerrow("CreateBy").ToString)
                .SetParameter("CreateDate", headerrow("CreateDate").ToString)
                .SetParameter("EditBy", headerrow("EditBy").ToString)
                .SetParameter("EditDate", headerrow("EditDate").ToString)
            End With
            ' The statement is generated with its values in place before being wrapped in a new
            ' command for sending.
            scriptBuilder.AppendLine(cmd.GenerateScript(cmd.SQL, True))

            ' This list is used only by the Catch, to put the step name and document number in
            ' front of the exception text.
            Dim errList As SmartAccErrMsgList = New SmartAccErrMsgList
            Try
                Dim smTriggerCheckActive As SmartCommand = New SmartCommand(scriptBuilder.ToString)
                ' Errors go into a list for this row and are then added to the caller's list. The
                ' local flag is set only when this row's upload reported no error.
                Dim linkError As SmartAccErrMsgList = New SmartAccErrMsgList
                smTriggerCheckActive.ExecuteNonQueryCommand(linkError)
                If linkError.Count = 0 Then
                    ' This flags every link row of the document, not only this invoiceId. Rows of
                    ' the same document were already selected, and this loop still sends them.
                    Dim sqlcmdUpdate As SmartSQLClientCommand = New SmartSQLClientCommand("Update AcCSMRazerDirectPaymentLink Set IsSync='Y' Where DocumentNo=@DocumentNo#s")
                    sqlcmdUpdate.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                    ' The flag update reports its errors to the caller's list, not to linkError.
                    sqlcmdUpdate.ExecuteNonQueryCommandAsync(erscMaster)
                Else
                    erscMaster.Add(linkError.Text)
                End If
            Catch ex As Exception
                errList.Add("Razer Direct Payment Link AcCSMRazerDirectPaymentLink Sync Error - " & headerrow("DocumentNo").ToString & vbCr)
                errList.Add(ex.ToString)
                ' The entry carries the document number and the full exception text.
                erscMaster.Add(errList.Text)
            End Try
        Next

        If erscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End AcCSMRazerDirectPaymentLink {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End AcCSMRazerDirectPaymentLink {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance.WriteToLog("End AcCSMRazerDirectPaymentLink", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog("End AcCSMRazerDirectPaymentLink", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub

    ''' <summary>
    ''' Uploads unsynced full tax invoice details and flags each one synced locally once the target
    ''' holds it.
    ''' </summary>
    Private Sub SyncFullTaxInvoice(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Prepare full tax invoice upload..."))

        ' There is no ORDER BY, so invoices go up in whatever order the local server returns them.
        Dim sqlcmd As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSMFullTaxInv Where IsSync='N'")
        ' Errors from this read go into the caller's list.
        Dim dt As DataTable = sqlcmd.ExecuteDataTable(erscMaster)
        Dim cnt As Integer = dt.Rows.Count
        Dim rowno As Integer = 0

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, cnt)

        SmartFileLogger.Instance.WriteToLog(String.Format("Start Full Tax Invoice ({0}) records", cnt.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start Full Tax Invoice ({0}) records", cnt.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

        For Each headerrow As DataRow In dt.Rows
            rowno = rowno + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync full tax inv [{0}]..{1}/{2}", headerrow("DocumentNo").ToString, rowno.ToString, cnt.ToString))
            Application.DoEvents()

            ' The invoice procedure takes its arguments by position, so the placeholder order must
            ' match it.
            Dim smcmd As SmartCommand = New SmartCommand("EXEC pfSyncAcCSMFullTaxInvInsert @DocumentNo#s, @GSTFullTaxInvCompanyName#s, @GSTFullTaxInvCompanyAddress#s, @GSTFullTaxInvCompanyBRN#s, @CreateBy#s, @CreateDate#t, @LastPrintBy#s, @LastPrintDate#t, @PrintCount#n")
            smcmd.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
            smcmd.SetParameter("GSTFullTaxInvCompanyName", headerrow("GSTFullTaxInvCompanyName").ToString)
            smcmd.SetParameter("GSTFullTaxInvCompanyAddress", headerrow("GSTFullTaxInvCompanyAddress").ToString)
            smcmd.SetParameter("GSTFullTaxInvCompanyBRN", headerrow("GSTFullTaxInvCompanyBRN").ToString)
            smcmd.SetParameter("CreateBy", headerrow("CreateBy").ToString)
            ' CreateDate must be present. Convert.ToDateTime throws on a null here, outside this
            ' method's Try, so the run ends in the caller's Catch.
            smcmd.SetParameter("CreateDate", Convert.ToDateTime(headerrow("CreateDate")))
            ' The last printer goes as text, with null becoming empty.
            smcmd.SetParameter("LastPrintBy", headerrow("LastPrintBy").ToString)
            If Not IsDBNull(headerrow("LastPrintDate")) Then
                smcmd.SetParameter("LastPrintDate", Convert.ToDateTime(headerrow("LastPrintDate")))
            Else
                ' A null LastPrintDate is sent as a fixed placeholder date.
                smcmd.SetParameter("LastPrintDate", New DateTime(1899, 1, 1))
            End If
            ' PrintCount is converted to Int32 outside the row's Try, so a null count ends the
            ' run.
            smcmd.SetParameter("PrintCount", Convert.ToInt32(headerrow("PrintCount")))

            Dim MySqlScript = New StringBuilder
            MySqlScript.AppendLine(smcmd.GenerateScript(smcmd.SQL, True))

            Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
            Try
                Dim scmd = New SmartCommand(MySqlScript.ToString)

                ' A separate list per row, so success and the duplicate check depend only on this
                ' row's errors.
                Dim eRscMaster2 As SmartAccErrMsgList = New SmartAccErrMsgList

                ' The insert's errors land only in this row's list, which then decides between
                ' flagging and reporting.
                scmd.ExecuteNonQueryCommand(eRscMaster2)
                If eRscMaster2.Count = 0 Then
                    Dim sql0 As SmartSQLClientCommand = New SmartSQLClientCommand("Update AcCSMFullTaxInv Set IsSync='Y' Where DocumentNo=@DocumentNo#s")
                    sql0.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                    ' The flag update reports its errors into the caller's list.
                    sql0.ExecuteNonQueryCommandAsync(erscMaster)
                Else
                    ' An existing row with the same CreateDate, compared as text, is taken as an
                    ' earlier upload of this invoice, and only the local flag is set. A different
                    ' CreateDate is reported as an error.
                    If eRscMaster2.Text.Contains("Violation of PRIMARY KEY constraint 'PK_AcCSMFullTaxInv'") Then
                        Dim eRsc2 As SmartAccErrMsgList = New SmartAccErrMsgList
                        Dim SmartCommand As SmartCommand = New SmartCommand("Select CreateDate From AcCSMFullTaxInv Where DocumentNo=@DocumentNo#s")
                        SmartCommand.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                        ' Errors from this read-back stay in eRsc2.
                        Dim dtAcCSM As DataTable = SmartCommand.ExecuteDataTable(eRsc2)
                        ' When the stored row cannot be read back, nothing is flagged or reported
                        ' for this invoice.
                        If dtAcCSM.Rows.Count > 0 Then
                            If dtAcCSM.Rows(0)("CreateDate").ToString = headerrow("CreateDate").ToString Then
                                Dim sqlcmdUpdate As SmartSQLClientCommand = New SmartSQLClientCommand("Update AcCSMFullTaxInv Set IsSync='Y' Where DocumentNo=@DocumentNo#s")
                                sqlcmdUpdate.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                                sqlcmdUpdate.ExecuteNonQueryCommandAsync(erscMaster)
                            Else
                                ' A different CreateDate is reported with the server's
                                ' duplicate-key text.
                                erscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRscMaster2.Text & vbCr)
                            End If
                        End If
                    Else
                        ' Any other server error is reported with its text, and the local row
                        ' stays unsynced for the next run.
                        erscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRscMaster2.Text & vbCr)
                    End If
                End If
            Catch ex As Exception
                eRsc.Add(ex.ToString)
                ' The entry holds the document number and the full exception text.
                erscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRsc.Text & vbCr)
            End Try
        Next

        If erscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End Full Tax Invoice {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Full Tax Invoice {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance.WriteToLog("End Full Tax Invoice", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog("End Full Tax Invoice", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub

    ''' <summary>
    ''' Uploads survey answers one row at a time and flags each row synced locally after it is
    ''' stored.
    ''' </summary>
    Private Sub SyncSurveyResult(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Prepare survey result upload..."))

        ' For POS versions up to this one, the local survey table is altered before it is read.
        If SmartUpdaterInfo.Instance.POSVersion <= "2021.3 Build 0161" Then
            SmartSQLClient.Instance.AlterTableAcCSMSurveyResult()
        End If

        ' Rows with a null IsSync count as unsynced.
        Dim sqlcmd As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSMSurveyResult Where ISNULL(IsSync,'N') = 'N' ORDER BY DocumentNo, ItemNo")
        ' Unlike the other steps' reads, this one passes no error list.
        Dim dt As DataTable = sqlcmd.ExecuteDataTable
        Dim cnt As Integer = dt.Rows.Count
        Dim rowno As Integer = 0

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, cnt)

        SmartFileLogger.Instance.WriteToLog(String.Format("Start Survey Result ({0}) records", cnt.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start Survey Result ({0}) records", cnt.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

        For Each drSurveyResult As DataRow In dt.Rows
            rowno = rowno + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync survey result [{0}]..{1}/{2}", drSurveyResult("DocumentNo").ToString, rowno.ToString, cnt.ToString))
            Application.DoEvents()

            ' The survey procedure takes its arguments by position, so the placeholder order must
            ' match it.
            Dim smcmd As New SmartCommand("Exec dbo.pfSyncAcCSMSurveyResultInsert @DocumentNo#s, @ItemNo#n, @AcSurveyCampaignID#s, @AcSurveyTemplateMID#s, @AcSurveyQuestionID#s, @AcSurveyAnswerID#s, @SurveyQuestion#s, @SurveyAnswer#s, @SurveyStartDate#t, @SurveyEndDate#t")
            With smcmd
                .SetParameter("DocumentNo", drSurveyResult("DocumentNo").ToString)
                ' ItemNo is converted to Int32 outside the row's Try, so a null ItemNo ends the
                ' run.
                .SetParameter("ItemNo", Convert.ToInt32(drSurveyResult("ItemNo")))
                .SetParameter("AcSurveyCampaignID", drSurveyResult("AcSurveyCampaignID").ToString)
                .SetParameter("AcSurveyTemplateMID", drSurveyResult("AcSurveyTemplateMID").ToString)
                .SetParameter("AcSurveyQuestionID", drSurveyResult("AcSurveyQuestionID").ToString)
                .SetParameter("AcSurveyAnswerID", drSurveyResult("AcSurveyAnswerID").ToString)
                .SetParameter("SurveyQuestion", drSurveyResult("SurveyQuestion").ToString)
                .SetParameter("SurveyAnswer", drSurveyResult("SurveyAnswer").ToString)
                If Not IsDBNull(drSurveyResult("SurveyStartDate")) Then
                    .SetParameter("SurveyStartDate", Convert.ToDateTime(drSurveyResult("SurveyStartDate")))
                Else
                    ' A null start or end time is sent as a fixed placeholder date.
                    .SetParameter("SurveyStartDate", New DateTime(1899, 1, 1))
                End If
                If Not IsDBNull(drSurveyResult("SurveyEndDate")) Then
                    .SetParameter("SurveyEndDate", Convert.ToDateTime(drSurveyResult("SurveyEndDate")))
                Else
                    .SetParameter("SurveyEndDate", New DateTime(1899, 1, 1))
                End If
            End With

            Dim MySqlScript = New StringBuilder
            MySqlScript.AppendLine(smcmd.GenerateScript(smcmd.SQL, True))

            Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
            Try
                Dim scmd = New SmartCommand(MySqlScript.ToString)

                ' Each row gets its own list, so one failed answer does not block the flag for the
                ' next.
                Dim eRscMaster2 As SmartAccErrMsgList = New SmartAccErrMsgList

                scmd.ExecuteNonQueryCommand(eRscMaster2)
                If eRscMaster2.Count = 0 Then
                    ' Flags only this DocumentNo and ItemNo pair, since one document holds several
                    ' answers.
                    Dim sql0 As SmartSQLClientCommand = New SmartSQLClientCommand("Update AcCSMSurveyResult Set IsSync='Y' Where DocumentNo=@DocumentNo#s AND ItemNo = @ItemNo#n")
                    sql0.SetParameter("DocumentNo", drSurveyResult("DocumentNo").ToString)
                    sql0.SetParameter("ItemNo", Convert.ToInt32(drSurveyResult("ItemNo")))
                    ' The flag update reports its errors into the caller's list.
                    sql0.ExecuteNonQueryCommandAsync(erscMaster)
                Else
                    ' Failures name both DocumentNo and ItemNo, since one document holds several
                    ' answer rows.
                    erscMaster.Add($"DocumentNo: {drSurveyResult("DocumentNo").ToString}; ItemNo: {drSurveyResult("ItemNo").ToString} - {eRscMaster2.Text}{vbCrLf}")
                End If
            Catch ex As Exception
                eRsc.Add(ex.ToString)
                erscMaster.Add($"DocumentNo: {drSurveyResult("DocumentNo").ToString}; ItemNo: {drSurveyResult("ItemNo").ToString} - {eRsc.Text}{vbCrLf}")
            End Try
        Next

        If erscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End Survey Result {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Survey Result {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance.WriteToLog("End Survey Result", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog("End Survey Result", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub

    ''' <summary>
    ''' Uploads locally recorded incomplete sales into AcCSMIncomplete and AcCSDIncomplete under the
    ''' given company, one transaction per document.
    ''' </summary>
    Private Sub SyncIncompleteSales(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList, paramAcCompanyID As String)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Prepare incomplete sales upload..."))

        ' Skips any document whose number equals DocumentGroup followed by LastNumber of an ARCSC
        ' row in SysDocNo. For example, group CS with last number 000123 excludes CS000123.
        Dim sqlcmd As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSMCheck Where IsSync='N' And DocumentNo Not In (Select DocumentGroup+LastNumber From SysDocNo Where DocumentType='ARCSC')")
        ' Errors from this read go into the caller's list.
        Dim dt As DataTable = sqlcmd.ExecuteDataTable(erscMaster)
        Dim cnt As Integer = dt.Rows.Count
        Dim rowno As Integer = 0

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, cnt)

        SmartFileLogger.Instance.WriteToLog(String.Format("Start Incomplete Sales ({0}) records", cnt.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start Incomplete Sales ({0}) records", cnt.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        For Each headerrow As DataRow In dt.Rows
            rowno = rowno + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync incomplete sales [{0}]..{1}/{2}", headerrow("DocumentNo").ToString, rowno.ToString, cnt.ToString))
            Application.DoEvents()

            Dim MySqlScript = New StringBuilder
            MySqlScript.AppendLine("SET NOCOUNT ON")
            MySqlScript.AppendLine("SET XACT_ABORT ON")
            ' With XACT_ABORT ON, a failed detail insert rolls back the header insert of the same
            ' document.
            MySqlScript.AppendLine("BEGIN TRAN")

            ' This is a plain INSERT into the target header table, not a procedure call. Its
            ' company is the method argument, not a local column.
            Dim sqlcmd0 As SmartCommand = New SmartCommand("Insert Into AcCSMIncomplete (DocumentNo,RefDocNo,AcCompanyID,DocumentDate,AcPersonalID,AcSalesmanID,AcCustomerID,AcLocationID,AcTerminalID,CreateBy,CreateDate)Values (@DocumentNo#s,@RefDocNo#s,@AcCompanyID#s,@DocumentDate#t,@AcPersonalID#s,@AcSalesmanID#s,@AcCustomerID#s,@AcLocationID#s,@AcTerminalID#s,@CreateBy#s,@CreateDate#t)")
            sqlcmd0.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
            sqlcmd0.SetParameter("RefDocNo", headerrow("RefDocNo").ToString)
            sqlcmd0.SetParameter("AcCompanyID", paramAcCompanyID)
            sqlcmd0.SetParameter("DocumentDate", headerrow("DocumentDate").ToString)
            ' Local column names differ from the target's: CashierID becomes AcPersonalID, CardID
            ' the customer, Counter the location and Terminal the terminal.
            sqlcmd0.SetParameter("AcPersonalID", headerrow("CashierID").ToString)
            sqlcmd0.SetParameter("AcSalesmanID", headerrow("SalesPerson").ToString)
            sqlcmd0.SetParameter("AcCustomerID", headerrow("CardID").ToString)
            sqlcmd0.SetParameter("AcLocationID", headerrow("Counter").ToString)
            sqlcmd0.SetParameter("AcTerminalID", headerrow("Terminal").ToString)
            sqlcmd0.SetParameter("CreateBy", headerrow("CreateBy").ToString)
            sqlcmd0.SetParameter("CreateDate", headerrow("CreateDate").ToString)
            MySqlScript.AppendLine(sqlcmd0.GenerateScript(sqlcmd0.SQL, True))

            ' Detail rows are read per document, with errors added to the caller's list. An empty
            ' read leaves the header insert alone in the script.
            Dim sqlcmd1 As SmartSQLClientCommand = New SmartSQLClientCommand("Select * From AcCSDCheck Where DocumentNo=@DocumentNo#s")
            sqlcmd1.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
            Dim dt1 As DataTable = sqlcmd1.ExecuteDataTable(erscMaster)
            For Each drDetail As DataRow In dt1.Rows
                ' Every value except CreateDate, numeric ones included, goes into a text slot.
                Dim smcmd As SmartCommand = New SmartCommand("Insert Into AcCSDIncomplete(DocumentNo,ItemNo,AcStockID,StockBarcode,ItemNotes,AcStockUOMID,ItemQuantity,ItemPrice,ItemDiscountAmount,ItemAmount,ItemTotal,CreateBy,CreateDate)Values (@DocumentNo#s,@ItemNo#s,@AcStockID#s,@StockBarcode#s,@ItemNotes#s,@AcStockUOMID#s,@ItemQuantity#s,@ItemPrice#s,@ItemDiscountAmount#s,@ItemAmount#s,@ItemTotal#s,@CreateBy#s,@CreateDate#t)")
                smcmd.SetParameter("DocumentNo", drDetail("DocumentNo").ToString)
                ' The source columns map by position in the sale: RecNo fills ItemNo, and UomQty
                ' fills ItemQuantity.
                smcmd.SetParameter("ItemNo", drDetail("RecNo").ToString)
                smcmd.SetParameter("AcStockID", drDetail("StockID").ToString)
                smcmd.SetParameter("StockBarcode", drDetail("Barcode").ToString)
                smcmd.SetParameter("ItemNotes", drDetail("Notes").ToString)
                smcmd.SetParameter("AcStockUOMID", drDetail("UOM").ToString)
                smcmd.SetParameter("ItemQuantity", drDetail("UomQty").ToString)
                smcmd.SetParameter("ItemPrice", drDetail("Price").ToString)
                smcmd.SetParameter("ItemDiscountAmount", drDetail("Discount").ToString)
                smcmd.SetParameter("ItemAmount", drDetail("ItemAmount").ToString)
                smcmd.SetParameter("ItemTotal", drDetail("ItemTotal").ToString)
                smcmd.SetParameter("CreateBy", drDetail("CreateBy").ToString)
                smcmd.SetParameter("CreateDate", drDetail("CreateDate").ToString)
                MySqlScript.AppendLine(smcmd.GenerateScript(smcmd.SQL, True))
            Next
            ' The COMMIT closes the document's transaction, so the header and all its details are
            ' committed together.
            MySqlScript.AppendLine("COMMIT")

            Dim eRsc As SmartAccErrMsgList = New SmartAccErrMsgList
            Try
                Dim scmd = New SmartCommand(MySqlScript.ToString)
                Dim eRscMaster2 As SmartAccErrMsgList = New SmartAccErrMsgList
                scmd.ExecuteNonQueryCommand(eRscMaster2)
                If eRscMaster2.Count = 0 Then
                    Dim sqlcmdUpdate As SmartSQLClientCommand = New SmartSQLClientCommand("Update AcCSMCheck Set IsSync='Y' Where DocumentNo=@DocumentNo#s")
                    sqlcmdUpdate.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                    ' The flag is set only after the whole document committed without error.
                    sqlcmdUpdate.ExecuteNonQueryCommandAsync(erscMaster)
                Else
                    ' The same duplicate rule as for full tax invoices: an equal CreateDate means
                    ' the document is already stored, so only the local flag is set.
                    If eRscMaster2.Text.Contains("Violation of PRIMARY KEY constraint 'PK_AcCSMIncomplete'") Then
                        Dim eRsc2 As SmartAccErrMsgList = New SmartAccErrMsgList
                        Dim SmartCommand As SmartCommand = New SmartCommand("Select CreateDate From AcCSMIncomplete Where DocumentNo=@DocumentNo#s")
                        SmartCommand.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                        ' Errors from this read-back stay in eRsc2.
                        Dim dtAcCSM As DataTable = SmartCommand.ExecuteDataTable(eRsc2)
                        If dtAcCSM.Rows.Count > 0 Then
                            If dtAcCSM.Rows(0)("CreateDate").ToString = headerrow("CreateDate").ToString Then
                                Dim sqlcmdUpdate As SmartSQLClientCommand = New SmartSQLClientCommand("Update AcCSMCheck Set IsSync='Y' Where DocumentNo=@DocumentNo#s")
                                sqlcmdUpdate.SetParameter("DocumentNo", headerrow("DocumentNo").ToString)
                                sqlcmdUpdate.ExecuteNonQueryCommandAsync(erscMaster)
                            Else
                                ' A different CreateDate is reported with the server's
                                ' duplicate-key text.
                                erscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRscMaster2.Text & vbCr)
                            End If
                        End If
                    Else
                        erscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRscMaster2.Text & vbCr)
                    End If
                End If
            Catch ex As Exception
                eRsc.Add(ex.ToString)
                ' The entry holds the document number and the full exception text.
                erscMaster.Add(headerrow("DocumentNo").ToString & " - " & eRsc.Text & vbCr)
            End Try
        Next

        If erscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End Incomplete Sales {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Incomplete Sales {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance.WriteToLog("End Incomplete Sales", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog("End Incomplete Sales", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub

    Private Function DoGetAccountNoByAcTaxID(paramAcTaxID As String) As String
        Dim result As String = String.Empty

        Return result
    End Function

End Class
