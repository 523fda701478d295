Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Serialization


''' <summary>
''' Sends point-of-sale documents to the remote retail API. Every public member follows the same
''' pattern. It takes the first active AcXilnexStore row and resolves that store's outlet name. It
''' loads the header (AcCSM), lines (AcCSD) and payments (AccsmPayment), builds a request object and
''' serializes it with Json.NET. It then calls SmartXilnexManager, records the outcome on a
''' submit-tracking table and appends a history row. If there is no active store or no location row,
''' a member returns without touching the database or the API.
''' </summary>
Public Class SmartXilnexProcessManager

    ''' <summary>
    ''' New sets no fields, so an instance carries no state between calls. Each public member works
    ''' only from its argument and the rows it reads during that call. Members can be called on any
    ''' instance, as long as the tracking rows each one expects are in place.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the AcXilnexSalesSubmit tracking row that the submit methods update later. It does
    ''' nothing if no store is active or a row for Documentno already exists, so a second call adds
    ''' no duplicate.
    ''' </summary>
    Public Sub CreateXilnexSalesSubmition(Documentno As String)

        ' ErrMsgList is passed to both queries in this method, but nothing here reads it back.
        ' Whether the method goes on depends only on the row counts the queries return.
        Dim ErrMsgList As New SmartAccErrMsgList
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        ' Only the first row returned is used, both for the location lookup and to build
        ' SmartXilnexStore.
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' Every member uses this gate: a Case > 0 branch and an empty Case Else. With no active
        ' store the call ends without a database write, and the caller is not told.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                ' The query only tests whether a row with this DocumentNo exists. None of its
                ' columns are read, so an existing row keeps whatever values it already holds.
                Dim sqlcmdSalesSubmit = New SmartSQLClientCommand("Select 1 from AcXilnexSalesSubmit where DocumentNo = @DocumentNo#s ")
                sqlcmdSalesSubmit.SetParameter("DocumentNo", Documentno)
                Dim dtSalesSubmit As DataTable = sqlcmdSalesSubmit.ExecuteDataTable(ErrMsgList)

                ' Only a count of exactly zero reaches the insert. When a row already exists, no
                ' branch matches, so a repeat call also leaves LastSubmitedTime as it was.
                Select Case dtSalesSubmit.Rows.Count
                    Case 0

                        Dim ErrMsgListAcXilnexSalesSubmit = New SmartAccErrMsgList
                        ' The new row sets only DocumentNo and LastSubmitedTime. XilnexDocumentNo,
                        ' ResponseStatus and IsCreditSalesPaymentSubmitted stay unset until the
                        ' invoice, return, add-payment or conversion steps write them.
                        Dim sqlcmdInsertSalesSubmit As New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmit (DocumentNo,LastSubmitedTime) Values (@DocumentNo#s, @LastSubmitedTime#t)")
                        With sqlcmdInsertSalesSubmit
                            .SetParameter("DocumentNo", Documentno)
                            ' DateTime.Now is the clock of the machine running this code, not the
                            ' database server's.
                            .SetParameter("LastSubmitedTime", DateTime.Now)
                        End With
                        ' The insert's outcome is not checked, and the Sub returns nothing, so a
                        ' caller cannot tell from this call whether a row was added.
                        sqlcmdInsertSalesSubmit.ExecuteNonQueryCommand()

                End Select

            ' With no active store nothing is written. A later XilnexSalesSubmit for the same
            ' document stops at the same gate, so the missing row does not matter while the store
            ' stays inactive.
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Creates the AcXilnexDepositSalesSubmit tracking row that XilnexSalesOrderSubmit and the
    ''' later deposit steps update. It does nothing if no store is active.
    ''' </summary>
    Public Sub CreateXilnexDepositSalesSubmition(Documentno As String)

        ' As in the sales variant, the error list is passed to both queries but never read back
        ' here.
        Dim ErrMsgList As New SmartAccErrMsgList
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store no deposit tracking row is made. The later order steps update rows
        ' by this DocumentNo, so they would then match nothing and store no order id.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                ' An existing row for this DocumentNo also stops the insert, so repeated calls
                ' keep one deposit row per document.
                Dim sqlcmdSalesSubmit = New SmartSQLClientCommand("Select 1 from AcXilnexDepositSalesSubmit where DocumentNo = @DocumentNo#s ")
                sqlcmdSalesSubmit.SetParameter("DocumentNo", Documentno)
                Dim dtSalesSubmit As DataTable = sqlcmdSalesSubmit.ExecuteDataTable(ErrMsgList)

                ' Only a count of zero inserts. When a row already exists, no branch matches and
                ' the row keeps its LastSubmittedDate and every flag.
                Select Case dtSalesSubmit.Rows.Count
                    Case 0

                        Dim ErrMsgListAcXilnexSalesSubmit = New SmartAccErrMsgList
                        ' This table names its timestamp LastSubmittedDate, while the sales table
                        ' uses LastSubmitedTime. Each command's parameter names follow the table
                        ' it writes. The order id, sale id, IsSubmitUpdate and the completion and
                        ' refund flags all start unset.
                        Dim sqlcmdInsertDepositSalesSubmit As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmit (DocumentNo,LastSubmittedDate) Values (@DocumentNo#s, @LastSubmittedDate#t)")
                        With sqlcmdInsertDepositSalesSubmit
                            .SetParameter("DocumentNo", Documentno)
                            .SetParameter("LastSubmittedDate", DateTime.Now)
                        End With
                        ' As in the sales variant, the insert's outcome is not read and nothing is
                        ' returned to the caller.
                        sqlcmdInsertDepositSalesSubmit.ExecuteNonQueryCommand()

                End Select

            ' With no active store the Sub returns without writing.
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Posts a sale as a sales invoice: Completed when there is no P00018 payment, Confirmed when
    ''' there is one. The AcXilnexSalesSubmit row for Documentno must already exist. A successful
    ''' post stores the remote id and line mapping, then triggers voucher redemption and, on the
    ''' Confirmed path, a shipment.
    ''' </summary>
    Public Sub XilnexSalesSubmit(Documentno As String)

        ' ErrMsgList is shared by every query in this method, including the stock-list existence
        ' checks in the success branch. No line here reads it back.
        Dim ErrMsgList As New SmartAccErrMsgList
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store the method ends at once. The tracking row, the history table and
        ' the remote system are all left untouched.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                ' The store id comes from Rows(0), the same row later used to build
                ' SmartXilnexStore. The outlet name and the store object used for the call
                ' therefore come from the same active store.
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                ' If the store has no location row, the method ends silently at the Case Else
                ' below. No API call, tracking update or history row is made.
                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        ' The outlet name is sent as confirmOutlet, passed to the create call, and
                        ' used to build the history SubmitURL. When a store has several location
                        ' rows, only the first is used.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                        ' ClientID is chosen by the SQL text on the database server's clock, not
                        ' the client's. The same CASE expression is repeated in every header query
                        ' of this class, so change them together. Otherwise one document can be
                        ' posted under different client ids by different calls. SalesManCodeName
                        ' joins code and name with a dash: SalesPerson S01 with name ABC gives
                        ' S01-ABC, and a NULL or empty name gives just S01. The axss1 join exposes
                        ' this document's own remote id as CurrentXilnexDocumentNo. axss.* brings
                        ' the submit columns of the document named in RefundReceiptNo.
                        sqlcmdAcCSM.SetParameter("DocumentNo", Documentno.ToString)
                        ' CreateXilnexSalesSubmition's duplicate check keeps at most one tracking
                        ' row per DocumentNo among the rows it creates, so its rows do not
                        ' multiply the header through the two left joins. Either way only Rows(0)
                        ' is read below.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                        ' Two mappings are joined here. axsssl1 covers this document's own lines
                        ' and is exposed as CurrentXilnexOrderItemID. axsssl.* covers the lines of
                        ' the refunded document and exposes XilnexOrderItemID. Both match StockID
                        ' against AcXilnexItemID cast to NVARCHAR, and ItemNo against ItemNo. A
                        ' line whose stock id or item number differs from what was submitted finds
                        ' no remote item and yields an empty id.
                        sqlcmdAcCSD.SetParameter("DocumentNo", Documentno.ToString)
                        ' An unmatched left join leaves the mapping columns DBNull, and
                        ' DBNull.ToString gives an empty string. That is how an unmapped line
                        ' shows up further on, as an empty item id.
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode where  DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", Documentno.ToString)
                        ' The inner join to acxilnexPaymentMethodAs drops any payment whose
                        ' AcPaymentCode has no mapping row. Such a payment is then unseen by the
                        ' P00018 and DepositNo checks, and is missing from the collections and
                        ' from voucher redemption.
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)

                        ' The document must exist in AcCSM. Rows(0) on an empty table throws, and
                        ' nothing checks the count first.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        ' SmartXilnexStore is built from the whole first active-store row. The
                        ' manager created from it makes the create call and also supplies the
                        ' SubmitURL recorded in history.
                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        ' _params goes into the create call. Afterwards its APIEndPoint is read to
                        ' form the history row's SubmitURL, so the same object serves both.
                        Dim _params As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Params
                        ' _response starts as Nothing, and this method reads it only inside the
                        ' branch where the create call returned True.
                        Dim _response As SmartXilnexStore_SalesAPI_CreateSalesInvoice_Response = Nothing

                        ' These three strings start empty and are written to the history row
                        ' whatever the outcome. A failed call therefore still records the request
                        ' JSON, if serialization ran, and any error text the call produced.
                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty

                        ' Payment rows with code P00018 switch this sale to the Confirmed path.
                        ' That path sends status Confirmed, sends no collections, and queues a
                        ' shipment after a successful post.
                        Dim DeposityPayment As DataRow() = dtAcCSMPayment.Select("AcPaymentcode = 'P00018'")

                        ' The header row is taken before the deposit check, because the deposit
                        ' branch needs its ReceiptNo to find the earlier order.
                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)
                        ' DataTable.Select does not match rows whose DepositNo is NULL, so only a
                        ' non-empty DepositNo sends the sale to the deposit flow.
                        Dim AcCSMPayment As DataRow() = dtAcCSMPayment.Select("DepositNo <> ''")

                        ' The Count test picks the path. With zero matches the empty Then part
                        ' runs and the method goes on to build an invoice. Any match hands the
                        ' document to the deposit flow instead.
                        If AcCSMPayment Is Nothing = True Or AcCSMPayment.Count = 0 Then

                        Else
                            ' A payment with a DepositNo means this sale settles an earlier
                            ' deposit order, so no new invoice is created here. Instead the order
                            ' keyed by ReceiptNo is confirmed and converted. Documentno is passed
                            ' along so the resulting invoice id is written to this sale's
                            ' AcXilnexSalesSubmit row. Exit Sub also skips the history insert at
                            ' the end of this method, so this path leaves no
                            ' AcXilnexSalesSubmitHist row.
                            XilnexSalesOrderUpdate(drsingleAcCSM("ReceiptNo"), Documentno)
                            Exit Sub

                        End If

                        '''---Set AcCSM data
                        Dim CreateSalesInvoice As New SmartXilnexStore_SalesAPI_CreateSalesInvoice

                        ' In this format string Z is a literal and no conversion to UTC takes
                        ' place. A local DocumentTime of 14:05:09.250 is sent as T14:05:09.250Z.
                        ' Every timestamp in this class uses the same pattern, so a change here
                        ' should be made everywhere.
                        CreateSalesInvoice.sale.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        ' cashier is the header's Cashier as text. A DBNull cashier is sent as an
                        ' empty string, because ToString on DBNull gives one.
                        CreateSalesInvoice.sale.cashier = drsingleAcCSM("Cashier").ToString

                        ' Example: payments Cash and P00018 give Confirmed, while Cash alone gives
                        ' Completed. The same test is repeated below to choose the collections and
                        ' the shipment, so all three decisions stay in step for one document.
                        If DeposityPayment Is Nothing = True Or (DeposityPayment.Count = 0) Then
                            CreateSalesInvoice.sale.status = "Completed"
                        Else
                            CreateSalesInvoice.sale.status = "Confirmed"
                        End If

                        ' confirmOutlet receives the outlet name read above from the store's first
                        ' location row.
                        CreateSalesInvoice.sale.confirmOutlet = strLocationName
                        ' customFieldValueThree carries the local DocumentNo, which ties the
                        ' remote sale back to this document. The value is assigned as read from
                        ' the row, without ToString.
                        CreateSalesInvoice.sale.customFieldValueThree = drsingleAcCSM("DocumentNo")
                        ' businessDateTime is built from DocumentDate, whereas dateTime above uses
                        ' DocumentTime. Both use the literal-Z format, and both throw if the
                        ' column is DBNull.
                        CreateSalesInvoice.sale.businessDateTime = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        ' salesPerson is the combined SalesManCodeName column from the header
                        ' query, for example S01-ABC.
                        CreateSalesInvoice.sale.salesPerson = drsingleAcCSM("SalesManCodeName").ToString

                        Dim toclient As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Client
                        ' This ClientID is also reused as clientId on every collection built
                        ' below, so the sale and its payments name the same client.
                        toclient.id = strClientID
                        CreateSalesInvoice.sale.client = toclient

                        ' One item is added per AcCSD row, in the order the query returns them. A
                        ' document with no lines is still posted, with an empty item list.
                        For Each drAcCSD As DataRow In dtAcCSD.Rows
                            Dim toItem As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Item

                            ' itemId is the StockID as text. The itemId the API returns is later
                            ' stored as AcXilnexItemID, and the lines query compares StockID
                            ' against it cast to NVARCHAR.
                            toItem.itemId = drAcCSD("StockID").ToString
                            ' quantity is UOMQty as text, with its sign as stored.
                            toItem.quantity = drAcCSD("UOMQty").ToString
                            ' The discount is a percentage of the absolute line amount, so return
                            ' lines with negative amounts still give a positive rate. Example:
                            ' Discount 5 on ItemAmount -50 gives 5 / 50 * 100 = 10. A zero
                            ' ItemAmount sends 0. If() evaluates only the branch it picks, so the
                            ' division never runs with a zero divisor.
                            toItem.discountPercentage = If(drAcCSD("ItemAmount") = 0, 0, (drAcCSD("Discount") / (If(drAcCSD("ItemAmount") < 0, drAcCSD("ItemAmount") * -1, drAcCSD("ItemAmount")))) * 100)
                            ' enterPrice is the line Price as text.
                            toItem.enterPrice = drAcCSD("Price").ToString
                            ' CreateDate is turned into text and parsed back by Convert.ToDateTime
                            ' under the current culture. A DBNull CreateDate becomes an empty
                            ' string, which Convert.ToDateTime cannot parse, so every line needs
                            ' CreateDate filled.
                            toItem.salesDate = Convert.ToDateTime(drAcCSD("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                            ' The item's businessDateTime repeats salesDate, built from the same
                            ' CreateDate in the same format.
                            toItem.businessDateTime = Convert.ToDateTime(drAcCSD("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                            ' The API echoes this remark on each returned item. The response
                            ' handler splits it on the comma to fill DocumentNo and ItemNo in the
                            ' mapping table. Neither part may contain a comma, or the split puts
                            ' the wrong values into those columns.
                            toItem.remark = drAcCSD("DocumentNo").ToString & "," & drAcCSD("ItemNo").ToString

                            CreateSalesInvoice.sale.items.Add(toItem)
                        Next

                        ' Collections are sent only on the Completed path. On the Confirmed path
                        ' the invoice goes out with no payments attached.
                        If DeposityPayment Is Nothing = True Or (DeposityPayment.Count = 0) Then

                            ' On this path every joined payment is sent, INCARDVC lines included.
                            ' After a successful post those voucher lines are also recorded and
                            ' redeemed separately.
                            For Each drAcCSMPayment As DataRow In dtAcCSMPayment.Rows
                                Dim toPayment As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections

                                toPayment.clientId = strClientID
                                ' amount is sent as stored, with its sign. XilnexSalesAddPayment,
                                ' by contrast, sends absolute values.
                                toPayment.amount = drAcCSMPayment("Amount").ToString
                                ' method is the remote payment method id taken from the
                                ' acxilnexPaymentMethodAs mapping row.
                                toPayment.method = drAcCSMPayment("acXilnexPaymentMethodID").ToString

                                ' Change comes from the header and is attached only to Cash lines.
                                ' If a document has several Cash lines, each one carries the full
                                ' header Change.
                                If drAcCSMPayment("PaymentType").ToString = "Cash" Then
                                    toPayment.change = drsingleAcCSM("Change").ToString
                                End If

                                ' An xCard is attached to every payment, card or not. CardNo and
                                ' ApprovalCode that are DBNull become empty strings in cardNumber
                                ' and cardPin.
                                Dim toCardID As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections_Xcard
                                toCardID.cardNumber = drAcCSMPayment("CardNo").ToString
                                toCardID.cardPin = drAcCSMPayment("ApprovalCode").ToString

                                toPayment.xCard = toCardID

                                ' paymentDate comes from the payment's DepositTime.
                                ' Convert.ToDateTime throws on DBNull, so every payment sent needs
                                ' this column filled.
                                toPayment.paymentDate = Convert.ToDateTime(drAcCSMPayment("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                                ' tenderAmount equals amount. Any excess tendered in cash travels
                                ' only in change, which only Cash lines carry.
                                toPayment.tenderAmount = drAcCSMPayment("Amount").ToString

                                If drAcCSMPayment("DepositNo").ToString <> "" Then
                                    Dim IsDeposit As Boolean = "true"
                                    toPayment.isDeposit = IsDeposit
                                    toPayment.salesOrderId = drAcCSMPayment("DepositNo").ToString
                                End If

                                ' businessDate comes from the header DocumentDate and is the same
                                ' for every collection. receivedByCashierName and reference follow
                                ' below from the header Cashier and the payment's AcPaymentDesc.
                                toPayment.businessDate = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                                toPayment.receivedByCashierName = drsingleAcCSM("Cashier").ToString
                                toPayment.reference = drAcCSMPayment("AcPaymentDesc").ToString

                                CreateSalesInvoice.sale.collections.Add(toPayment)
                            Next
                        End If    'End Deposity Checking

                        ' SerializeObject is called with default settings, so the JSON property
                        ' names are the member names of the request classes as written.
                        strSubmitJSONString = JsonConvert.SerializeObject(CreateSalesInvoice)

                        Dim ErrMsgListAcXilnexSalesSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty
                        ' The outlet name and the JSON text go to the create call, and the outcome
                        ' is judged only by its Boolean result. On a False return the code leaves
                        ' _response alone. The history row then stores whatever ErrorMessage and
                        ' strResponseJSONString hold after the call.
                        If XilnexManager.DoSalesAPI_CreateSalesInvoice(strLocationName, strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then

                            ' strResponseStatus stays empty when the call fails, so a failed
                            ' attempt's history row has an empty ResponseStatus.
                            strResponseStatus = _response.status

                            ' This update needs the tracking row created by
                            ' CreateXilnexSalesSubmition. An UPDATE that matches no row changes
                            ' nothing and raises no error, so the returned sale id would not be
                            ' stored anywhere.
                            Dim sqlcmdUpdateSalesSubmit As New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set XilnexDocumentNo = @XilnexDocumentNo#s, ResponseStatus = @ResponseStatus#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateSalesSubmit
                                ' This id is what later calls read as XilnexDocumentNo or
                                ' CurrentXilnexDocumentNo. Vouchers redeem against it, shipments
                                ' reference it, and returns and added payments target it.
                                .SetParameter("XilnexDocumentNo", _response.data.sale.id)
                                .SetParameter("ResponseStatus", strResponseStatus)
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            ' The number of affected rows is not read, so a missing tracking row
                            ' goes unnoticed here.
                            sqlcmdUpdateSalesSubmit.ExecuteNonQueryCommand()
                            '''---Insert AcXilnexSalesSubmitStockList
                            For Each items In _response.data.sale.items

                                ' The remote item id is kept for each returned line so that later
                                ' returns and shipments can refer to it. This existence check
                                ' stops a repeated successful submit from adding a second mapping
                                ' row for the same remote order item.
                                Dim sqlcmdAcXilnexSalesSubmitStockList = New SmartSQLClientCommand("Select 1 from AcXilnexSalesSubmitStockList where XilnexOrderID = @XilnexOrderID#s  and XilnexOrderItemID = @XilnexOrderItemID#s ")
                                ' The existence check keys on the remote sale id and the remote
                                ' item id, not on the local DocumentNo or ItemNo.
                                sqlcmdAcXilnexSalesSubmitStockList.SetParameter("XilnexOrderID", _response.data.sale.id)
                                sqlcmdAcXilnexSalesSubmitStockList.SetParameter("XilnexOrderItemID", items.id)
                                Dim dtAcXilnexSalesSubmitStockList As DataTable = sqlcmdAcXilnexSalesSubmitStockList.ExecuteDataTable(ErrMsgList)

                                ' Only an absent pair is inserted. An existing mapping row keeps
                                ' the DocumentNo, ItemNo and AcXilnexItemID it was first written
                                ' with.
                                If dtAcXilnexSalesSubmitStockList.Rows.Count = 0 Then
                                    Dim sqlcmdInsertStockList As New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitStockList (XilnexOrderID,XilnexOrderItemID,AcXilnexItemID ,Documentno ,ItemNo ) Values ( @XilnexOrderID#s,@XilnexOrderItemID#s,@AcXilnexItemID#s ,@Documentno#s ,@ItemNo#s )")
                                    With sqlcmdInsertStockList
                                        .SetParameter("XilnexOrderID", _response.data.sale.id)
                                        .SetParameter("XilnexOrderItemID", items.id)
                                        ' AcXilnexItemID is the itemId returned for this item in
                                        ' the response, stored as the API gives it.
                                        .SetParameter("AcXilnexItemID", items.itemId)
                                        ' remarks(1) throws when the echoed remark has no comma.
                                        ' This class always builds the remark as
                                        ' DocumentNo,ItemNo.
                                        Dim remarks As String() = items.remark.Split(",")
                                        ' Example: remark D100,3 gives Documentno D100 and ItemNo
                                        ' 3. Every line sent here came from Documentno, so part 0
                                        ' equals it.
                                        .SetParameter("Documentno", remarks(0))
                                        .SetParameter("ItemNo", remarks(1))
                                    End With
                                    sqlcmdInsertStockList.ExecuteNonQueryCommand()
                                End If
                            Next

                            '''---Start Inser AcXilnexVoucherSubmit 
                            Dim isHasVoucher As Boolean = False
                            ' On each successful post, one AcXilnexVoucherSubmit row is added per
                            ' INCARDVC payment line, with no existence check. All of them are then
                            ' redeemed in a single call.
                            For Each drAcCSMPayment As DataRow In dtAcCSMPayment.Rows
                                ' This exact, case-sensitive PaymentType test is the same one
                                ' XilnexVoucherSubmit uses to pick vouchers. The inserted rows and
                                ' the redeemed vouchers therefore cover the same payments.
                                If drAcCSMPayment("PaymentType").ToString = "INCARDVC" Then
                                    Dim sqlcmdInsertVoucherSubmit As New SmartSQLClientCommand("Insert Into AcXilnexVoucherSubmit (DocumentNo,AccsmPaymentItemNo,SubmitStatus ,LastSubmittedDate  ) Values ( @DocumentNo#s,@AccsmPaymentItemNo#s,@SubmitStatus#s ,@LastSubmittedDate#t )")
                                    With sqlcmdInsertVoucherSubmit
                                        .SetParameter("DocumentNo", drAcCSMPayment("DocumentNo").ToString)
                                        .SetParameter("AccsmPaymentItemNo", drAcCSMPayment("ItemNo").ToString)
                                        ' SubmitStatus starts empty. XilnexVoucherSubmit writes
                                        ' the response status into it once a redeem call succeeds.
                                        .SetParameter("SubmitStatus", "")
                                        .SetParameter("LastSubmittedDate", DateTime.Now)
                                    End With
                                    sqlcmdInsertVoucherSubmit.ExecuteNonQueryCommand()

                                    ' isHasVoucher makes the redeem call run at most once per
                                    ' post, and only after every voucher row is in place.
                                    isHasVoucher = True
                                End If

                            Next

                            ' This must run after the AcXilnexSalesSubmit update above.
                            ' XilnexVoucherSubmit reads XilnexDocumentNo from that row for the
                            ' redeem request and throws when the row is missing.
                            If isHasVoucher Then
                                ' The header DocumentNo equals Documentno here, because the header
                                ' was loaded by it.
                                XilnexVoucherSubmit(drsingleAcCSM("DocumentNo").ToString)
                            End If

                            ' A shipment is queued only on the Confirmed path. It must follow the
                            ' stock-list inserts above, because XilnexShipmentSubmit reads
                            ' AcXilnexSalesSubmitStockList to get each line's remote item id.
                            If DeposityPayment Is Nothing = True Or (DeposityPayment.Count = 0) Then
                            Else
                                ' This insert has no existence check, so each successful Confirmed
                                ' post adds another AcXilnexShipmentSubmit row. The status update
                                ' in XilnexShipmentSubmit then writes to every row with that
                                ' DocumentNo.
                                Dim sqlcmdInsertShipmentSubmit As New SmartSQLClientCommand("Insert Into AcXilnexShipmentSubmit (DocumentNo,SubmitStatus ,LastSubmittedDate  ) Values ( @DocumentNo#s,@SubmitStatus#s ,@LastSubmittedDate#t )")
                                With sqlcmdInsertShipmentSubmit
                                    .SetParameter("DocumentNo", drsingleAcCSM("DocumentNo").ToString)
                                    ' SubmitStatus starts empty and is set only when the shipment
                                    ' call succeeds.
                                    .SetParameter("SubmitStatus", "")
                                    .SetParameter("LastSubmittedDate", DateTime.Now)
                                End With
                                sqlcmdInsertShipmentSubmit.ExecuteNonQueryCommand()

                                '''---Start PostAPI Shipment
                                XilnexShipmentSubmit(drsingleAcCSM("DocumentNo").ToString)
                                '''---End PostAPI Shipment
                            End If

                        Else
                            ' On failure only the timestamp changes. XilnexDocumentNo and
                            ' ResponseStatus keep whatever they held before.
                            Dim sqlcmdUpdateLastSubmit As New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateLastSubmit
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateLastSubmit.ExecuteNonQueryCommand()
                        End If

                        ' One history row is written for every attempt that reaches the API,
                        ' success or failure. It holds the request, the raw response text and the
                        ' error message.
                        Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                        With sqlcmdInsertHist
                            .SetParameter("DocumentNo", Documentno)
                            .SetParameter("SubmitJSONString", strSubmitJSONString)
                            .SetParameter("ResponseJSONString", strResponseJSONString)
                            ' Only this history row passes the outlet name to XilnexManager.Item.
                            ' Every other member passes an empty string.
                            .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, strLocationName))
                            .SetParameter("ResponseStatus", strResponseStatus)
                            ' ErrorMessage is recorded on success as well, holding whatever the
                            ' create call left in it.
                            .SetParameter("ErrorMessage", ErrorMessage.ToString)
                            .SetParameter("AttemptDate", DateTime.Now)
                        End With
                        sqlcmdInsertHist.ExecuteNonQueryCommand()
                    ' If the store has no location row, the method ends here without any write.
                    Case Else

                End Select

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Sends one redeem request covering every INCARDVC payment line of Documentno.
    ''' AcXilnexSalesSubmit must already hold XilnexDocumentNo for the document. The lookup below
    ''' takes Rows(0) and throws if there is no row.
    ''' </summary>
    Public Sub XilnexVoucherSubmit(Documentno As String)

        ' The error list is passed to each query but never read in this method.
        Dim ErrMsgList As New SmartAccErrMsgList
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store the call ends with no redeem request and no voucher status change.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                ' As in the other members, the location lookup uses the first active store's id.
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                ' Without a location row nothing is sent and no history row is written.
                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        ' The outlet name becomes each voucher's redemptionOutlet. It is not
                        ' passed to the redeem call or to XilnexManager.Item.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSM.SetParameter("DocumentNo", Documentno.ToString)
                        ' The header is used in this method only for its ClientID.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSD.SetParameter("DocumentNo", Documentno.ToString)
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode where  DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", Documentno.ToString)
                        ' Only payments with a method mapping come back. An INCARDVC payment whose
                        ' AcPaymentCode has no mapping row is therefore not redeemed, although
                        ' XilnexSalesSubmit would not have recorded it either.
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)

                        ' Rows(0) throws when Documentno has no AcCSM row, before any request is
                        ' built.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        ' _params goes into the redeem call, and its APIEndPoint is read
                        ' afterwards for the history SubmitURL.
                        Dim _params As New SmartXilnexStore_VoucherAPI_Redeem_Params
                        Dim _response As SmartXilnexStore_VoucherAPI_Redeem_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty


                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)


                        '''---Set AcCSM data
                        Dim VoucherAPI_Redeem As New SmartXilnexStore_VoucherAPI_Redeem


                        ' Each INCARDVC payment becomes one voucher in a single request, so all
                        ' vouchers of the document succeed or fail together.
                        For Each drAcCSMPayment As DataRow In dtAcCSMPayment.Rows
                            If drAcCSMPayment("PaymentType").ToString = "INCARDVC" Then

                                Dim toVoucherID As New SmartXilnexStore_VoucherAPI_Redeem_Data


                                ' The voucher's id comes from the payment's CardNo, while
                                ' voucherNumber comes from CardName.
                                toVoucherID.id = drAcCSMPayment("CardNo").ToString

                                ' clientId is the header's ClientID, the same value the invoice
                                ' was sent with.
                                toVoucherID.clientId = strClientID

                                ' This lookup repeats for each voucher line but always returns the
                                ' same sale id, because every payment row here belongs to
                                ' Documentno.
                                Dim sqlcmdXilnexSalesSubmit As SmartSQLClientCommand = New SmartSQLClientCommand("Select XilnexDocumentNo from AcXilnexSalesSubmit where DocumentNo = @DocumentNo#s ")
                                sqlcmdXilnexSalesSubmit.SetParameter("DocumentNo", drAcCSMPayment("DocumentNo"))
                                Dim dtXilnexSalesSubmit As DataTable = sqlcmdXilnexSalesSubmit.ExecuteDataTable(ErrMsgList)

                                ' A tracking row whose XilnexDocumentNo is NULL gives an empty
                                ' salesId rather than an exception. Only a missing row throws.
                                toVoucherID.salesId = dtXilnexSalesSubmit.Rows(0).Item("XilnexDocumentNo").ToString

                                ' externalSalesID carries the local document number, the same
                                ' value the invoice sent in customFieldValueThree.
                                toVoucherID.externalSalesID = drAcCSMPayment("DocumentNo").ToString

                                toVoucherID.redemptionOutlet = strLocationName

                                ' isRedeemed is set to the text true for every voucher. No path in
                                ' this method sends any other value.
                                toVoucherID.isRedeemed = "true"

                                toVoucherID.voucherNumber = drAcCSMPayment("CardName").ToString

                                VoucherAPI_Redeem.vouchers.Add(toVoucherID)

                            End If
                        Next

                        ' When the document has no INCARDVC rows, the request still goes out with
                        ' no vouchers added. Both callers in this class run this only after
                        ' recording at least one such row.
                        strSubmitJSONString = JsonConvert.SerializeObject(VoucherAPI_Redeem)

                        Dim ErrMsgListAcXilnexVoucherSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty

                        ' Unlike the sales and order calls, the redeem call receives no outlet
                        ' name. The outcome is judged by its Boolean result, and _response is read
                        ' only on True.
                        If XilnexManager.DoVoucherAPI_Redeem(strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then

                            ' The status is kept for both the voucher rows and the history row. It
                            ' stays empty when the call fails.
                            strResponseStatus = _response.status

                            ' The status is written to every AcXilnexVoucherSubmit row of the
                            ' document at once, matching the single request that covered all of
                            ' them.
                            Dim sqlcmdUpdateVoucherSubmit As New SmartSQLClientCommand("Update AcXilnexVoucherSubmit Set SubmitStatus = @SubmitStatus#s, LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateVoucherSubmit
                                .SetParameter("SubmitStatus", strResponseStatus)
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateVoucherSubmit.ExecuteNonQueryCommand()
                        Else
                            ' On failure only the date changes. Rows keep their earlier
                            ' SubmitStatus, which for newly inserted rows is the empty string.
                            Dim sqlcmdUpdateLastSubmit As New SmartSQLClientCommand("Update AcXilnexVoucherSubmit Set LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateLastSubmit
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateLastSubmit.ExecuteNonQueryCommand()
                        End If

                        ' Every attempt that reaches the redeem call leaves one
                        ' AcXilnexVoucherSubmitHist row, success or failure.
                        Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexVoucherSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                        With sqlcmdInsertHist
                            .SetParameter("DocumentNo", Documentno)
                            .SetParameter("SubmitJSONString", strSubmitJSONString)
                            .SetParameter("ResponseJSONString", strResponseJSONString)
                            .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                            .SetParameter("ResponseStatus", strResponseStatus)
                            .SetParameter("ErrorMessage", ErrorMessage.ToString)
                            .SetParameter("AttemptDate", DateTime.Now)
                        End With
                        sqlcmdInsertHist.ExecuteNonQueryCommand()
                    ' If the store has no location row, the method returns without sending.
                    Case Else

                End Select

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Ships every line of Documentno against the remote sale held in CurrentXilnexDocumentNo. Each
    ''' line's remote item id comes from AcXilnexSalesSubmitStockList. The AcXilnexShipmentSubmit
    ''' row must already exist, or the status update below changes nothing.
    ''' </summary>
    Public Sub XilnexShipmentSubmit(Documentno As String)

        ' The error list is passed to the queries but not read here.
        Dim ErrMsgList As New SmartAccErrMsgList
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store the shipment ends with nothing sent and no status change.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        ' The outlet name is sent as shippingOutlet. The shipment call itself
                        ' takes no outlet, and the history URL is built with an empty one.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSM.SetParameter("DocumentNo", Documentno.ToString)
                        ' The header supplies DocumentTime and CurrentXilnexDocumentNo, which is
                        ' this document's own AcXilnexSalesSubmit id.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSD.SetParameter("DocumentNo", Documentno.ToString)
                        ' CurrentXilnexOrderItemID in these lines comes from this document's own
                        ' mapping rows, matched on StockID and ItemNo.
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        ' Rows(0) throws here when Documentno has no AcCSM row, before the mapping
                        ' check or any call.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        Dim _params As New SmartXilnexStore_ShipmentAPI_Shipment_Params
                        Dim _response As SmartXilnexStore_ShipmentAPI_Shipment_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty


                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)
                        Dim dtXilnexSalesStockList As DataTable
                        ' The mapping is looked up by this document's own number, the value its
                        ' item remarks carried.
                        Dim sqlcmdXilnexSalesStockList As SmartSQLClientCommand = New SmartSQLClientCommand(" Select * from AcXilnexSalesSubmitStockList where documentno = @documentno#s ")
                        sqlcmdXilnexSalesStockList.SetParameter("documentno", Documentno)
                        dtXilnexSalesStockList = sqlcmdXilnexSalesStockList.ExecuteDataTable(ErrMsgList)

                        ' If Documentno has no mapping rows, XilnexUpdateDepositStockList is asked
                        ' to build them from the remote sale reached through this document's
                        ' ReceiptNo. If the document is missing or that call returns False, the
                        ' method returns with no shipment call and no history row.
                        If dtXilnexSalesStockList.Rows.Count = 0 Then
                            Dim dtAcCSMOri As DataTable
                            ' The header is loaded again by DocumentNo only to get its ReceiptNo
                            ' for the refill below.
                            Dim sqlcmdAcCSMOri As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcCSM m left join AcXilnexSalesSubmit axss on m.documentno = axss.documentno where m.documentno = @documentno#s ")
                            sqlcmdAcCSMOri.SetParameter("documentno", Documentno)
                            dtAcCSMOri = sqlcmdAcCSMOri.ExecuteDataTable(ErrMsgList)

                            ' If the document is not found in AcCSM, the method leaves without a
                            ' shipment call or a history row.
                            If dtAcCSMOri.Rows.Count > 0 Then
                                If XilnexUpdateDepositStockList(dtAcCSMOri.Rows(0).Item("ReceiptNo").ToString) = False Then
                                    Exit Sub
                                End If
                                ' The lines command runs again with its parameter unchanged, so
                                ' CurrentXilnexOrderItemID now reflects the mapping rows just
                                ' written. The header row is not reloaded.
                                dtAcCSD = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)
                            Else
                                Exit Sub
                            End If
                        End If

                        '''---Set AcCSM data
                        Dim ShipmentAPI_Shipment As New SmartXilnexStore_ShipmentAPI_Shipment

                        ' shippingDateTime is the header DocumentTime in the literal-Z format.
                        ShipmentAPI_Shipment.shipment.shippingDateTime = Convert.ToDateTime(drsingleAcCSM("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")

                        ' documentId is this document's own remote sale id, so the sale must have
                        ' been posted successfully before it can be shipped.
                        ShipmentAPI_Shipment.shipment.documentId = drsingleAcCSM("CurrentXilnexDocumentNo").ToString

                        ' documentType is always the literal sales, to match the invoice id sent
                        ' in documentId.
                        ShipmentAPI_Shipment.shipment.documentType = "sales"

                        ShipmentAPI_Shipment.shipment.shippingOutlet = strLocationName


                        ' Every line is shipped in full, as one shipment item per AcCSD row, with
                        ' no check on quantity.
                        For Each drAcCSD As DataRow In dtAcCSD.Rows
                            Dim toItem As New SmartXilnexStore_ShipmentAPI_Shipment_Data_Item

                            ' A line with no mapping sends an empty documentItemId.
                            toItem.documentItemId = drAcCSD("CurrentXilnexOrderItemID").ToString
                            ' shippingQuantity is UOMQty as text, with its sign as stored.
                            toItem.shippingQuantity = drAcCSD("UOMQty").ToString

                            ShipmentAPI_Shipment.shipment.shipmentItems.Add(toItem)

                        Next


                        ' Default Json.NET settings apply, so the member names of the shipment
                        ' classes become the property names.
                        strSubmitJSONString = JsonConvert.SerializeObject(ShipmentAPI_Shipment)

                        Dim ErrMsgListAcXilnexShipmentSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty

                        ' The outcome is judged only by the Boolean result. _response is read only
                        ' when it is True.
                        If XilnexManager.DoShipmentAPI_Shipment(strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then

                            strResponseStatus = _response.status

                            ' SubmitStatus is written on every AcXilnexShipmentSubmit row with
                            ' this DocumentNo, including earlier rows of repeated posts.
                            Dim sqlcmdUpdateShipmentSubmit As New SmartSQLClientCommand("Update AcXilnexShipmentSubmit Set SubmitStatus = @SubmitStatus#s, LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateShipmentSubmit
                                .SetParameter("SubmitStatus", strResponseStatus)
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateShipmentSubmit.ExecuteNonQueryCommand()
                        Else
                            ' On failure only the date changes, and SubmitStatus keeps its
                            ' previous value.
                            Dim sqlcmdUpdateLastSubmit As New SmartSQLClientCommand("Update AcXilnexShipmentSubmit Set LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateLastSubmit
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateLastSubmit.ExecuteNonQueryCommand()
                        End If

                        ' One history row is written per attempt that reaches the shipment call,
                        ' success or failure.
                        Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexShipmentSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                        With sqlcmdInsertHist
                            .SetParameter("DocumentNo", Documentno)
                            .SetParameter("SubmitJSONString", strSubmitJSONString)
                            .SetParameter("ResponseJSONString", strResponseJSONString)
                            .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                            .SetParameter("ResponseStatus", strResponseStatus)
                            .SetParameter("ErrorMessage", ErrorMessage.ToString)
                            .SetParameter("AttemptDate", DateTime.Now)
                        End With
                        sqlcmdInsertHist.ExecuteNonQueryCommand()
                    ' If the store has no location row, nothing is shipped.
                    Case Else

                End Select

            Case Else

        End Select
    End Sub


    ''' <summary>
    ''' Adds this document's payments to the remote sale of the document it refunds. It returns True
    ''' at once when IsCreditSalesPaymentSubmitted is already Y, so repeated calls post the payments
    ''' only once. Otherwise it returns the API outcome. It returns False, the function's default
    ''' value, when no store or location is found.
    ''' </summary>
    Public Function XilnexSalesAddPayment(Documentno As String) As Boolean

        ' The error list is passed to the queries but not read.
        Dim ErrMsgList As New SmartAccErrMsgList
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store the function returns False, its default, even though nothing was
        ' attempted.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                ' Without a location row the function likewise returns False, before the submitted
                ' flag is even checked.
                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        '''---Check Is Payment Submitted
                        Dim sqlcmdIsPaymentSubmitted = New SmartSQLClientCommand(" Select 1 from AcXilnexSalesSubmit where DocumentNo = @Documentno#s and IsCreditSalesPaymentSubmitted = 'Y'  ")
                        sqlcmdIsPaymentSubmitted.SetParameter("Documentno", Documentno)
                        Dim dtIsPaymentSubmitted As DataTable = sqlcmdIsPaymentSubmitted.ExecuteDataTable(ErrMsgList)

                        Select Case dtIsPaymentSubmitted.Rows.Count
                            Case > 0
                                ' Assigning to the function name sets the return value. Exit
                                ' Function then returns True with no API call and no history row.
                                XilnexSalesAddPayment = True
                                Exit Function
                        End Select

                        ' The outlet name is sent on each added payment. It is not passed to the
                        ' add-payment call itself.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSM.SetParameter("DocumentNo", Documentno.ToString)
                        ' The header supplies ClientID, DocumentDate and Cashier. Through axss.*
                        ' it also supplies the refunded document's remote id.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSD.SetParameter("DocumentNo", Documentno.ToString)
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode where  DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", Documentno.ToString)
                        ' Only payments with a method mapping come back and are posted.
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)

                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        ' _params carries the target sale id set below. Its APIEndPoint also feeds
                        ' the history SubmitURL.
                        Dim _params As New SmartXilnexStore_SalesAPI_AddPayment_Params
                        Dim _response As SmartXilnexStore_SalesAPI_AddPayment_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty


                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)

                        '''---Set AcCSM data
                        Dim AddPayment As New SmartXilnexStore_SalesAPI_AddPayment

                        ' XilnexDocumentNo here comes from axss.*, which is the
                        ' AcXilnexSalesSubmit row of RefundReceiptNo. It is not this document's
                        ' own id, which the query exposes as CurrentXilnexDocumentNo.
                        _params.id = drsingleAcCSM("XilnexDocumentNo").ToString

                        ' No filter is applied: Cash, voucher and zero-amount rows are all posted.
                        ' The return, by contrast, leaves out Cash and zero amounts.
                        For Each drAcCSMPayment As DataRow In dtAcCSMPayment.Rows
                            Dim toItem As New SmartXilnexStore_SalesAPI_AddPayment_Collections

                            toItem.clientId = strClientID
                            ' Amounts are sent as absolute values, so -30.00 is sent as 30.00.
                            ' Every joined payment row is sent, including zero amounts.
                            toItem.amount = Math.Abs(drAcCSMPayment("Amount"))
                            toItem.method = drAcCSMPayment("acXilnexPaymentMethodID").ToString
                            toItem.reference = drAcCSMPayment("AcPaymentDesc").ToString
                            ' Unlike the invoice and order collections, each added payment carries
                            ' the outlet name itself.
                            toItem.outlet = strLocationName
                            ' paymentDate uses the payment's DepositTime, which must be filled for
                            ' Convert.ToDateTime to succeed.
                            toItem.paymentDate = Convert.ToDateTime(drAcCSMPayment("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                            ' tenderAmount is the absolute amount as well, so -30.00 is tendered
                            ' as 30.00.
                            toItem.tenderAmount = Math.Abs(drAcCSMPayment("Amount"))
                            ' businessDate and receivedByCashierName come from the header and are
                            ' the same for every payment.
                            toItem.businessDate = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                            toItem.receivedByCashierName = drsingleAcCSM("Cashier").ToString

                            AddPayment.collections.Add(toItem)
                        Next

                        ' The target sale id travels in _params, not in this serialized body.
                        strSubmitJSONString = JsonConvert.SerializeObject(AddPayment)

                        Dim ErrMsgListAcXilnexSalesSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty
                        Dim isUpdatedIsCreditSalesPaymentSubmitted As Boolean = False

                        ' The call takes no outlet name. The id in _params selects the remote sale
                        ' that the payments are added to.
                        If XilnexManager.DoSalesAPI_SalesAddPayment(strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then

                            strResponseStatus = _response.status

                            ' Success sets the flag to Y. After that, every later call returns
                            ' True at the guard above without posting again.
                            Dim sqlcmdUpdatePaymentSubmitted As New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set IsCreditSalesPaymentSubmitted = @IsCreditSalesPaymentSubmitted#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdatePaymentSubmitted
                                .SetParameter("IsCreditSalesPaymentSubmitted", "Y")
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdatePaymentSubmitted.ExecuteNonQueryCommand()

                            ' This local becomes the function result after the history row is
                            ' written.
                            isUpdatedIsCreditSalesPaymentSubmitted = True

                        Else
                            ' The flag is written as N on failure, so the guard above lets the
                            ' next call try again.
                            Dim sqlcmdUpdatePaymentNotSubmitted As New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set IsCreditSalesPaymentSubmitted = @IsCreditSalesPaymentSubmitted#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdatePaymentNotSubmitted
                                .SetParameter("IsCreditSalesPaymentSubmitted", "N")
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdatePaymentNotSubmitted.ExecuteNonQueryCommand()

                            isUpdatedIsCreditSalesPaymentSubmitted = False

                        End If

                        ' Add-payment attempts go to the same history table as invoice and return
                        ' attempts for the same DocumentNo, with their own JSON and SubmitURL.
                        Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                        With sqlcmdInsertHist
                            .SetParameter("DocumentNo", Documentno)
                            .SetParameter("SubmitJSONString", strSubmitJSONString)
                            .SetParameter("ResponseJSONString", strResponseJSONString)
                            .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                            .SetParameter("ResponseStatus", strResponseStatus)
                            .SetParameter("ErrorMessage", ErrorMessage.ToString)
                            .SetParameter("AttemptDate", DateTime.Now)
                        End With
                        sqlcmdInsertHist.ExecuteNonQueryCommand()

                        ' The result reflects only the API outcome. The database updates before it
                        ' are not checked.
                        XilnexSalesAddPayment = isUpdatedIsCreditSalesPaymentSubmitted

                    ' If the store has no location row, the function ends with its default value
                    ' of False.
                    Case Else

                End Select

            Case Else

        End Select
    End Function

    ''' <summary>
    ''' Posts a return against the remote sale of RefundReceiptNo. First it makes sure the refunded
    ''' sale's line mapping exists. If the refunded sale used a P00018 payment, it then adds this
    ''' document's payments. Only after that does it send the return. Any failed step before the
    ''' post ends the method with no return call and no history row.
    ''' </summary>
    Public Sub XilnexSalesReturn(Documentno As String)

        ' The error list is passed to the queries but never read here.
        Dim ErrMsgList As New SmartAccErrMsgList
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store the return is not posted and nothing is written.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        ' The outlet name is sent as sale.outlet. The return call itself takes no
                        ' outlet.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSM.SetParameter("DocumentNo", Documentno.ToString)
                        ' In this header, XilnexDocumentNo from axss.* is the refunded sale's
                        ' remote id, while CurrentXilnexDocumentNo is this return's own.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSD.SetParameter("DocumentNo", Documentno.ToString)
                        ' These lines carry XilnexOrderItemID from the refunded document's mapping
                        ' through axsssl.*.
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode where  DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", Documentno.ToString)
                        ' These are the return document's own payments. XilnexSalesAddPayment
                        ' reloads the same rows by Documentno when it runs.
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)

                        ' Rows(0) throws here when the return document is not in AcCSM.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        Dim _params As New SmartXilnexStore_SalesAPI_SalesReturn_Params
                        Dim _response As SmartXilnexStore_SalesAPI_SalesReturn_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty


                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)

                        Dim dtXilnexSalesStockList As DataTable
                        Dim sqlcmdXilnexSalesStockList As SmartSQLClientCommand = New SmartSQLClientCommand(" Select * from AcXilnexSalesSubmitStockList where documentno = @documentno#s")
                        ' This looks up the refunded document's mapping, because return lines
                        ' reference its remote item ids through axsssl.* in the lines query.
                        sqlcmdXilnexSalesStockList.SetParameter("documentno", drsingleAcCSM("RefundreceiptNo").ToString)
                        dtXilnexSalesStockList = sqlcmdXilnexSalesStockList.ExecuteDataTable(ErrMsgList)

                        ' The refill runs only when the refunded document has no mapping rows at
                        ' all. A partial mapping is used as it stands.
                        If dtXilnexSalesStockList.Rows.Count = 0 Then
                            Dim dtAcCSMOri As DataTable
                            ' The refunded document's header is read only to get its ReceiptNo.
                            Dim sqlcmdAcCSMOri As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcCSM m left join AcXilnexSalesSubmit axss on m.documentno = axss.documentno where m.documentno = @documentno#s ")
                            sqlcmdAcCSMOri.SetParameter("documentno", drsingleAcCSM("RefundreceiptNo").ToString)
                            dtAcCSMOri = sqlcmdAcCSMOri.ExecuteDataTable(ErrMsgList)

                            If dtAcCSMOri.Rows.Count > 0 Then
                                ' The refunded document's ReceiptNo keys its deposit order. This
                                ' call fills AcXilnexSalesSubmitStockList from that order's
                                ' converted sale.
                                If XilnexUpdateDepositStockList(dtAcCSMOri.Rows(0).Item("ReceiptNo").ToString) = False Then
                                    ' A failed refill ends the method before any payment or return
                                    ' is posted.
                                    Exit Sub
                                End If
                            Else
                                ' If RefundReceiptNo names no AcCSM document, nothing is posted
                                ' and no history row is written.
                                Exit Sub
                            End If
                        End If

                        '''---Check is have Deposit Payment, First Add Payment to Deposit
                        Dim dtAcCSMPaymentCheck As DataTable
                        ' The refunded document's payments are read directly, without the
                        ' payment-method join, so a P00018 row counts even when it has no method
                        ' mapping.
                        Dim sqlcmdAcCSMPaymentCheck As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from accsmpayment where documentno = @documentno#s ")
                        sqlcmdAcCSMPaymentCheck.SetParameter("documentno", drsingleAcCSM("RefundReceiptNo").ToString)
                        dtAcCSMPaymentCheck = sqlcmdAcCSMPaymentCheck.ExecuteDataTable(ErrMsgList)

                        ' Example: a refunded sale paid with P00018 and Cash gives one match, so
                        ' the add-payment step runs before the return.
                        Dim DeposityPayment As DataRow() = dtAcCSMPaymentCheck.Select("AcPaymentcode = 'P00018'")

                        If DeposityPayment Is Nothing = True Or (DeposityPayment.Count = 0) Then
                        Else
                            ' Adding the payments must succeed before the return is posted.
                            ' XilnexSalesAddPayment returns True at once if they were added
                            ' earlier, so a retried return does not post them twice.
                            If XilnexSalesAddPayment(Documentno) = False Then
                                ' If adding the payments fails, the return is not posted and no
                                ' return history row is written. When XilnexSalesAddPayment
                                ' reached its own call, it has already written its own history
                                ' row.
                                Exit Sub
                            End If
                        End If


                        '''---Set AcCSM data
                        Dim CreateSalesReturn As New SmartXilnexStore_SalesAPI_SalesReturn

                        ' sale.id is the refunded document's remote sale, taken from the axss
                        ' join.
                        CreateSalesReturn.sale.id = drsingleAcCSM("XilnexDocumentNo").ToString
                        ' dateTime is this return's DocumentTime in the literal-Z format.
                        CreateSalesReturn.sale.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        CreateSalesReturn.sale.cashier = drsingleAcCSM("Cashier").ToString
                        ' Returns are always sent with status Confirmed.
                        CreateSalesReturn.sale.status = "Confirmed"
                        CreateSalesReturn.sale.outlet = strLocationName
                        ' customFieldValueThree carries the return's own DocumentNo, while sale.id
                        ' names the refunded sale.
                        CreateSalesReturn.sale.customFieldValueThree = drsingleAcCSM("DocumentNo").ToString
                        ' term is always sent as the text 0.
                        CreateSalesReturn.sale.term = "0"
                        CreateSalesReturn.sale.salesPerson = drsingleAcCSM("SalesManCodeName").ToString
                        'Get Client ID 

                        Dim toclient As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Client
                        ' The invoice client type is reused for the return's client, with the same
                        ' ClientID.
                        toclient.id = strClientID
                        CreateSalesReturn.sale.client = toclient

                        ' One return item is built per line of the return document.
                        For Each drAcCSD As DataRow In dtAcCSD.Rows
                            Dim toItem As New SmartXilnexStore_SalesAPI_SalesReturn_Data_Items

                            ' XilnexOrderItemID comes from the refunded document's mapping. A
                            ' return line with no matching StockID and ItemNo on that document
                            ' sends an empty id.
                            toItem.id = drAcCSD("XilnexOrderItemID").ToString
                            ' unitPrice and enterPrice are both set from the line Price.
                            toItem.unitPrice = drAcCSD("Price").ToString
                            ' quantity is UOMQty as stored, with its sign unchanged.
                            toItem.quantity = drAcCSD("UOMQty").ToString
                            ' Example: Discount 2 on ItemAmount -20 gives 2 / 20 * 100 = 10. This
                            ' is the same absolute-amount formula the invoice uses.
                            toItem.discountPercentage = If(drAcCSD("ItemAmount") = 0, 0, (drAcCSD("Discount") / (If(drAcCSD("ItemAmount") < 0, drAcCSD("ItemAmount") * -1, drAcCSD("ItemAmount")))) * 100)
                            toItem.enterPrice = drAcCSD("Price").ToString
                            ' Each item also carries the header's SalesManCodeName.
                            toItem.salesPerson = drsingleAcCSM("SalesManCodeName").ToString

                            CreateSalesReturn.sale.items.Add(toItem)

                        Next

                        ' The return's own payments are the source here. The refunded document's
                        ' payments were used only for the P00018 check.
                        For Each drAcCSMPayment As DataRow In dtAcCSMPayment.Rows
                            ' Zero amounts and Cash payments are left out of the return's
                            ' collections.
                            If (Not drAcCSMPayment("Amount") = 0) And (Not drAcCSMPayment("PaymentType") = "Cash") Then
                                '''---Set AcCSMPayment data
                                Dim toPayment As New SmartXilnexStore_SalesAPI_SalesReturn_Data_Collections

                                toPayment.clientId = strClientID
                                ' amount and tenderAmount are sent as stored, not as the absolute
                                ' values that XilnexSalesAddPayment sends.
                                toPayment.amount = drAcCSMPayment("Amount").ToString
                                toPayment.method = drAcCSMPayment("acXilnexPaymentMethodID").ToString
                                toPayment.reference = drAcCSMPayment("AcPaymentDesc").ToString

                                If drAcCSMPayment("PaymentType").ToString = "Cash" Then
                                    toPayment.change = drsingleAcCSM("Change").ToString
                                End If

                                ' xCard carries CardNo and ApprovalCode, which become empty
                                ' strings when DBNull.
                                Dim toCardID As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections_Xcard
                                toCardID.cardNumber = drAcCSMPayment("CardNo").ToString
                                toCardID.cardPin = drAcCSMPayment("ApprovalCode").ToString

                                toPayment.xCard = toCardID

                                ' Each payment sent needs DepositTime, because Convert.ToDateTime
                                ' throws on DBNull.
                                toPayment.paymentDate = Convert.ToDateTime(drAcCSMPayment("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                                toPayment.tenderAmount = drAcCSMPayment("Amount").ToString
                                toPayment.businessDate = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                                toPayment.receivedByCashierName = drsingleAcCSM("Cashier").ToString

                                CreateSalesReturn.sale.collections.Add(toPayment)
                            End If
                        Next

                        strSubmitJSONString = JsonConvert.SerializeObject(CreateSalesReturn)


                        Dim ErrMsgListAcXilnexSalesSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty

                        ' The return call takes no outlet name. _response is read only when the
                        ' call returns True.
                        If XilnexManager.DoSalesAPI_SalesReturn(strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then

                            ' The status is kept for the tracking row and the history row. It
                            ' stays empty when the call fails.
                            strResponseStatus = _response.status

                            ' On success, this return document's own XilnexDocumentNo is
                            ' overwritten with the id from the return response. Its
                            ' AcXilnexSalesSubmit row must exist for the update to take effect.
                            Dim sqlcmdUpdateSalesSubmit As New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set XilnexDocumentNo = @XilnexDocumentNo#s, ResponseStatus = @ResponseStatus#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateSalesSubmit
                                .SetParameter("XilnexDocumentNo", _response.data.sale.id)
                                .SetParameter("ResponseStatus", strResponseStatus)
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateSalesSubmit.ExecuteNonQueryCommand()
                        Else
                            ' On failure only the timestamp changes, and XilnexDocumentNo keeps
                            ' whatever it held.
                            Dim sqlcmdUpdateLastSubmit As New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateLastSubmit
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateLastSubmit.ExecuteNonQueryCommand()
                        End If

                        ' Every attempt that reaches the return call leaves one history row.
                        Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                        With sqlcmdInsertHist
                            .SetParameter("DocumentNo", Documentno)
                            .SetParameter("SubmitJSONString", strSubmitJSONString)
                            .SetParameter("ResponseJSONString", strResponseJSONString)
                            .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                            .SetParameter("ResponseStatus", strResponseStatus)
                            .SetParameter("ErrorMessage", ErrorMessage.ToString)
                            .SetParameter("AttemptDate", DateTime.Now)
                        End With
                        sqlcmdInsertHist.ExecuteNonQueryCommand()


                    ' If the store has no location row, the return is not posted.
                    Case Else

                End Select

            Case Else

        End Select
    End Sub

    '***XilnexSalesOrderSubmit***
    Public Sub XilnexSalesOrderSubmit(Documentno As String)

        ' Creates a remote sales order with status Open for a deposit document, sending only the
        ' payments that have a DepositNo. On success it stores the order id on
        ' AcXilnexDepositSalesSubmit. It also maps the order's items and deposit payments, which
        ' the later update, conversion and cancel steps rely on.
        Dim ErrMsgList As New SmartAccErrMsgList
        ' The error list is passed to the queries but not read here.
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store no order is created and no history row is written.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                Select Case dtXilnexLocation.Rows.Count
                    Case > 0
                        ' The outlet name is sent as both outlet and confirmOutlet, and it is also
                        ' passed to the create call.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.documentno = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSM.SetParameter("DocumentNo", Documentno.ToString)
                        ' The header is looked up by DocumentNo first. Only when that finds
                        ' nothing is Documentno retried as a ReceiptNo.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.documentno = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where d.DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSD.SetParameter("DocumentNo", Documentno.ToString)
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode where  DocumentNo = @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", Documentno.ToString)
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)


                        ' If no AcCSM row has this DocumentNo, Documentno is treated as a
                        ' ReceiptNo and the header, lines and payments are reloaded by it. Every
                        ' document sharing that ReceiptNo then contributes its lines and payments,
                        ' and the header is whichever row comes back first.
                        If dtAcCSM.Rows.Count = 0 Then
                            ' In the fallback query, both the filter and the tracking join use
                            ' m.ReceiptNo rather than m.documentno.
                            Dim sqlcmdAcCSMHoldSales As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,axss1.XilnexDocumentNo as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexSalesSubmit axss1 on m.ReceiptNo = axss1.documentno  left join AcXilnexSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.ReceiptNo = @DocumentNo#s ")
                            sqlcmdAcCSMHoldSales.SetParameter("DocumentNo", Documentno.ToString)
                            dtAcCSM = sqlcmdAcCSMHoldSales.ExecuteDataTable(ErrMsgList)

                            '''---Get AcCSD Data
                            Dim sqlcmdAcCSDHoldSales As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID  as AcXilnexItemID, axsssl1.XilnexOrderItemID  as CurrentXilnexOrderItemID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexSalesSubmitStockList axsssl1 on m.ReceiptNo = axsssl1.documentno and d.StockID = CAST(axsssl1.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl1.ItemNo left join AcXilnexSalesSubmitStockList axsssl on d.StockID = CAST(axsssl.AcXilnexItemID AS NVARCHAR)  and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo  where m.ReceiptNo = @DocumentNo#s ")
                            sqlcmdAcCSDHoldSales.SetParameter("DocumentNo", Documentno.ToString)
                            ' These are the lines of every document with this ReceiptNo, joined to
                            ' the mapping on the ReceiptNo.
                            dtAcCSD = sqlcmdAcCSDHoldSales.ExecuteDataTable(ErrMsgList)

                            '''---Get Payment Data
                            Dim sqlcmdAcCSMPaymentHoldSales As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode left join accsm m on m.documentno = apm.documentno  where  m.ReceiptNo = @DocumentNo#s ")
                            sqlcmdAcCSMPaymentHoldSales.SetParameter("DocumentNo", Documentno.ToString)
                            dtAcCSMPayment = sqlcmdAcCSMPaymentHoldSales.ExecuteDataTable(ErrMsgList)
                        End If


                        ' This throws when neither lookup found a header row.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        ' _params feeds the create call and later the history SubmitURL.
                        Dim _params As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Params
                        Dim _response As SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty

                        Dim DeposityPayment As DataRow() = dtAcCSMPayment.Select("AcPaymentcode = 'P00018'")
                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)

                        '''---Set AcCSM data
                        Dim CreateSalesOrder As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder

                        CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        CreateSalesOrder.salesOrder.cashier = drsingleAcCSM("Cashier").ToString
                        ' A new order is always created with status Open.
                        CreateSalesOrder.salesOrder.status = "Open"
                        CreateSalesOrder.salesOrder.outlet = strLocationName
                        CreateSalesOrder.salesOrder.confirmOutlet = strLocationName
                        ' customField3 carries the header's DocumentNo. On the ReceiptNo fallback,
                        ' that is the first loaded document's number.
                        CreateSalesOrder.salesOrder.customField3 = drsingleAcCSM("DocumentNo")
                        CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        CreateSalesOrder.salesOrder.salesOrderPerson = drsingleAcCSM("SalesManCodeName").ToString
                        ' clientId is the header's ClientID.
                        CreateSalesOrder.salesOrder.clientId = strClientID

                        ' All loaded lines go into the order. On the fallback this covers every
                        ' document sharing the ReceiptNo.
                        For Each drAcCSD As DataRow In dtAcCSD.Rows
                            Dim toItem As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Item

                            ' itemId and prioritizedByItemId are both the StockID.
                            toItem.itemId = drAcCSD("StockID").ToString
                            toItem.prioritizedByItemId = drAcCSD("StockID").ToString
                            ' quantity is UOMQty as text.
                            toItem.quantity = drAcCSD("UOMQty").ToString
                            ' This is the same absolute-amount discount formula as the invoice,
                            ' and a zero ItemAmount sends 0.
                            toItem.discountPercentage = If(drAcCSD("ItemAmount") = 0, 0, (drAcCSD("Discount") / (If(drAcCSD("ItemAmount") < 0, drAcCSD("ItemAmount") * -1, drAcCSD("ItemAmount")))) * 100)
                            toItem.enterPrice = drAcCSD("Price").ToString
                            ' Each item's date is its CreateDate, which must be filled.
                            toItem.date = Convert.ToDateTime(drAcCSD("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                            ' The remark follows the same DocumentNo,ItemNo rule as the invoice
                            ' lines, because the response items are split on the comma below.
                            toItem.remark = drAcCSD("DocumentNo").ToString & "," & drAcCSD("ItemNo").ToString

                            CreateSalesOrder.salesOrder.salesOrderItems.Add(toItem)
                        Next

                        For Each drAcCSMPayment As DataRow In dtAcCSMPayment.Rows
                            ' Payments without a DepositNo are left out here.
                            ' XilnexSalesOrderUpdate sends those later, with the confirmation.
                            If drAcCSMPayment("DepositNo").ToString <> "" Then
                                '''---Set AcCSMPayment data
                                Dim toPayment As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collections

                                toPayment.clientId = strClientID
                                ' amount and tenderAmount are sent as stored.
                                toPayment.amount = drAcCSMPayment("Amount").ToString
                                toPayment.method = drAcCSMPayment("acXilnexPaymentMethodID").ToString

                                If drAcCSMPayment("PaymentType").ToString = "Cash" Then
                                    ' Change comes from the header and is set only on Cash
                                    ' payments.
                                    toPayment.change = drsingleAcCSM("Change").ToString
                                End If

                                Dim toCardID As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collection_Xcard
                                toCardID.cardNumber = drAcCSMPayment("CardNo").ToString
                                toCardID.cardPin = drAcCSMPayment("ApprovalCode").ToString

                                toPayment.xCard = toCardID
                                ' This remark is echoed in the response and split to key
                                ' AcXilnexDepositSalesPaymentList by DocumentNo and ItemNo. The
                                ' later payment queries join that table on the same pair to
                                ' recover XilnexPaymentID.
                                toPayment.remark = drAcCSMPayment("DocumentNo").ToString & "," & drAcCSMPayment("ItemNo").ToString
                                ' paymentDate needs the payment's DepositTime to be filled.
                                toPayment.paymentDate = Convert.ToDateTime(drAcCSMPayment("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                                toPayment.tenderAmount = drAcCSMPayment("Amount").ToString

                                If drAcCSMPayment("DepositNo").ToString <> "" Then
                                    ' The inner test repeats the outer one, so isDeposit is set on
                                    ' every payment sent here. The text true converts to Boolean
                                    ' True.
                                    Dim IsDeposit As Boolean = "true"
                                    toPayment.isDeposit = IsDeposit
                                End If

                                ' businessDate, the cashier name and reference are built the same
                                ' way as in the invoice collections.
                                toPayment.businessDate = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                                toPayment.receivedByCashierName = drsingleAcCSM("Cashier").ToString
                                toPayment.reference = drAcCSMPayment("AcPaymentDesc").ToString

                                CreateSalesOrder.salesOrder.collections.Add(toPayment)
                            End If
                        Next

                        strSubmitJSONString = JsonConvert.SerializeObject(CreateSalesOrder)

                        Dim ErrMsgListAcXilnexSalesOrderSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty

                        ' The create call receives the outlet name. _response is read only when
                        ' the call returns True.
                        If XilnexManager.DoSalesOrderAPI_CreateSalesOrder(strLocationName, strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then

                            ' The status feeds only the history row. No tracking column stores it.
                            strResponseStatus = _response.status

                            ' The AcXilnexDepositSalesSubmit row for Documentno must exist.
                            ' XilnexSalesOrderUpdate and the conversion reach this order id by
                            ' joining that row's DocumentNo to m.ReceiptNo, so the row is found
                            ' only when its DocumentNo equals the ReceiptNo.
                            Dim sqlcmdUpdateDepositSubmit As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set XilnexDepositDocumentno = @XilnexDepositDocumentno#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateDepositSubmit
                                ' The order id stored here is what the later queries read back,
                                ' cast to NVARCHAR, as CurrentXilnexDepositDocumentNo.
                                .SetParameter("XilnexDepositDocumentno", _response.data.salesOrder.id)
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateDepositSubmit.ExecuteNonQueryCommand()

                            ' These mapping rows are inserted without an existence check, unlike
                            ' AcXilnexSalesSubmitStockList. A second successful create for the
                            ' same document therefore adds a second set of rows.
                            For Each items In _response.data.salesOrder.salesOrderItems
                                ' Here Documentno comes from part 0 of the remark, the line's own
                                ' document. XilnexSalesOrderUpdate later deletes the rows keyed by
                                ' the ReceiptNo and rewrites them.
                                Dim sqlcmdInsertStockList As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitStockList (XilnexDepositOrderID,XilnexDepositOrderItemID,AcXilnexItemID ,Documentno ,ItemNo ) Values ( @XilnexDepositOrderID#s,@XilnexDepositOrderItemID#s,@AcXilnexItemID#s ,@Documentno#s ,@ItemNo#s )")
                                With sqlcmdInsertStockList
                                    .SetParameter("XilnexDepositOrderID", _response.data.salesOrder.id)
                                    .SetParameter("XilnexDepositOrderItemID", items.id)
                                    ' AcXilnexItemID is the itemId returned for each order item.
                                    .SetParameter("AcXilnexItemID", items.itemId)
                                    Dim remarks As String() = items.remark.Split(",")
                                    .SetParameter("Documentno", remarks(0))
                                    .SetParameter("ItemNo", remarks(1))
                                End With
                                sqlcmdInsertStockList.ExecuteNonQueryCommand()
                            Next

                            ' Only payments returned in the response are mapped, and each needs a
                            ' remark containing a comma.
                            For Each items In _response.data.salesOrder.collections
                                ' Each returned collection becomes one row, keyed by the
                                ' DocumentNo and ItemNo taken from its remark.
                                Dim sqlcmdInsertPaymentList As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesPaymentList (Documentno,ItemNo,XilnexPaymentID) Values ( @Documentno#s,@ItemNo#s,@XilnexPaymentID#s )")
                                With sqlcmdInsertPaymentList
                                    Dim paymentRemarks As String() = items.remark.Split(",")
                                    .SetParameter("Documentno", paymentRemarks(0))
                                    .SetParameter("ItemNo", paymentRemarks(1))
                                    ' XilnexPaymentID is the remote collection id. The update and
                                    ' conversion queries read it back through the DocumentNo and
                                    ' ItemNo join.
                                    .SetParameter("XilnexPaymentID", items.id)
                                End With
                                sqlcmdInsertPaymentList.ExecuteNonQueryCommand()
                            Next
                        Else
                            ' On failure the order id stays unset, so the later steps that read
                            ' CurrentXilnexDepositDocumentNo get an empty value.
                            Dim sqlcmdUpdateLastSubmit As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateLastSubmit
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateLastSubmit.ExecuteNonQueryCommand()
                        End If

                        ' Every attempt that reaches the create call leaves one row in
                        ' AcXilnexDepositSalesSubmitHist.
                        Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                        With sqlcmdInsertHist
                            .SetParameter("DocumentNo", Documentno)
                            .SetParameter("SubmitJSONString", strSubmitJSONString)
                            .SetParameter("ResponseJSONString", strResponseJSONString)
                            .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                            .SetParameter("ResponseStatus", strResponseStatus)
                            .SetParameter("ErrorMessage", ErrorMessage.ToString)
                            .SetParameter("AttemptDate", DateTime.Now)
                        End With
                        sqlcmdInsertHist.ExecuteNonQueryCommand()

                    Case Else

                End Select

            Case Else

        End Select
    End Sub

    '***XilnexSalesOrderUpdate***
    Public Sub XilnexSalesOrderUpdate(HoldSalesDocumentno As String, CurrentDocumentno As String)

        ' HoldSalesDocumentno is a ReceiptNo, and the header, lines and payments of every AcCSM
        ' document sharing it are loaded. The method confirms the remote order with all current
        ' lines and the non-deposit payments, then converts it to an invoice for
        ' CurrentDocumentno. IsSubmitUpdate = Y marks the update as done, so a later call goes
        ' straight to conversion.
        Dim ErrMsgList As New SmartAccErrMsgList
        ' The error list is passed to the queries but never read here.
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store neither the update nor the conversion runs.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        ' The flag is checked on the deposit row keyed by HoldSalesDocumentno,
                        ' which is the ReceiptNo.
                        Dim sqlcmdCheckIsSubmitUpdate As SmartSQLClientCommand = New SmartSQLClientCommand(" Select 1 from AcXilnexDepositSalesSubmit where DocumentNo = @Documentno#s and IsSubmitUpdate = 'Y'  ")
                        sqlcmdCheckIsSubmitUpdate.SetParameter("Documentno", HoldSalesDocumentno)
                        Dim dtCheckIsSubmitUpdate As DataTable = sqlcmdCheckIsSubmitUpdate.ExecuteDataTable(ErrMsgList)

                        ' Going straight to conversion avoids posting the final payments to the
                        ' order again when only the conversion step failed earlier.
                        If dtCheckIsSubmitUpdate.Rows.Count > 0 Then
                            ' Conversion is tried directly. Its own success or failure is recorded
                            ' on the same deposit row.
                            XilnexSalesOrdertoSalesInvoice(HoldSalesDocumentno, CurrentDocumentno)
                            Exit Sub
                        End If

                        ' The outlet name is sent as outlet and confirmOutlet and is passed to the
                        ' update call.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,CAST(axss1.XilnexDepositDocumentNo AS NVARCHAR) as CurrentXilnexDepositDocumentNo,CAST(axss1.XilnexDocumentNo AS NVARCHAR) as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexDepositSalesSubmit axss1 on m.ReceiptNo = axss1.documentno  left join AcXilnexDepositSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.ReceiptNo = @DocumentNo#s ")
                        ' Keyed on m.ReceiptNo, so the deposit row is found through its DocumentNo
                        ' matching the ReceiptNo.
                        sqlcmdAcCSM.SetParameter("DocumentNo", HoldSalesDocumentno)
                        ' In SQL Server, CAST to NVARCHAR without a length yields at most 30
                        ' characters. The deposit and sale ids are read back as text of that
                        ' length.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID as AcXilnexItemID, CAST(axsssl1.XilnexOrderItemID AS NVARCHAR)   as CurrentXilnexOrderItemID ,CAST(axsssl1.XilnexDepositOrderItemID AS NVARCHAR)  as CurrentXilnexDepositOrderItemID , CAST(axsssl1.XilnexOrderID AS NVARCHAR)  as CurrentXilnexOrderID ,CAST(axsssl1.XilnexDepositOrderID  AS NVARCHAR) as CurrentXilnexDepositOrderID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexDepositSalesSubmitStockList axsssl1 on m.ReceiptNo = axsssl1.documentno and d.StockID  = CAST(axsssl1.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl1.ItemNo left join AcXilnexDepositSalesSubmitStockList axsssl on d.StockID  = CAST(axsssl.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo   where m.ReceiptNo =  @DocumentNo#s ")
                        ' Lines from every document sharing the ReceiptNo are included in the
                        ' order.
                        sqlcmdAcCSD.SetParameter("DocumentNo", HoldSalesDocumentno)
                        ' CurrentXilnexDepositOrderItemID comes from the deposit mapping joined on
                        ' the ReceiptNo.
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID, axdspl.XilnexPaymentID from accsmpayment apm join acxilnexPaymentMethodAs axpma on apm.AcPaymentCode = axpma.AcPaymentCode left join accsm m on m.documentno = apm.documentno left join AcXilnexDepositSalesPaymentList axdspl on m.Documentno = axdspl.Documentno and apm.ItemNo = axdspl.itemNo where m.ReceiptNo =  @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", HoldSalesDocumentno)
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)

                        ' Rows(0) throws when no AcCSM row has this ReceiptNo.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        Dim _params As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Params
                        Dim _response As SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty

                        Dim DeposityPayment As DataRow() = dtAcCSMPayment.Select("AcPaymentcode = 'P00018'")
                        ' The header row supplies CurrentXilnexDepositDocumentNo, which is the
                        ' order id set on _params next. It is empty when the create step never
                        ' succeeded.
                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)

                        '''---Set AcCSM data
                        _params.id = drsingleAcCSM("CurrentXilnexDepositDocumentNo").ToString

                        Dim CreateSalesOrder As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID

                        CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        CreateSalesOrder.salesOrder.cashier = drsingleAcCSM("Cashier").ToString
                        ' The update moves the order to status Confirmed.
                        CreateSalesOrder.salesOrder.status = "Confirmed"
                        CreateSalesOrder.salesOrder.outlet = strLocationName
                        CreateSalesOrder.salesOrder.confirmOutlet = strLocationName
                        ' customField3 is the first loaded header's DocumentNo.
                        CreateSalesOrder.salesOrder.customField3 = drsingleAcCSM("DocumentNo")
                        CreateSalesOrder.salesOrder.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        CreateSalesOrder.salesOrder.salesOrderPerson = drsingleAcCSM("SalesManCodeName").ToString
                        CreateSalesOrder.salesOrder.clientId = strClientID

                        ' The full current line set is sent, so lines added after the order was
                        ' created reach the remote order.
                        For Each drAcCSD As DataRow In dtAcCSD.Rows
                            Dim toItem As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Item

                            ' itemId and prioritizedByItemId are the StockID, as in the create
                            ' call.
                            toItem.itemId = drAcCSD("StockID").ToString
                            toItem.prioritizedByItemId = drAcCSD("StockID").ToString
                            toItem.quantity = drAcCSD("UOMQty").ToString
                            ' The discount uses the same formula as everywhere else in this class.
                            toItem.discountPercentage = If(drAcCSD("ItemAmount") = 0, 0, (drAcCSD("Discount") / (If(drAcCSD("ItemAmount") < 0, drAcCSD("ItemAmount") * -1, drAcCSD("ItemAmount")))) * 100)
                            toItem.enterPrice = drAcCSD("Price").ToString
                            toItem.date = Convert.ToDateTime(drAcCSD("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                            ' The remark carries DocumentNo,ItemNo. The mapping rewrite below
                            ' keeps only its ItemNo part.
                            toItem.remark = drAcCSD("DocumentNo").ToString & "," & drAcCSD("ItemNo").ToString

                            CreateSalesOrder.salesOrder.salesOrderItems.Add(toItem)
                        Next

                        For Each drAcCSMPayment As DataRow In dtAcCSMPayment.Rows
                            ' Deposit payments were already sent with the create call, so only
                            ' non-deposit payments with a non-zero amount are added here.
                            If (drAcCSMPayment("DepositNo").ToString = "") And (Not drAcCSMPayment("Amount") = 0) Then
                                '''---Set AcCSMPayment data
                                Dim toPayment As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collections

                                ' clientId is the header's ClientID, the same for every payment
                                ' sent.
                                toPayment.clientId = strClientID
                                toPayment.amount = drAcCSMPayment("Amount").ToString
                                ' method is the remote method id from the mapping join.
                                toPayment.method = drAcCSMPayment("acXilnexPaymentMethodID").ToString

                                ' Change from the header is attached only to Cash payments.
                                If drAcCSMPayment("PaymentType").ToString = "Cash" Then
                                    toPayment.change = drsingleAcCSM("Change").ToString
                                End If

                                Dim toCardID As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collection_Xcard
                                toCardID.cardNumber = drAcCSMPayment("CardNo").ToString
                                toCardID.cardPin = drAcCSMPayment("ApprovalCode").ToString

                                toPayment.xCard = toCardID
                                ' paymentDate needs DepositTime on each payment sent.
                                toPayment.paymentDate = Convert.ToDateTime(drAcCSMPayment("DepositTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                                toPayment.tenderAmount = drAcCSMPayment("Amount").ToString

                                If (drAcCSMPayment("DepositNo").ToString <> "") Then
                                    Dim IsDeposit As Boolean = "true"
                                    toPayment.isDeposit = IsDeposit
                                    toPayment.id = drAcCSMPayment("XilnexPaymentID").ToString
                                End If

                                ' businessDate, the cashier name and reference mirror the create
                                ' call's collections.
                                toPayment.businessDate = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                                toPayment.receivedByCashierName = drsingleAcCSM("Cashier").ToString
                                toPayment.reference = drAcCSMPayment("AcPaymentDesc").ToString

                                CreateSalesOrder.salesOrder.collections.Add(toPayment)
                            End If
                        Next

                        ' The order id is not in this body. It travels in _params.
                        strSubmitJSONString = JsonConvert.SerializeObject(CreateSalesOrder)

                        Dim ErrMsgListAcXilnexSalesOrderSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty

                        ' The update call receives the outlet name, and the order id through
                        ' _params.
                        If XilnexManager.DoSalesOrderAPI_UpdateSalesOrder(strLocationName, strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then

                            strResponseStatus = _response.status

                            ' IsSubmitUpdate = Y is what the check at the top reads to go straight
                            ' to conversion next time.
                            Dim sqlcmdUpdateSubmitUpdate As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsSubmitUpdate = @IsSubmitUpdate#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateSubmitUpdate
                                .SetParameter("IsSubmitUpdate", "Y")
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                                .SetParameter("DocumentNo", HoldSalesDocumentno)
                            End With
                            sqlcmdUpdateSubmitUpdate.ExecuteNonQueryCommand()

                            ' The response's item list replaces the whole mapping for this
                            ' ReceiptNo: old rows are deleted, then one row is written per
                            ' returned item. Documentno is set to HoldSalesDocumentno rather than
                            ' the remark's first part, because the lines queries join this table
                            ' on m.ReceiptNo.
                            Dim sqlcmdDeleteStockList As New SmartSQLClientCommand(" Delete From AcXilnexDepositSalesSubmitStockList where Documentno = @Documentno#s")
                            ' Deleting first means the rewritten mapping holds exactly the items
                            ' the response returned.
                            With sqlcmdDeleteStockList
                                .SetParameter("Documentno", HoldSalesDocumentno)
                            End With
                            sqlcmdDeleteStockList.ExecuteNonQueryCommand()

                            For Each items In _response.data.salesOrder.salesOrderItems

                                Dim sqlcmdInsertStockList As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitStockList (XilnexDepositOrderID,XilnexDepositOrderItemID,AcXilnexItemID ,Documentno ,ItemNo ) Values ( @XilnexDepositOrderID#s,@XilnexDepositOrderItemID#s,@AcXilnexItemID#s ,@Documentno#s ,@ItemNo#s )")
                                With sqlcmdInsertStockList
                                    ' XilnexDepositOrderID is the order id taken from the update
                                    ' response.
                                    .SetParameter("XilnexDepositOrderID", _response.data.salesOrder.id)
                                    .SetParameter("XilnexDepositOrderItemID", items.id)
                                    .SetParameter("AcXilnexItemID", items.itemId)
                                    Dim syncedRemark As String() = items.remark.Split(",")
                                    .SetParameter("Documentno", HoldSalesDocumentno)
                                    ' Example: remark D200,3 stores the ReceiptNo as Documentno
                                    ' and 3 as ItemNo.
                                    .SetParameter("ItemNo", syncedRemark(1))
                                End With
                                sqlcmdInsertStockList.ExecuteNonQueryCommand()
                            Next

                            ' Each branch here writes its own history row, and the conversion
                            ' called next writes another, so one call can leave two rows.
                            Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                            With sqlcmdInsertHist
                                .SetParameter("DocumentNo", HoldSalesDocumentno)
                                .SetParameter("SubmitJSONString", strSubmitJSONString)
                                .SetParameter("ResponseJSONString", strResponseJSONString)
                                .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                                .SetParameter("ResponseStatus", strResponseStatus)
                                .SetParameter("ErrorMessage", ErrorMessage.ToString)
                                .SetParameter("AttemptDate", DateTime.Now)
                            End With
                            sqlcmdInsertHist.ExecuteNonQueryCommand()

                            ' Conversion runs only after a successful update. On failure
                            ' IsSubmitUpdate stays unset, so the next call repeats the update.
                            XilnexSalesOrdertoSalesInvoice(HoldSalesDocumentno, CurrentDocumentno)

                        Else
                            ' On failure only the date changes. IsSubmitUpdate stays unset and the
                            ' mapping is left as it was.
                            Dim sqlcmdUpdateLastSubmit As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateLastSubmit
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                                .SetParameter("DocumentNo", HoldSalesDocumentno)
                            End With
                            sqlcmdUpdateLastSubmit.ExecuteNonQueryCommand()

                            ' The failed attempt is also recorded under the ReceiptNo.
                            Dim sqlcmdInsertFailedHist As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                            With sqlcmdInsertFailedHist
                                .SetParameter("DocumentNo", HoldSalesDocumentno)
                                .SetParameter("SubmitJSONString", strSubmitJSONString)
                                .SetParameter("ResponseJSONString", strResponseJSONString)
                                .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                                .SetParameter("ResponseStatus", strResponseStatus)
                                .SetParameter("ErrorMessage", ErrorMessage.ToString)
                                .SetParameter("AttemptDate", DateTime.Now)
                            End With
                            sqlcmdInsertFailedHist.ExecuteNonQueryCommand()
                        End If

                    Case Else

                End Select

            Case Else

        End Select
    End Sub

    '***XilnexSalesOrdertoSalesInvoice***
    Public Sub XilnexSalesOrdertoSalesInvoice(HoldSalesDocumentno As String, CurrentDocumentno As String)

        ' Converts the confirmed deposit order (the ReceiptNo in HoldSalesDocumentno) into a sales
        ' invoice with status COMPLETED. On success the new sale id goes onto both the deposit row
        ' and CurrentDocumentno's AcXilnexSalesSubmit row. Then, in that order, line ids are
        ' linked, vouchers are redeemed and a shipment is sent.
        Dim ErrMsgList As New SmartAccErrMsgList
        ' The error list is passed to the queries but never read here.
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store nothing is converted, voucher-redeemed or shipped.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        ' The outlet name goes into the body, into _params and into the conversion
                        ' call.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,CAST(axss1.XilnexDepositDocumentNo AS NVARCHAR) as CurrentXilnexDepositDocumentNo,CAST(axss1.XilnexDocumentNo AS NVARCHAR) as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexDepositSalesSubmit axss1 on m.ReceiptNo = axss1.documentno  left join AcXilnexDepositSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.ReceiptNo = @DocumentNo#s ")
                        sqlcmdAcCSM.SetParameter("DocumentNo", HoldSalesDocumentno)
                        ' The header is loaded by the ReceiptNo. Its
                        ' CurrentXilnexDepositDocumentNo is the order id stored by the create
                        ' step.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID as AcXilnexItemID, CAST(axsssl1.XilnexOrderItemID AS NVARCHAR)   as CurrentXilnexOrderItemID ,CAST(axsssl1.XilnexDepositOrderItemID AS NVARCHAR)  as CurrentXilnexDepositOrderItemID , CAST(axsssl1.XilnexOrderID AS NVARCHAR)  as CurrentXilnexOrderID ,CAST(axsssl1.XilnexDepositOrderID  AS NVARCHAR) as CurrentXilnexDepositOrderID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexDepositSalesSubmitStockList axsssl1 on m.ReceiptNo = axsssl1.documentno and d.StockID  = CAST(axsssl1.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl1.ItemNo left join AcXilnexDepositSalesSubmitStockList axsssl on d.StockID  = CAST(axsssl.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo   where m.ReceiptNo =  @DocumentNo#s ")
                        sqlcmdAcCSD.SetParameter("DocumentNo", HoldSalesDocumentno)
                        ' CurrentXilnexDepositOrderItemID comes from the mapping rewritten by the
                        ' update.
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID, axdspl.XilnexPaymentID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode left join accsm m on m.documentno = apm.documentno left join AcXilnexDepositSalesPaymentList axdspl on m.ReceiptNo = axdspl.Documentno and apm.ItemNo = axdspl.itemNo where  m.ReceiptNo = @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", HoldSalesDocumentno)
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)

                        ' Rows(0) throws when no AcCSM row has this ReceiptNo.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        ' _params carries the order id and outlet, and its APIEndPoint is read for
                        ' the history row.
                        Dim _params As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Params
                        Dim _response As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty

                        Dim DeposityPayment As DataRow() = dtAcCSMPayment.Select("AcPaymentcode = 'P00018'")
                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)

                        '''---Set AcCSM data
                        _params.id = drsingleAcCSM("CurrentXilnexDepositDocumentNo").ToString
                        ' The outlet goes on the request parameters as well as in the body.
                        _params.outlet = strLocationName

                        Dim CreateSalesInvoice As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice

                        ' The order id appears both in _params and in the body.
                        CreateSalesInvoice.salesOrder.id = drsingleAcCSM("CurrentXilnexDepositDocumentNo").ToString
                        CreateSalesInvoice.salesOrder.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        ' cashier is the header's Cashier.
                        CreateSalesInvoice.salesOrder.cashier = drsingleAcCSM("Cashier").ToString
                        ' The conversion sends status COMPLETED, the create call sends Open, and
                        ' the update sends Confirmed.
                        CreateSalesInvoice.salesOrder.status = "COMPLETED"
                        ' outlet and confirmOutlet are both the store's outlet name.
                        CreateSalesInvoice.salesOrder.outlet = strLocationName
                        CreateSalesInvoice.salesOrder.confirmOutlet = strLocationName
                        ' customField3 is the first loaded header's DocumentNo.
                        CreateSalesInvoice.salesOrder.customField3 = drsingleAcCSM("DocumentNo")
                        CreateSalesInvoice.salesOrder.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        CreateSalesInvoice.salesOrder.salesOrderPerson = drsingleAcCSM("SalesManCodeName").ToString
                        ' clientId is the header's ClientID.
                        CreateSalesInvoice.salesOrder.clientId = strClientID


                        ' One sale item is built per line loaded by the ReceiptNo.
                        For Each drAcCSD As DataRow In dtAcCSD.Rows
                            Dim toItem As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item

                            ' The item id is the remote order item id from the mapping written by
                            ' XilnexSalesOrderUpdate, not the stock id. A line with no mapping
                            ' sends an empty id.
                            toItem.itemId = drAcCSD("CurrentXilnexDepositOrderItemID").ToString
                            ' quantity is UOMQty as text.
                            toItem.quantity = drAcCSD("UOMQty").ToString
                            ' The discount uses the same absolute-amount formula as the invoice.
                            toItem.discountPercentage = If(drAcCSD("ItemAmount") = 0, 0, (drAcCSD("Discount") / (If(drAcCSD("ItemAmount") < 0, drAcCSD("ItemAmount") * -1, drAcCSD("ItemAmount")))) * 100)
                            toItem.enterPrice = drAcCSD("Price").ToString
                            ' Each item's date is its CreateDate, which must be filled.
                            toItem.date = Convert.ToDateTime(drAcCSD("CreateDate").ToString).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                            ' XilnexUpdateDepositStockList later splits this remark from the
                            ' resulting sale's items.
                            toItem.remark = drAcCSD("DocumentNo").ToString & "," & drAcCSD("ItemNo").ToString

                            CreateSalesInvoice.salesOrder.salesItems.Add(toItem)
                        Next

                        ' Default serialization of the conversion request.
                        strSubmitJSONString = JsonConvert.SerializeObject(CreateSalesInvoice)

                        Dim ErrMsgListAcXilnexSalesOrdertoSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty

                        ' The conversion call takes the outlet name as well as _params. _response
                        ' is read only on True.
                        If XilnexManager.DoSalesOrderAPI_PostSalesOrdertoInvoice(strLocationName, strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then
                            strResponseStatus = _response.status

                            ' XilnexDocumentNo on the deposit row is the sale id that
                            ' XilnexUpdateDepositStockList reads back as CurrentXilnexDocumentNo.
                            Dim sqlcmdUpdateDepositSubmit As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsCompletedSales = @IsCompletedSales#s,IsPostToSalesInvoice = @IsPostToSalesInvoice#s,XilnexDocumentNo = @XilnexDocumentNo#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateDepositSubmit
                                .SetParameter("IsCompletedSales", "Y")
                                .SetParameter("IsPostToSalesInvoice", "Y")
                                .SetParameter("XilnexDocumentNo", _response.data.salesId)
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                                .SetParameter("DocumentNo", HoldSalesDocumentno)
                            End With
                            sqlcmdUpdateDepositSubmit.ExecuteNonQueryCommand()

                            ' XilnexVoucherSubmit and XilnexShipmentSubmit both read this row for
                            ' CurrentDocumentno, so it must be updated before either of them runs.
                            Dim sqlcmdUpdateSalesSubmit As New SmartSQLClientCommand("Update AcXilnexSalesSubmit Set XilnexDocumentNo = @XilnexDocumentNo#s, ResponseStatus = @ResponseStatus#s, LastSubmitedTime = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateSalesSubmit
                                .SetParameter("XilnexDocumentNo", _response.data.salesId)
                                .SetParameter("ResponseStatus", strResponseStatus)
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", CurrentDocumentno)
                            End With
                            sqlcmdUpdateSalesSubmit.ExecuteNonQueryCommand()

                            ' This reads the new sale back and writes the
                            ' AcXilnexSalesSubmitStockList rows that the shipment below needs for
                            ' its item ids.
                            XilnexUpdateDepositStockList(HoldSalesDocumentno)

                            Dim isHasVoucher As Boolean = False
                            ' These payments come from every document sharing the ReceiptNo,
                            ' limited to those with a method mapping.
                            For Each drAcCSMPayment As DataRow In dtAcCSMPayment.Rows
                                ' The same exact INCARDVC test picks the voucher lines here.
                                If drAcCSMPayment("PaymentType").ToString = "INCARDVC" Then
                                    ' Voucher rows are recorded under CurrentDocumentno, although
                                    ' the payment rows come from every document sharing the
                                    ' ReceiptNo.
                                    Dim sqlcmdInsertVoucherSubmit As New SmartSQLClientCommand("Insert Into AcXilnexVoucherSubmit (DocumentNo,AccsmPaymentItemNo,SubmitStatus ,LastSubmittedDate  ) Values ( @DocumentNo#s,@AccsmPaymentItemNo#s,@SubmitStatus#s ,@LastSubmittedDate#t )")
                                    With sqlcmdInsertVoucherSubmit
                                        .SetParameter("DocumentNo", CurrentDocumentno)
                                        ' AccsmPaymentItemNo is the payment row's own ItemNo.
                                        .SetParameter("AccsmPaymentItemNo", drAcCSMPayment("ItemNo").ToString)
                                        .SetParameter("SubmitStatus", "")
                                        .SetParameter("LastSubmittedDate", DateTime.Now)
                                    End With
                                    sqlcmdInsertVoucherSubmit.ExecuteNonQueryCommand()

                                    ' isHasVoucher makes the redeem call run once, after all rows
                                    ' are in place.
                                    isHasVoucher = True

                                End If
                            Next

                            '''---Start Inser AcXilnexVoucherSubmit 
                            If isHasVoucher Then
                                ' XilnexVoucherSubmit reloads payments by CurrentDocumentno alone,
                                ' so its request covers only that document's INCARDVC lines. Its
                                ' status update still writes every AcXilnexVoucherSubmit row under
                                ' CurrentDocumentno.
                                XilnexVoucherSubmit(CurrentDocumentno)
                            End If

                            ' A shipment is queued after every successful conversion, whereas
                            ' XilnexSalesSubmit queues one only on the Confirmed path.
                            Dim sqlcmdInsertShipmentSubmit As New SmartSQLClientCommand("Insert Into AcXilnexShipmentSubmit (DocumentNo,SubmitStatus ,LastSubmittedDate  ) Values ( @DocumentNo#s,@SubmitStatus#s ,@LastSubmittedDate#t )")
                            ' The shipment row is keyed by CurrentDocumentno, which is the row
                            ' XilnexShipmentSubmit updates.
                            With sqlcmdInsertShipmentSubmit
                                .SetParameter("DocumentNo", CurrentDocumentno)
                                .SetParameter("SubmitStatus", "")
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                            End With
                            sqlcmdInsertShipmentSubmit.ExecuteNonQueryCommand()

                            '''---Start PostAPI Shipment
                            XilnexShipmentSubmit(CurrentDocumentno)

                        Else
                            ' Failure writes N to both flags and leaves XilnexDocumentNo as it
                            ' was. IsSubmitUpdate stays Y, so the next XilnexSalesOrderUpdate call
                            ' retries only this conversion.
                            Dim sqlcmdUpdateCompleted As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsCompletedSales = @IsCompletedSales#s,IsPostToSalesInvoice = @IsPostToSalesInvoice#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateCompleted
                                .SetParameter("IsCompletedSales", "N")
                                .SetParameter("IsPostToSalesInvoice", "N")
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                                .SetParameter("DocumentNo", HoldSalesDocumentno)
                            End With
                            sqlcmdUpdateCompleted.ExecuteNonQueryCommand()
                        End If

                        ' Every attempt that reaches the conversion call leaves one history row
                        ' under the ReceiptNo.
                        Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                        With sqlcmdInsertHist
                            .SetParameter("DocumentNo", HoldSalesDocumentno)
                            .SetParameter("SubmitJSONString", strSubmitJSONString)
                            .SetParameter("ResponseJSONString", strResponseJSONString)
                            .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                            .SetParameter("ResponseStatus", strResponseStatus)
                            .SetParameter("ErrorMessage", ErrorMessage.ToString)
                            .SetParameter("AttemptDate", DateTime.Now)
                        End With
                        sqlcmdInsertHist.ExecuteNonQueryCommand()

                    Case Else
                End Select

            Case Else

        End Select
    End Sub

    '*** XilnexSalesOrderCancel***
    Public Sub XilnexSalesOrderCancel(Documentno As String)

        ' Cancels the remote deposit order of Documentno. All lookups and the status update here
        ' key on m.Documentno, not on ReceiptNo.
        Dim ErrMsgList As New SmartAccErrMsgList
        ' The error list is passed to the queries but never read here.
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store the cancel is not sent and no flag is set.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        ' The outlet name is used for outlet, confirmOutlet, cancelOutlet and the
                        ' cancel call.
                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,CAST(axss1.XilnexDepositDocumentNo AS NVARCHAR) as CurrentXilnexDepositDocumentNo,CAST(axss1.XilnexDocumentNo AS NVARCHAR) as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexDepositSalesSubmit axss1 on m.Documentno = axss1.documentno  left join AcXilnexDepositSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.Documentno = @DocumentNo#s ")
                        sqlcmdAcCSM.SetParameter("DocumentNo", Documentno)
                        ' The deposit row is joined on m.Documentno here, so Documentno must be
                        ' the value its AcXilnexDepositSalesSubmit row was created under.
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID as AcXilnexItemID, CAST(axsssl1.XilnexOrderItemID AS NVARCHAR)   as CurrentXilnexOrderItemID ,CAST(axsssl1.XilnexDepositOrderItemID AS NVARCHAR)  as CurrentXilnexDepositOrderItemID , CAST(axsssl1.XilnexOrderID AS NVARCHAR)  as CurrentXilnexOrderID ,CAST(axsssl1.XilnexDepositOrderID  AS NVARCHAR) as CurrentXilnexDepositOrderID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexDepositSalesSubmitStockList axsssl1 on m.Documentno = axsssl1.documentno and d.StockID  = CAST(axsssl1.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl1.ItemNo left join AcXilnexDepositSalesSubmitStockList axsssl on d.StockID  = CAST(axsssl.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo   where m.Documentno =  @DocumentNo#s ")
                        sqlcmdAcCSD.SetParameter("DocumentNo", Documentno)
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID, axdspl.XilnexPaymentID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode left join accsm m on m.documentno = apm.documentno left join AcXilnexDepositSalesPaymentList axdspl on m.Documentno = axdspl.Documentno and apm.ItemNo = axdspl.itemNo where  m.Documentno = @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", Documentno)
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)

                        ' Rows(0) throws when Documentno has no AcCSM row.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        Dim _params As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Params
                        Dim _response As SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty

                        Dim DeposityPayment As DataRow() = dtAcCSMPayment.Select("AcPaymentcode = 'P00018'")
                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)

                        '''---Set AcCSM data
                        _params.id = drsingleAcCSM("CurrentXilnexDepositDocumentNo").ToString

                        Dim CancelSalesOrder As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder

                        ' The order id appears both in _params and in the body.
                        CancelSalesOrder.salesOrder.id = drsingleAcCSM("CurrentXilnexDepositDocumentNo").ToString
                        CancelSalesOrder.salesOrder.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentTime")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        CancelSalesOrder.salesOrder.cashier = drsingleAcCSM("Cashier").ToString
                        ' The body also carries status COMPLETED. The cancellation details travel
                        ' in cancellationInfo.
                        CancelSalesOrder.salesOrder.status = "COMPLETED"
                        CancelSalesOrder.salesOrder.outlet = strLocationName
                        CancelSalesOrder.salesOrder.confirmOutlet = strLocationName
                        CancelSalesOrder.salesOrder.customField3 = drsingleAcCSM("DocumentNo")
                        CancelSalesOrder.salesOrder.dateTime = Convert.ToDateTime(drsingleAcCSM("DocumentDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")
                        CancelSalesOrder.salesOrder.salesOrderPerson = drsingleAcCSM("SalesManCodeName").ToString
                        CancelSalesOrder.salesOrder.clientId = strClientID

                        Dim cancellationInfo As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_CancellationInfo
                        ' cancelBy is the header's Cashier.
                        cancellationInfo.cancelBy = drsingleAcCSM("Cashier").ToString
                        ' cancelOutlet is the store's outlet name.
                        cancellationInfo.cancelOutlet = strLocationName
                        ' For example, document D100 gives the remark "Refund - D100".
                        cancellationInfo.cancelRemark = "Refund - " & drsingleAcCSM("DocumentNo").ToString

                        CancelSalesOrder.salesOrder.cancellationInfo = cancellationInfo

                        ' Default serialization of the cancel request.
                        strSubmitJSONString = JsonConvert.SerializeObject(CancelSalesOrder)

                        Dim ErrMsgListAcXilnexSalesOrderSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty

                        ' The cancel call receives the outlet name. _response is read only on
                        ' True.
                        If XilnexManager.DoSalesOrderAPI_CancelSalesOrder(strLocationName, strSubmitJSONString, _params, _response, strResponseJSONString, ErrorMessage) Then

                            strResponseStatus = _response.status

                            ' RefundReceiptNo is written only on success, and its value is the
                            ' same as Documentno.
                            Dim sqlcmdUpdateRefund As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsToRefundDeposit = @IsToRefundDeposit#s,RefundReceiptNo = @RefundReceiptNo#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateRefund
                                .SetParameter("IsToRefundDeposit", "Y")
                                .SetParameter("RefundReceiptNo", drsingleAcCSM("DocumentNo").ToString)
                                .SetParameter("DocumentNo", Documentno)
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                            End With
                            sqlcmdUpdateRefund.ExecuteNonQueryCommand()

                        Else
                            ' On failure IsToRefundDeposit is still set to Y, but RefundReceiptNo
                            ' is not written. The flag alone therefore does not show that the
                            ' cancel went through.
                            Dim sqlcmdUpdateToRefund As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set IsToRefundDeposit = @IsToRefundDeposit#s, LastSubmittedDate = @LastSubmittedDate#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateToRefund
                                .SetParameter("IsToRefundDeposit", "Y")
                                .SetParameter("LastSubmittedDate", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateToRefund.ExecuteNonQueryCommand()
                        End If

                        ' Every attempt that reaches the cancel call leaves one history row under
                        ' Documentno.
                        Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                        With sqlcmdInsertHist
                            .SetParameter("DocumentNo", Documentno)
                            .SetParameter("SubmitJSONString", strSubmitJSONString)
                            .SetParameter("ResponseJSONString", strResponseJSONString)
                            .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                            .SetParameter("ResponseStatus", strResponseStatus)
                            .SetParameter("ErrorMessage", ErrorMessage.ToString)
                            .SetParameter("AttemptDate", DateTime.Now)
                        End With
                        sqlcmdInsertHist.ExecuteNonQueryCommand()

                    Case Else
                End Select

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Reads the remote sale produced by converting this ReceiptNo's deposit order and links each
    ''' of its items. The deposit mapping gets the sale id and sale item ids, and
    ''' AcXilnexSalesSubmitStockList gets any rows it is missing. It returns True only when the read
    ''' succeeds. It returns False when the read fails or when no store or location is found.
    ''' </summary>
    Public Function XilnexUpdateDepositStockList(Documentno As String) As Boolean

        ' The error list is passed to the queries but never read here.
        Dim ErrMsgList As New SmartAccErrMsgList
        Dim dtXilnexStoreSA As DataTable


        '''---Get XilnexStore
        Dim sqlcmdXilnexStoreSA As SmartSQLClientCommand = New SmartSQLClientCommand("Select * from AcXilnexStore where IsActive = 'Y'")
        dtXilnexStoreSA = sqlcmdXilnexStoreSA.ExecuteDataTable(ErrMsgList)
        ' With no active store the function returns its default, False.
        Select Case dtXilnexStoreSA.Rows.Count
            Case > 0


                '''---Get Location
                Dim sqlcmdXilnexLocation As SmartSQLClientCommand = New SmartSQLClientCommand(" Select axsla.*, axo.Xilnex_LocationName from acxilnexStorelocationas axsla join acxilnexOutlet axo on axsla.acXilnexOutletID = axo.AcXilnexOutletID where AcXilnexStoreID = @AcXilnexStoreID#s ")
                sqlcmdXilnexLocation.SetParameter("AcXilnexStoreID", dtXilnexStoreSA.Rows(0).Item("AcXilnexStoreID").ToString)
                Dim dtXilnexLocation As DataTable = sqlcmdXilnexLocation.ExecuteDataTable(ErrMsgList)

                Select Case dtXilnexLocation.Rows.Count
                    Case > 0

                        Dim strLocationName As String = dtXilnexLocation.Rows(0).Item("Xilnex_LocationName").ToString

                        '''---Get AcCSM data
                        Dim sqlcmdAcCSM As SmartSQLClientCommand = New SmartSQLClientCommand("Select case when GETDATE() >= '2023-06-01' then '36304' else Case When CardID = 'CASH' then  '36304' else  CardID End end  as ClientID, m.*, sm.Name , (m.SalesPerson  + Case When IsNull(sm.Name,'') = '' then '' else  '-' End + Isnull(sm.Name,'')) as SalesManCodeName ,CAST(axss1.XilnexDepositDocumentNo AS NVARCHAR) as CurrentXilnexDepositDocumentNo,CAST(axss1.XilnexDocumentNo AS NVARCHAR) as CurrentXilnexDocumentNo, axss.*  from accsm m left join acsm sm on m.SalesPerson = sm.Code left join AcXilnexDepositSalesSubmit axss1 on m.ReceiptNo = axss1.documentno  left join AcXilnexDepositSalesSubmit axss on m.RefundReceiptNo = axss.DocumentNo   where m.ReceiptNo = @DocumentNo#s ")
                        ' The header is loaded by the ReceiptNo. Its Rows(0) provides the sale id
                        ' for the read.
                        sqlcmdAcCSM.SetParameter("DocumentNo", Documentno)
                        Dim dtAcCSM As DataTable = sqlcmdAcCSM.ExecuteDataTable(ErrMsgList)

                        '''---Get AcCSD Data
                        Dim sqlcmdAcCSD As SmartSQLClientCommand = New SmartSQLClientCommand("Select d.* , d.StockID as AcXilnexItemID, CAST(axsssl1.XilnexOrderItemID AS NVARCHAR)   as CurrentXilnexOrderItemID ,CAST(axsssl1.XilnexDepositOrderItemID AS NVARCHAR)  as CurrentXilnexDepositOrderItemID , CAST(axsssl1.XilnexOrderID AS NVARCHAR)  as CurrentXilnexOrderID ,CAST(axsssl1.XilnexDepositOrderID  AS NVARCHAR) as CurrentXilnexDepositOrderID ,axsssl.* from accsd d  join accsm m on d.DocumentNo = m.DocumentNo left join AcXilnexDepositSalesSubmitStockList axsssl1 on m.ReceiptNo = axsssl1.documentno and d.StockID  = CAST(axsssl1.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl1.ItemNo left join AcXilnexDepositSalesSubmitStockList axsssl on d.StockID  = CAST(axsssl.AcXilnexItemID AS NVARCHAR) and d.ItemNo = axsssl.ItemNo and  m.RefundReceiptNo  = axsssl.DocumentNo   where m.ReceiptNo =  @DocumentNo#s ")
                        sqlcmdAcCSD.SetParameter("DocumentNo", Documentno)
                        Dim dtAcCSD As DataTable = sqlcmdAcCSD.ExecuteDataTable(ErrMsgList)


                        '''---Get Payment Data
                        Dim sqlcmdAcCSMPayment As SmartSQLClientCommand = New SmartSQLClientCommand("Select apm.*, axpma.acXilnexPaymentMethodID, axdspl.XilnexPaymentID from accsmpayment apm join acxilnexPaymentMethodAs axpma  on apm.AcPaymentCode = axpma.AcPaymentCode left join accsm m on m.documentno = apm.documentno left join AcXilnexDepositSalesPaymentList axdspl on m.ReceiptNo = axdspl.Documentno and apm.ItemNo = axdspl.itemNo where  m.ReceiptNo = @DocumentNo#s ")
                        sqlcmdAcCSMPayment.SetParameter("DocumentNo", Documentno)
                        Dim dtAcCSMPayment As DataTable = sqlcmdAcCSMPayment.ExecuteDataTable(ErrMsgList)

                        ' Rows(0) throws when no AcCSM row has this ReceiptNo.
                        Dim strClientID As String = dtAcCSM.Rows(0).Item("ClientID").ToString

                        Dim XilnexStore As New SmartXilnexStore(dtXilnexStoreSA.Rows(0))
                        Dim XilnexManager As New SmartXilnexManager(XilnexStore)

                        ' _params carries the sale id to read, and its APIEndPoint goes into
                        ' history.
                        Dim _params As New SmartXilnexStore_SalesAPI_GetSalesByID_Params
                        Dim _response As SmartXilnexStore_SalesAPI_GetSalesByID_Response = Nothing

                        Dim strSubmitJSONString As String = String.Empty
                        Dim strResponseJSONString As String = String.Empty
                        Dim ErrorMessage As String = String.Empty


                        Dim drsingleAcCSM As DataRow = dtAcCSM.Rows(0)
                        ' CurrentXilnexDocumentNo here is the XilnexDocumentNo on the deposit row.
                        ' That value is written only after a successful conversion, so before then
                        ' the id is empty.
                        _params.id = drsingleAcCSM("CurrentXilnexDocumentNo").ToString

                        '''---Check NOT Link to Submitted order
                        Dim AcCSDitems As DataRow() = dtAcCSD.Select("CurrentXilnexOrderItemID = '' and CurrentXilnexOrderID = ''")


                        Dim ErrMsgListAcXilnexSalesSubmit As New SmartAccErrMsgList
                        Dim strResponseStatus As String = String.Empty

                        ' The read call sends no body. Only _params reaches it.
                        If XilnexManager.DoSalesAPI_GetSalesByID(_params, _response, strResponseJSONString, ErrorMessage) Then

                            strResponseStatus = _response.status

                            For Each items In _response.data.sale.items
                                ' Each sale item names the order item it came from through
                                ' salesOrderId and salesOrderItemId. These match the ids stored
                                ' when the order was created or updated.
                                Dim sqlcmdUpdateDepositStockList As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmitStockList  set XilnexOrderID = @XilnexOrderID#s ,XilnexOrderItemID = @XilnexOrderItemID#s  Where XilnexDepositOrderID = @XilnexDepositOrderID#s and XilnexDepositOrderItemID = @XilnexDepositOrderItemID#s ")
                                With sqlcmdUpdateDepositStockList
                                    ' XilnexOrderID becomes the sale id and XilnexOrderItemID the
                                    ' sale item id. The deposit lines queries expose these as
                                    ' CurrentXilnexOrderID and CurrentXilnexOrderItemID.
                                    .SetParameter("XilnexOrderID", _response.data.sale.id)
                                    .SetParameter("XilnexOrderItemID", items.id)
                                    .SetParameter("XilnexDepositOrderID", items.salesOrderId)
                                    .SetParameter("XilnexDepositOrderItemID", items.salesOrderItemId)
                                End With
                                sqlcmdUpdateDepositStockList.ExecuteNonQueryCommand()
                            Next
                            ' This second loop inserts only missing rows. The mapping's Documentno
                            ' and ItemNo come from the echoed remark, so the items need the remark
                            ' written by this class.
                            For Each items In _response.data.sale.items
                                '''---Insert AcXilnexSalesSubmitStockList
                                Dim sqlcmdAcXilnexSalesSubmitStockList = New SmartSQLClientCommand("Select 1 from AcXilnexSalesSubmitStockList where XilnexOrderID = @XilnexOrderID#s  and XilnexOrderItemID = @XilnexOrderItemID#s ")
                                sqlcmdAcXilnexSalesSubmitStockList.SetParameter("XilnexOrderID", _response.data.sale.id)
                                sqlcmdAcXilnexSalesSubmitStockList.SetParameter("XilnexOrderItemID", items.id)
                                Dim dtAcXilnexSalesSubmitStockList As DataTable = sqlcmdAcXilnexSalesSubmitStockList.ExecuteDataTable(ErrMsgList)

                                ' An existing pair is kept as it is, so a second run adds no
                                ' duplicate row.
                                If dtAcXilnexSalesSubmitStockList.Rows.Count = 0 Then
                                    Dim sqlcmdInsertStockList As New SmartSQLClientCommand("Insert Into AcXilnexSalesSubmitStockList (XilnexOrderID,XilnexOrderItemID,AcXilnexItemID ,Documentno ,ItemNo ) Values ( @XilnexOrderID#s,@XilnexOrderItemID#s,@AcXilnexItemID#s ,@Documentno#s ,@ItemNo#s )")
                                    With sqlcmdInsertStockList
                                        .SetParameter("XilnexOrderID", _response.data.sale.id)
                                        .SetParameter("XilnexOrderItemID", items.id)
                                        .SetParameter("AcXilnexItemID", items.itemId)
                                        Dim remarks As String() = items.remark.Split(",")
                                        ' Example: remark D200,3 gives Documentno D200 and ItemNo
                                        ' 3. XilnexShipmentSubmit and the return lookups find
                                        ' these rows by DocumentNo.
                                        .SetParameter("Documentno", remarks(0))
                                        .SetParameter("ItemNo", remarks(1))
                                    End With
                                    sqlcmdInsertStockList.ExecuteNonQueryCommand()
                                End If
                            Next

                            ' A read request has no body, so SubmitJSONString is empty in both
                            ' history rows.
                            Dim sqlcmdInsertHist As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                            With sqlcmdInsertHist
                                .SetParameter("DocumentNo", Documentno)
                                .SetParameter("SubmitJSONString", "")
                                .SetParameter("ResponseJSONString", strResponseJSONString)
                                .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                                .SetParameter("ResponseStatus", strResponseStatus)
                                .SetParameter("ErrorMessage", ErrorMessage.ToString)
                                .SetParameter("AttemptDate", DateTime.Now)
                            End With
                            sqlcmdInsertHist.ExecuteNonQueryCommand()

                            ' True is set only on this branch.
                            XilnexUpdateDepositStockList = True

                        Else
                            ' On failure only the deposit row's date changes. The mappings are
                            ' left untouched.
                            Dim sqlcmdUpdateLastSubmit As New SmartSQLClientCommand("Update AcXilnexDepositSalesSubmit Set LastSubmittedDate = @LastSubmitedTime#t where DocumentNo = @DocumentNo#s")
                            With sqlcmdUpdateLastSubmit
                                .SetParameter("LastSubmitedTime", DateTime.Now)
                                .SetParameter("DocumentNo", Documentno)
                            End With
                            sqlcmdUpdateLastSubmit.ExecuteNonQueryCommand()
                            Dim sqlcmdInsertFailedHist As New SmartSQLClientCommand("Insert Into AcXilnexDepositSalesSubmitHist (DocumentNo,SubmitJSONString,ResponseJSONString ,SubmitURL ,ResponseStatus ,ErrorMessage ,AttemptDate) Values ( @DocumentNo#s,@SubmitJSONString#s,@ResponseJSONString#s ,@SubmitURL#s ,@ResponseStatus#s ,@ErrorMessage#s ,@AttemptDate#t)")
                            With sqlcmdInsertFailedHist
                                .SetParameter("DocumentNo", Documentno)
                                .SetParameter("SubmitJSONString", "")
                                .SetParameter("ResponseJSONString", strResponseJSONString)
                                .SetParameter("SubmitURL", XilnexManager.Item(_params.APIEndPoint, ""))
                                .SetParameter("ResponseStatus", strResponseStatus)
                                .SetParameter("ErrorMessage", ErrorMessage.ToString)
                                .SetParameter("AttemptDate", DateTime.Now)
                            End With
                            sqlcmdInsertFailedHist.ExecuteNonQueryCommand()
                        End If
                    ' If the store has no location row, the function returns its default, False.
                    Case Else
                End Select

            Case Else

        End Select
    End Function
End Class
