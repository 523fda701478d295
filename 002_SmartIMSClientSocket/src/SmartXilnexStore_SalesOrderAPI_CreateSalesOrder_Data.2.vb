''' <summary>
''' Holds sales order payment and cancellation data as plain property containers with no methods, so
''' all values are set and read by calling code. The cancellation record nests an Isocanceldatetime
''' for its timestamp, and each payment record class nests a card number and PIN object. Every date
''' and time is kept as a string, so nothing here parses or checks a format.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_CancellationInfo
    Public Property cancelBy As String
    Public Property cancelRemark As String
    ''' <summary>
    ''' Starts as Nothing, unlike xCard below, so callers must check it before reading its members.
    ''' </summary>
    Public Property IsoCancelDateTime As Isocanceldatetime
    Public Property cancelOutlet As String
End Class

''' <summary>
''' Holds one moment in several string fields; nothing here keeps them in step, so changing one
''' means updating the others.
''' </summary>
Public Class Isocanceldatetime
    Public Property IsoPerformDate As String
    Public Property PerformDate As String
    Public Property PerformTime As String
    Public Property DateTimePerformDate As String
    Public Property PerformDateTime As String
End Class

''' <summary>
''' Describes one payment against an invoice or sales order. Unset numeric and Boolean members read
''' as 0 or False, so an unset amount cannot be told apart from a zero amount.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collection
    Public Property id As String
    Public Property clientId As String
    Public Property invoiceId As String
    Public Property amount As Double
    Public Property method As String
    ''' <summary>
    ''' Created with each instance, so xCard is not Nothing on a new object and its card fields can
    ''' be set directly, though assigning Nothing later still replaces it.
    ''' </summary>
    Public Property xCard As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collection_Xcard
    Public Property reference As String
    Public Property outlet As String
    Public Property paymentDate As String
    Public Property isVoid As Boolean
    ''' <summary>
    ''' Integer, so a rate is held only as a whole number.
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
    ''' Double, like amount and tenderAmount, so sums carry binary rounding; for example, 0.1 plus
    ''' 0.2 is not exactly 0.3.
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
    Public Property deleted As Boolean

End Class

''' <summary>
''' Has the same members, types and defaults as the single Collection class, so one can be filled
''' from the other member by member.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collections
    Public Property id As String
    Public Property clientId As String
    Public Property invoiceId As String
    Public Property amount As Double
    Public Property method As String
    Public Property xCard As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collection_Xcard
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
