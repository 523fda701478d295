Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' HTTP client of one Xilnex store. Each call sends the JSON text built by
''' SmartXilnexProcessManager to the store's API address with the store's keys as headers, keeps
''' the raw reply text and reads it into the matching SmartXilnexStore_* response class. A call
''' succeeds only when the server answers with a 2xx status and "ok" is true; otherwise
''' ErrorMessage tells why.
''' </summary>
Public Class SmartXilnexManager

#Region "Properties"
    ''' <summary>
    ''' Set only in the constructor; supplies the base address for Item and the key headers for
    ''' DoRequest.
    ''' </summary>
    Private FXilnexStore As SmartXilnexStore
    Public ReadOnly Property XilnexStore As SmartXilnexStore
        Get
            Return FXilnexStore
        End Get
    End Property

    ''' <summary>
    ''' Full address of an end point: scheme, host and port of the store's XilnexAPIUrl, the end
    ''' point path, and the outlet as query when one is given.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal APIEndPoint As String, ByVal Outlet As String) As String
        Get
            ' The end point is resolved against the base address: one that starts with "/"
            ' replaces the whole base path, and one that does not replaces the base path's last
            ' segment unless that path ends with "/", so base path "/api/v2/" with "sales" gives
            ' "/api/v2/sales" but "/sales" gives "/sales".
            Dim vURL As String = New Uri(New Uri(FXilnexStore.XilnexAPIUrl), APIEndPoint).ToString
            ' A null or empty outlet adds no query, which is how calls that pass "" go without
            ' one.
            If Not String.IsNullOrEmpty(Outlet) Then
                vURL = AddQuery(vURL, "outlet", Outlet)
            End If
            Return vURL
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal XilnexStore As SmartXilnexStore)
        FXilnexStore = XilnexStore
    End Sub
#End Region

