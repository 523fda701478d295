''' <summary>
''' Plain data holders with no logic of their own: an address record, a client record that nests two
''' addresses, and a payment collection record, all shaped around a sales lookup response. Every
''' value is a public auto-property, so callers read and set fields directly and no call order is
''' needed. Dates and times are kept as strings and are never parsed here.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Address
    Public Property street As String
    Public Property city As String
    Public Property state As String
    Public Property zipcode As String
    Public Property country As String
End Class

Public Class SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Client
    Public Property id As String
    Public Property name As String
    Public Property email As String
    Public Property contactNo As String
    Public Property alternateContactNo As String
    Public Property clientCode As String
    Public Property recipientContact As String
    Public Property recipientName As String

    ''' <summary>
    ''' Each client object creates its own billing and shipping address objects through New, so both
    ''' are non-null on a fresh object and are not shared between clients, unless a caller assigns
    ''' Nothing.
    ''' </summary>
    Public Property billingAddress As New SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Address
    Public Property shippingAddress As New SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Address
    Public Property billingRemark As String
    Public Property shippingRemark As String
    Public Property shippingDateTime As String
    Public Property IsoShippingDateTime As String
    Public Property type As String
    Public Property paymentTerms As Integer
    Public Property individualDiscount As Double

End Class
Public Class SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Collections
    Public Property id As String
    Public Property clientId As String
    Public Property invoiceId As String
    Public Property amount As Double
    Public Property method As String
    ''' <summary>
    ''' Unlike the other records, this payment card detail has no initializer, so it stays Nothing
    ''' until assigned.
    ''' </summary>
    Public Property xCard As SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections_Xcard
    Public Property reference As String
    Public Property outlet As String
    Public Property paymentDate As String
    Public Property isVoid As Boolean
    ''' <summary>
    ''' These whole-number fields default to 0 when unset, which callers cannot tell apart from a
    ''' real zero.
    ''' </summary>
    Public Property creditCardRate As Integer
    Public Property siteId As Integer
    Public Property cardAppCode As String
    Public Property cardType As String
    Public Property status As String
    Public Property receivedBy As String
    Public Property cardExpiry As String
    Public Property traceNumber As String
    Public Property remark As String
    Public Property tenderAmount As Double
    ''' <summary>
    ''' Stored as given; nothing here checks that change equals tenderAmount minus amount.
    ''' </summary>
    Public Property change As Double
    Public Property declarationSessionId As Integer
    Public Property eodLogId As Integer
    Public Property isDeposit As Boolean
    Public Property salesOrderId As String
    Public Property cardType2 As String
    Public Property cardType3 As String
    Public Property businessDate As String
    Public Property internalReferenceId As String
    Public Property availableBalance As Double
    Public Property usedDate As String
    Public Property prepaidCardNumber As String
    Public Property prepaidReferenceNumber As String
    Public Property exchangeRate As Double
    Public Property currencyCode As String
    Public Property cardLookup As String
    Public Property receivedByCashierName As String
    Public Property externalRefID As String
    ''' <summary>
    ''' Both isVoid and deleted default to False and are kept apart, with no rule linking them.
    ''' </summary>
    Public Property deleted As Boolean

End Class
