''' <summary>
''' Holds one sales order record as plain settable properties with no logic of its own: strings,
''' doubles, integers and booleans for the header values, plus nested objects for the billing
''' address, shipment address and cancellation info, and lists for items, collections and
''' collection. Each nested object and each list is created when an instance is constructed, so a
''' fresh instance never has Nothing in those properties, and callers can add items or set address
''' fields directly. Unset strings stay Nothing, numbers stay 0 and booleans stay False, so these
''' defaults cannot be told apart from values explicitly set to them.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data
    Public Property id As String
    Public Property dateTime As String
    Public Property total As Double
    Public Property recipient As String
    Public Property clientId As String
    Public Property clientName As String
    Public Property paidAmount As Double
    Public Property balance As Double
    Public Property term As Integer
    Public Property cashier As String
    Public Property billingAddress As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Address
    Public Property billingRemark As String
    Public Property shipmentAdress As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Address
    Public Property shipmentRemark As String
    Public Property shipmentDateTime As String
    Public Property salesOrderPerson As String
    Public Property shipStatus As String
    Public Property status As String
    Public Property paymentStatus As String
    Public Property outlet As String
    Public Property remark As String
    Public Property discountPercentage As Double
    Public Property taxPercentage As Double
    Public Property cost As Double
    Public Property profit As Double
    Public Property isCashSales As Boolean
    Public Property isWebSales As Boolean
    Public Property rounding As Double
    Public Property recipientContact As String
    Public Property cancellationInfo As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_CancellationInfo
    Public Property netAmount As Double
    Public Property returnSales As Boolean
    Public Property internalSales As Boolean
    Public Property internalSalesLocationId As String
    Public Property receiveId As String
    Public Property frReceiveId As String
    Public Property internalSalesReceiveVendorId As String
    Public Property internalSalesReceiveVendorName As String
    Public Property type As String
    Public Property tenderedAmount As Double
    Public Property receiptPrintCount As Integer
    Public Property serverAudit As Integer
    Public Property purchaseOrderNo As String
    Public Property confirmOutlet As String
    Public Property siteId As String
    Public Property quotationId As String
    Public Property customField1 As String
    Public Property customField2 As String
    Public Property customField3 As String
    Public Property customField4 As String
    Public Property customField5 As String
    Public Property declarationSessionId As String
    Public Property eodLogId As String
    Public Property storeEODId As String
    Public Property mgstTaxAmount As Double
    Public Property exchangeRate As Double
    Public Property isRecursive As Boolean
    Public Property recursiveFrequency As String
    Public Property recursiveDateFrom As String
    Public Property recursiveDateTo As String
    Public Property recursiveCounter As Integer
    Public Property billingDate As String
    Public Property foreignTotalAmount As Double
    Public Property currencyCode As String
    Public Property shipmentProvider As String
    Public Property localAmountExcrate As Double
    Public Property foreignAmountExcrate As Double
    Public Property integrationCustomField1 As String
    Public Property integrationCustomField2 As String
    Public Property integrationCustomField3 As String
    Public Property integrationCustomField4 As String
    Public Property integrationCustomField5 As String
    Public Property integrationCustomField6 As String
    Public Property integrationCustomField7 As String
    Public Property integrationCustomField8 As String
    Public Property integrationCustomField9 As String
    Public Property integrationCustomField10 As String
    Public Property externalRefId As String
    Public Property salesOrderItems As New List(Of SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Item)
    Public Property collections As New List(Of SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collections)
    Public Property collection As New List(Of SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Collection)
    Public Property deleted As Boolean
    Public Property key As String
    Public Property integrationModule As String
    Public Property forceCompleteReason As String
End Class
