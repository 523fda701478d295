''' <summary>
''' Holds one sales-invoice line item as a flat set of auto-implemented properties, with no methods,
''' constructor or validation, so each value is whatever the caller assigns. Double fields start at
''' 0, Boolean fields at False, and String and object fields at Nothing. Related values are not
''' linked: nothing here works out subtotal, totals, tax or profit from price, quantity or discount,
''' so callers must keep them consistent.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Item
    Public Property id As String
    Public Property itemId As String
    ''' <summary>
    ''' Dates and times are stored as text with no parsing or format check, and so are
    ''' businessDateTime and batchExpiryDate.
    ''' </summary>
    Public Property salesDate As String
    Public Property itemName As String
    Public Property itemType As String
    Public Property model As String
    Public Property description As String
    ''' <summary>
    ''' Money and quantities are Double, so decimal values are not always exact in binary; quantity
    ''' 3 times unitPrice 0.1 gives 0.30000000000000004, not 0.3.
    ''' </summary>
    Public Property unitPrice As Double
    Public Property quantity As Double
    Public Property deliveryQuantity As Double
    Public Property profit As Double
    Public Property discountPercentage As Double
    ''' <summary>
    ''' discountPercentage and discountAmount are separate fields, and setting one does not update
    ''' the other.
    ''' </summary>
    Public Property discountAmount As Double
    Public Property instoreOutlet As String
    Public Property brand As String
    Public Property itemCode As String
    ''' <summary>
    ''' No instance is created here, so priceSchemes stays Nothing until it is assigned and must be
    ''' checked before its members are read.
    ''' </summary>
    Public Property priceSchemes As Priceschemes
    Public Property commissionOne As Double
    Public Property commissionTwo As Double
    Public Property commissionRateOne As Double
    Public Property commissionRateTwo As Double
    Public Property commissionThree As Double
    Public Property commissionFour As Double
    Public Property commissionRateThree As Double
    Public Property commissionRateFour As Double
    Public Property category As String
    Public Property remark As String
    Public Property packageCode As String
    Public Property pcid As String
    Public Property matrixId As String
    Public Property matrixBarcode As String
    Public Property matrixX As String
    Public Property matrixY As String
    Public Property alternateLookup As String
    Public Property salesPerson As String
    Public Property scanCode As String
    Public Property salesOrderId As String
    Public Property salesOrderItemId As String
    ''' <summary>
    ''' advanceDiscount is text, while the other discount fields are numbers.
    ''' </summary>
    Public Property advanceDiscount As String
    Public Property uniqueId As String
    Public Property alternateUniqueId As String
    Public Property salesType As String
    Public Property promoGroup As String
    Public Property businessDateTime As String
    Public Property voucherNumber As String
    Public Property customValueOne As String
    Public Property customValueTwo As String
    Public Property customValueThree As String
    Public Property customValueFour As String
    Public Property customValueFive As String
    Public Property customValueSix As String
    Public Property customValueSeven As String
    Public Property customValueEight As String
    Public Property customValueNine As String
    Public Property customValueTen As String
    Public Property customValueEleven As String
    Public Property customValueTwelve As String
    Public Property customValueThirteen As String
    Public Property customValueFourteen As String
    Public Property customValueFifteen As String
    Public Property taxCode As String
    Public Property gstPercentage As Double
    Public Property gstAmount As Double
    ''' <summary>
    ''' gstInclusive only records a flag, and nothing here changes unitPrice or gstAmount because of
    ''' it.
    ''' </summary>
    Public Property gstInclusive As Boolean
    Public Property enterPrice As Double
    Public Property discountRemark As String
    Public Property totalTaxAmount As Double
    Public Property totalDiscountAmount As Double
    Public Property subtotal As Double
    Public Property cost As Double
    Public Property isServiceCharge As Boolean
    Public Property isPrint As Boolean
    Public Property itemIndex As String
    Public Property foc As Boolean
    Public Property serviceChargePercentage As Double
    Public Property orderSource As String
    Public Property stockType As String
    Public Property batchNo As String
    Public Property batchControl As Boolean
    Public Property batchExpiryDate As String
    Public Property batchOutletId As String
    Public Property deliveryType As String
    Public Property restrictedQuantity As Double
    Public Property salesItemReferenceId As String
    Public Property restrictedDeliveryQuantity As Double
    Public Property mallIntegrationCategory1 As String
    Public Property mallIntegrationCategory2 As String
    Public Property mallIntegrationCategory3 As String
    Public Property mallIntegrationCategory4 As String
    Public Property mallIntegrationCategory5 As String
    Public Property promoGuid As String
    ''' <summary>
    ''' subItems and deliveryInfo are single strings, not nested objects or collections.
    ''' </summary>
    Public Property subItems As String
    Public Property deliveryInfo As String
End Class
