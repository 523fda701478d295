''' <summary>
''' Holds one response record for posting a sales order to an invoice as plain read/write properties
''' with no logic of their own. The nested address and cancellation objects and the item and
''' collection lists are created empty with each new instance, so none of them starts as Nothing.
''' Money figures are Double, dates are String, and the flags default to False.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response_Data
    Public Property id As String
    ''' <summary>
    ''' dateTime and the other date properties are plain strings rather than DateTime; nothing here
    ''' parses or checks their format, so callers must parse them themselves.
    ''' </summary>
    Public Property dateTime As String
    ''' <summary>
    ''' total and the other amounts are binary Double, so a value such as 0.1 is stored inexactly;
    ''' compare sums with a tolerance or after rounding rather than with =.
    ''' </summary>
    Public Property total As Double
    Public Property recipient As String
    Public Property clientId As String
    Public Property clientName As String
    Public Property paidAmount As Double
    Public Property balance As Double
    Public Property term As Integer
    Public Property cashier As String
    ''' <summary>
    ''' Created at construction, so a new instance can have its billing fields set directly;
    ''' assigning Nothing later still replaces it.
    ''' </summary>
    Public Property billingAddress As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Address = New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Address
    Public Property billingRemark As String
    ''' <summary>
    ''' shipmentAdress keeps this spelling, and any code that refers to the property by name must
    ''' match it exactly.
    ''' </summary>
    Public Property shipmentAdress As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Address = New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Address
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
    ''' <summary>
    ''' Also created at construction, so the cancellation fields of a new instance can be read or
    ''' set without a Nothing check.
    ''' </summary>
    Public Property cancellationInfo As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_CancellationInfo = New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_CancellationInfo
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
    ''' <summary>
    ''' Starts as an empty list, so lines can be added without creating it first; a count of zero
    ''' rather than Nothing means there are no items.
    ''' </summary>
    Public Property salesOrderItems As List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item) = New List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item)
    Public Property collections As List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collections) = New List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collections)
    ''' <summary>
    ''' collection and collections are two separate lists of different element types; filling one
    ''' leaves the other untouched.
    ''' </summary>
    Public Property collection As List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection) = New List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection)
    ''' <summary>
    ''' Like the other Boolean flags, it is False unless set.
    ''' </summary>
    Public Property deleted As Boolean
End Class
