' Plain property bag for one sales-order line, covering identifiers, pricing, quantities, tax,
' commissions, promotion, matrix and custom fields. It has no behaviour, validation or computed
' values: every property is auto-implemented, and the caller must keep related fields consistent.
' Lines can nest, because subItems holds further instances of this same class.
Imports System
Imports SmartAccLibrary
Imports RemObjects.DataAbstract

Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Item
    Public Property id As String
    Public Property itemId As String
    Public Property itemName As String
    Public Property itemType As String
    Public Property itemModel As String
    Public Property description As String
    ''' <summary>
    ''' Prices, amounts, quantities and percentages are Double, so they carry binary floating-point
    ''' rounding; nothing here rounds them or checks them against each other.
    ''' </summary>
    Public Property unitPrice As Double
    Public Property vendorCode As String
    Public Property salesOrderId As String
    Public Property returnId As String
    Public Property numberOfReturn As Double
    Public Property quantity As Double
    Public Property shippedQuantity As Double
    Public Property profit As Double
    Public Property cost As Double
    Public Property discountPercentage As Double
    Public Property instoreLocation As String
    Public Property brand As String
    Public Property clientId As String
    Public Property clientName As String
    ''' <summary>
    ''' The brackets escape the Date keyword so the name can be used as a property. The value stays
    ''' a String and is never parsed here.
    ''' </summary>
    Public Property [date] As String
    Public Property outlet As String
    Public Property itemCode As String
    Public Property isUniqueItem As Boolean
    Public Property uniqueId As String
    Public Property isPackage As Boolean
    Public Property isService As Boolean
    Public Property isPrepack As Boolean
    ''' <summary>
    ''' Commissions come in four amount/rate pairs; this class never derives an amount from its
    ''' rate, so the two must be set together.
    ''' </summary>
    Public Property commissionOne As Double
    Public Property commissionRateOne As Double
    Public Property commissionTwo As Double
    Public Property commissionRateTwo As Double
    Public Property commissionThree As Double
    Public Property commissionRateThree As Double
    Public Property commissionFour As Double
    Public Property commissionRateFour As Double
    Public Property itemCategory As String
    Public Property remark As String
    Public Property packageCode As String
    Public Property isPrint As Boolean
    Public Property parentId As String
    Public Property pcId As String
    Public Property itemIndex As String
    Public Property isMatrix As Boolean
    Public Property matrixId As String
    Public Property matrixBarcode As String
    Public Property matrixX As String
    Public Property matrixY As String
    Public Property isFOC As Boolean
    Public Property salesOrderPerson As String
    Public Property alternateLookUp As String
    Public Property uom As String
    Public Property size As String
    ''' <summary>
    ''' Unlike the other is-flags, which are Boolean, this one is Integer; keep that type when
    ''' mapping or comparing it.
    ''' </summary>
    Public Property isWeighted As Integer
    Public Property scanCode As String
    Public Property epayTransactionId As String
    Public Property salesNo As String
    Public Property status As String
    Public Property quotationsNo As String
    Public Property postedQuantity As Double
    Public Property postingQuantity As Double
    Public Property multiLevelDiscount As String
    Public Property declarationSessionId As String
    Public Property eodLogId As String
    Public Property promoIgnore As Boolean
    Public Property promoGuid As String
    Public Property customField1 As String
    Public Property customField2 As String
    Public Property customField3 As String
    Public Property customField4 As String
    Public Property customField5 As String
    Public Property promoGroup As String
    Public Property gstTaxCode As String
    Public Property gstPercentage As Double
    Public Property gstAmount As Double
    Public Property gstInclusive As Boolean
    Public Property enterPrice As Double
    Public Property isAdhoc As Boolean
    ''' <summary>
    ''' Date ranges are kept as unparsed strings, so ordering or format is never checked here.
    ''' </summary>
    Public Property recursiveDateFrom As String
    Public Property recursiveDateTo As String
    Public Property subTotal As Double
    Public Property totalTaxAmount As Double
    Public Property totalDiscountAmount As Double
    Public Property deleted As Boolean
    Public Property prioritizedByItemId As String
    Public Property prioritizedByItemCode As String
    Public Property prioritizedByBarcode As String
    Public Property prioritizedByAlternatelookup As String
    Public Property quotationsItemId As String
    ''' <summary>
    ''' The New initializer creates an empty list with each instance, so callers can Add without a
    ''' null check. Each child owns its own subItems, which allows nesting to any depth.
    ''' </summary>
    Public Property subItems As New List(Of SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data_Item)
End Class
