' Holds one sales-order-to-invoice record as a tree of plain auto-implemented properties with no
' logic of its own: a root object with scalar fields, nested address and cancellation objects, and
' lists of items and collections. Nested objects and lists are created with each instance, so code
' can fill or read them without first checking for Nothing. The billing and shipment fields share
' the address class defined at the end.
Imports RemObjects.SDK
Imports RemObjects.SDK.Server

Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data

    Public Property id As String
    ''' <summary>
    ''' Date and time values are kept as strings, so no parsing or time-zone conversion happens
    ''' here, and assigned text is stored unchanged.
    ''' </summary>
    Public Property dateTime As String
    Public Property total As Double
    Public Property recipient As String
    Public Property clientId As String
    Public Property clientName As String
    Public Property paidAmount As Double
    Public Property balance As Double
    Public Property term As Integer
    Public Property cashier As String
    ''' <summary>
    ''' The New initializer runs once for each root instance, so billing and shipment get separate
    ''' Address objects and setting a street on one never changes the other.
    ''' </summary>
    Public Property billingAddress As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Address
    Public Property billingRemark As String
    ''' <summary>
    ''' Keep this spelling as it stands, because anything that matches properties by name sees this
    ''' exact name.
    ''' </summary>
    Public Property shipmentAdress As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Address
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
    ''' Cancellation info is created with the record even when nothing was cancelled, so its
    ''' presence alone does not mean a cancellation.
    ''' </summary>
    Public Property cancellationInfo As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_CancellationInfo
    Public Property netAmount As Double
    Public Property returnSales As Boolean
    Public Property internalSales As Boolean
    Public Property internalSalesLocationId As String
    Public Property receiveId As String
    Public Property frReceiveId As String
    Public Property internalSalesReceiveVendorId As String
    Public Property internalSalesReceiveVendorName As String
    ''' <summary>
    ''' The square brackets escape the Type keyword so that the property can be named type.
    ''' </summary>
    Public Property [type] As String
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
    ''' Each list starts empty rather than Nothing, so a new order has zero items and lines can be
    ''' added or counted at once.
    ''' </summary>
    Public Property salesItems As New List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item)
    Public Property collections As New List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collections)
    ''' <summary>
    ''' collection and collections are separate lists with different element types, and filling one
    ''' leaves the other untouched.
    ''' </summary>
    Public Property collection As New List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection)
    Public Property deleted As Boolean

End Class

''' <summary>
''' Every address part is free text, including zipcode, so leading zeros and letters are kept
''' exactly as given.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Address

    Public Property street As String
    Public Property city As String
    Public Property state As String
    Public Property zipcode As String
    Public Property country As String

End Class
