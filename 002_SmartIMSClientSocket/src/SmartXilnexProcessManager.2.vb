Imports SmartAccLibrary
Imports SmartAccLibrary.SmartRegistryManagement


''' <summary>
''' Each method sends one kind of record for the first active AcXilnexStore row and that store's
''' first location. When either is missing, the method does nothing and writes no history. Each
''' attempt that reaches the API appends a row to the matching history table.
''' </summary>
Public Class SmartXilnexProcessManager

    ''' <summary>
    ''' Queues a sale by adding its AcXilnexSalesSubmit row. Nothing is added when no store is
    ''' active or the document is already queued, so repeated calls add no duplicates.
    ''' </summary>
    Public Sub CreateXilnexSalesSubmition(Documentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT As DataTable
        Dim objParams As SmartSQLClientCommand
        Dim objCmd As SmartSQLClientCommand

        ' Every public method begins with this active-store query. When it returns no rows,
        ' nothing is queued, nothing is sent and no history is written. A sale that was never
        ' queued here has no AcXilnexSalesSubmit row, so the later update in XilnexSalesSubmit has
        ' nothing to write its platform id into.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            ' The placeholders in these statements carry a #s or #t suffix, while SetParameter is
            ' always called with the bare name. New parameters have to follow the same pairing or
            ' the value is not bound.
            objParams = New SmartSQLClientCommand("Select 1 from AcXilnexSalesSubmit where DocumentNo = @DocumentNo#s ")
            objParams.SetParameter("DocumentNo", Documentno)
            ' objDT is reused at this point. The store rows are no longer needed once the gate has
            ' passed, so the table is replaced by the existence check on the queue.
            objDT = objParams.ExecuteDataTable(objMsgList)
            ' The document is inserted only when it is not yet queued.
            If objDT.Rows.Count = 0 Then
                objMsgList = New SmartAccErrMsgList
                ' Only DocumentNo and the queue time are written. XilnexDocumentNo and
                ' ResponseStatus stay empty until XilnexSalesSubmit or
                ' XilnexSalesOrdertoSalesInvoice gets a successful answer and fills them in.
                objCmd = New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmit (DocumentNo,LastSubmitedTime) Values (@DocumentNo#s, @LastSubmitedTime#t)")
                objCmd.SetParameter("DocumentNo", Documentno)
                ' Date.Now stamps local time.
                objCmd.SetParameter("LastSubmitedTime", Date.Now)
                objCmd.ExecuteNonQueryCommand()

            End If

        End If

    End Sub


    ''' <summary>
    ''' Queues a deposit order by adding an AcXilnexDepositSalesSubmit row stamped with the current
    ''' time; nothing happens when no store is active.
    ''' </summary>
    Public Sub CreateXilnexDepositSalesSubmition(Documentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT As DataTable
        Dim objParams As SmartSQLClientCommand
        Dim objCmd As SmartSQLClientCommand

        ' This uses the same active-store gate as sale queuing. Without an active store, no
        ' deposit row is created, and XilnexSalesOrderSubmit then has no row to store the platform
        ' order id on.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            ' The existence check makes repeated calls with the same Documentno add nothing. The
            ' deposit queue therefore holds at most one row per value passed in by this method.
            objParams = New SmartSQLClientCommand("Select 1 from AcXilnexDepositSalesSubmit where DocumentNo = @DocumentNo#s ")
            objParams.SetParameter("DocumentNo", Documentno)
            objDT = objParams.ExecuteDataTable(objMsgList)
            If objDT.Rows.Count = 0 Then
                objMsgList = New SmartAccErrMsgList
                ' Later steps find this row by different keys. XilnexSalesOrderUpdate and
                ' XilnexSalesOrdertoSalesInvoice match its DocumentNo against accsm.ReceiptNo,
                ' while XilnexSalesOrderCancel matches it against accsm.DocumentNo. The value
                ' passed in has to suit whichever step will read it.
                objCmd = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmit (DocumentNo,LastSubmittedDate) Values (@DocumentNo#s, @LastSubmittedDate#t)")
                objCmd.SetParameter("DocumentNo", Documentno)
                objCmd.SetParameter("LastSubmittedDate", Date.Now)
                objCmd.ExecuteNonQueryCommand()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Posts a finished sale as a sales invoice, or hands it to the deposit-order route when it
    ''' settles a deposit. On success it stores the sale id and item ids, then redeems vouchers and,
    ''' when the sale was sent as "Confirmed", ships it. The document must exist in accsm, since
    ''' Rows(0) below throws otherwise.
    ''' </summary>
    Public Sub XilnexSalesSubmit(Documentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand

        ' The store and location lookups here match every other method of the class. When either
        ' returns no row, the method falls through to End Sub without calling the API, without
        ' updating the queue row and without writing history.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            ' Only the first active store and its first location row are used; any further rows
            ' are ignored.
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            ' The id of the first active row is passed as text. If several stores are active, the
            ' query has no ORDER BY, so which row counts as first is left to the database.
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            ' Without a location row there is no outlet name to send. The whole submission is
            ' skipped, including the timestamp update on the queue row.
            If objDT1.Rows.Count > 0 Then
                ' This outlet name is used three times below. It becomes confirmOutlet in the
                ' JSON, it is the first argument of DoSalesAPI_CreateSalesInvoice, and it helps
                ' build the SubmitURL kept in history.
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                ' In the header just selected, ClientID replaces the card id 'CASH' with a fixed
                ' literal and passes any other CardID through. SalesManCodeName joins code and
                ' name with a dash: code S01 with name Desk gives 'S01-Desk', and a missing or
                ' empty name gives just 'S01'.
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTHD As DataTable = objParams.ExecuteDataTable(objMsgList)


                ' Two joins read the stock list. axsssl1 gives CurrentXilnexOrderItemID, this
                ' line's own platform item id, matched on document, StockID and ItemNo. axsssl.*
                ' gives the refunded receipt's line with the same StockID and ItemNo, whose
                ' XilnexOrderItemID a return uses. AcXilnexItemID is cast to NVARCHAR so the two
                ' ids compare as text.
                objParams = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                ' StockID is sent as each item's itemId. The platform's echoed itemId is later
                ' stored as AcXilnexItemID and compared with StockID as text, so a line is tied to
                ' its stored ids only when the two values agree.
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTDT As DataTable = objParams.ExecuteDataTable(objMsgList)


                ' The inner join drops payment lines whose AcPaymentCode has no row in
                ' acxilnexPaymentMethodAs. Such lines are not sent as collections and are not seen
                ' by the P00018, DepositNo or voucher checks that read this table.
                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " where  DocumentNo = @DocumentNo#s ")
                ' objDTPayment drives four decisions below: the P00018 test, the deposit test, the
                ' list of collections and the INCARDVC voucher queue. A payment code missing from
                ' acxilnexPaymentMethodAs takes part in none of them.
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTPayment As DataTable = objParams.ExecuteDataTable(objMsgList)

                ' If the document is not in accsm, Rows(0) throws IndexOutOfRangeException before
                ' anything is sent or logged.
                Dim ClientID As String = objDTHD.Rows(0)("ClientID").ToString

                ' The store row is wrapped at this point because objDT is reused further down for
                ' stock-list existence checks. After that reuse, objDT no longer holds the store.
                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                ' Params is handed to the API call. Afterwards its APIEndPoint is combined with
                ' the outlet name by the manager's Item to record the SubmitURL, on failure as
                ' well as success.
                Dim Params As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Params
                ' Response starts as Nothing and is read only inside the success branch, after
                ' DoSalesAPI_CreateSalesInvoice has supplied it. ResponseJSONString and
                ' ErrorMessage start empty, so history stores '' when the call leaves them
                ' untouched.
                Dim Response As SmartXilnexStore_SalesAPI_CreateSalesInvoice_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty

                ' Any payment line with code P00018 changes three things below: status becomes
                ' "Confirmed" instead of "Completed", no collections are sent, and a shipment is
                ' queued after success. DataTable.Select returns an empty array, never Nothing, so
                ' only the Length test decides.
                Dim objPaymentDetailCash() As DataRow = objDTPayment.Select("AcPaymentcode = 'P00018'")

                ' This single header row supplies every header-level field below: times, cashier,
                ' document number, salesman text and the Change amount given to Cash collections.
                Dim objRowAccsm As DataRow = objDTHD.Rows(0)
                ' A line with a non-empty DepositNo means this sale settles a deposit order.
                Dim objIsDeposit() As DataRow = objDTPayment.Select("DepositNo <> ''")

                ' The empty Then branch lets an ordinary sale go on to build the invoice. Only the
                ' Else branch, taken when at least one mapped payment line has a non-empty
                ' DepositNo, leaves the method.
                If (objIsDeposit Is Nothing Or objIsDeposit.Length = 0) Then

                Else

                    ' The deposit documents are reached through this sale's ReceiptNo. The sale is
                    ' handled on the order route, and Exit Sub skips both the invoice and the
                    ' history row of this method.
                    XilnexSalesOrderUpdate(objRowAccsm.Item("ReceiptNo"), Documentno)
                    Exit Sub
                End If

                '2. Build Json
                Dim CreateSalesInvoiceJSON As New SmartXilnexStore_SalesAPI_CreateSalesInvoice()

                ' In this custom format T and Z are written as literal characters and no time-zone
                ' conversion takes place, so a local time of 14:05:09.250 is sent as
                ' "...T14:05:09.250Z". A DBNull DocumentTime makes Convert.ToDateTime throw.
                CreateSalesInvoiceJSON.sale.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                ' Cashier is sent as plain text. A DBNull value turns into an empty string through
                ' ToString, so a missing cashier does not stop the submission.
                CreateSalesInvoiceJSON.sale.cashier = objRowAccsm.Item("Cashier").ToString
                If (objPaymentDetailCash Is Nothing Or objPaymentDetailCash.Length = 0) Then
                    CreateSalesInvoiceJSON.sale.status = "Completed"
                Else
                    CreateSalesInvoiceJSON.sale.status = "Confirmed"
                End If
                ' confirmOutlet takes the location name from acxilnexOutlet, not an id. The
                ' platform is addressed by the same name that the API call receives as its outlet
                ' argument.
                CreateSalesInvoiceJSON.sale.confirmOutlet = OutletLocationName
                CreateSalesInvoiceJSON.sale.customFieldValueThree = objRowAccsm.Item("DocumentNo")
                ' businessDateTime takes DocumentDate, while dateTime above takes DocumentTime.
                ' Both use the literal-T-and-Z format, so a DocumentDate with no time part goes
                ' out ending in 'T00:00:00.000Z'.
                CreateSalesInvoiceJSON.sale.businessDateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                ' salesPerson gets the combined code-and-name text built in the header query, not
                ' the raw SalesPerson code. With no name on file it is the bare code.
                CreateSalesInvoiceJSON.sale.salesPerson = objRowAccsm.Item("SalesManCodeName").ToString
                ' The client object holds only an id. The same ClientID is repeated on every
                ' collection below, so a CASH sale and its payments all go out under the one fixed
                ' client literal.
                Dim objClient As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Client
                objClient.id = ClientID
                CreateSalesInvoiceJSON.sale.client = objClient
                ' One invoice item is built per row of objDTDT, in the order the query returns
                ' them. A document with no accsd lines still goes out, with an empty items list.
                For Each objrow As DataRow In objDTDT.Rows

                    Dim objItems As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Item
                    objItems.itemId = objrow.Item("StockID").ToString
                    objItems.quantity = objrow.Item("UOMQty").ToString
                    ' discountPercentage is Discount / |ItemAmount| * 100. A Discount of 5 on an
                    ' ItemAmount of 50 gives 10, and a return line with ItemAmount -50 still gives
                    ' 10 because the divisor is made positive. A zero ItemAmount yields 0 instead
                    ' of dividing by zero. Discount keeps its own sign.
                    objItems.discountPercentage = If(objrow.Item("ItemAmount") = 0, 0, (objrow.Item("Discount") / If(objrow.Item("ItemAmount") < 0, objrow.Item("ItemAmount") * -1, objrow.Item("ItemAmount"))) * 100)
                    ' The discount travels only as a percentage. enterPrice carries the local
                    ' Price as text, and no discount amount or line total is sent alongside it.
                    objItems.enterPrice = objrow.Item("Price").ToString
                    ' CreateDate goes through ToString first, so a null becomes "" and
                    ' Convert.ToDateTime throws FormatException. Every line needs a CreateDate.
                    objItems.salesDate = Convert.ToDateTime(objrow.Item("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                    ' An item's salesDate and businessDateTime both come from the line's
                    ' CreateDate, not from the header's DocumentDate. Lines created at different
                    ' times therefore carry different dates on the same invoice.
                    objItems.businessDateTime = Convert.ToDateTime(objrow.Item("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")

                    ' The remark "DocumentNo,ItemNo", for example "D100,3", is echoed back per
                    ' item and split on the comma after a successful call to tie each platform
                    ' item id to its local line. Neither part may contain a comma, and the remark
                    ' must come back unchanged, or the split picks the wrong parts.
                    objItems.remark = objrow.Item("DocumentNo").ToString + "," + objrow.Item("ItemNo").ToString
                    ' Add is called directly on sale.items, and later on sale.collections. The
                    ' invoice type therefore has to supply both lists already created, or the
                    ' first Add throws NullReferenceException.
                    CreateSalesInvoiceJSON.sale.items.Add(objItems)
                Next


                '' only Cash will not include in collections 
                If (objPaymentDetailCash Is Nothing Or objPaymentDetailCash.Length = 0) Then
                    ' Collections are built only when no P00018 line exists; otherwise the invoice
                    ' goes out without payments.
                    For Each objrowPayment As DataRow In objDTPayment.Rows

                        ' Each mapped payment line becomes one collection, zero-amount lines
                        ' included. XilnexSalesReturn filters out zero amounts, but this path does
                        ' not.
                        Dim objColl As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections
                        objColl.clientId = ClientID
                        ' Amount is sent as text, both here and again as tenderAmount, so the
                        ' tendered and applied amounts are reported as equal. Any change is
                        ' carried separately on Cash lines.
                        objColl.amount = objrowPayment.Item("Amount").ToString
                        ' method is the platform payment method id from acxilnexPaymentMethodAs,
                        ' not the local AcPaymentCode. Remapping a code in that table changes what
                        ' every later submission sends.
                        objColl.method = objrowPayment.Item("acXilnexPaymentMethodID").ToString

                        ' Change is attached only to lines whose PaymentType is "Cash".
                        If objrowPayment.Item("PaymentType").ToString = "Cash" Then
                            ' Change is read from the header, not from the payment line. Every
                            ' Cash line of the document therefore carries the same header value.
                            objColl.change = objRowAccsm.Item("Change").ToString
                        End If

                        ' An xCard object is attached to every collection, whether the payment
                        ' used a card or not. For a non-card line, CardNo and ApprovalCode go out
                        ' as whatever text they hold, '' when null.
                        Dim objXCard As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections_Xcard
                        objXCard.cardNumber = objrowPayment.Item("CardNo").ToString
                        objXCard.cardPin = objrowPayment.Item("ApprovalCode").ToString()
                        objColl.xCard = objXCard
                        ' DepositTime serves as the payment date and must not be null.
                        objColl.paymentDate = Convert.ToDateTime(objrowPayment.Item("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        objColl.tenderAmount = objrowPayment.Item("Amount").ToString
                        If (objrowPayment.Item("DepositNo").ToString <> "") Then
                            objColl.isDeposit = "true"
                            objColl.salesOrderId = objrowPayment.Item("DepositNo").ToString
                        End If
                        ' A collection's businessDate is the header DocumentDate in the same
                        ' format as the sale's businessDateTime, so payments and sale share one
                        ' business date.
                        objColl.businessDate = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        objColl.receivedByCashierName = objRowAccsm.Item("Cashier").ToString
                        ' reference carries the local payment description. This is the only place
                        ' the local payment name appears in the request.
                        objColl.reference = objrowPayment.Item("AcPaymentDesc").ToString

                        CreateSalesInvoiceJSON.sale.collections.Add(objColl)
                    Next
                End If

                ' With default serializer settings, reference members left unset are written as
                ' null rather than omitted.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(CreateSalesInvoiceJSON)

                Dim objMsgListCheck As New SmartAccErrMsgList
                ' ResponseStatus stays empty unless the call succeeds. The history insert after
                ' the If reads it on both paths, so a failed attempt is logged with an empty
                ' status.
                Dim ResponseStatus As String = String.Empty

                ' Success is reported only through the Boolean result. The outlet name is passed
                ' next to the JSON string, which has already been serialised and is not changed by
                ' the call.
                If objAccXilnexManager.DoSalesAPI_CreateSalesInvoice(OutletLocationName, objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage) Then

                    ' Response.status is read only after a True result. Response.data.sale must
                    ' also be present here, or the update and the item loop throw before the
                    ' history row is written.
                    ResponseStatus = Response.status

                    ' This only updates. A document not first queued by CreateXilnexSalesSubmition
                    ' has no row here, so the platform sale id is not stored, and
                    ' XilnexVoucherSubmit and XilnexShipmentSubmit then find no sale id.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set XilnexDocumentNo = @XilnexDocumentNo#s, ResponseStatus = @ResponseStatus#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    ' Response.data.sale.id becomes XilnexDocumentNo. XilnexVoucherSubmit reads it
                    ' directly, XilnexShipmentSubmit reads it as CurrentXilnexDocumentNo, and
                    ' returns read it through RefundReceiptNo.
                    objCmd.SetParameter("XilnexDocumentNo", Response.data.sale.id)
                    objCmd.SetParameter("ResponseStatus", ResponseStatus)
                    ' LastSubmitedTime is stamped again with local time. It overwrites the queue
                    ' time written by CreateXilnexSalesSubmition, so the column shows the latest
                    ' attempt.
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()


                    ' The existence check keeps one row per platform order id and order item id
                    ' when the same sale items are returned again.
                    For Each objRowItem In Response.data.sale.items
                        ' The check keys on the platform ids, not on DocumentNo and ItemNo. A
                        ' resubmission that creates a new platform sale therefore stores a fresh
                        ' set of rows for the same local lines.
                        objParams = New SmartSQLClientCommand("Select 1 from AcXilnexSalesSubmitStockList where XilnexOrderID = @XilnexOrderID#s  and XilnexOrderItemID = @XilnexOrderItemID#s ")
                        objParams.SetParameter("XilnexOrderID", Response.data.sale.id)
                        objParams.SetParameter("XilnexOrderItemID", objRowItem.id)
                        objDT = objParams.ExecuteDataTable(objMsgList)
                        If objDT.Rows.Count = 0 Then
                            ' Each row links a platform order item id to a local document and
                            ' line. XilnexShipmentSubmit reads it back as
                            ' CurrentXilnexOrderItemID, and XilnexSalesReturn reads it through the
                            ' refunded receipt's lines.
                            objCmd = New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitStockList (XilnexOrderID,XilnexOrderItemID,AcXilnexItemID ,Documentno ,ItemNo ) Values ( @XilnexOrderID#s,@XilnexOrderItemID#s,@AcXilnexItemID#s ,@Documentno#s ,@ItemNo#s )")
                            With objCmd
                                .SetParameter("XilnexOrderID", Response.data.sale.id)
                                .SetParameter("XilnexOrderItemID", objRowItem.id)
                                ' AcXilnexItemID holds the itemId echoed by the platform. Every
                                ' stock-list join casts it to NVARCHAR and compares it with the
                                ' local StockID.
                                .SetParameter("AcXilnexItemID", objRowItem.itemId)
                                ' If the echoed remark has no comma, RowItemList(1) throws
                                ' IndexOutOfRangeException and the remaining items and steps of
                                ' this run are not reached.
                                Dim RowItemList() As String = objRowItem.remark.Split(",")
                                ' For the remark 'D100,3', part 0 'D100' is stored as Documentno
                                ' and part 1 '3' as ItemNo. Any further comma-separated parts
                                ' would be ignored.
                                .SetParameter("Documentno", RowItemList(0))
                                .SetParameter("ItemNo", RowItemList(1))
                            End With
                            objCmd.ExecuteNonQueryCommand()


                        End If
                    Next

                    ' Each INCARDVC line gets a queue row keyed by DocumentNo and payment ItemNo
                    ' before one redemption call covers them all. Redemption runs only after the
                    ' sale id has been stored, because the request carries it.
                    Dim IsVoucher As Boolean = False
                    ' This loop reads the same mapped payment table as the collections. An
                    ' INCARDVC line whose payment code has no mapping is therefore neither sent
                    ' with the invoice nor queued for redemption.
                    For Each objrowPayment As DataRow In objDTPayment.Rows
                        If objrowPayment.Item("PaymentType").ToString = "INCARDVC" Then
                            ' SubmitStatus starts as '' and is replaced with the platform status
                            ' only when XilnexVoucherSubmit succeeds. AccsmPaymentItemNo keeps the
                            ' payment line's ItemNo, so each row points at one local payment line.
                            objCmd = New SmartSQLClientCommand("Insert Into AcXilnexVoucherSubmit (DocumentNo,AccsmPaymentItemNo,SubmitStatus ,LastSubmittedDate  ) " &
                                                   "Values ( @DocumentNo#s,@AccsmPaymentItemNo#s,@SubmitStatus#s ,@LastSubmittedDate#t )")

                            objCmd.SetParameter("DocumentNo", objrowPayment.Item("DocumentNo").ToString)
                            objCmd.SetParameter("AccsmPaymentItemNo", objrowPayment.Item("ItemNo").ToString)
                            objCmd.SetParameter("SubmitStatus", "")
                            objCmd.SetParameter("LastSubmittedDate", Date.Now)
                            objCmd.ExecuteNonQueryCommand()

                            ' IsVoucher records that at least one row was queued. The redemption
                            ' call is then made once per sale rather than once per voucher line.
                            IsVoucher = True

                        End If
                    Next
                    If IsVoucher = True Then
                        ' XilnexVoucherSubmit reloads this document's payments itself and redeems
                        ' every INCARDVC line in one request. It reads the sale id stored by the
                        ' update above.
                        XilnexVoucherSubmit(objRowAccsm.Item("DocumentNo").ToString)

                    End If


                    ' The shipment is queued only on the P00018 path, where the invoice was sent
                    ' as "Confirmed".
                    If Not (objPaymentDetailCash Is Nothing Or objPaymentDetailCash.Length = 0) Then

                        ' The shipment row is inserted before XilnexShipmentSubmit runs because
                        ' that method only updates AcXilnexShipmentSubmit. Without this row, its
                        ' status and timestamp would not be recorded anywhere but in history.
                        objCmd = New SmartSQLClientCommand("Insert Into AcXilnexShipmentSubmit (DocumentNo,SubmitStatus ,LastSubmittedDate  ) " &
                                "Values ( @DocumentNo#s,@SubmitStatus#s ,@LastSubmittedDate#t )")

                        objCmd.SetParameter("DocumentNo", objRowAccsm.Item("DocumentNo").ToString)
                        objCmd.SetParameter("SubmitStatus", "")
                        objCmd.SetParameter("LastSubmittedDate", Date.Now)
                        objCmd.ExecuteNonQueryCommand()

                        ' XilnexShipmentSubmit finds the item ids through the stock-list rows
                        ' inserted above under this DocumentNo. Their presence also stops it from
                        ' taking its deposit-order refresh path.
                        XilnexShipmentSubmit(objRowAccsm.Item("DocumentNo").ToString)

                    End If



                Else

                    ' On failure only the timestamp moves; XilnexDocumentNo and ResponseStatus
                    ' keep their earlier values.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    ' This branch covers every False result. Response is not read here, so a
                    ' failed call cannot throw on a missing response object.
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()


                End If

                ' A history row is written for every attempt, successful or not. After a failure
                ' ResponseStatus is empty and ErrorMessage holds the manager's text.
                objCmd = New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
                "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                ' The history row is keyed by the local document, so every attempt for one sale
                ' can be listed together in submission order by AttemptDate.
                objCmd.SetParameter("DocumentNo", Documentno)
                ' The exact JSON that was sent is stored for every attempt, successful or not,
                ' next to the raw response text.
                objCmd.SetParameter("SubmitJSONString", objSubmitJSONString)
                objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                ' SubmitURL comes from the manager's Item, given the endpoint and the outlet name.
                ' Every other method in this class passes '' as the second argument instead of the
                ' outlet.
                objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, OutletLocationName))
                objCmd.SetParameter("ResponseStatus", ResponseStatus)
                ' ErrorMessage is already a string, so ToString returns the same text. It stays ''
                ' when the manager reported nothing.
                objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                objCmd.SetParameter("AttemptDate", Date.Now)
                objCmd.ExecuteNonQueryCommand()

            End If
        End If

    End Sub


    ''' <summary>
    ''' Redeems every INCARDVC payment line of a sale in one call. Callers run it only after queuing
    ''' at least one voucher row and after storing the sale's platform id.
    ''' </summary>
    Public Sub XilnexVoucherSubmit(Documentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams1 As SmartSQLClientCommand
        Dim objCmd As SmartSQLClientCommand


        ' This is the same store gate as the submit methods. Without an active store or a location
        ' row, no redemption is attempted and no voucher history is written, so queued rows keep
        ' SubmitStatus ''.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTHD As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTDT As DataTable = objParams.ExecuteDataTable(objMsgList)


                ' Payments are read through the same mapping join that XilnexSalesSubmit used when
                ' queuing voucher rows. Both methods therefore agree on which INCARDVC lines
                ' exist.
                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " where  DocumentNo = @DocumentNo#s ")
                ' Only payments stored under Documentno are read. When called from
                ' XilnexSalesOrdertoSalesInvoice, that is the settling sale, even though its queue
                ' rows may come from every document sharing the ReceiptNo.
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTPayment As DataTable = objParams.ExecuteDataTable(objMsgList)

                ' ClientID is computed by the same header query as on the invoice, so each voucher
                ' is redeemed under the invoice's client, with CASH again replaced by the fixed
                ' literal.
                Dim ClientID As String = objDTHD.Rows(0)("ClientID").ToString

                ' The manager is built fresh on each call from the first active store row. No
                ' connection or state is carried between methods of this class.
                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                ' Params is passed to DoVoucherAPI_Redeem, which takes no outlet argument. The
                ' outlet travels inside each voucher as redemptionOutlet.
                Dim Params As New SmartXilnexStore_VoucherAPI_Redeem_Params
                Dim Response As SmartXilnexStore_VoucherAPI_Redeem_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty

                Dim objRowAccsm As DataRow = objDTHD.Rows(0)

                ' VoucherRedeem.vouchers gets one entry per INCARDVC line. When there are none,
                ' the request still goes out, with an empty list.
                Dim VoucherRedeem As New SmartXilnexStore_VoucherAPI_Redeem

                ' For a sale paid with two INCARDVC lines and one Cash line, two voucher entries
                ' are built and the Cash line is skipped.
                For Each objrowPayment As DataRow In objDTPayment.Rows
                    If objrowPayment.Item("PaymentType").ToString = "INCARDVC" Then
                        Dim objVoucher As New SmartXilnexStore_VoucherAPI_Redeem_Data
                        ' The voucher id is taken from CardNo and its number from CardName.
                        objVoucher.id = objrowPayment.Item("CardNo").ToString
                        objVoucher.clientId = ClientID
                        ' salesId is read from the sale's AcXilnexSalesSubmit row. Rows(0) throws
                        ' if that row is missing, and an unset XilnexDocumentNo goes out as an
                        ' empty string, which is why callers submit vouchers only after storing
                        ' the sale id.
                        objParams1 = New SmartSQLClientCommand("Select XilnexDocumentNo from AcXilnexSalesSubmit where DocumentNo = @DocumentNo#s ")
                        ' The lookup keys on the payment line's own DocumentNo. Every line here
                        ' was selected by Documentno, so each lookup returns the same submit row.
                        objParams1.SetParameter("DocumentNo", objrowPayment.Item("DocumentNo"))
                        Dim objDTVoucher As DataTable = objParams1.ExecuteDataTable(objMsgList)
                        objVoucher.salesId = objDTVoucher.Rows(0).Item("XilnexDocumentNo").ToString()
                        ' externalSalesID carries the local document number. Each redemption
                        ' therefore names both the platform sale, through salesId, and the local
                        ' sale.
                        objVoucher.externalSalesID = objrowPayment.Item("DocumentNo").ToString()
                        objVoucher.redemptionOutlet = OutletLocationName
                        ' isRedeemed is set from the string literal 'true' rather than a Boolean,
                        ' matching how isDeposit is set elsewhere in this class.
                        objVoucher.isRedeemed = "true"
                        objVoucher.voucherNumber = objrowPayment.Item("CardName").ToString

                        VoucherRedeem.vouchers.Add(objVoucher)
                    End If
                Next

                ' The whole list is serialised once, and a single DoVoucherAPI_Redeem call covers
                ' every voucher of the sale. One result therefore applies to all of them.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(VoucherRedeem)

                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty

                ' A False result leaves SubmitStatus as it was, which is '' for freshly queued
                ' rows. Only LastSubmittedDate moves.
                If objAccXilnexManager.DoVoucherAPI_Redeem(objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage) Then

                    ResponseStatus = Response.status

                    ' The update is keyed by DocumentNo alone, so every voucher row of the
                    ' document receives the same status.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexVoucherSubmit Set SubmitStatus = @SubmitStatus#s, LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    ' The platform's status text is stored as it comes. It is the only record on
                    ' the queue rows that redemption was answered.
                    objCmd.SetParameter("SubmitStatus", ResponseStatus)
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()

                Else

                    ' On failure only the date changes. A row whose SubmitStatus is still '' has
                    ' had no successful answer recorded against it.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexVoucherSubmit Set LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()

                End If

                ' Voucher attempts go to their own history table. There is one row per redemption
                ' call, not one per voucher.
                objCmd = New SmartSQLClientCommand("Insert Into AcXilnexVoucherSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
               "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                objCmd.SetParameter("DocumentNo", Documentno)
                objCmd.SetParameter("SubmitJSONString", objSubmitJSONString)
                objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                ' The outlet argument is '' here, although the request carries the outlet name
                ' inside each voucher.
                objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                objCmd.SetParameter("ResponseStatus", ResponseStatus)
                objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                objCmd.SetParameter("AttemptDate", Date.Now)
                objCmd.ExecuteNonQueryCommand()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Ships every line of an invoiced sale against the platform sale id and item ids. The submit
    ''' row must already exist, since only updates are made to AcXilnexShipmentSubmit.
    ''' </summary>
    Public Sub XilnexShipmentSubmit(Documentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand

        ' This uses the same store gate. Without an active store or location, the queued shipment
        ' row keeps SubmitStatus '' and no shipment history is written.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTHD As DataTable = objParams.ExecuteDataTable(objMsgList)


                ' objDTDT is read before the stock-list check below. When that check finds no
                ' rows, the table is reloaded so the rows written by the deposit refresh are
                ' joined in.
                objParams = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTDT As DataTable = objParams.ExecuteDataTable(objMsgList)


                Dim ClientID As String = objDTHD.Rows(0)("ClientID").ToString

                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                Dim Params As New SmartXilnexStore_ShipmentAPI_Shipment_Params
                Dim Response As SmartXilnexStore_ShipmentAPI_Shipment_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty

                ' The header row supplies DocumentTime and CurrentXilnexDocumentNo. It is not
                ' reloaded after the deposit refresh below, which writes only stock-list rows.
                Dim objRowAccsm As DataRow = objDTHD.Rows(0)
                ' This checks whether the document already has stored stock-list rows. Any row at
                ' all, even one for a single line, skips the refresh below.
                objParams = New SmartSQLClientCommand(" Select * from AcXilnexSalesSubmitStockList where documentno = @documentno#s ")
                objParams.SetParameter("documentno", Documentno)
                objDT = objParams.ExecuteDataTable(objMsgList)
                ' A sale completed from a deposit order gets its item ids through the order, not
                ' when the invoice is created. When none are stored yet, they are fetched by the
                ' document's ReceiptNo. If that fetch fails or the document is unknown, the
                ' shipment is abandoned without a history row.
                If objDT.Rows.Count = 0 Then

                    ' This lookup only confirms that the document exists and supplies its
                    ' ReceiptNo. The joined submit columns are not read.
                    objParams = New SmartSQLClientCommand("Select * from AcCSM m left join AcXilnexSalesSubmit axss on m.documentno = axss.documentno where m.documentno = @documentno#s ")
                    objParams.SetParameter("documentno", Documentno)
                    objDT = objParams.ExecuteDataTable(objMsgList)
                    If objDT.Rows.Count > 0 Then
                        ' XilnexUpdateDepositStockList is keyed by ReceiptNo, the value shared by
                        ' the deposit documents. On True, the line table is reloaded so
                        ' CurrentXilnexOrderItemID picks up the rows it just wrote.
                        If XilnexUpdateDepositStockList(objDT.Rows(0).Item("ReceiptNo").ToString) Then
                            objParams = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                            objParams.SetParameter("DocumentNo", Documentno.ToString)
                            objDTDT = objParams.ExecuteDataTable(objMsgList)
                        Else
                            ' This exit skips the shipment call and its history row, and the
                            ' queued shipment row keeps SubmitStatus ''.
                            Exit Sub
                        End If
                    Else
                        ' Reached only when Documentno has no accsm row at all. As on the
                        ' refresh-failure path, nothing is sent or logged.
                        Exit Sub

                    End If

                End If




                '2. Build Json
                Dim ShipmentJSON As New SmartXilnexStore_ShipmentAPI_Shipment

                ' shippingDateTime uses the header DocumentTime in the same literal-T-and-Z local
                ' format as the invoice, so a DBNull DocumentTime throws here.
                ShipmentJSON.shipment.shippingDateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                ' This is the sale's platform id from its AcXilnexSalesSubmit row; it is empty
                ' when the sale was never stored there.
                ShipmentJSON.shipment.documentId = objRowAccsm.Item("CurrentXilnexDocumentNo").ToString
                ' documentType is always the fixed string 'sales', and documentId names the
                ' invoice created by either invoice route.
                ShipmentJSON.shipment.documentType = "sales"
                ' shippingOutlet is the location name. It is the only place the outlet appears,
                ' since DoShipmentAPI_Shipment takes no outlet argument.
                ShipmentJSON.shipment.shippingOutlet = OutletLocationName


                ' Every line of the document is shipped with its whole UOMQty. A line of 3 units
                ' is sent as one shipment item of 3, and no line is split or left out.
                For Each objrow As DataRow In objDTDT.Rows

                    Dim objItems As New SmartXilnexStore_ShipmentAPI_Shipment_Data_Item
                    ' This is the line's platform item id from the stock list; a line with no
                    ' match is sent with an empty documentItemId.
                    objItems.documentItemId = objrow.Item("CurrentXilnexOrderItemID").ToString
                    objItems.shippingQuantity = objrow.Item("UOMQty").ToString
                    ShipmentJSON.shipment.shipmentItems.Add(objItems)
                Next

                ' With default settings, any shipment property left unset is written as null in
                ' the serialised JSON.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(ShipmentJSON)

                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty

                ' Unlike the invoice call, no outlet argument is passed here, and success is again
                ' reported only through the Boolean result.
                If objAccXilnexManager.DoShipmentAPI_Shipment(objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage) Then

                    ResponseStatus = Response.status

                    ' The update is keyed by DocumentNo alone. If more than one shipment row was
                    ' queued for the document, all of them receive this status.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexShipmentSubmit Set SubmitStatus = @SubmitStatus#s, LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("SubmitStatus", ResponseStatus)
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()

                Else

                    ' On failure only LastSubmittedDate moves. SubmitStatus keeps its earlier
                    ' value, '' for a fresh row.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexShipmentSubmit Set LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()


                End If

                ' Shipment history gets one row for every call that reached the API, successful or
                ' not. The early exits above write none.
                objCmd = New SmartSQLClientCommand("Insert Into AcXilnexShipmentSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
                "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                objCmd.SetParameter("DocumentNo", Documentno)
                objCmd.SetParameter("SubmitJSONString", objSubmitJSONString)
                objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                ' The outlet argument of Item is '' here, as in every method except
                ' XilnexSalesSubmit.
                objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                objCmd.SetParameter("ResponseStatus", ResponseStatus)
                objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                objCmd.SetParameter("AttemptDate", Date.Now)
                objCmd.ExecuteNonQueryCommand()

            End If
        End If

    End Sub
    ''' <summary>
    ''' Adds the document's mapped payment lines to an existing platform sale and returns whether
    ''' that succeeded. It returns False when no store or location is active.
    ''' </summary>
    Public Function XilnexSalesAddPayment(Documentno As String) As Boolean

        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand

        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        ' When the gate fails the function returns False. XilnexSalesReturn treats that the same
        ' as a failed payment and does not send the return.
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then

                ' A 'Y' flag returns True without calling the API, so repeating a return does not
                ' post the same payment twice.
                objCmd = New SmartSQLClientCommand(" Select 1 from AcXilnexSalesSubmit where DocumentNo = @Documentno#s and IsCreditSalesPaymentSubmitted = 'Y'  ")
                ' The flag is checked on this Documentno's own row. When called from
                ' XilnexSalesReturn, that is the return document, not the refunded receipt.
                objCmd.SetParameter("Documentno", Documentno)
                Dim DT As DataTable = objCmd.ExecuteDataTable(objMsgList)
                If (DT.Rows.Count > 0) Then
                    ' An early True writes no history row and makes no API call.
                    Return True

                End If

                ' The outlet name is read only after the flag check, since the early return does
                ' not need it.
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTHD As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTDT As DataTable = objParams.ExecuteDataTable(objMsgList)


                ' Only mapped payment lines are sent. Unlike XilnexSalesReturn, this loop does not
                ' leave out zero-amount lines or Cash lines.
                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " where  DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTPayment As DataTable = objParams.ExecuteDataTable(objMsgList)

                ' ClientID comes from the same CASH-to-literal rule as the invoice, so the
                ' payments are booked under the same client as the original sale.
                Dim ClientID As String = objDTHD.Rows(0)("ClientID").ToString

                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                ' Params.id, set below from the header, is how the call addresses the platform
                ' sale. The JSON body carries only collections.
                Dim Params As New SmartXilnexStore_SalesAPI_AddPayment_Params
                Dim Response As SmartXilnexStore_SalesAPI_AddPayment_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty

                Dim objRowAccsm As DataRow = objDTHD.Rows(0)

                Dim AccXilnexPayment As New SmartXilnexStore_SalesAPI_AddPayment
                ' When called from XilnexSalesReturn with the return's document number,
                ' XilnexDocumentNo is the platform id of the refunded receipt's sale, taken
                ' through the RefundReceiptNo join. The payment is therefore added to that
                ' original sale.
                Params.id = objRowAccsm.Item("XilnexDocumentNo").ToString

                ' A line of 12.50 on an ordinary document stays 12.50, because Math.Abs changes
                ' only negative amounts.
                For Each objrowPayment As DataRow In objDTPayment.Rows

                    Dim objCol As New SmartXilnexStore_SalesAPI_AddPayment_Collections
                    objCol.clientId = ClientID
                    ' Amounts on a return document are negative locally; Math.Abs sends their
                    ' size, so -30.00 is sent as 30.00.
                    objCol.amount = Math.Abs(objrowPayment.Item("Amount"))
                    ' method is the mapped platform payment method id, the same column used for
                    ' invoice collections.
                    objCol.method = objrowPayment.Item("acXilnexPaymentMethodID").ToString
                    objCol.reference = objrowPayment.Item("AcPaymentDesc").ToString
                    ' Each collection here names the outlet, a field the invoice collections in
                    ' XilnexSalesSubmit do not set.
                    objCol.outlet = OutletLocationName
                    ' DepositTime again stands for the payment time. A DBNull value makes
                    ' Convert.ToDateTime throw before any API call or history row.
                    objCol.paymentDate = Convert.ToDateTime(objrowPayment.Item("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                    ' tenderAmount mirrors amount, and both are absolute values, so a -30.00 line
                    ' is reported as 30.00 tendered and applied.
                    objCol.tenderAmount = Math.Abs(objrowPayment.Item("Amount"))
                    objCol.businessDate = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                    objCol.receivedByCashierName = objRowAccsm.Item("Cashier").ToString
                    AccXilnexPayment.collections.Add(objCol)
                Next

                ' Only the collections list is serialised. The sale id stays out of the body and
                ' is given through Params.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(AccXilnexPayment)

                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty
                Dim ReturnResponse As Boolean = False

                ' The call receives no outlet argument. Each collection carries the outlet itself.
                If objAccXilnexManager.DoSalesAPI_SalesAddPayment(objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage) Then

                    ResponseStatus = Response.status

                    ' The flag is written to the AcXilnexSalesSubmit row of Documentno. If no such
                    ' row exists, nothing is stored, and every later call submits the payment
                    ' again.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set IsCreditSalesPaymentSubmitted = @IsCreditSalesPaymentSubmitted#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    ' 'Y' makes every later call for this document return True at the early check
                    ' without contacting the platform.
                    objCmd.SetParameter("IsCreditSalesPaymentSubmitted", "Y")
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()
                    ReturnResponse = True

                Else

                    ' A failure writes 'N', which the early check treats the same as no flag, so
                    ' the next call tries the payment again.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set IsCreditSalesPaymentSubmitted = @IsCreditSalesPaymentSubmitted#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("IsCreditSalesPaymentSubmitted", "N")
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()
                    ' ReturnResponse carries the outcome past the history insert. The history row
                    ' is therefore written before the caller learns the result.
                    ReturnResponse = False

                End If

                ' Added payments share AcXilnexSalesSubmitHist with invoice and return attempts. A
                ' return's history shows this payment and the return itself under the same
                ' DocumentNo.
                objCmd = New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
                "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                objCmd.SetParameter("DocumentNo", Documentno)
                objCmd.SetParameter("SubmitJSONString", objSubmitJSONString)
                objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                objCmd.SetParameter("ResponseStatus", ResponseStatus)
                objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                objCmd.SetParameter("AttemptDate", Date.Now)
                objCmd.ExecuteNonQueryCommand()

                ' The result reflects only the platform call. The 'Y' or 'N' update just above
                ' does not affect it.
                Return ReturnResponse

            End If
        End If

        ' Reached only when the store or location gate fails. Both the early True and the normal
        ' result return inside the block.
        Return False

    End Function


    ''' <summary>
    ''' Sends a return against the receipt named in RefundReceiptNo. The original's stock-list ids
    ''' must exist, and any P00018 payment must first be added to the original sale, before the
    ''' return itself is posted.
    ''' </summary>
    Public Sub XilnexSalesReturn(Documentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand

        ' This is the same store gate. A return sent without an active store or location leaves no
        ' history and no change on its submit row.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTHD As DataTable = objParams.ExecuteDataTable(objMsgList)


                ' The axsssl.* columns of each row hold the refunded receipt's stock-list entry
                ' for that line, reached through m.RefundReceiptNo. The return items below are
                ' built from them.
                objParams = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTDT As DataTable = objParams.ExecuteDataTable(objMsgList)


                ' Payments come from the return document itself, so the collections sent are the
                ' return's own payment lines, with their local, usually negative, amounts.
                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " where  DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTPayment As DataTable = objParams.ExecuteDataTable(objMsgList)

                ' ClientID follows the same CASH-to-literal rule as the original invoice.
                Dim ClientID As String = objDTHD.Rows(0)("ClientID").ToString

                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                Dim Params As New SmartXilnexStore_SalesAPI_SalesReturn_Params
                Dim Response As SmartXilnexStore_SalesAPI_SalesReturn_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty

                Dim objRowAccsm As DataRow = objDTHD.Rows(0)
                objParams = New SmartSQLClientCommand(" Select * from AcXilnexSalesSubmitStockList where documentno = @documentno#s")
                ' The stock-list check is made for the refunded receipt, whose item ids the return
                ' lines refer to.
                objParams.SetParameter("documentno", objRowAccsm.Item("RefundreceiptNo").ToString)
                ' This lookup is keyed by the refunded receipt's number. Rows stored under the
                ' return document's own number do not count.
                objDT = objParams.ExecuteDataTable(objMsgList)
                If objDT.Rows.Count = 0 Then

                    ' The refunded receipt's accsm row supplies the ReceiptNo that
                    ' XilnexUpdateDepositStockList needs in order to find the deposit order's
                    ' documents.
                    objParams = New SmartSQLClientCommand("Select * from AcCSM m left join AcXilnexSalesSubmit axss on m.documentno = axss.documentno where m.documentno = @documentno#s ")
                    objParams.SetParameter("documentno", objRowAccsm.Item("RefundreceiptNo").ToString)
                    objDT = objParams.ExecuteDataTable(objMsgList)
                    If objDT.Rows.Count > 0 Then
                        ' Only a True result lets the return continue. objDTDT was read before
                        ' this refresh and is not read again afterwards.
                        If XilnexUpdateDepositStockList(objDT.Rows(0).Item("ReceiptNo").ToString) Then
                        Else
                            ' No return history is written on this exit.
                            ' XilnexUpdateDepositStockList records its own attempt in the deposit
                            ' history when it reaches the API.
                            Exit Sub
                        End If
                    Else
                        ' Reached when the refunded receipt has no accsm row. Nothing is sent or
                        ' logged.
                        Exit Sub

                    End If

                End If

                ' This check reads the refunded receipt's own payment lines with no payment-method
                ' join, so a P00018 line there counts even when it has no method mapping.
                objParams = New SmartSQLClientCommand("Select * from accsmpayment where documentno = @documentno#s ")
                objParams.SetParameter("documentno", objRowAccsm.Item("RefundReceiptNo").ToString)
                ' Select is applied to the fresh DataTable, and only the matching rows are kept.
                ' An empty array means the refunded receipt had no P00018 line.
                Dim objDTCheckPayment() As DataRow = objParams.ExecuteDataTable(objMsgList).Select("AcPaymentcode = 'P00018'")

                ' The empty Then branch sends the return straight away when the refunded receipt
                ' had no P00018 line.
                If (objDTCheckPayment Is Nothing Or objDTCheckPayment.Length = 0) Then

                Else
                    ' For such receipts the payment must first be added to the original sale. If
                    ' XilnexSalesAddPayment returns False, the return is not sent and no history
                    ' row is written for it.
                    If (XilnexSalesAddPayment(Documentno) = True) Then

                    Else
                        Exit Sub

                    End If
                End If


                ' The return request is built only after both preconditions, stock-list ids and
                ' any needed payment, have been met.
                Dim AccSalesReturn As New SmartXilnexStore_SalesAPI_SalesReturn
                ' XilnexDocumentNo comes through the RefundReceiptNo join, so the return is posted
                ' against the original sale's platform id, not this document's.
                AccSalesReturn.sale.id = objRowAccsm.Item("XilnexDocumentNo").ToString
                ' dateTime uses the return document's own DocumentTime, in the same
                ' literal-T-and-Z format, not the original sale's time.
                AccSalesReturn.sale.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                AccSalesReturn.sale.cashier = objRowAccsm.Item("Cashier").ToString

                ' A return is always sent with status 'Confirmed', whatever its payments.
                AccSalesReturn.sale.status = "Confirmed"
                AccSalesReturn.sale.outlet = OutletLocationName
                ' customFieldValueThree carries the return's own DocumentNo, while sale.id names
                ' the original sale.
                AccSalesReturn.sale.customFieldValueThree = objRowAccsm.Item("DocumentNo").ToString
                AccSalesReturn.sale.term = "0"
                ' The header salesPerson is the return document's salesman text, and it is
                ' repeated on every item below.
                AccSalesReturn.sale.salesPerson = objRowAccsm.Item("SalesManCodeName").ToString
                ' The return reuses the invoice's client type, so its client has the same shape as
                ' the one on the original invoice.
                Dim objClient As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Client
                objClient.id = ClientID
                AccSalesReturn.sale.client = objClient
                ' One return item is built per line of the return document.
                For Each objrow As DataRow In objDTDT.Rows

                    Dim objItems As New SmartXilnexStore_SalesAPI_SalesReturn_Data_Items
                    ' The original line is found by StockID and ItemNo. A return line must
                    ' therefore keep the ItemNo of the line it reverses, or id goes out as an
                    ' empty string.
                    objItems.id = objrow.Item("XilnexOrderItemID").ToString
                    ' unitPrice and enterPrice both carry the line's Price text.
                    objItems.unitPrice = objrow.Item("Price").ToString
                    ' UOMQty is sent as stored, with whatever sign the local return line has.
                    objItems.quantity = objrow.Item("UOMQty").ToString
                    ' This is the invoice's discount formula. With ItemAmount -50 and Discount -5
                    ' the result is -10, since only the divisor is made positive.
                    objItems.discountPercentage = If(objrow.Item("ItemAmount") = 0, 0, (objrow.Item("Discount") / If(objrow.Item("ItemAmount") < 0, objrow.Item("ItemAmount") * -1, objrow.Item("ItemAmount"))) * 100)
                    objItems.enterPrice = objrow.Item("Price").ToString
                    ' Each item repeats the header's combined code-and-name salesman text.
                    objItems.salesPerson = objRowAccsm.Item("SalesManCodeName").ToString

                    AccSalesReturn.sale.items.Add(objItems)
                Next


                ' A return paid back as -20 by card, 0 by voucher and -5 in Cash sends only the
                ' card line.
                For Each objrowPayment As DataRow In objDTPayment.Rows
                    ' Zero-amount lines and Cash lines are left out of the return's collections.
                    If Not (objrowPayment.Item("Amount") = 0) And Not (objrowPayment.Item("PaymentType") = "Cash") Then
                        Dim objColl As New SmartXilnexStore_SalesAPI_SalesReturn_Data_Collections
                        objColl.clientId = ClientID
                        ' Amounts keep their local sign here, unlike XilnexSalesAddPayment, which
                        ' sends Math.Abs values.
                        objColl.amount = objrowPayment.Item("Amount").ToString
                        objColl.method = objrowPayment.Item("acXilnexPaymentMethodID").ToString
                        objColl.reference = objrowPayment.Item("AcPaymentDesc").ToString
                        If objrowPayment.Item("PaymentType").ToString = "Cash" Then
                            objColl.change = objRowAccsm.Item("Change").ToString
                        End If

                        ' The return's collections reuse the invoice's xCard type, filled from
                        ' CardNo and ApprovalCode exactly as on the invoice.
                        Dim objXCard As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections_Xcard
                        objXCard.cardNumber = objrowPayment.Item("CardNo").ToString
                        objXCard.cardPin = objrowPayment.Item("ApprovalCode").ToString()

                        objColl.xCard = objXCard
                        ' DepositTime stands for the payment time and must not be null, or
                        ' Convert.ToDateTime throws before the call.
                        objColl.paymentDate = Convert.ToDateTime(objrowPayment.Item("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        objColl.tenderAmount = objrowPayment.Item("Amount").ToString
                        objColl.businessDate = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        objColl.receivedByCashierName = objRowAccsm.Item("Cashier").ToString

                        AccSalesReturn.sale.collections.Add(objColl)
                    End If
                Next


                ' The serialised return is stored in history exactly as sent.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(AccSalesReturn)

                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty

                ' DoSalesAPI_SalesReturn takes no outlet argument. The outlet reaches the platform
                ' only as sale.outlet in the JSON.
                If objAccXilnexManager.DoSalesAPI_SalesReturn(objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage) Then

                    ' Response.status is the platform's status text. It is stored with the new id
                    ' below and again in history.
                    ResponseStatus = Response.status

                    ' The id returned for the return is stored on this return document's own
                    ' submit row.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set XilnexDocumentNo = @XilnexDocumentNo#s, ResponseStatus = @ResponseStatus#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("XilnexDocumentNo", Response.data.sale.id)
                    objCmd.SetParameter("ResponseStatus", ResponseStatus)
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    ' This update finds a row only if the return document itself was queued with
                    ' CreateXilnexSalesSubmition.
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()

                Else

                    ' On failure only the timestamp moves; any stored id and status stay as they
                    ' were.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    ' Only the timestamp of the return's own row is touched. The refunded
                    ' receipt's row is never written by this method.
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()


                End If

                ' Return attempts go to the same history table as invoices, keyed by the return's
                ' DocumentNo.
                objCmd = New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
               "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                objCmd.SetParameter("DocumentNo", Documentno)
                objCmd.SetParameter("SubmitJSONString", objSubmitJSONString)
                objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                objCmd.SetParameter("ResponseStatus", ResponseStatus)
                objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                objCmd.SetParameter("AttemptDate", Date.Now)
                objCmd.ExecuteNonQueryCommand()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates an "Open" sales order for a deposit and stores its order id, item ids and payment
    ''' ids for the later update, invoice and cancel steps.
    ''' </summary>
    Public Sub XilnexSalesOrderSubmit(Documentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand

        ' This is the same store gate. Without it no order is created, and the deposit queue row
        ' keeps an empty order id.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                ' The first attempt treats Documentno as an accsm DocumentNo. The reload below is
                ' used only when this returns no header row.
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTHDDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTDT As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " where  DocumentNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno.ToString)
                Dim objDTPayment As DataTable = objParams.ExecuteDataTable(objMsgList)
                ' Documentno may be either a DocumentNo or a ReceiptNo. When no accsm row has it
                ' as DocumentNo, header, lines and payments are reloaded across all documents with
                ' that ReceiptNo. If neither matches, Rows(0) below throws.
                If (objDTHDDeposit.Rows.Count = 0) Then

                    ' Several accsm rows can share one ReceiptNo, and only Rows(0) is used as the
                    ' header. The query has no ORDER BY, so which document that is is left to the
                    ' database.
                    objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.ReceiptNo = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.ReceiptNo = @DocumentNo#s ")
                    objParams.SetParameter("DocumentNo", Documentno.ToString)
                    objDTHDDeposit = objParams.ExecuteDataTable(objMsgList)


                    ' In the fallback, lines from every document with that ReceiptNo are combined
                    ' into one order.
                    objParams = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.ReceiptNo = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where m.ReceiptNo = @DocumentNo#s ")
                    objParams.SetParameter("DocumentNo", Documentno.ToString)
                    objDTDT = objParams.ExecuteDataTable(objMsgList)


                    ' Payments are joined to accsm so they can be filtered by ReceiptNo. Because
                    ' the WHERE tests m.ReceiptNo, payment lines with no accsm match are excluded
                    ' despite the left join.
                    objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm" &
                                                          " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode left join accsm m on m.documentno = apm.documentno  where  m.ReceiptNo = @DocumentNo#s ")
                    objParams.SetParameter("DocumentNo", Documentno.ToString)
                    objDTPayment = objParams.ExecuteDataTable(objMsgList)
                End If
                ' Rows(0) throws IndexOutOfRangeException when neither query found a header,
                ' before anything is sent or logged.
                Dim ClientID As String = objDTHDDeposit.Rows(0)("ClientID").ToString


                ' The manager is built from the first active store row, the same row used for the
                ' location lookup.
                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                Dim Params As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Params
                Dim Response As SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty
                Dim RemarkString As String = String.Empty

                Dim objPaymentDetailCash() As DataRow = objDTPayment.Select("AcPaymentcode = 'P00018'")

                Dim objRowAccsm As DataRow = objDTHDDeposit.Rows(0)

                Dim CreateSalesOrder As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder

                CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                CreateSalesOrder.salesOrder.cashier = objRowAccsm.Item("Cashier").ToString
                ' An order is created as "Open"; XilnexSalesOrderUpdate sends "Confirmed" and
                ' posting to an invoice sends "COMPLETED".
                CreateSalesOrder.salesOrder.status = "Open"
                ' outlet and confirmOutlet both carry the location name, and the same name is
                ' passed to the API call.
                CreateSalesOrder.salesOrder.outlet = OutletLocationName
                CreateSalesOrder.salesOrder.confirmOutlet = OutletLocationName
                ' customField3 carries the header's DocumentNo. In the ReceiptNo fallback that is
                ' the first matching document's number, not Documentno.
                CreateSalesOrder.salesOrder.customField3 = objRowAccsm.Item("DocumentNo")
                CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                ' salesOrderPerson gets the combined code-and-name text, as on the invoice.
                CreateSalesOrder.salesOrder.salesOrderPerson = objRowAccsm.Item("SalesManCodeName").ToString
                ' clientId is a plain string here, whereas the invoice wraps the client id in an
                ' object.
                CreateSalesOrder.salesOrder.clientId = ClientID
                For Each objrow As DataRow In objDTDT.Rows

                    Dim objItems As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Item
                    ' itemId and prioritizedByItemId both carry StockID.
                    objItems.itemId = objrow.Item("StockID").ToString
                    objItems.prioritizedByItemId = objrow.Item("StockID").ToString
                    objItems.quantity = objrow.Item("UOMQty").ToString
                    objItems.discountPercentage = If(objrow.Item("ItemAmount") = 0, 0, (objrow.Item("Discount") / If(objrow.Item("ItemAmount") < 0, objrow.Item("ItemAmount") * -1, objrow.Item("ItemAmount"))) * 100)
                    objItems.enterPrice = objrow.Item("Price").ToString
                    ' date comes from the line's CreateDate through ToString, so a missing
                    ' CreateDate throws, as on the invoice.
                    objItems.date = Convert.ToDateTime(objrow.Item("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                    objItems.remark = objrow.Item("DocumentNo").ToString + "," + objrow.Item("ItemNo").ToString
                    CreateSalesOrder.salesOrder.salesOrderItems.Add(objItems)
                Next


                ' Only Deposit to collections 
                For Each objrowPayment As DataRow In objDTPayment.Rows
                    ' Only deposit lines, those with a non-empty DepositNo, are sent as
                    ' collections on the new order.
                    If (objrowPayment.Item("DepositNo").ToString <> "") Then
                        ' Each collection here is a deposit payment, so isDeposit is set on every
                        ' one of them.
                        Dim objColl As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collections
                        objColl.clientId = ClientID
                        ' amount is the line's Amount as text, the same value as tenderAmount
                        ' below.
                        objColl.amount = objrowPayment.Item("Amount").ToString
                        objColl.method = objrowPayment.Item("acXilnexPaymentMethodID").ToString
                        ' Change comes from the header row, so every Cash deposit line carries the
                        ' same value.
                        If objrowPayment.Item("PaymentType").ToString = "Cash" Then
                            objColl.change = objRowAccsm.Item("Change").ToString
                        End If

                        Dim objXCard As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collection_Xcard
                        objXCard.cardNumber = objrowPayment.Item("CardNo").ToString
                        objXCard.cardPin = objrowPayment.Item("ApprovalCode").ToString()
                        objColl.xCard = objXCard
                        ' The payment remark "DocumentNo,ItemNo" is echoed back and split below to
                        ' store each platform payment id against its local payment line.
                        objColl.remark = objrowPayment.Item("DocumentNo").ToString + "," + objrowPayment.Item("ItemNo").ToString

                        ' A DBNull DepositTime on any deposit line throws before the call.
                        objColl.paymentDate = Convert.ToDateTime(objrowPayment.Item("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        objColl.tenderAmount = objrowPayment.Item("Amount").ToString
                        If (objrowPayment.Item("DepositNo").ToString <> "") Then
                            objColl.isDeposit = "true"
                        End If
                        ' businessDate is the header DocumentDate, the same for every collection.
                        objColl.businessDate = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        objColl.receivedByCashierName = objRowAccsm.Item("Cashier").ToString
                        objColl.reference = objrowPayment.Item("AcPaymentDesc").ToString

                        CreateSalesOrder.salesOrder.collections.Add(objColl)
                    End If

                Next

                ' The order is serialised once and stored in history as sent.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(CreateSalesOrder)


                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty

                ' The call takes the outlet name, the JSON and RemarkString, and reports success
                ' through its Boolean result.
                If objAccXilnexManager.DoSalesOrderAPI_CreateSalesOrder(OutletLocationName, objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage, RemarkString) Then

                    ' ResponseStatus ends up only in the history row. AcXilnexDepositSalesSubmit
                    ' has no status column written by this method.
                    ResponseStatus = Response.status
                    ' This update needs a row queued under this same Documentno. The order steps
                    ' later find it by ReceiptNo, so both values must match for the order to be
                    ' found.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set XilnexDepositDocumentno = @XilnexDepositDocumentno#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("XilnexDepositDocumentno", Response.data.salesOrder.id)
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()
                    ' Each returned order item becomes one stock-list row keyed by order id and
                    ' order item id; Documentno and ItemNo come back from the item remark set
                    ' above.
                    For Each objrowitem In Response.data.salesOrder.salesOrderItems
                        ' Rows are stored under the remark's DocumentNo, which is the line's own
                        ' accsd DocumentNo. XilnexSalesOrderUpdate later deletes and rebuilds them
                        ' under the ReceiptNo.
                        objCmd2 = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitStockList (XilnexDepositOrderID,XilnexDepositOrderItemID,AcXilnexItemID ,Documentno ,ItemNo ) Values ( @XilnexDepositOrderID#s,@XilnexDepositOrderItemID#s,@AcXilnexItemID#s ,@Documentno#s ,@ItemNo#s )")
                        With objCmd2
                            .SetParameter("XilnexDepositOrderID", Response.data.salesOrder.id)
                            .SetParameter("XilnexDepositOrderItemID", objrowitem.id)
                            .SetParameter("AcXilnexItemID", objrowitem.itemId)
                            ' 'D300,2' splits into Documentno 'D300' and ItemNo '2'. A remark
                            ' without a comma makes RowCol(1) throw, which stops the remaining
                            ' inserts and the history row.
                            Dim RowCol As String() = objrowitem.remark.Split(",")
                            .SetParameter("Documentno", RowCol(0))
                            .SetParameter("ItemNo", RowCol(1))
                        End With
                        objCmd2.ExecuteNonQueryCommand()
                    Next
                    ' These ids fill the XilnexPaymentID column that XilnexSalesOrderUpdate and
                    ' the later order steps read through the DocumentNo and ItemNo join.
                    For Each objrowPayment In Response.data.salesOrder.collections
                        ' Payment remarks are split the same way, so each returned collection must
                        ' echo the remark that was sent with it.
                        Dim AccView As String() = objrowPayment.remark.Split(",")
                        objCmd = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesPaymentList (Documentno,ItemNo,XilnexPaymentID) Values ( @Documentno#s,@ItemNo#s,@XilnexPaymentID#s )")
                        With objCmd
                            .SetParameter("Documentno", AccView(0))
                            .SetParameter("ItemNo", AccView(1))
                            ' XilnexPaymentID is the platform id of that deposit payment, keyed by
                            ' local document and payment ItemNo.
                            .SetParameter("XilnexPaymentID", objrowPayment.id)
                        End With
                        objCmd.ExecuteNonQueryCommand()
                    Next

                Else

                    ' On failure only the timestamp moves; no order id or item rows are written.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                    ' Only LastSubmittedDate moves. XilnexDepositDocumentno keeps its earlier
                    ' value.
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()

                End If

                ' Order history is keyed by Documentno, the same value used for the queue row.
                objCmd2 = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
            "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                objCmd2.SetParameter("DocumentNo", Documentno)
                objCmd2.SetParameter("SubmitJSONString", objSubmitJSONString)
                objCmd2.SetParameter("ResponseJSONString", ResponseJSONString)
                objCmd2.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                objCmd2.SetParameter("ResponseStatus", ResponseStatus)
                objCmd2.SetParameter("ErrorMessage", ErrorMessage.ToString)
                objCmd2.SetParameter("AttemptDate", Date.Now)
                objCmd2.ExecuteNonQueryCommand()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Confirms a deposit order when a sale settles it, then posts it to an invoice.
    ''' HoldSalesDocumentno is the ReceiptNo shared by the deposit documents; CurrentDocumentno is
    ''' the settling sale.
    ''' </summary>
    Public Sub XilnexSalesOrderUpdate(HoldSalesDocumentno As String, CurrentDocumentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand

        ' This is the same store gate. When it fails, neither the update nor the invoice posting
        ' runs.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then

                ' When the update is already recorded as 'Y', the method goes straight to posting
                ' the invoice. A retry after the update succeeded but the posting failed therefore
                ' does not resend the update.
                objCmd = New SmartSQLClientCommand(" Select 1 from AcXilnexDepositSalesSubmit where DocumentNo = @Documentno#s and IsSubmitUpdate = 'Y'  ")
                ' The flag is looked up under HoldSalesDocumentno, the ReceiptNo, so the deposit
                ' queue row must have been stored under that value.
                objCmd.SetParameter("Documentno", HoldSalesDocumentno)
                Dim DT As DataTable = objCmd.ExecuteDataTable(objMsgList)
                If (DT.Rows.Count > 0) Then

                    ' The invoice step receives both keys, and it stores the new sale id under
                    ' CurrentDocumentno.
                    XilnexSalesOrdertoSalesInvoice(HoldSalesDocumentno, CurrentDocumentno)
                    Exit Sub
                End If

                ' The outlet name is read only after the flag check, since the shortcut does not
                ' need it.
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,CAST(axss1.XilnexDepositDocumentNo AS NVARCHAR) as CurrentXilnexDepositDocumentNo,CAST(axss1.XilnexDocumentNo AS NVARCHAR) as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexDepositSalesSubmit axss1 on m.ReceiptNo = axss1.documentno  left join AcXilnexDepositSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.ReceiptNo = @DocumentNo#s ")
                ' Header rows come from every accsm document sharing the ReceiptNo. Both platform
                ' ids are cast to NVARCHAR, so they read as text or DBNull.
                objParams.SetParameter("DocumentNo", HoldSalesDocumentno)
                Dim objDTHD As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select d.* , d.StockID as AcXilnexItemID, CAST(axsssl1.XilnexOrderItemID AS NVARCHAR)   as CurrentXilnexOrderItemID ,CAST(axsssl1.XilnexDepositOrderItemID AS NVARCHAR)  as CurrentXilnexDepositOrderItemID , CAST(axsssl1.XilnexOrderID AS NVARCHAR)  as CurrentXilnexOrderID ,CAST(axsssl1.XilnexDepositOrderID  AS NVARCHAR) as CurrentXilnexDepositOrderID ,axsssl.* from accsd d " &
                                                      " join accsm m on d.DocumentNo = m.DocumentNo" &
                                                      " left join AcXilnexDepositSalesSubmitStockList axsssl1 on m.ReceiptNo = axsssl1.documentno and d.StockID  = CAST(axsssl1.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl1.ItemNo" &
                                                      " left join AcXilnexDepositSalesSubmitStockList axsssl on d.StockID  = CAST(axsssl.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  " &
                                                      " where m.ReceiptNo =  @DocumentNo#s ")
                ' Lines of the deposit documents and of the settling sale alike are collected
                ' under the ReceiptNo and sent together.
                objParams.SetParameter("DocumentNo", HoldSalesDocumentno)
                Dim objDTDTDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)


                ' This reads the payments of every accsm document sharing the ReceiptNo, deposit
                ' and settling sale alike. Each line is joined to the platform payment id that
                ' XilnexSalesOrderSubmit recorded for its DocumentNo and ItemNo.
                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID, axdspl.XilnexPaymentID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " left join accsm m on m.documentno = apm.documentno" &
                                                      " left join AcXilnexDepositSalesPaymentList axdspl on m.Documentno = axdspl.Documentno and apm.ItemNo = axdspl.itemNo where m.ReceiptNo =  @DocumentNo#s ")
                ' Payments from all documents with this ReceiptNo are read, so deposit and
                ' settling lines arrive in one table.
                objParams.SetParameter("DocumentNo", HoldSalesDocumentno)
                Dim objDTPaymentDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)

                ' ClientID comes from whichever header row is first.
                Dim ClientID As String = objDTHD.Rows(0)("ClientID").ToString

                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                Dim Params As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Params
                Dim Response As SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty
                Dim RemarkString As String = String.Empty

                Dim objPaymentDetailCash() As DataRow = objDTPaymentDeposit.Select("AcPaymentcode = 'P00018'")


                ' The query does not fix which document's header comes first. Its DocumentNo,
                ' Cashier and dates describe the whole order.
                Dim objRowAccsm As DataRow = objDTHD.Rows(0)

                ' This is the deposit order id stored by XilnexSalesOrderSubmit; it is empty if
                ' that call never succeeded.
                Params.id = objRowAccsm.Item("CurrentXilnexDepositDocumentNo").ToString

                ' The update body has the same shape as the create request, with the status
                ' changed to 'Confirmed'.
                Dim CreateSalesOrder As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID

                CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                CreateSalesOrder.salesOrder.cashier = objRowAccsm.Item("Cashier").ToString
                CreateSalesOrder.salesOrder.status = "Confirmed"
                CreateSalesOrder.salesOrder.outlet = OutletLocationName
                CreateSalesOrder.salesOrder.confirmOutlet = OutletLocationName
                ' customField3 carries the first header's DocumentNo.
                CreateSalesOrder.salesOrder.customField3 = objRowAccsm.Item("DocumentNo")
                CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                CreateSalesOrder.salesOrder.salesOrderPerson = objRowAccsm.Item("SalesManCodeName").ToString
                CreateSalesOrder.salesOrder.clientId = ClientID
                ' One order item is sent per line of every document with this ReceiptNo.
                For Each objrow As DataRow In objDTDTDeposit.Rows

                    Dim objItems As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Item
                    ' itemId is StockID again, not a stored deposit item id.
                    objItems.itemId = objrow.Item("StockID").ToString
                    objItems.prioritizedByItemId = objrow.Item("StockID").ToString
                    objItems.quantity = objrow.Item("UOMQty").ToString
                    objItems.discountPercentage = If(objrow.Item("ItemAmount") = 0, 0, (objrow.Item("Discount") / If(objrow.Item("ItemAmount") < 0, objrow.Item("ItemAmount") * -1, objrow.Item("ItemAmount"))) * 100)
                    objItems.enterPrice = objrow.Item("Price").ToString
                    objItems.date = Convert.ToDateTime(objrow.Item("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                    ' The remark 'DocumentNo,ItemNo' comes back on each item, and only its ItemNo
                    ' part is used below.
                    objItems.remark = objrow.Item("DocumentNo").ToString + "," + objrow.Item("ItemNo").ToString
                    CreateSalesOrder.salesOrder.salesOrderItems.Add(objItems)
                Next


                ' With a deposit of 100 whose DepositNo is set and a settling card payment of 250,
                ' only the 250 line is added. A 0 settling line is also dropped.
                For Each objrowPayment As DataRow In objDTPaymentDeposit.Rows
                    ' Deposit payments were sent with the order when it was created, so only the
                    ' settling sale's own payments with a non-zero amount are added here.
                    If (objrowPayment.Item("DepositNo").ToString = "") And Not (objrowPayment.Item("Amount") = 0) Then
                        Dim objColl As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collections
                        objColl.clientId = ClientID
                        ' amount is the settling payment's Amount as text.
                        objColl.amount = objrowPayment.Item("Amount").ToString
                        ' method is the mapped platform payment method id.
                        objColl.method = objrowPayment.Item("acXilnexPaymentMethodID").ToString
                        If objrowPayment.Item("PaymentType").ToString = "Cash" Then
                            objColl.change = objRowAccsm.Item("Change").ToString
                        End If

                        Dim objXCard As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collection_Xcard
                        objXCard.cardNumber = objrowPayment.Item("CardNo").ToString
                        objXCard.cardPin = objrowPayment.Item("ApprovalCode").ToString()
                        ' xCard is attached to every settling collection, card or not.
                        objColl.xCard = objXCard
                        objColl.paymentDate = Convert.ToDateTime(objrowPayment.Item("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        objColl.tenderAmount = objrowPayment.Item("Amount").ToString
                        If (objrowPayment.Item("DepositNo").ToString <> "") Then
                            objColl.isDeposit = "true"
                            objColl.id = objrowPayment.Item("XilnexPaymentID").ToString
                        End If
                        ' businessDate is the first header's DocumentDate.
                        objColl.businessDate = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        objColl.receivedByCashierName = objRowAccsm.Item("Cashier").ToString
                        objColl.reference = objrowPayment.Item("AcPaymentDesc").ToString

                        CreateSalesOrder.salesOrder.collections.Add(objColl)
                    End If
                Next

                ' The update body is serialised once and stored in history on either path.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(CreateSalesOrder)

                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty

                ' The outlet is passed as an argument as well as inside the JSON, and Params.id
                ' addresses the existing order.
                If objAccXilnexManager.DoSalesOrderAPI_UpdateSalesOrder(OutletLocationName, objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage) Then

                    ' Response.status is read only after a True result.
                    ResponseStatus = Response.status


                    ' 'Y' is written before the stock list is rebuilt and before the invoice step.
                    ' If anything later fails, a retry skips straight to posting the invoice.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsSubmitUpdate = @IsSubmitUpdate#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("IsSubmitUpdate", "Y")
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.SetParameter("DocumentNo", HoldSalesDocumentno)
                    objCmd.ExecuteNonQueryCommand()


                    ' objDT2 holds the order items as the platform returned them after the update.
                    Dim objDT2 As List(Of SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Item) = Response.data.salesOrder.salesOrderItems

                    ' The hold document's stock list is deleted and rebuilt from the response, so
                    ' lines dropped or added by the update leave no old ids behind. Rows are
                    ' stored under HoldSalesDocumentno rather than the remark's first part because
                    ' the later queries join this table on m.ReceiptNo = documentno.
                    objCmd = New SmartSQLClientCommand(" Delete From AcXilnexDepositSalesSubmitStockList where Documentno = @Documentno#s")
                    ' The delete is limited to rows stored under HoldSalesDocumentno. Rows stored
                    ' under a deposit line's own DocumentNo stay.
                    objCmd.SetParameter("Documentno", HoldSalesDocumentno)
                    objCmd.ExecuteNonQueryCommand()

                    For Each objrowitem In objDT2
                        objCmd2 = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitStockList (XilnexDepositOrderID,XilnexDepositOrderItemID,AcXilnexItemID ,Documentno ,ItemNo ) Values ( @XilnexDepositOrderID#s,@XilnexDepositOrderItemID#s,@AcXilnexItemID#s ,@Documentno#s ,@ItemNo#s )")
                        With objCmd2
                            ' Every rebuilt row carries the order id from the response, the same
                            ' order that Params.id addressed.
                            .SetParameter("XilnexDepositOrderID", Response.data.salesOrder.id)
                            .SetParameter("XilnexDepositOrderItemID", objrowitem.id)
                            .SetParameter("AcXilnexItemID", objrowitem.itemId)
                            ' Only part 1 of the remark is used. For 'D300,2', ItemNo becomes '2'
                            ' and Documentno becomes the ReceiptNo.
                            Dim remark() As String = objrowitem.remark.Split(",")
                            .SetParameter("Documentno", HoldSalesDocumentno)
                            .SetParameter("ItemNo", remark(1))
                        End With
                        objCmd2.ExecuteNonQueryCommand()
                    Next

                    ' The success branch exits below, so each branch writes its own history row.
                    objCmd = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
                    "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                    ' History is keyed by HoldSalesDocumentno, the ReceiptNo.
                    objCmd.SetParameter("DocumentNo", HoldSalesDocumentno)
                    objCmd.SetParameter("SubmitJSONString", objSubmitJSONString)
                    objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                    objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                    objCmd.SetParameter("ResponseStatus", ResponseStatus)
                    objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                    objCmd.SetParameter("AttemptDate", Date.Now)
                    objCmd.ExecuteNonQueryCommand()

                    ' The invoice is posted only after the update succeeded and IsSubmitUpdate was
                    ' set to 'Y'.
                    XilnexSalesOrdertoSalesInvoice(HoldSalesDocumentno, CurrentDocumentno)
                    Exit Sub

                Else


                    ' IsSubmitUpdate keeps its previous value, so the next call sends the update
                    ' again.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.SetParameter("DocumentNo", HoldSalesDocumentno)
                    objCmd.ExecuteNonQueryCommand()


                    ' A failed update writes history here and ends without posting the invoice.
                    objCmd = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
                    "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                    objCmd.SetParameter("DocumentNo", HoldSalesDocumentno)
                    objCmd.SetParameter("SubmitJSONString", objSubmitJSONString)
                    objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                    objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                    objCmd.SetParameter("ResponseStatus", ResponseStatus)
                    objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                    objCmd.SetParameter("AttemptDate", Date.Now)
                    objCmd.ExecuteNonQueryCommand()


                End If


            End If
        End If

    End Sub


    ''' <summary>
    ''' Turns the confirmed deposit order into a sales invoice, stores the new sale id on both the
    ''' order row and the settling sale's row, then redeems vouchers and ships.
    ''' </summary>
    Public Sub XilnexSalesOrdertoSalesInvoice(HoldSalesDocumentno As String, CurrentDocumentno As String)
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand


        ' This is the same store gate. When it fails, IsPostToSalesInvoice is left untouched.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then

                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,CAST(axss1.XilnexDepositDocumentNo AS NVARCHAR) as CurrentXilnexDepositDocumentNo,CAST(axss1.XilnexDocumentNo AS NVARCHAR) as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexDepositSalesSubmit axss1 on m.ReceiptNo = axss1.documentno  left join AcXilnexDepositSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.ReceiptNo = @DocumentNo#s ")
                ' The header comes from documents sharing the ReceiptNo, and
                ' CurrentXilnexDepositDocumentNo is the order id stored on the deposit queue row.
                objParams.SetParameter("DocumentNo", HoldSalesDocumentno)
                Dim objDTHD As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select d.* , d.StockID as AcXilnexItemID, CAST(axsssl1.XilnexOrderItemID AS NVARCHAR)   as CurrentXilnexOrderItemID ,CAST(axsssl1.XilnexDepositOrderItemID AS NVARCHAR)  as CurrentXilnexDepositOrderItemID , CAST(axsssl1.XilnexOrderID AS NVARCHAR)  as CurrentXilnexOrderID ,CAST(axsssl1.XilnexDepositOrderID  AS NVARCHAR) as CurrentXilnexDepositOrderID ,axsssl.* from accsd d " &
                                                      " join accsm m on d.DocumentNo = m.DocumentNo" &
                                                      " left join AcXilnexDepositSalesSubmitStockList axsssl1 on m.ReceiptNo = axsssl1.documentno and d.StockID  = CAST(axsssl1.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl1.ItemNo" &
                                                      " left join AcXilnexDepositSalesSubmitStockList axsssl on d.StockID  = CAST(axsssl.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  " &
                                                      " where m.ReceiptNo =  @DocumentNo#s ")
                ' CurrentXilnexDepositOrderItemID reads the stock list that XilnexSalesOrderUpdate
                ' rebuilt under the ReceiptNo.
                objParams.SetParameter("DocumentNo", HoldSalesDocumentno)
                Dim objDTDTDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID, axdspl.XilnexPaymentID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " left join accsm m on m.documentno = apm.documentno" &
                                                      " left join AcXilnexDepositSalesPaymentList axdspl on m.ReceiptNo = axdspl.Documentno and apm.ItemNo = axdspl.itemNo where  m.ReceiptNo = @DocumentNo#s ")
                ' This join uses m.ReceiptNo for the payment list, whereas XilnexSalesOrderUpdate
                ' used m.Documentno. Only the INCARDVC test below reads these rows.
                objParams.SetParameter("DocumentNo", HoldSalesDocumentno)
                Dim objDTPaymentDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)

                ' ClientID comes from the first header row.
                Dim ClientID As String = objDTHD.Rows(0)("ClientID").ToString

                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                Dim Params As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Params
                Dim Response As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty
                Dim RemarkString As String = String.Empty

                Dim objPaymentDetailCash() As DataRow = objDTPaymentDeposit.Select("AcPaymentcode = 'P00018'")


                Dim objRowAccsm As DataRow = objDTHD.Rows(0)

                ' An empty order id here means XilnexSalesOrderSubmit never stored one.
                Params.id = objRowAccsm.Item("CurrentXilnexDepositDocumentNo").ToString
                ' Params carries the outlet in addition to the outlet argument of the call.
                Params.outlet = OutletLocationName

                ' salesOrder.id repeats Params.id, so the body and the request name the same
                ' order.
                Dim CreateSalesOrder As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice
                CreateSalesOrder.salesOrder.id = objRowAccsm.Item("CurrentXilnexDepositDocumentNo").ToString
                CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                CreateSalesOrder.salesOrder.cashier = objRowAccsm.Item("Cashier").ToString
                CreateSalesOrder.salesOrder.status = "COMPLETED"
                CreateSalesOrder.salesOrder.outlet = OutletLocationName
                CreateSalesOrder.salesOrder.confirmOutlet = OutletLocationName
                CreateSalesOrder.salesOrder.customField3 = objRowAccsm.Item("DocumentNo")
                CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                CreateSalesOrder.salesOrder.salesOrderPerson = objRowAccsm.Item("SalesManCodeName").ToString
                CreateSalesOrder.salesOrder.clientId = ClientID
                ' One item is sent per line of every document with the ReceiptNo.
                For Each objrow As DataRow In objDTDTDeposit.Rows

                    Dim objItems As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item
                    ' itemId carries the deposit order's item id from the stock list, not StockID
                    ' as when the order was created. A line with no stock-list match sends an
                    ' empty string.
                    objItems.itemId = objrow.Item("CurrentXilnexDepositOrderItemID").ToString
                    ' quantity is the whole UOMQty of each line.
                    objItems.quantity = objrow.Item("UOMQty").ToString
                    objItems.discountPercentage = If(objrow.Item("ItemAmount") = 0, 0, (objrow.Item("Discount") / If(objrow.Item("ItemAmount") < 0, objrow.Item("ItemAmount") * -1, objrow.Item("ItemAmount"))) * 100)
                    objItems.enterPrice = objrow.Item("Price").ToString
                    objItems.date = Convert.ToDateTime(objrow.Item("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                    ' The remark is built as in the earlier order requests.
                    objItems.remark = objrow.Item("DocumentNo").ToString + "," + objrow.Item("ItemNo").ToString
                    ' Items go into salesItems, not salesOrderItems as in the create and update
                    ' requests.
                    CreateSalesOrder.salesOrder.salesItems.Add(objItems)
                Next

                ' No collections are added, so no payments are sent with the posting.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(CreateSalesOrder)


                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty

                ' Success is reported through the Boolean result, and Response is read only after
                ' True.
                If objAccXilnexManager.DoSalesOrderAPI_PostSalesOrdertoInvoice(OutletLocationName, objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage) Then

                    ' ResponseStatus is stored on the settling sale's row and in history.
                    ResponseStatus = Response.status
                    ''Deposit Sales Order
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsCompletedSales = @IsCompletedSales#s,IsPostToSalesInvoice = @IsPostToSalesInvoice#s,XilnexDocumentNo = @XilnexDocumentNo#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("IsCompletedSales", "Y")
                    objCmd.SetParameter("IsPostToSalesInvoice", "Y")
                    objCmd.SetParameter("XilnexDocumentNo", Response.data.salesId)
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.SetParameter("DocumentNo", HoldSalesDocumentno)
                    objCmd.ExecuteNonQueryCommand()

                    ' Sales Invoice
                    objCmd = New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set XilnexDocumentNo = @XilnexDocumentNo#s, ResponseStatus = @ResponseStatus#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("XilnexDocumentNo", Response.data.salesId)
                    objCmd.SetParameter("ResponseStatus", ResponseStatus)
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", CurrentDocumentno)
                    objCmd.ExecuteNonQueryCommand()
                    ' This call looks the sale up through the XilnexDocumentNo written to
                    ' AcXilnexDepositSalesSubmit just above, so it must stay after that update.
                    ' Its result is ignored here; XilnexShipmentSubmit calls it again if the
                    ' document's stock list is still empty.
                    XilnexUpdateDepositStockList(HoldSalesDocumentno)

                    ' Voucher rows are queued from the payments of every document with the
                    ' ReceiptNo.
                    Dim IsVoucher As Boolean = False
                    For Each objrowPayment As DataRow In objDTPaymentDeposit.Rows
                        ' If the deposit was paid with one INCARDVC line and the settling sale
                        ' with another, two queue rows go under CurrentDocumentno.
                        If objrowPayment.Item("PaymentType").ToString = "INCARDVC" Then
                            ' Rows are keyed on CurrentDocumentno so XilnexVoucherSubmit finds the
                            ' sale id stored above. The payment lines come from all documents
                            ' sharing the ReceiptNo.
                            objCmd = New SmartSQLClientCommand("Insert Into AcXilnexVoucherSubmit (DocumentNo,AccsmPaymentItemNo,SubmitStatus ,LastSubmittedDate  ) " &
                                                   "Values ( @DocumentNo#s,@AccsmPaymentItemNo#s,@SubmitStatus#s ,@LastSubmittedDate#t )")

                            objCmd.SetParameter("DocumentNo", CurrentDocumentno)
                            ' AccsmPaymentItemNo is the ItemNo within the line's own document, so
                            ' rows from different documents can share an ItemNo under the one
                            ' CurrentDocumentno.
                            objCmd.SetParameter("AccsmPaymentItemNo", objrowPayment.Item("ItemNo").ToString)
                            objCmd.SetParameter("SubmitStatus", "")
                            objCmd.SetParameter("LastSubmittedDate", Date.Now)
                            objCmd.ExecuteNonQueryCommand()

                            IsVoucher = True

                        End If
                    Next
                    If IsVoucher = True Then
                        ' Redemption runs after the sale id has been stored above.
                        XilnexVoucherSubmit(CurrentDocumentno)

                    End If

                    ' Unlike a direct sale, an order posted to an invoice always queues a
                    ' shipment, whatever the payment codes.
                    objCmd = New SmartSQLClientCommand("Insert Into AcXilnexShipmentSubmit (DocumentNo,SubmitStatus ,LastSubmittedDate  ) " &
                                "Values ( @DocumentNo#s,@SubmitStatus#s ,@LastSubmittedDate#t )")

                    ' The shipment row is queued under the settling sale, whose id
                    ' XilnexShipmentSubmit reads.
                    objCmd.SetParameter("DocumentNo", CurrentDocumentno)
                    objCmd.SetParameter("SubmitStatus", "")
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.ExecuteNonQueryCommand()

                    ' XilnexShipmentSubmit refreshes the stock list itself if the call above left
                    ' it empty.
                    XilnexShipmentSubmit(CurrentDocumentno)

                Else

                    ' Both flags become 'N', and XilnexDocumentNo keeps its earlier value.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsCompletedSales = @IsCompletedSales#s,IsPostToSalesInvoice = @IsPostToSalesInvoice#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("IsCompletedSales", "N")
                    objCmd.SetParameter("IsPostToSalesInvoice", "N")
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.SetParameter("DocumentNo", HoldSalesDocumentno)
                    objCmd.ExecuteNonQueryCommand()

                End If

                ' History is keyed by HoldSalesDocumentno on both paths.
                objCmd2 = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
                                                    "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                objCmd2.SetParameter("DocumentNo", HoldSalesDocumentno)
                objCmd2.SetParameter("SubmitJSONString", objSubmitJSONString)
                objCmd2.SetParameter("ResponseJSONString", ResponseJSONString)
                objCmd2.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                objCmd2.SetParameter("ResponseStatus", ResponseStatus)
                objCmd2.SetParameter("ErrorMessage", ErrorMessage.ToString)
                objCmd2.SetParameter("AttemptDate", Date.Now)
                objCmd2.ExecuteNonQueryCommand()


            End If
        End If

    End Sub


    ''' <summary>
    ''' Cancels the deposit order stored under this DocumentNo for a refund, sending the cashier,
    ''' outlet and a refund remark as cancellation details.
    ''' </summary>
    Public Sub XilnexSalesOrderCancel(Documentno As String)

        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand


        ' This is the same store gate. Without it the cancel is not sent and IsToRefundDeposit is
        ' not written.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,CAST(axss1.XilnexDepositDocumentNo AS NVARCHAR) as CurrentXilnexDepositDocumentNo,CAST(axss1.XilnexDocumentNo AS NVARCHAR) as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexDepositSalesSubmit axss1 on m.Documentno = axss1.documentno  left join AcXilnexDepositSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.Documentno = @DocumentNo#s ")
                ' Unlike the update and invoice steps, this header is selected by DocumentNo. A
                ' Documentno with no accsm row makes Rows(0) throw below.
                objParams.SetParameter("DocumentNo", Documentno)
                Dim objDTHDDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select d.* , d.StockID as AcXilnexItemID, CAST(axsssl1.XilnexOrderItemID AS NVARCHAR)   as CurrentXilnexOrderItemID ,CAST(axsssl1.XilnexDepositOrderItemID AS NVARCHAR)  as CurrentXilnexDepositOrderItemID , CAST(axsssl1.XilnexOrderID AS NVARCHAR)  as CurrentXilnexOrderID ,CAST(axsssl1.XilnexDepositOrderID  AS NVARCHAR) as CurrentXilnexDepositOrderID ,axsssl.* from accsd d " &
                                                      " join accsm m on d.DocumentNo = m.DocumentNo" &
                                                      " left join AcXilnexDepositSalesSubmitStockList axsssl1 on m.Documentno = axsssl1.documentno and d.StockID  = CAST(axsssl1.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl1.ItemNo" &
                                                      " left join AcXilnexDepositSalesSubmitStockList axsssl on d.StockID  = CAST(axsssl.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  " &
                                                      " where m.Documentno =  @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno)
                Dim objDTDTDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID, axdspl.XilnexPaymentID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " left join accsm m on m.documentno = apm.documentno" &
                                                      " left join AcXilnexDepositSalesPaymentList axdspl on m.Documentno = axdspl.Documentno and apm.ItemNo = axdspl.itemNo where  m.Documentno = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno)
                Dim objDTPaymentDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)

                ' ClientID comes from this document's header.
                Dim ClientID As String = objDTHDDeposit.Rows(0)("ClientID").ToString

                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                Dim Params As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Params
                Dim Response As SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty
                Dim RemarkString As String = String.Empty

                Dim objPaymentDetailCash() As DataRow = objDTPaymentDeposit.Select("AcPaymentcode = 'P00018'")

                Dim objRowAccsm As DataRow = objDTHDDeposit.Rows(0)

                ' This needs an AcXilnexDepositSalesSubmit row under this DocumentNo holding the
                ' order id. Here the join is on DocumentNo, whereas the update and invoice steps
                ' join on ReceiptNo.
                Params.id = objRowAccsm.Item("CurrentXilnexDepositDocumentNo").ToString

                Dim CancelSalesOrder As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder
                ' salesOrder.id repeats Params.id.
                CancelSalesOrder.salesOrder.id = objRowAccsm.Item("CurrentXilnexDepositDocumentNo").ToString
                CancelSalesOrder.salesOrder.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                CancelSalesOrder.salesOrder.cashier = objRowAccsm.Item("Cashier").ToString
                CancelSalesOrder.salesOrder.status = "COMPLETED"
                CancelSalesOrder.salesOrder.outlet = OutletLocationName
                CancelSalesOrder.salesOrder.confirmOutlet = OutletLocationName
                CancelSalesOrder.salesOrder.customField3 = objRowAccsm.Item("DocumentNo")
                CancelSalesOrder.salesOrder.dateTime = Convert.ToDateTime(objRowAccsm.Item("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                CancelSalesOrder.salesOrder.salesOrderPerson = objRowAccsm.Item("SalesManCodeName").ToString
                CancelSalesOrder.salesOrder.clientId = ClientID
                Dim objCancellationInfo As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_CancellationInfo
                ' cancelBy is the header's Cashier text.
                objCancellationInfo.cancelBy = objRowAccsm.Item("Cashier").ToString
                objCancellationInfo.cancelOutlet = OutletLocationName
                ' The remark is built from the document number; document D200 gives "Refund -
                ' D200".
                objCancellationInfo.cancelRemark = "Refund - " + objRowAccsm.Item("DocumentNo").ToString

                ' The cancellation details are attached to the order body before serialisation.
                CancelSalesOrder.salesOrder.cancellationInfo = objCancellationInfo

                ' The body is serialised once and stored in history.
                Dim objSubmitJSONString As String = Newtonsoft.Json.JsonConvert.SerializeObject(CancelSalesOrder)

                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty


                ' Success is reported through the Boolean result.
                If objAccXilnexManager.DoSalesOrderAPI_CancelSalesOrder(OutletLocationName, objSubmitJSONString, Params, Response, ResponseJSONString, ErrorMessage) Then

                    ' Response.status is read only after True.
                    ResponseStatus = Response.status

                    ' The header was selected by Documentno, so RefundReceiptNo receives the same
                    ' value as the row key.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsToRefundDeposit = @IsToRefundDeposit#s,RefundReceiptNo = @RefundReceiptNo#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                    ' IsToRefundDeposit becomes 'Y' whether or not the call succeeds. Only the
                    ' success path also writes RefundReceiptNo.
                    objCmd.SetParameter("IsToRefundDeposit", "Y")
                    objCmd.SetParameter("RefundReceiptNo", objRowAccsm.Item("DocumentNo").ToString)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.ExecuteNonQueryCommand()


                Else

                    ' On failure the flag is still set, and only the date moves otherwise.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsToRefundDeposit = @IsToRefundDeposit#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("IsToRefundDeposit", "Y")
                    objCmd.SetParameter("LastSubmittedDate", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()

                End If

                ' History is keyed by Documentno.
                objCmd = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
                    "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                objCmd.SetParameter("DocumentNo", Documentno)
                objCmd.SetParameter("SubmitJSONString", objSubmitJSONString)
                objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                objCmd.SetParameter("ResponseStatus", ResponseStatus)
                objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                objCmd.SetParameter("AttemptDate", Date.Now)
                objCmd.ExecuteNonQueryCommand()

            End If
        End If

    End Sub


    ''' <summary>
    ''' Documentno here is a ReceiptNo. The method fetches the sale created from the deposit order
    ''' and copies its item ids into both stock lists, so shipments and returns can refer to them.
    ''' </summary>
    Public Function XilnexUpdateDepositStockList(Documentno As String) As Boolean
        Dim objMsgList As New SmartAccErrMsgList
        Dim objDT, objDT1 As DataTable
        Dim objParams, objParams2 As SmartSQLClientCommand
        Dim objCmd, objCmd2 As SmartSQLClientCommand

        ' This is the same store gate, and it returns False when it fails.
        objParams = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        objDT = objParams.ExecuteDataTable(objMsgList)
        If objDT.Rows.Count > 0 Then
            objParams = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla" &
                                                  " join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID" &
                                                  " where AcXilnexStoreID = @AcXilnexStoreID#s ")
            objParams.SetParameter("AcXilnexStoreID", objDT.Rows(0)("AcXilnexStoreID").ToString)
            objDT1 = objParams.ExecuteDataTable(objMsgList)
            If objDT1.Rows.Count > 0 Then
                Dim OutletLocationName As String = objDT1.Rows(0)("Xilnex_LocationName").ToString

                '1. Load Data
                objParams = New SmartSQLClientCommand("Select Case When CardID = 'CASH' then  '36304' else  CardID End  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,CAST(axss1.XilnexDepositDocumentNo AS NVARCHAR) as CurrentXilnexDepositDocumentNo,CAST(axss1.XilnexDocumentNo AS NVARCHAR) as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexDepositSalesSubmit axss1 on m.ReceiptNo = axss1.documentno  left join AcXilnexDepositSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.ReceiptNo = @DocumentNo#s ")
                ' CurrentXilnexDocumentNo is the sale id stored by XilnexSalesOrdertoSalesInvoice
                ' on the deposit queue row.
                objParams.SetParameter("DocumentNo", Documentno)
                Dim objDTHDDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select d.* , d.StockID as AcXilnexItemID, CAST(axsssl1.XilnexOrderItemID AS NVARCHAR)   as CurrentXilnexOrderItemID ,CAST(axsssl1.XilnexDepositOrderItemID AS NVARCHAR)  as CurrentXilnexDepositOrderItemID , CAST(axsssl1.XilnexOrderID AS NVARCHAR)  as CurrentXilnexOrderID ,CAST(axsssl1.XilnexDepositOrderID  AS NVARCHAR) as CurrentXilnexDepositOrderID ,axsssl.* from accsd d " &
                                                      " join accsm m on d.DocumentNo = m.DocumentNo" &
                                                      " left join AcXilnexDepositSalesSubmitStockList axsssl1 on m.ReceiptNo = axsssl1.documentno and d.StockID  = CAST(axsssl1.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl1.ItemNo" &
                                                      " left join AcXilnexDepositSalesSubmitStockList axsssl on d.StockID  = CAST(axsssl.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  " &
                                                      " where m.ReceiptNo =  @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno)
                Dim objDTDTDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)


                objParams = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID, axdspl.XilnexPaymentID from accsmpayment apm" &
                                                      " join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode" &
                                                      " left join accsm m on m.documentno = apm.documentno" &
                                                      " left join AcXilnexDepositSalesPaymentList axdspl on m.ReceiptNo = axdspl.Documentno and apm.ItemNo = axdspl.itemNo where  m.ReceiptNo = @DocumentNo#s ")
                objParams.SetParameter("DocumentNo", Documentno)
                Dim objDTPaymentDeposit As DataTable = objParams.ExecuteDataTable(objMsgList)

                ' Rows(0) throws if no accsm document has this ReceiptNo.
                Dim ClientID As String = objDTHDDeposit.Rows(0)("ClientID").ToString

                Dim objAccXilnexStore As New SmartXilnexStore(objDT.Rows(0))
                Dim objAccXilnexManager As New SmartXilnexManager(objAccXilnexStore)

                ' GetSalesByID takes only Params, so no JSON body is built.
                Dim Params As New SmartXilnexStore_SalesAPI_GetSalesByID_Params
                Dim Response As SmartXilnexStore_SalesAPI_GetSalesByID_Response = Nothing
                Dim ResponseJSONString As String = String.Empty
                Dim ErrorMessage As String = String.Empty


                Dim objRowAccsm As DataRow = objDTHDDeposit.Rows(0)

                ' CurrentXilnexDocumentNo is set by XilnexSalesOrdertoSalesInvoice, so it is empty
                ' before the order has been posted to an invoice.
                Params.id = objRowAccsm.Item("CurrentXilnexDocumentNo").ToString

                Dim objAccSalesAPIGetSalesByID() As DataRow = objDTDTDeposit.Select("CurrentXilnexOrderItemID = '' and CurrentXilnexOrderID = ''")
                Dim objMsgListCheck As New SmartAccErrMsgList
                Dim ResponseStatus As String = String.Empty
                ' Success is reported through the Boolean result.
                If objAccXilnexManager.DoSalesAPI_GetSalesByID(Params, Response, ResponseJSONString, ErrorMessage) Then

                    ' Response.status is read only after True.
                    ResponseStatus = Response.status
                    ' Each sale item updates the deposit rows that match its order ids.
                    For Each objrow In Response.data.sale.items

                        ' Each sale item carries salesOrderId and salesOrderItemId pointing back
                        ' to its deposit order line. A stock-list row with no matching item is
                        ' left unchanged.
                        objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmitStockList  set XilnexOrderID = @XilnexOrderID#s ,XilnexOrderItemID = @XilnexOrderItemID#s  Where XilnexDepositOrderID = @XilnexDepositOrderID#s and XilnexDepositOrderItemID = @XilnexDepositOrderItemID#s ")
                        ' The sale id and item id are written onto the deposit rows, where later
                        ' order queries read them as CurrentXilnexOrderItemID.
                        objCmd.SetParameter("XilnexOrderID", Response.data.sale.id)
                        objCmd.SetParameter("XilnexOrderItemID", objrow.id)
                        ' An item with salesOrderId 'O1' and salesOrderItemId 'OI7' updates the
                        ' row holding order 'O1' and item 'OI7'.
                        objCmd.SetParameter("XilnexDepositOrderID", objrow.salesOrderId)
                        objCmd.SetParameter("XilnexDepositOrderItemID", objrow.salesOrderItemId)
                        objCmd.ExecuteNonQueryCommand()
                    Next


                    ' As in XilnexSalesSubmit, the existence check keeps one row per sale id and
                    ' item id; Documentno and ItemNo come from the echoed "DocumentNo,ItemNo"
                    ' remark.
                    For Each objRowItem In Response.data.sale.items
                        ' Rows are inserted as in XilnexSalesSubmit.
                        objParams = New SmartSQLClientCommand("Select 1 from AcXilnexSalesSubmitStockList where XilnexOrderID = @XilnexOrderID#s  and XilnexOrderItemID = @XilnexOrderItemID#s ")
                        objParams.SetParameter("XilnexOrderID", Response.data.sale.id)
                        objParams.SetParameter("XilnexOrderItemID", objRowItem.id)
                        objDT = objParams.ExecuteDataTable(objMsgList)
                        If objDT.Rows.Count = 0 Then
                            objCmd = New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitStockList (XilnexOrderID,XilnexOrderItemID,AcXilnexItemID ,Documentno ,ItemNo ) Values ( @XilnexOrderID#s,@XilnexOrderItemID#s,@AcXilnexItemID#s ,@Documentno#s ,@ItemNo#s )")
                            With objCmd
                                .SetParameter("XilnexOrderID", Response.data.sale.id)
                                .SetParameter("XilnexOrderItemID", objRowItem.id)
                                .SetParameter("AcXilnexItemID", objRowItem.itemId)
                                ' The remark must contain a comma, or RowItemList(1) throws before
                                ' the history row.
                                Dim RowItemList() As String = objRowItem.remark.Split(",")
                                .SetParameter("Documentno", RowItemList(0))
                                .SetParameter("ItemNo", RowItemList(1))
                            End With
                            objCmd.ExecuteNonQueryCommand()


                        End If
                    Next



                    objCmd = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
               "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                    ' The history DocumentNo is the ReceiptNo.
                    objCmd.SetParameter("DocumentNo", Documentno)
                    ' Nothing is serialised for this call, so the history row stores an empty
                    ' submit string.
                    objCmd.SetParameter("SubmitJSONString", "")
                    objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                    objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                    objCmd.SetParameter("ResponseStatus", ResponseStatus)
                    objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                    objCmd.SetParameter("AttemptDate", Date.Now)
                    objCmd.ExecuteNonQueryCommand()


                    ' True is returned only when the sale was fetched and the stock lists were
                    ' written.
                    Return True

                Else

                    ' Here Documentno is a ReceiptNo, so only an AcXilnexDepositSalesSubmit row
                    ' stored under that value gets its timestamp refreshed.
                    objCmd = New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                    objCmd.SetParameter("LastSubmitedTime", Date.Now)
                    objCmd.SetParameter("DocumentNo", Documentno)
                    objCmd.ExecuteNonQueryCommand()

                    ' Failure history is written before False is returned.
                    objCmd = New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) " &
                                "Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")

                    objCmd.SetParameter("DocumentNo", Documentno)
                    ' The submit string is empty on this path as well.
                    objCmd.SetParameter("SubmitJSONString", "")
                    objCmd.SetParameter("ResponseJSONString", ResponseJSONString)
                    objCmd.SetParameter("SubmitURL", objAccXilnexManager.Item(Params.APIEndPoint, ""))
                    objCmd.SetParameter("ResponseStatus", ResponseStatus)
                    objCmd.SetParameter("ErrorMessage", ErrorMessage.ToString)
                    objCmd.SetParameter("AttemptDate", Date.Now)
                    objCmd.ExecuteNonQueryCommand()

                End If


            End If


        End If

        ' This is reached when there is no active store or location row, and when the fetch
        ' failed.
        Return False

    End Function

End Class