#Region "Sales API"
    Public Function DoSalesAPI_CreateSalesInvoice(ByVal LocationName As String, ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_SalesAPI_CreateSalesInvoice_Params, ByRef Response As SmartXilnexStore_SalesAPI_CreateSalesInvoice_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        ' The outlet query comes first, then the two flags, lowered from "True"/"False", e.g.
        ' "...?outlet=A&disableRounding=false&enablePromo=true".
        Dim vURL As String = AddQuery(Item(Params.APIEndPoint, LocationName), "disableRounding", Params.disableRounding.ToString.ToLower)
        vURL = AddQuery(vURL, "enablePromo", Params.enablePromo.ToString.ToLower)
        Return DoRequest("POST", vURL, SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function

    Public Function DoSalesAPI_SalesAddPayment(ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_SalesAPI_AddPayment_Params, ByRef Response As SmartXilnexStore_SalesAPI_AddPayment_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        Return DoRequest("POST", Item(Params.APIEndPoint, ""), SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function

    Public Function DoSalesAPI_SalesReturn(ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_SalesAPI_SalesReturn_Params, ByRef Response As SmartXilnexStore_SalesAPI_SalesReturn_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        ' Here the flag is sent as Boolean.ToString gives it, "True" or "False", without lowering.
        Dim vURL As String = AddQuery(Item(Params.APIEndPoint, ""), "disableRounding", Params.disableRounding.ToString)
        Return DoRequest("POST", vURL, SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function

    Public Function DoSalesAPI_GetSalesByID(ByVal Params As SmartXilnexStore_SalesAPI_GetSalesByID_Params, ByRef Response As SmartXilnexStore_SalesAPI_GetSalesByID_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        ' A GET carries no body and no Idempotency-Key header; DoRequest skips both for GET.
        Return DoRequest("GET", Item(Params.APIEndPoint, ""), String.Empty, Response, ResponseJSONString, ErrorMessage)
    End Function
#End Region

#Region "Sales Order API"
    Public Function DoSalesOrderAPI_CreateSalesOrder(ByVal LocationName As String, ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Params, ByRef Response As SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        Return DoRequest("POST", Item(Params.APIEndPoint, LocationName), SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function

    Public Function DoSalesOrderAPI_UpdateSalesOrder(ByVal LocationName As String, ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Params, ByRef Response As SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        ' PUT is not GET, so DoRequest sends the body and the Idempotency-Key like a POST.
        Return DoRequest("PUT", Item(Params.APIEndPoint, LocationName), SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function

    Public Function DoSalesOrderAPI_PostSalesOrdertoInvoice(ByVal LocationName As String, ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Params, ByRef Response As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        Return DoRequest("POST", Item(Params.APIEndPoint, LocationName), SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function

    Public Function DoSalesOrderAPI_CancelSalesOrder(ByVal LocationName As String, ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Params, ByRef Response As SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        Return DoRequest("POST", Item(Params.APIEndPoint, LocationName), SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function
#End Region

#Region "Voucher and Shipment API"
    Public Function DoVoucherAPI_Redeem(ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_VoucherAPI_Redeem_Params, ByRef Response As SmartXilnexStore_VoucherAPI_Redeem_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        Return DoRequest("POST", Item(Params.APIEndPoint, ""), SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function

    Public Function DoShipmentAPI_Shipment(ByVal SubmitJSONString As String, ByVal Params As SmartXilnexStore_ShipmentAPI_Shipment_Params, ByRef Response As SmartXilnexStore_ShipmentAPI_Shipment_Response, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        Dim vURL As String = Item(Params.APIEndPoint, "")
        ' A negative autoShipment leaves the parameter out; zero and above are sent as the
        ' number's text.
        If Params.autoShipment >= 0 Then
            vURL = AddQuery(vURL, "autoShipment", Params.autoShipment.ToString)
        End If
        Return DoRequest("POST", vURL, SubmitJSONString, Response, ResponseJSONString, ErrorMessage)
    End Function
#End Region

#Region "Private Methods"
    Private Shared Function AddQuery(ByVal URL As String, ByVal Name As String, ByVal Value As String) As String
        ' Only the value is escaped and the name is used as given; "?" starts the query and "&"
        ' joins later pairs, e.g. AddQuery("x?outlet=A", "enablePromo", "true") gives
        ' "x?outlet=A&enablePromo=true".
        Return URL & If(URL.Contains("?"), "&", "?") & Name & "=" & Uri.EscapeDataString(Value)
    End Function

    ''' <summary>
    ''' Common path of every call: build and send the request, read the reply text into
    ''' ResponseJSONString, fill Response, then judge success; any exception inside turns into False
    ''' with its message instead of reaching the caller.
    ''' </summary>
    Private Function DoRequest(Of T)(ByVal Method As String, ByVal URL As String, ByVal SubmitJSONString As String, ByRef Response As T, ByRef ResponseJSONString As String, ByRef ErrorMessage As String) As Boolean
        Try
            Dim vRequest As HttpWebRequest = CType(WebRequest.Create(URL), HttpWebRequest)
            vRequest.Method = Method
            vRequest.Accept = "application/json"
            ' The three key headers go with every method, GET included.
            vRequest.Headers.Add("appid", FXilnexStore.XilnexAPIKeyAppID)
            vRequest.Headers.Add("token", FXilnexStore.XilnexAPIKeyToken)
            vRequest.Headers.Add("auth", FXilnexStore.XilnexAPIKeyAuth)
            If Method <> "GET" Then
                ' The same store value is sent with every non-GET call made through this store,
                ' for as long as the store holds it.
                If Not String.IsNullOrEmpty(FXilnexStore.XilnexAPIKeyIdempotencyKey) Then
                    vRequest.Headers.Add("Idempotency-Key", FXilnexStore.XilnexAPIKeyIdempotencyKey)
                End If
                ' ContentLength must be the UTF-8 byte count, not the character count, because
                ' non-ASCII characters take more than one byte; a null body makes GetBytes throw,
                ' which the outer Catch turns into False.
                Dim vBody As Byte() = Encoding.UTF8.GetBytes(SubmitJSONString)
                vRequest.ContentType = "application/json"
                vRequest.ContentLength = vBody.Length
                Using vStream As Stream = vRequest.GetRequestStream()
                    vStream.Write(vBody, 0, vBody.Length)
                End Using
            End If

            Dim vResponse As HttpWebResponse
            Try
                ' GetResponse throws a WebException for 4xx and 5xx statuses; taking the response
                ' it carries lets the error body be read and reported, while failures with no
                ' response, such as a timeout, go to the outer Catch.
                vResponse = CType(vRequest.GetResponse(), HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing
                vResponse = CType(ex.Response, HttpWebResponse)
            End Try

            Dim vStatusCode As Integer
            Using vResponse
                ' The status is read before the Using block disposes the response.
                vStatusCode = CInt(vResponse.StatusCode)
                Using vReader As New StreamReader(vResponse.GetResponseStream(), Encoding.UTF8)
                    ResponseJSONString = vReader.ReadToEnd()
                End Using
            End Using

            ' Response is filled from error replies too, so a failed call can still hand back
            ' partly filled data; a reply that is not JSON throws here and goes to the outer
            ' Catch, with ResponseJSONString still holding the raw text.
            Response = JsonConvert.DeserializeObject(Of T)(ResponseJSONString)
            ' A reply whose top level is not an object, such as an array, throws here.
            Dim vReply As JObject = JObject.Parse(ResponseJSONString)
            ' A missing "ok" gives an empty string and so a failure; a JSON true converts to
            ' "True", which the case-blind test below accepts as well as the string "true".
            Dim vOk As String = Convert.ToString(vReply("ok"))
            ' Both must hold: status 200 with ok false fails, and status 500 with ok true fails
            ' too.
            If vStatusCode >= 200 AndAlso vStatusCode < 300 AndAlso String.Equals(vOk, "true", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
            ' The status text and error come from the reply body, not from the HTTP reason phrase:
            ' status 400 with {"ok":false,"status":"x","error":"y"} gives "HTTP 400 x: y", and
            ' missing fields leave blanks, as in "HTTP 200 : ".
            ErrorMessage = String.Format("HTTP {0} {1}: {2}", vStatusCode, Convert.ToString(vReply("status")), Convert.ToString(vReply("error")))
            Return False
        Catch ex As Exception
            ' When the failure comes before the reply is read, ResponseJSONString and Response
            ' keep whatever the caller passed in.
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function
#End Region

End Class
