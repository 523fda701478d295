' Defines plain property-bag types for the body of a sales-order update by ID, to be turned into
' and read from JSON with Newtonsoft.Json. The types hold no logic and only nest: each payment
' record embeds a card object, and the cancellation info embeds a cancel-timestamp object. No
' property carries a JsonProperty attribute, so each property's name as written is its JSON key,
' and renaming a property changes the wire format. The two payment-record types declare the same
' members in the same order, so a field added to one must be added to the other to keep their
' shapes matching.
Imports Newtonsoft.Json
''' <summary>
''' Postal address parts, all held as text; any key missing from incoming JSON leaves its property
''' Nothing.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Address
    Public Property street As String
    Public Property city As String
    Public Property state As String
    Public Property zipcode As String
    Public Property country As String
End Class

Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_CancellationInfo
    Public Property cancelBy As String
    Public Property cancelRemark As String
    ''' <summary>
    ''' Its JSON key keeps the leading capital I, unlike the camelCase keys of its siblings.
    ''' </summary>
    Public Property IsoCancelDateTime As Isocanceldatetime
    Public Property cancelOutlet As String
End Class

''' <summary>
''' One payment record against an invoice or sales order: amounts are Double, and date fields are
''' kept as strings and passed through without parsing.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collections
    Public Property id As String
    Public Property clientId As String
    Public Property invoiceId As String
    Public Property amount As Double
    Public Property method As String
    ''' <summary>
    ''' Created with New, so a freshly built record serializes xCard as an object rather than null.
    ''' </summary>
    Public Property xCard As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collection_Xcard
    Public Property reference As String
    Public Property outlet As String
    Public Property paymentDate As String
    Public Property isVoid As Boolean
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
    Public Property deleted As Boolean
End Class

''' <summary>
''' Same member list as the plural-named payment type; keep both in step when editing either.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collection
    Public Property id As String
    Public Property clientId As String
    Public Property invoiceId As String
    Public Property amount As Double
    Public Property method As String
    ''' <summary>
    ''' Also created with New, so a new record serializes xCard as an object rather than null.
    ''' </summary>
    Public Property xCard As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collection_Xcard
    Public Property reference As String
    Public Property outlet As String
    Public Property paymentDate As String
    Public Property isVoid As Boolean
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
    Public Property deleted As Boolean
End Class

''' <summary>
''' Card number and PIN are strings, so leading zeros survive that a numeric type would drop.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collection_Xcard
    Public Property cardNumber As String
    Public Property cardPin As String
End Class
