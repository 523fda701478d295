' Holds one line item of a sales record as a flat set of auto-implemented properties with no
' logic, validation or links between them, so whatever code fills an instance decides every value
' and any consistency among them.
Imports RemObjects.SDK


Public Class SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data_Item

#Region "Properties "

    ''' <summary>
    ''' Every String property, and priceSchemes, starts as Nothing, every Double as 0 and every
    ''' Boolean as False until assigned, so readers must handle unset values.
    ''' </summary>
    Public Property id As String
    Public Property itemId As String
    ''' <summary>
    ''' Dates and times such as salesDate, batchExpiryDate and businessDateTime are kept as text and
    ''' never parsed here, so their format is whatever the filling code supplies.
    ''' </summary>
    Public Property salesDate As String
    Public Property itemName As String
    Public Property itemType As String
    Public Property model As String
    Public Property description As String
    ''' <summary>
    ''' Amounts are Double, a binary floating type, so a price like 0.1 is stored approximately and
    ''' sums may show small rounding differences.
    ''' </summary>
    Public Property unitPrice As Double
    Public Property quantity As Double
    Public Property deliveryQuantity As Double
    Public Property profit As Double
    Public Property discountPercentage As Double
    Public Property discountAmount As Double

    Public Property instoreOutlet As String
    Public Property brand As String
    Public Property itemCode As String
    ''' <summary>
    ''' priceSchemes is a single nested object of type GetSalesID_Priceschemes rather than a
    ''' collection.
    ''' </summary>
    Public Property priceSchemes As GetSalesID_Priceschemes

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
    ''' advanceDiscount is text, unlike discountAmount and discountPercentage, so no numeric
    ''' conversion happens on it here.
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
    ''' gstInclusive is only a flag; nothing here adjusts gstAmount or unitPrice according to it.
    ''' </summary>
    Public Property gstInclusive As Boolean
    Public Property enterPrice As Double
    Public Property discountRemark As String
    Public Property totalTaxAmount As Double
    Public Property totalDiscountAmount As Double
    ''' <summary>
    ''' subtotal, totalTaxAmount and totalDiscountAmount are stored values only; changing unitPrice
    ''' or quantity does not update them.
    ''' </summary>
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
    ''' subItems and deliveryInfo each hold one String, so any nested structure in them stays
    ''' unparsed text.
    ''' </summary>
    Public Property subItems As String
    Public Property deliveryInfo As String

#End Region

End Class
