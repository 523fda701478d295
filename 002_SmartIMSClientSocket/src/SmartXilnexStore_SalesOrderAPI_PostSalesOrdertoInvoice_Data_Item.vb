''' <summary>
''' Holds the data of one item as a flat, mutable record. Each private field is read and written
''' unchanged through a public property of the same name without the underscore, with no validation,
''' defaulting or calculation. Only the constructor does more than copy a value: it creates the
''' Prices object and an empty child list, so both start non-null. Child items are of this same
''' class, so an item can hold a tree of nested items, each with its own prices and children.
''' Callers may fill properties in any order, and nothing here ties one amount or flag to another.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item

    ''' <summary>
    ''' String fields such as this one start as Nothing because the constructor never sets them, so
    ''' a reader must handle Nothing as well as an empty string for any value that was never
    ''' assigned.
    ''' </summary>
    Private _id As String
    Private _itemId As String
    Private _itemName As String
    Private _itemType As String
    Private _itemModel As String
    Private _description As String
    ''' <summary>
    ''' Money and quantity fields are Double, which is binary floating point, so sums are not always
    ''' exact: 0.1 + 0.2 gives 0.30000000000000004, not 0.3. Round or compare within a tolerance
    ''' when matching totals.
    ''' </summary>
    Private _unitPrice As Double
    Private _vendorCode As String
    Private _salesOrderId As String
    Private _returnId As String
    ''' <summary>
    ''' The return count is a Double, so a fractional value such as 1.5 is kept as given. Nothing
    ''' compares it with _quantity, so it can exceed the ordered amount.
    ''' </summary>
    Private _numberOfReturn As Double
    ''' <summary>
    ''' _quantity and _shippedQuantity are independent. A shipped value of 7 against a quantity of 5
    ''' is stored unchanged, so any limit must be enforced by the code that fills them.
    ''' </summary>
    Private _quantity As Double
    Private _shippedQuantity As Double
    Private _profit As Double
    Private _cost As Double
    Private _discountPercentage As Double
    Private _instoreLocation As String
    Private _brand As String
    Private _clientId As String
    Private _clientName As String
    ''' <summary>
    ''' The date is held as text rather than as a Date, so nothing is parsed or checked here. The
    ''' exact string that was set is what the getter returns, whatever its format.
    ''' </summary>
    Private _date As String
    Private _outlet As String
    Private _itemCode As String
    ''' <summary>
    ''' _prices and _subItems are the only fields the constructor fills. _prices can later be
    ''' replaced, or set to Nothing, only through the prices setter.
    ''' </summary>
    Private _prices As Prices

    ''' <summary>
    ''' Boolean flags default to False until set. Nothing here makes one flag depend on another, so
    ''' isPackage, isService and isPrepack can all be True together.
    ''' </summary>
    Private _isUniqueItem As Boolean
    Private _uniqueId As String
    Private _isPackage As Boolean
    Private _isService As Boolean
    Private _isPrepack As Boolean
    ''' <summary>
    ''' The four commission amount and rate pairs are separate fields. No amount is derived from its
    ''' rate, so a rate of 5 with an amount of 0 is kept exactly as assigned.
    ''' </summary>
    Private _commissionOne As Double
    Private _commissionRateOne As Double
    Private _commissionTwo As Double
    Private _commissionRateTwo As Double
    Private _commissionThree As Double
    Private _commissionRateThree As Double
    Private _commissionFour As Double
    Private _commissionRateFour As Double

    Private _itemCategory As String
    Private _remark As String
    Private _packageCode As String
    Private _isPrint As Boolean
    ''' <summary>
    ''' _parentId is plain text and is not kept in step with _subItems. Nesting an item in a
    ''' parent's list does not set its parentId, and setting parentId does not move it into any
    ''' list.
    ''' </summary>
    Private _parentId As String
    Private _pcId As String
    Private _itemIndex As String
    ''' <summary>
    ''' _isMatrix does not gate the matrix fields below it. They can hold values while the flag is
    ''' False, so a reader that needs consistency must check the flag itself.
    ''' </summary>
    Private _isMatrix As Boolean

    Private _matrixId As String
    Private _matrixBarcode As String
    Private _matrixX As String
    Private _matrixY As String
    Private _isFOC As Boolean

    Private _salesOrderPerson As String
    Private _alternateLookUp As String
    Private _uom As String
    Private _size As String
    ''' <summary>
    ''' Unlike the other is-prefixed flags, _isWeighted is an Integer. Any whole number is accepted
    ''' and returned unchanged, and the default is 0. The code that reads and writes it decides
    ''' which values mean what.
    ''' </summary>
    Private _isWeighted As Integer
    Private _scanCode As String
    Private _epayTransactionId As String
    Private _salesNo As String
    Private _status As String
    Private _quotationsNo As String
    ''' <summary>
    ''' _postedQuantity and _postingQuantity are stored separately from _quantity. Nothing here adds
    ''' them or checks that posted plus posting stays within the ordered quantity.
    ''' </summary>
    Private _postedQuantity As Double
    Private _postingQuantity As Double
    ''' <summary>
    ''' The multi-level discount is kept as raw text. It is not split or parsed, and it does not
    ''' affect _discountPercentage or _totalDiscountAmount.
    ''' </summary>
    Private _multiLevelDiscount As String

    Private _declarationSessionId As String
    Private _eodLogId As String
    Private _promoIgnore As Boolean
    Private _promoGuid As String
    Private _customField1 As String
    Private _customField2 As String
    Private _customField3 As String
    Private _customField4 As String
    Private _customField5 As String
    Private _promoGroup As String

    'New Gst Field Added At 01-03-2023 - Start
    Private _gstTaxCode As String
    ''' <summary>
    ''' _gstPercentage and _gstAmount are independent. Setting 6 percent on a subtotal of 100 does
    ''' not make the amount 6, so callers must fill both.
    ''' </summary>
    Private _gstPercentage As Double
    Private _gstAmount As Double
    ''' <summary>
    ''' _gstInclusive only records a flag. No price or amount in this class is adjusted according to
    ''' it.
    ''' </summary>
    Private _gstInclusive As Boolean
    'New Gst Field Added At 01-03-2023 - End

    'At 03-05-2023
    Private _enterPrice As Double

    'At 06-11-2023
    Private _isAdhoc As Boolean

    ''' <summary>
    ''' Both recursive bounds are strings. Nothing checks that they parse as dates or that the From
    ''' value comes before the To value.
    ''' </summary>
    Private _recursiveDateFrom As String
    Private _recursiveDateTo As String

    ''' <summary>
    ''' The foreign-currency price and subtotal are not converted from, or linked to, _unitPrice and
    ''' _subTotal. Each pair has to be set separately.
    ''' </summary>
    Private _foreignUnitPrice As Double
    Private _foreignSubtotal As Double

    ''' <summary>
    ''' _subTotal, _totalTaxAmount and _totalDiscountAmount are plain stored values, not computed
    ''' from unitPrice, quantity, discountPercentage or the gst fields. With a unit price of 10 and
    ''' a quantity of 3, subTotal stays 0 until something assigns 30.
    ''' </summary>
    Private _subTotal As Double
    Private _totalTaxAmount As Double
    Private _totalDiscountAmount As Double
    ''' <summary>
    ''' _deleted is only a flag. The item stays in any list that holds it, including a parent's
    ''' subItems, until it is removed from that list.
    ''' </summary>
    Private _deleted As Boolean
    ''' <summary>
    ''' _prioritizedByItemId is an Integer that defaults to 0, while the other prioritizedBy fields
    ''' are Strings that default to Nothing, so their unset values must be tested differently.
    ''' </summary>
    Private _prioritizedByItemId As Integer
    Private _prioritizedByItemCode As String
    Private _prioritizedByBarcode As String
    Private _prioritizedByAlternatelookup As String

    ''' <summary>
    ''' At class level, Dim declares a Private field, so this has the same access as the fields
    ''' declared with Private.
    ''' </summary>
    Dim _quotationsItemId As String

    ''' <summary>
    ''' The field's type is a list of this same class, which is what lets items nest to any depth.
    ''' </summary>
    Private _subItems As List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item)

    ''' <summary>
    ''' Construction sets up only the two reference fields that callers are likely to use straight
    ''' away. All other fields keep their type defaults.
    ''' </summary>
    Public Sub New()
        ' Creating the Prices object here lets a caller set item.prices members right after New
        ' without a null check. This holds only until Nothing is assigned through the prices
        ' setter.
        Me._prices = New Prices
        ' The empty list lets a loop over subItems run zero times instead of throwing. Each child
        ' made with New gets its own empty list, so a recursive walk ends at children whose Count
        ' is 0.
        Me._subItems = New List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item)
    End Sub

    ''' <summary>
    ''' id, itemId and itemCode are three separate strings. Setting one never fills or checks the
    ''' others.
    ''' </summary>
    Public Property id As String
        Get
            Return Me._id
        End Get
        Set(value As String)
            Me._id = value
        End Set
    End Property

    Public Property itemId As String
        Get
            Return Me._itemId
        End Get
        Set(value As String)
            Me._itemId = value
        End Set
    End Property

    Public Property itemName As String
        Get
            Return Me._itemName
        End Get
        Set(value As String)
            Me._itemName = value
        End Set
    End Property

    Public Property itemType As String
        Get
            Return Me._itemType
        End Get
        Set(value As String)
            Me._itemType = value
        End Set
    End Property

    Public Property itemModel As String
        Get
            Return Me._itemModel
        End Get
        Set(value As String)
            Me._itemModel = value
        End Set
    End Property

    Public Property description As String
        Get
            Return Me._description
        End Get
        Set(value As String)
            Me._description = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores any Double, including zero, negative values and NaN, without a range
    ''' check.
    ''' </summary>
    Public Property unitPrice As Double
        Get
            Return Me._unitPrice
        End Get
        Set(value As Double)
            Me._unitPrice = value
        End Set
    End Property

    Public Property vendorCode As String
        Get
            Return Me._vendorCode
        End Get
        Set(value As String)
            Me._vendorCode = value
        End Set
    End Property

    Public Property salesOrderId As String
        Get
            Return Me._salesOrderId
        End Get
        Set(value As String)
            Me._salesOrderId = value
        End Set
    End Property

    Public Property returnId As String
        Get
            Return Me._returnId
        End Get
        Set(value As String)
            Me._returnId = value
        End Set
    End Property

    Public Property numberOfReturn As Double
        Get
            Return Me._numberOfReturn
        End Get
        Set(value As Double)
            Me._numberOfReturn = value
        End Set
    End Property

    ''' <summary>
    ''' A quantity of zero or a negative quantity is stored as given. Nothing here treats either as
    ''' a return or a removal.
    ''' </summary>
    Public Property quantity As Double
        Get
            Return Me._quantity
        End Get
        Set(value As Double)
            Me._quantity = value
        End Set
    End Property

    Public Property shippedQuantity As Double
        Get
            Return Me._shippedQuantity
        End Get
        Set(value As Double)
            Me._shippedQuantity = value
        End Set
    End Property

    Public Property profit As Double
        Get
            Return Me._profit
        End Get
        Set(value As Double)
            Me._profit = value
        End Set
    End Property

    Public Property cost As Double
        Get
            Return Me._cost
        End Get
        Set(value As Double)
            Me._cost = value
        End Set
    End Property

    ''' <summary>
    ''' No range check is made, so a value of 150 or -10 is stored unchanged and nothing is
    ''' recalculated from it.
    ''' </summary>
    Public Property discountPercentage As Double
        Get
            Return Me._discountPercentage
        End Get
        Set(value As Double)
            Me._discountPercentage = value
        End Set
    End Property

    Public Property instoreLocation As String
        Get
            Return Me._instoreLocation
        End Get
        Set(value As String)
            Me._instoreLocation = value
        End Set
    End Property

    Public Property brand As String
        Get
            Return Me._brand
        End Get
        Set(value As String)
            Me._brand = value
        End Set
    End Property

    Public Property clientId As String
        Get
            Return Me._clientId
        End Get
        Set(value As String)
            Me._clientId = value
        End Set
    End Property

    Public Property clientName As String
        Get
            Return Me._clientName
        End Get
        Set(value As String)
            Me._clientName = value
        End Set
    End Property

    ''' <summary>
    ''' The name is in brackets because Date is a reserved word in Visual Basic. Callers can still
    ''' write item.date after the dot.
    ''' </summary>
    Public Property [date] As String
        Get
            Return Me._date
        End Get
        Set(value As String)
            Me._date = value
        End Set
    End Property

    Public Property outlet As String
        Get
            Return Me._outlet
        End Get
        Set(value As String)
            Me._outlet = value
        End Set
    End Property

    Public Property itemCode As String
        Get
            Return Me._itemCode
        End Get
        Set(value As String)
            Me._itemCode = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the same Prices instance the item holds. Changes made through it alter
    ''' this item, and one instance assigned to two items is shared by both.
    ''' </summary>
    Public Property prices As Prices
        Get
            Return Me._prices
        End Get
        Set(value As Prices)
            Me._prices = value
        End Set
    End Property

    Public Property isUniqueItem As Boolean
        Get
            Return Me._isUniqueItem
        End Get
        Set(value As Boolean)
            Me._isUniqueItem = value
        End Set
    End Property

    Public Property uniqueId As String
        Get
            Return Me._uniqueId
        End Get
        Set(value As String)
            Me._uniqueId = value
        End Set
    End Property

    Public Property isPackage As Boolean
        Get
            Return Me._isPackage
        End Get
        Set(value As Boolean)
            Me._isPackage = value
        End Set
    End Property

    Public Property isService As Boolean
        Get
            Return Me._isService
        End Get
        Set(value As Boolean)
            Me._isService = value
        End Set
    End Property

    Public Property isPrepack As Boolean
        Get
            Return Me._isPrepack
        End Get
        Set(value As Boolean)
            Me._isPrepack = value
        End Set
    End Property

    Public Property commissionOne As Double
        Get
            Return Me._commissionOne
        End Get
        Set(value As Double)
            Me._commissionOne = value
        End Set
    End Property

    Public Property commissionRateOne As Double
        Get
            Return Me._commissionRateOne
        End Get
        Set(value As Double)
            Me._commissionRateOne = value
        End Set
    End Property

    Public Property commissionTwo As Double
        Get
            Return Me._commissionTwo
        End Get
        Set(value As Double)
            Me._commissionTwo = value
        End Set
    End Property

    Public Property commissionRateTwo As Double
        Get
            Return Me._commissionRateTwo
        End Get
        Set(value As Double)
            Me._commissionRateTwo = value
        End Set
    End Property

    Public Property commissionThree As Double
        Get
            Return Me._commissionThree
        End Get
        Set(value As Double)
            Me._commissionThree = value
        End Set
    End Property

    Public Property commissionRateThree As Double
        Get
            Return Me._commissionRateThree
        End Get
        Set(value As Double)
            Me._commissionRateThree = value
        End Set
    End Property

    Public Property commissionFour As Double
        Get
            Return Me._commissionFour
        End Get
        Set(value As Double)
            Me._commissionFour = value
        End Set
    End Property

    Public Property commissionRateFour As Double
        Get
            Return Me._commissionRateFour
        End Get
        Set(value As Double)
            Me._commissionRateFour = value
        End Set
    End Property

    Public Property itemCategory As String
        Get
            Return Me._itemCategory
        End Get
        Set(value As String)
            Me._itemCategory = value
        End Set
    End Property

    Public Property remark As String
        Get
            Return Me._remark
        End Get
        Set(value As String)
            Me._remark = value
        End Set
    End Property

    Public Property packageCode As String
        Get
            Return Me._packageCode
        End Get
        Set(value As String)
            Me._packageCode = value
        End Set
    End Property

    Public Property isPrint As Boolean
        Get
            Return Me._isPrint
        End Get
        Set(value As Boolean)
            Me._isPrint = value
        End Set
    End Property

    Public Property parentId As String
        Get
            Return Me._parentId
        End Get
        Set(value As String)
            Me._parentId = value
        End Set
    End Property

    Public Property pcId As String
        Get
            Return Me._pcId
        End Get
        Set(value As String)
            Me._pcId = value
        End Set
    End Property

    Public Property itemIndex As String
        Get
            Return Me._itemIndex
        End Get
        Set(value As String)
            Me._itemIndex = value
        End Set
    End Property

    Public Property isMatrix As Boolean
        Get
            Return Me._isMatrix
        End Get
        Set(value As Boolean)
            Me._isMatrix = value
        End Set
    End Property

    Public Property matrixId As String
        Get
            Return Me._matrixId
        End Get
        Set(value As String)
            Me._matrixId = value
        End Set
    End Property

    Public Property matrixBarcode As String
        Get
            Return Me._matrixBarcode
        End Get
        Set(value As String)
            Me._matrixBarcode = value
        End Set
    End Property

    Public Property matrixX As String
        Get
            Return Me._matrixX
        End Get
        Set(value As String)
            Me._matrixX = value
        End Set
    End Property

    Public Property matrixY As String
        Get
            Return Me._matrixY
        End Get
        Set(value As String)
            Me._matrixY = value
        End Set
    End Property

    ''' <summary>
    ''' Setting isFOC does not zero unitPrice or any total. Code that prices the line must check the
    ''' flag itself.
    ''' </summary>
    Public Property isFOC As Boolean
        Get
            Return Me._isFOC
        End Get
        Set(value As Boolean)
            Me._isFOC = value
        End Set
    End Property

    Public Property salesOrderPerson As String
        Get
            Return Me._salesOrderPerson
        End Get
        Set(value As String)
            Me._salesOrderPerson = value
        End Set
    End Property

    Public Property alternateLookUp As String
        Get
            Return Me._alternateLookUp
        End Get
        Set(value As String)
            Me._alternateLookUp = value
        End Set
    End Property

    Public Property uom As String
        Get
            Return Me._uom
        End Get
        Set(value As String)
            Me._uom = value
        End Set
    End Property

    Public Property size As String
        Get
            Return Me._size
        End Get
        Set(value As String)
            Me._size = value
        End Set
    End Property

    ''' <summary>
    ''' Because the type is Integer, a Boolean True assigned under implicit conversion arrives as
    ''' -1, not 1. Readers that test for 1 would then miss it.
    ''' </summary>
    Public Property isWeighted As Integer
        Get
            Return Me._isWeighted
        End Get
        Set(value As Integer)
            Me._isWeighted = value
        End Set
    End Property

    Public Property scanCode As String
        Get
            Return Me._scanCode
        End Get
        Set(value As String)
            Me._scanCode = value
        End Set
    End Property

    Public Property epayTransactionId As String
        Get
            Return Me._epayTransactionId
        End Get
        Set(value As String)
            Me._epayTransactionId = value
        End Set
    End Property

    Public Property salesNo As String
        Get
            Return Me._salesNo
        End Get
        Set(value As String)
            Me._salesNo = value
        End Set
    End Property

    Public Property status As String
        Get
            Return Me._status
        End Get
        Set(value As String)
            Me._status = value
        End Set
    End Property

    Public Property quotationsNo As String
        Get
            Return Me._quotationsNo
        End Get
        Set(value As String)
            Me._quotationsNo = value
        End Set
    End Property

    ''' <summary>
    ''' postedQuantity and postingQuantity are plain values that callers update. Neither one changes
    ''' when the other is set.
    ''' </summary>
    Public Property postedQuantity As Double
        Get
            Return Me._postedQuantity
        End Get
        Set(value As Double)
            Me._postedQuantity = value
        End Set
    End Property

    Public Property postingQuantity As Double
        Get
            Return Me._postingQuantity
        End Get
        Set(value As Double)
            Me._postingQuantity = value
        End Set
    End Property

    Public Property multiLevelDiscount As String
        Get
            Return Me._multiLevelDiscount
        End Get
        Set(value As String)
            Me._multiLevelDiscount = value
        End Set
    End Property

    Public Property declarationSessionId As String
        Get
            Return Me._declarationSessionId
        End Get
        Set(value As String)
            Me._declarationSessionId = value
        End Set
    End Property

    Public Property eodLogId As String
        Get
            Return Me._eodLogId
        End Get
        Set(value As String)
            Me._eodLogId = value
        End Set
    End Property

    ''' <summary>
    ''' promoIgnore is stored alone. promoGuid and promoGroup keep their values whatever this flag
    ''' holds.
    ''' </summary>
    Public Property promoIgnore As Boolean
        Get
            Return Me._promoIgnore
        End Get
        Set(value As Boolean)
            Me._promoIgnore = value
        End Set
    End Property

    Public Property promoGuid As String
        Get
            Return Me._promoGuid
        End Get
        Set(value As String)
            Me._promoGuid = value
        End Set
    End Property

    ''' <summary>
    ''' The five custom fields are free text with no fixed meaning in this class. Whatever is set is
    ''' returned unchanged.
    ''' </summary>
    Public Property customField1 As String
        Get
            Return Me._customField1
        End Get
        Set(value As String)
            Me._customField1 = value
        End Set
    End Property

    Public Property customField2 As String
        Get
            Return Me._customField2
        End Get
        Set(value As String)
            Me._customField2 = value
        End Set
    End Property

    Public Property customField3 As String
        Get
            Return Me._customField3
        End Get
        Set(value As String)
            Me._customField3 = value
        End Set
    End Property

    Public Property customField4 As String
        Get
            Return Me._customField4
        End Get
        Set(value As String)
            Me._customField4 = value
        End Set
    End Property

    Public Property customField5 As String
        Get
            Return Me._customField5
        End Get
        Set(value As String)
            Me._customField5 = value
        End Set
    End Property

    Public Property promoGroup As String
        Get
            Return Me._promoGroup
        End Get
        Set(value As String)
            Me._promoGroup = value
        End Set
    End Property

    'New Gst Field Added At 01-03-2023 - Start

    Public Property gstTaxCode As String
        Get
            Return Me._gstTaxCode
        End Get
        Set(value As String)
            Me._gstTaxCode = value
        End Set
    End Property

    Public Property gstPercentage As Double
        Get
            Return Me._gstPercentage
        End Get
        Set(value As Double)
            Me._gstPercentage = value
        End Set
    End Property

    Public Property gstAmount As Double
        Get
            Return Me._gstAmount
        End Get
        Set(value As Double)
            Me._gstAmount = value
        End Set
    End Property

    Public Property gstInclusive As Boolean
        Get
            Return Me._gstInclusive
        End Get
        Set(value As Boolean)
            Me._gstInclusive = value
        End Set
    End Property
    'New Gst Field Added At 01-03-2023 - End

    'At 03-05-2023
    Public Property enterPrice As Double
        Get
            ' enterPrice and unitPrice are separate fields, and setting either one leaves the
            ' other as it was.
            Return Me._enterPrice
        End Get
        Set(value As Double)
            Me._enterPrice = value
        End Set
    End Property

    'At 06-11-2023
    Public Property isAdhoc As Boolean
        Get
            ' isAdhoc is a plain flag that defaults to False. Nothing here changes other fields
            ' when it is set.
            Return Me._isAdhoc
        End Get
        Set(value As Boolean)
            Me._isAdhoc = value
        End Set
    End Property

    Public Property recursiveDateFrom As String
        Get
            Return Me._recursiveDateFrom
        End Get
        Set(value As String)
            Me._recursiveDateFrom = value
        End Set
    End Property

    Public Property recursiveDateTo As String
        Get
            Return Me._recursiveDateTo
        End Get
        Set(value As String)
            Me._recursiveDateTo = value
        End Set
    End Property

    Public Property foreignUnitPrice As Double
        Get
            Return Me._foreignUnitPrice
        End Get
        Set(value As Double)
            Me._foreignUnitPrice = value
        End Set
    End Property

    Public Property foreignSubtotal As Double
        Get
            Return Me._foreignSubtotal
        End Get
        Set(value As Double)
            Me._foreignSubtotal = value
        End Set
    End Property

    Public Property subTotal As Double
        Get
            Return Me._subTotal
        End Get
        Set(value As Double)
            Me._subTotal = value
        End Set
    End Property

    Public Property totalTaxAmount As Double
        Get
            Return Me._totalTaxAmount
        End Get
        Set(value As Double)
            Me._totalTaxAmount = value
        End Set
    End Property

    Public Property totalDiscountAmount As Double
        Get
            Return Me._totalDiscountAmount
        End Get
        Set(value As Double)
            Me._totalDiscountAmount = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reports the flag only. Code that walks a list of items must skip deleted ones
    ''' itself, because they are not filtered out here.
    ''' </summary>
    Public Property deleted As Boolean
        Get
            Return Me._deleted
        End Get
        Set(value As Boolean)
            Me._deleted = value
        End Set
    End Property

    ''' <summary>
    ''' An unset value reads as 0, which cannot be told apart from an explicit 0.
    ''' </summary>
    Public Property prioritizedByItemId As Integer
        Get
            Return Me._prioritizedByItemId
        End Get
        Set(value As Integer)
            Me._prioritizedByItemId = value
        End Set
    End Property

    Public Property prioritizedByItemCode As String
        Get
            Return Me._prioritizedByItemCode
        End Get
        Set(value As String)
            Me._prioritizedByItemCode = value
        End Set
    End Property

    Public Property prioritizedByBarcode As String
        Get
            Return Me._prioritizedByBarcode
        End Get
        Set(value As String)
            Me._prioritizedByBarcode = value
        End Set
    End Property

    Public Property prioritizedByAlternatelookup As String
        Get
            Return Me._prioritizedByAlternatelookup
        End Get
        Set(value As String)
            Me._prioritizedByAlternatelookup = value
        End Set
    End Property

    Public Property quotationsItemId As String
        Get
            Return Me._quotationsItemId
        End Get
        Set(value As String)
            Me._quotationsItemId = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the list itself, not a copy, so callers can Add children directly. The
    ''' setter replaces the whole list, and a list a caller kept from before no longer affects this
    ''' item. Assigning Nothing makes a later loop over subItems throw NullReferenceException, so
    ''' keep a list, even an empty one.
    ''' </summary>
    Public Property subItems As List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item)
        Get
            Return Me._subItems
        End Get
        Set(value As List(Of SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Item))
            Me._subItems = value
        End Set
    End Property

End Class
