' Plain property-only classes that describe a sales order cancellation: who cancelled it and
' where, plus the payment collection records tied to it. They hold no logic, so any checking or
' shaping of values happens in the code that fills or reads them. The two collection classes
' declare the same properties with the same types, so a change to one usually needs the same
' change to the other to keep them interchangeable. Each collection object creates its own card
' object when it is built.
Imports Newtonsoft.Json
Imports RemObjects.SDK
Imports SmartAccLibrary

''' <summary>
''' Groups who cancelled the order, the remark given, the outlet and the cancel time, with the time
''' held in its own type rather than as a string.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_CancellationInfo
    Public Property cancelBy As String
    Public Property cancelRemark As String
    Public Property IsoCancelDateTime As Isocanceldatetime
    Public Property cancelOutlet As String
End Class
''' <summary>
''' Describes one payment record even though its name is plural. Its property list matches the next
''' class line for line.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Collections
    Public Property id As String
    Public Property clientId As String
    Public Property invoiceId As String
    Public Property amount As Double
    Public Property method As String
    ''' <summary>
    ''' The initializer gives each new record an empty card object, so reading cardNumber right
    ''' after construction does not hit Nothing unless the property is set to Nothing later.
    ''' </summary>
    Public Property xCard As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Collection_Xcard
    Public Property reference As String
    Public Property outlet As String
    Public Property paymentDate As String
    ''' <summary>
    ''' Both flags default to False, so a record is treated as neither voided nor deleted unless a
    ''' value is set.
    ''' </summary>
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
    ''' <summary>
    ''' These ids default to 0 when no value is assigned, so 0 cannot be told apart from a missing
    ''' id.
    ''' </summary>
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
''' Repeats the previous class exactly, so values can be copied between the two property by
''' property.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Collection
    Public Property id As String
    Public Property clientId As String
    Public Property invoiceId As String
    Public Property amount As Double
    Public Property method As String
    Public Property xCard As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Collection_Xcard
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
''' Card fields are strings, so leading zeros in a number or PIN are kept as entered.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Collection_Xcard
    Public Property cardNumber As String
    Public Property cardPin As String
End Class
