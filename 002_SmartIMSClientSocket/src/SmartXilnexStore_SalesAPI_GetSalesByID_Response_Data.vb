' Holds one sales record as plain auto-properties with no behaviour: line items, collections,
' money amounts, statuses, addresses, client, cancellation and custom fields. Nothing here
' validates or computes anything. Totals such as grandTotal, paid and balance are stored
' independently, so whoever fills the object decides whether they agree.
#Region "GetSalesByID"
Public Class SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data
    ''' <summary>
    ''' Created with New, so a freshly constructed object exposes an empty list rather than Nothing,
    ''' and callers can Add at once. The setter is public, though, so the list can still be replaced
    ''' with Nothing.
    ''' </summary>
    Public Property [items] As New List(Of SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Item)
    Public Property [collections] As New List(Of SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Collections)
    Public Property [id] As String
    ''' <summary>
    ''' Date and time values in this class are kept as String, and nothing here parses them. Readers
    ''' must parse them and cannot rely on a format fixed by this type.
    ''' </summary>
    Public Property [dateTime] As String
    ''' <summary>
    ''' Money amounts are Double, which is binary floating point. For example, checking paid +
    ''' balance against grandTotal may need a small tolerance rather than exact equality.
    ''' </summary>
    Public Property [grandTotal] As Double
    Public Property [paid] As Double
    Public Property [balance] As Double
    Public Property [term] As Integer
    Public Property [cashier] As String
    Public Property [shippingStatus] As String
    Public Property [status] As String
    Public Property [paymentStatus] As String
    Public Property [paymentFlowType] As String
    Public Property [outlet] As String
    Public Property [outletId] As String
    Public Property [remark] As String
    Public Property [discountPercentage] As Double
    Public Property [salesDiscountAmount] As Double
    Public Property [taxPercentage] As Double
    Public Property [cost] As Double
    Public Property [profit] As Double
    Public Property [rounding] As Double
    Public Property [netAmount] As Double
    Public Property [settlementDateTime] As String
    ''' <summary>
    ''' Boolean flags default to False, so an unset flag cannot be told apart from an explicit
    ''' False.
    ''' </summary>
    Public Property [isSalesReturn] As Boolean
    Public Property [isInternalSales] As Boolean
    Public Property [internalOutlet] As String
    Public Property [salesType] As String
    Public Property [reference] As String
    Public Property [confirmOutlet] As String
    ''' <summary>
    ''' Integer fields default to 0, so 0 also means "never assigned".
    ''' </summary>
    Public Property [siteId] As Integer
    Public Property [salesOrderId] As String
    Public Property [referenceSalesId] As String
    Public Property [quotationId] As String
    Public Property [businessDateTime] As String
    Public Property [gstTaxAmount] As Double
    Public Property [customFieldValueOne] As String
    Public Property [customFieldValueTwo] As String
    Public Property [customFieldValueThree] As String
    Public Property [customFieldValueFour] As String
    Public Property [customFieldValueFive] As String
    Public Property [estimatedDeliveryDate] As String
    Public Property [exchangeRate] As Double
    Public Property [foreignTotalAmount] As Double
    Public Property [recipientContact] As String
    Public Property [recipientName] As String
    Public Property [currencyCode] As String
    Public Property [shipmentProvider] As String
    Public Property [salesPerson] As String
    Public Property [clientId] As String
    Public Property [clientName] As String
    ''' <summary>
    ''' Both addresses start as empty instances, so their members can be read without a Nothing
    ''' check unless the property is later set to Nothing.
    ''' </summary>
    Public Property [billingAddress] As New SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Address
    Public Property [shippingAddress] As New SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Address
    ''' <summary>
    ''' Unlike the addresses, this has no New, so it is Nothing until assigned and must be checked
    ''' before its members are used.
    ''' </summary>
    Public Property [client] As SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Client
    Public Property [cancelBy] As String
    Public Property [cancelRemark] As String
    Public Property [cancelOutlet] As String
    Public Property [cancelOutletId] As String
    Public Property [cancelDateTime] As String
    Public Property [cancellationInfo] As String
    Public Property [billDiscountAmount] As Double
    ''' <summary>
    ''' These ten numbered fields are separate, unrelated strings with no collection behind them.
    ''' </summary>
    Public Property [integrationCustomField1] As String
    Public Property [integrationCustomField2] As String
    Public Property [integrationCustomField3] As String
    Public Property [integrationCustomField4] As String
    Public Property [integrationCustomField5] As String
    Public Property [integrationCustomField6] As String
    Public Property [integrationCustomField7] As String
    Public Property [integrationCustomField8] As String
    Public Property [integrationCustomField9] As String
    Public Property [integrationCustomField10] As String
    Public Property [externalReferenceId] As String
    Public Property [totalQuantity] As Double
    Public Property [orderNo] As String
    ''' <summary>
    ''' Kept as String even though it reads like a count, so numeric use needs a parse.
    ''' </summary>
    Public Property [paxNumber] As String
    Public Property [pickupTime] As String
    Public Property [orderStatus] As String
    Public Property [orderSource] As String
    Public Property [deliveryType] As String
    Public Property [declarationSessionId] As Integer
    Public Property [eodLogId] As Integer
    Public Property [adjustmentId] As String
    Public Property [serviceChargeAmount] As Double
    Public Property [trackingLink] As String
    Public Property [trackingNumber] As String
    Public Property [pointAdjustment] As Double
    Public Property [customerEmail] As String
End Class
#End Region
