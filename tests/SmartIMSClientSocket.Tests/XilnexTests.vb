Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class XilnexTests

#Region "Local Xilnex API"
    ''' <summary>
    ''' The background task in Serve fills this in, and the test reads it only after Received has
    ''' waited. It also carries the listener so Received can close it.
    ''' </summary>
    Private Class ReceivedRequest
        Public Listener As HttpListener
        Public Method As String
        Public RawUrl As String
        Public ContentType As String
        Public Headers As Specialized.NameValueCollection
        Public Body As String
    End Class

    Private Shared Function Store(ByVal Port As Integer) As SmartXilnexStore
        ' The API URL points at the local listener, and the four keys have distinct values so each
        ' request header can be traced to the store property it came from.
        Return New SmartXilnexStore With {.XilnexAPIUrl = String.Format("http://127.0.0.1:{0}/logic/v2", Port), .XilnexAPIKeyAppID = "app-1", .XilnexAPIKeyToken = "token-1", .XilnexAPIKeyAuth = "auth-1", .XilnexAPIKeyIdempotencyKey = "idem-1"}
    End Function

    ''' <summary>
    ''' Answers one request on 127.0.0.1 with StatusCode and ReplyJSON; the task gives what was received.
    ''' </summary>
    Private Shared Function Serve(ByVal StatusCode As Integer, ByVal ReplyJSON As String, ByRef Port As Integer) As Task(Of ReceivedRequest)
        ' Port is ByRef so the caller learns which free port the listener took and can build the
        ' store URL from it.
        Port = FreePort()
        Dim vReceived As New ReceivedRequest With {.Listener = New HttpListener()}
        vReceived.Listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", Port))
        ' The listener is started before the task is returned, so a request sent right after Serve
        ' already has something to connect to.
        vReceived.Listener.Start()
        ' The task calls GetContext once, so each Serve answers exactly one request; a second
        ' request to the same port would go unanswered.
        Return Task.Run(Function()
                            Dim vContext As HttpListenerContext = vReceived.Listener.GetContext()
                            vReceived.Method = vContext.Request.HttpMethod
                            vReceived.RawUrl = vContext.Request.RawUrl
                            vReceived.ContentType = vContext.Request.ContentType
                            vReceived.Headers = vContext.Request.Headers
                            ' The body is read to the end before replying; for a GET it comes out
                            ' as an empty string.
                            Using vReader As New StreamReader(vContext.Request.InputStream, Encoding.UTF8)
                                vReceived.Body = vReader.ReadToEnd()
                            End Using
                            Dim vReply As Byte() = Encoding.UTF8.GetBytes(ReplyJSON)
                            vContext.Response.StatusCode = StatusCode
                            ' KeepAlive off and an exact ContentLength64 let the client see the
                            ' end of the reply and close the connection, matching the one-request
                            ' life of the listener.
                            vContext.Response.KeepAlive = False
                            vContext.Response.ContentType = "application/json"
                            vContext.Response.ContentLength64 = vReply.Length
                            vContext.Response.OutputStream.Write(vReply, 0, vReply.Length)
                            ' Close sends the reply and ends this request's response.
                            vContext.Response.Close()
                            Return vReceived
                        End Function)
    End Function

    Private Shared Function Received(ByVal Served As Task(Of ReceivedRequest)) As ReceivedRequest
        ' This waits up to 20 seconds, so a call that never reaches the listener fails with this
        ' message instead of hanging the test run.
        Assert.True(Served.Wait(20000), "the local API got no request")
        ' GetContext has already returned, so closing the listener here only frees the port for
        ' the next Serve.
        Served.Result.Listener.Close()
        Return Served.Result
    End Function
#End Region

#Region "SmartXilnexManager"
    <Fact>
    Public Sub Item_PutsEndPointOnStoreHostAndOutletAsQuery()
        Dim vManager As New SmartXilnexManager(Store(8181))
        ' Item joins XilnexAPIUrl with the endpoint. A non-empty outlet is added as "?outlet=",
        ' with the space escaped as %20.
        Assert.Equal("http://127.0.0.1:8181/logic/v2/sales/salesinvoice/?outlet=Main%20Outlet", vManager.Item(New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Params().APIEndPoint, "Main Outlet"))
        ' With an empty outlet no query is added; the AddPayment endpoint carries the sale id in
        ' its path.
        Assert.Equal("http://127.0.0.1:8181/logic/v2/sales/INV-9/payments", vManager.Item(New SmartXilnexStore_SalesAPI_AddPayment_Params With {.id = "INV-9"}.APIEndPoint, ""))
    End Sub

    <Fact>
    Public Sub CreateSalesInvoice_PostsJsonWithStoreKeysAndReadsReply()
        Dim vReply As String = "{""ok"":true,""status"":""Success"",""error"":null,""data"":{""sale"":{""id"":""INV-9"",""status"":""Completed"",""items"":[{""id"":""L1"",""itemId"":""1001"",""remark"":""D1,1""}]}}}"
        Dim vPort As Integer
        ' The listener is started before the manager is called, because the call is synchronous.
        Dim vServed = Serve(200, vReply, vPort)
        Dim vSubmit As String = "{""sale"":{""cashier"":""ANN""}}"
        Dim vResponse As SmartXilnexStore_SalesAPI_CreateSalesInvoice_Response = Nothing
        Dim vResponseJSON As String = String.Empty
        Dim vError As String = String.Empty

        ' The Do methods return success as a Boolean and hand back the parsed response, the raw
        ' reply JSON and the error text through ByRef arguments.
        Dim vOk As Boolean = New SmartXilnexManager(Store(vPort)).DoSalesAPI_CreateSalesInvoice("Main Outlet", vSubmit, New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Params, vResponse, vResponseJSON, vError)

        Dim vRequest As ReceivedRequest = Received(vServed)
        Assert.True(vOk, vError)
        Assert.Equal("POST", vRequest.Method)
        ' After the outlet, the default params add disableRounding=false and enablePromo=true to
        ' the query.
        Assert.Equal("/logic/v2/sales/salesinvoice/?outlet=Main%20Outlet&disableRounding=false&enablePromo=true", vRequest.RawUrl)
        ' Each store key travels as its own header: appid, token, auth and Idempotency-Key.
        Assert.Equal("app-1", vRequest.Headers("appid"))
        Assert.Equal("token-1", vRequest.Headers("token"))
        Assert.Equal("auth-1", vRequest.Headers("auth"))
        Assert.Equal("idem-1", vRequest.Headers("Idempotency-Key"))
        Assert.Equal("application/json", vRequest.ContentType)
        ' The submitted JSON must reach the server byte for byte, since it is passed as a
        ' ready-made string.
        Assert.Equal(vSubmit, vRequest.Body)
        ' The raw reply is returned verbatim next to the parsed object.
        Assert.Equal(vReply, vResponseJSON)
        Assert.Equal("Success", vResponse.status)
        Assert.Equal("INV-9", vResponse.data.sale.id)
        ' The remark "D1,1" comes back intact through deserialisation, comma included.
        Assert.Equal("D1,1", vResponse.data.sale.items.Single.remark)
    End Sub

    <Fact>
    Public Sub GetSalesByID_GetsWithoutBodyAndReadsSale()
        Dim vPort As Integer
        Dim vServed = Serve(200, "{""ok"":""true"",""status"":""Success"",""data"":{""lastTimestamp"":""77"",""sale"":{""id"":""INV-9"",""status"":""Confirmed"",""items"":[{""id"":""L1"",""itemId"":""1001"",""quantity"":2.0}]}}}", vPort)
        Dim vResponse As SmartXilnexStore_SalesAPI_GetSalesByID_Response = Nothing
        Dim vResponseJSON As String = String.Empty
        Dim vError As String = String.Empty

        Dim vOk As Boolean = New SmartXilnexManager(Store(vPort)).DoSalesAPI_GetSalesByID(New SmartXilnexStore_SalesAPI_GetSalesByID_Params With {.id = "INV-9"}, vResponse, vResponseJSON, vError)

        Dim vRequest As ReceivedRequest = Received(vServed)
        Assert.True(vOk, vError)
        ' A GET must carry no body, unlike the POST calls.
        Assert.Equal("GET", vRequest.Method)
        Assert.Equal("/logic/v2/sales/INV-9", vRequest.RawUrl)
        Assert.Equal("", vRequest.Body)
        ' Unlike the POST in the previous test, this GET sends no Idempotency-Key header.
        Assert.Null(vRequest.Headers("Idempotency-Key"))
        Assert.Equal("Confirmed", vResponse.data.sale.status)
        ' The item quantity is read as a number, 2.0.
        Assert.Equal(2.0, vResponse.data.sale.items.Single.quantity)
    End Sub

    <Fact>
    Public Sub ErrorReply_FailsWithStatusAndErrorText()
        Dim vPort As Integer
        Dim vServed = Serve(400, "{""ok"":false,""status"":""Bad Request"",""error"":""item not found""}", vPort)
        Dim vResponse As SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Response = Nothing
        Dim vResponseJSON As String = String.Empty
        Dim vError As String = String.Empty
        ' A 400 reply makes the call return False.
        Assert.False(New SmartXilnexManager(Store(vPort)).DoSalesOrderAPI_CreateSalesOrder("Main", "{}", New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Params, vResponse, vResponseJSON, vError))
        Received(vServed)
        ' The error text is built as "HTTP <code> <status>: <error>" from the reply, so a reply of
        ' 400, "Bad Request" and "item not found" gives this exact string.
        Assert.Equal("HTTP 400 Bad Request: item not found", vError)
        ' The response object is still filled from the error body, so callers can read its error
        ' field.
        Assert.Equal("item not found", vResponse.error)

        ' A new listener on a new port is needed because each Serve answers only one request.
        vServed = Serve(200, "{""ok"":false,""status"":""Failed"",""error"":""voucher used""}", vPort)
        Dim vRedeem As SmartXilnexStore_VoucherAPI_Redeem_Response = Nothing
        Assert.False(New SmartXilnexManager(Store(vPort)).DoVoucherAPI_Redeem("{""vouchers"":[]}", New SmartXilnexStore_VoucherAPI_Redeem_Params, vRedeem, vResponseJSON, vError))
        Received(vServed)
        ' A 200 status with ok false still fails, so success needs more than a 2xx status; the
        ' same "HTTP" format applies.
        Assert.Equal("HTTP 200 Failed: voucher used", vError)
    End Sub

    <Fact>
    Public Sub ClosedPort_FailsWithConnectionError()
        Dim vResponse As SmartXilnexStore_SalesAPI_AddPayment_Response = Nothing
        Dim vResponseJSON As String = String.Empty
        Dim vError As String = String.Empty
        ' FreePort leaves the port closed, so the request fails at connect time before any HTTP
        ' exchange happens.
        Assert.False(New SmartXilnexManager(Store(FreePort())).DoSalesAPI_SalesAddPayment("{}", New SmartXilnexStore_SalesAPI_AddPayment_Params With {.id = "INV-9"}, vResponse, vResponseJSON, vError))
        Assert.False(String.IsNullOrEmpty(vError))
        ' With no HTTP reply there is no status to report, so the error must not use the "HTTP
        ' <code>" format, and the reply JSON stays empty.
        Assert.False(vError.StartsWith("HTTP "), vError)
        Assert.Equal(String.Empty, vResponseJSON)
    End Sub
#End Region

#Region "Request and response classes"
    <Fact>
    Public Sub CreateSalesInvoice_SaleSerialisesToDeclaredFields()
        ' The constructor already creates sale and its items and collections lists, which is why
        ' they are filled without New.
        Dim vInvoice As New SmartXilnexStore_SalesAPI_CreateSalesInvoice
        vInvoice.sale.status = "Completed"
        vInvoice.sale.customFieldValueThree = "D1"
        vInvoice.sale.client = New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Client With {.id = "36304"}
        vInvoice.sale.items.Add(New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Item With {.itemId = "1001", .quantity = 2, .discountPercentage = 10, .remark = "D1,1"})
        ' Each collection entry nests its own xCard object.
        vInvoice.sale.collections.Add(New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections With {.clientId = "36304", .amount = 20.5, .method = "CASH", .change = 1.5, .isDeposit = True, .salesOrderId = "SO-1", .xCard = New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections_Xcard With {.cardNumber = "4111", .cardPin = "A1"}})

        ' The object is serialised with Json.NET and parsed back, so the checks go by the JSON
        ' field names that are sent.
        Dim vJson As JObject = JObject.Parse(JsonConvert.SerializeObject(vInvoice))

        Assert.Equal("Completed", CStr(vJson("sale")("status")))
        Assert.Equal("D1", CStr(vJson("sale")("customFieldValueThree")))
        Assert.Equal("36304", CStr(vJson("sale")("client")("id")))
        Assert.Equal("1001", CStr(vJson("sale")("items")(0)("itemId")))
        Assert.Equal(2.0, CDbl(vJson("sale")("items")(0)("quantity")))
        Assert.Equal("D1,1", CStr(vJson("sale")("items")(0)("remark")))
        Assert.Equal(20.5, CDbl(vJson("sale")("collections")(0)("amount")))
        Assert.Equal(1.5, CDbl(vJson("sale")("collections")(0)("change")))
        Assert.True(CBool(vJson("sale")("collections")(0)("isDeposit")))
        Assert.Equal("SO-1", CStr(vJson("sale")("collections")(0)("salesOrderId")))
        Assert.Equal("4111", CStr(vJson("sale")("collections")(0)("xCard")("cardNumber")))
        ' listVoucherMaster is serialised as an empty array even though it was never set.
        Assert.Empty(vJson("listVoucherMaster"))
    End Sub

    <Fact>
    Public Sub SalesOrder_RequestAndReplyUseDeclaredFields()
        Dim vOrder As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder
        vOrder.salesOrder.status = "Open"
        ' Sales orders use customField3, whereas invoices use customFieldValueThree.
        vOrder.salesOrder.customField3 = "D2"
        vOrder.salesOrder.salesOrderItems.Add(New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Item With {.itemId = "1001", .prioritizedByItemId = "1001", .enterPrice = 9.9, .remark = "D2,1"})
        vOrder.salesOrder.collections.Add(New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collections With {.amount = 5, .isDeposit = True, .remark = "D2,1"})

        Dim vJson As JObject = JObject.Parse(JsonConvert.SerializeObject(vOrder))
        Assert.Equal("Open", CStr(vJson("salesOrder")("status")))
        Assert.Equal("D2", CStr(vJson("salesOrder")("customField3")))
        Assert.Equal("1001", CStr(vJson("salesOrder")("salesOrderItems")(0)("prioritizedByItemId")))
        Assert.Equal(9.9, CDbl(vJson("salesOrder")("salesOrderItems")(0)("enterPrice")))
        Assert.True(CBool(vJson("salesOrder")("collections")(0)("isDeposit")))

        ' The reply JSON gives ok as the string "true".
        Dim vReply = JsonConvert.DeserializeObject(Of SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Response)("{""ok"":""true"",""status"":""Success"",""data"":{""salesOrder"":{""id"":""SO-7"",""salesOrderItems"":[{""id"":""OI-1"",""itemId"":""1001"",""remark"":""D2,1""}],""collections"":[{""id"":""P-1"",""remark"":""D2,1""}]}}}")
        Assert.Equal("SO-7", vReply.data.salesOrder.id)
        Assert.Equal("OI-1", vReply.data.salesOrder.salesOrderItems.Single.id)
        Assert.Equal("P-1", vReply.data.salesOrder.collections.Single.id)
    End Sub

    <Fact>
    Public Sub AddPayment_RequestAndReplyUseDeclaredFields()
        Dim vPayment As New SmartXilnexStore_SalesAPI_AddPayment
        ' amount is a string and keeps "30.00" as written, while tenderAmount is a number.
        vPayment.collections.Add(New SmartXilnexStore_SalesAPI_AddPayment_Collections With {.clientId = "36304", .amount = "30.00", .method = "VISA", .outlet = "Main", .tenderAmount = 30})
        ' A new collection entry already holds an xCard, so its card number can be set directly.
        vPayment.collections(0).xCard.cardNumber = "4111"

        Dim vJson As JObject = JObject.Parse(JsonConvert.SerializeObject(vPayment))
        Assert.Equal("30.00", CStr(vJson("collections")(0)("amount")))
        Assert.Equal("VISA", CStr(vJson("collections")(0)("method")))
        Assert.Equal(30.0, CDbl(vJson("collections")(0)("tenderAmount")))
        Assert.Equal("4111", CStr(vJson("collections")(0)("xCard")("cardNumber")))

        Dim vReply = JsonConvert.DeserializeObject(Of SmartXilnexStore_SalesAPI_AddPayment_Response)("{""ok"":""true"",""status"":""Success"",""data"":{""collections"":[{""clientId"":""36304"",""amount"":""30.00"",""method"":""VISA"",""xCard"":{""cardNumber"":""4111""}}]}}")
        Assert.Equal("Success", vReply.status)
        Assert.Equal("VISA", vReply.data.collections.Single.method)
        Assert.Equal("4111", vReply.data.collections.Single.xCard.cardNumber)
    End Sub

    <Fact>
    Public Sub Shipment_PostsShipmentWithAutoShipmentQueryAndReadsReply()
        Dim vShipment As New SmartXilnexStore_ShipmentAPI_Shipment
        vShipment.shipment.documentType = "sales"
        vShipment.shipment.documentId = "INV-9"
        vShipment.shipment.shippingOutlet = "Main"
        vShipment.shipment.shipmentItems.Add(New SmartXilnexStore_ShipmentAPI_Shipment_Data_Item With {.documentItemId = "L1", .shippingQuantity = "2"})
        Dim vSubmit As String = JsonConvert.SerializeObject(vShipment)
        Dim vPort As Integer
        Dim vServed = Serve(201, "{""ok"":true,""status"":""Created"",""data"":{""shipment"":{""documentId"":""INV-9"",""shipmentItems"":[{""documentItemId"":""L1"",""shippingQuantity"":""2""}]}}}", vPort)
        Dim vResponse As SmartXilnexStore_ShipmentAPI_Shipment_Response = Nothing
        Dim vResponseJSON As String = String.Empty
        Dim vError As String = String.Empty

        ' autoShipment = 1 becomes the only query parameter, and no outlet is added.
        Dim vOk As Boolean = New SmartXilnexManager(Store(vPort)).DoShipmentAPI_Shipment(vSubmit, New SmartXilnexStore_ShipmentAPI_Shipment_Params With {.autoShipment = 1}, vResponse, vResponseJSON, vError)

        Dim vRequest As ReceivedRequest = Received(vServed)
        ' 201 Created counts as success as well as 200.
        Assert.True(vOk, vError)
        Assert.Equal("/logic/v2/shipment/?autoShipment=1", vRequest.RawUrl)
        ' The body is parsed rather than compared as text, so the checks go by field name.
        Dim vJson As JObject = JObject.Parse(vRequest.Body)
        Assert.Equal("sales", CStr(vJson("shipment")("documentType")))
        Assert.Equal("L1", CStr(vJson("shipment")("shipmentItems")(0)("documentItemId")))
        Assert.Equal("INV-9", vResponse.data.shipment.documentId)
        Assert.Equal("2", vResponse.data.shipment.shipmentItems.Single.shippingQuantity)
    End Sub
#End Region

End Class
