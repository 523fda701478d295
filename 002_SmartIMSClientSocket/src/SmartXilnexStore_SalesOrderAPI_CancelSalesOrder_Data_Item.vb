''' <summary>
''' Holds one line of a sales-order cancellation payload as private backing fields, each exposed
''' through a public read/write property that returns and stores the value unchanged, with no
''' validation, conversion or change notification. The only logic is in the constructor, which gives
''' each new instance its own prices object and an empty subItems list, so those two references
''' start out non-Nothing. Items nest through subItems, a list of this same class, so a tree of any
''' depth can be built, and each child gets its own prices and subItems from its own constructor.
''' Every other member starts at its type default: Nothing for strings, 0 for numbers and False for
''' flags.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Item
    ''' <summary>
    ''' Each backing field is read and written only inside its same-named property, including by the
    ''' constructor, which assigns through the prices and subItems properties rather than the
    ''' fields.
    ''' </summary>
    Private _id As String
    Private _itemId As String
    Private _itemName As String
    Private _itemType As String
    Private _itemModel As String
    Private _description As String
    ''' <summary>
    ''' Amounts and quantities in this class are Double, which is binary floating point, so decimal
    ''' values such as 0.1 are held approximately and sums over many lines can differ slightly from
    ''' decimal arithmetic.
    ''' </summary>
    Private _unitPrice As Double
    Private _vendorCode As String
    Private _salesOrderId As String
    Private _returnId As String
    ''' <summary>
    ''' Held as Double rather than Integer, so a fractional count such as 1.5 is stored exactly as
    ''' given.
    ''' </summary>
    Private _numberOfReturn As Double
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
    ''' Kept as text with no parsing, so any string, including Nothing, is accepted and the format
    ''' is whatever the setter supplied.
    ''' </summary>
    Private _date As String
    Private _outlet As String
    Private _itemCode As String
    ''' <summary>
    ''' Filled by the constructor with a fresh instance, so a new item never starts with this field
    ''' as Nothing.
    ''' </summary>
    Private _prices As Prices
    Private _isUniqueItem As Boolean
    Private _uniqueId As String
    Private _isPackage As Boolean
    Private _isService As Boolean
    Private _isPrepack As Boolean
    ''' <summary>
    ''' Commissions are four independent amount and rate pairs; nothing here derives an amount from
    ''' its rate, so a caller that changes one value of a pair must set the other itself if they are
    ''' to agree.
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
    Private _parentId As String
    Private _pcId As String
    Private _itemIndex As String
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
    ''' Typed as Integer although the other is-flags are Boolean, so any Integer, for example 2 or
    ''' -1, is stored without being mapped to true or false.
    ''' </summary>
    Private _isWeighted As Integer
    Private _scanCode As String
    Private _epayTransactionId As String
    Private _salesNo As String
    Private _status As String
    Private _quotationsNo As String
    ''' <summary>
    ''' Posted and posting quantities are independent of quantity and shippedQuantity; no
    ''' relationship between the four is enforced here.
    ''' </summary>
    Private _postedQuantity As Double
    Private _postingQuantity As Double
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
    Private _gstTaxCode As String
    ''' <summary>
    ''' Percentage and amount are stored separately and never recomputed, so raising gstPercentage
    ''' from 6 to 8 leaves gstAmount at whatever value it last held.
    ''' </summary>
    Private _gstPercentage As Double
    Private _gstAmount As Double
    Private _gstInclusive As Boolean
    Private _enterPrice As Double
    Private _isAdhoc As Boolean
    Private _recursiveDateFrom As String
    Private _recursiveDateTo As String
    ''' <summary>
    ''' The foreign-currency price and subtotal are plain stored values; no exchange rate is applied
    ''' between them and unitPrice or subTotal.
    ''' </summary>
    Private _foreignUnitPrice As Double
    Private _foreignSubtotal As Double
    ''' <summary>
    ''' Totals are not derived from other fields: an item with quantity 2 and unitPrice 10 still
    ''' reports subTotal 0 until a caller sets it.
    ''' </summary>
    Private _subTotal As Double
    Private _totalTaxAmount As Double
    Private _totalDiscountAmount As Double
    ''' <summary>
    ''' Only a stored flag; setting it does not remove the item from any parent subItems list or
    ''' change its totals.
    ''' </summary>
    Private _deleted As Boolean
    ''' <summary>
    ''' The only Integer in this prioritizedBy group; the three fields after it are String.
    ''' </summary>
    Private _prioritizedByItemId As Integer
    Private _prioritizedByItemCode As String
    Private _prioritizedByBarcode As String
    Private _prioritizedByAlternatelookup As String
    Private _quotationsItemId As String
    ''' <summary>
    ''' Element type is this class itself, which is what lets items form a tree of children.
    ''' </summary>
    Private _subItems As List(Of SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Item)

    ''' <summary>
    ''' Initialising the two reference members here lets a caller write item.subItems.Add(child) or
    ''' read item.prices immediately after New without first checking for Nothing. No children are
    ''' created, so a new item is a leaf with zero subItems.
    ''' </summary>
    Public Sub New()
        ' Requires Prices to have an accessible parameterless constructor; each item gets its own
        ' separate instance, so changing one item's prices does not affect another item built the
        ' same way.
        prices = New Prices
        ' Starts with Count 0; children are added by the caller, and each added child arrives with
        ' its own empty list from its own constructor.
        subItems = New List(Of SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Item)
    End Sub

    ''' <summary>
    ''' Like every property below, the getter returns the backing field and the setter overwrites
    ''' it, accepting Nothing or any value of the declared type.
    ''' </summary>
    Public Property id() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property

    Public Property itemId() As String
        Get
            Return _itemId
        End Get
        Set(ByVal value As String)
            _itemId = value
        End Set
    End Property

    Public Property itemName() As String
        Get
            Return _itemName
        End Get
        Set(ByVal value As String)
            _itemName = value
        End Set
    End Property

    Public Property itemType() As String
        Get
            Return _itemType
        End Get
        Set(ByVal value As String)
            _itemType = value
        End Set
    End Property

    Public Property itemModel() As String
        Get
            Return _itemModel
        End Get
        Set(ByVal value As String)
            _itemModel = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    ''' <summary>
    ''' No range check: zero and negative prices are stored as given.
    ''' </summary>
    Public Property unitPrice() As Double
        Get
            Return _unitPrice
        End Get
        Set(ByVal value As Double)
            _unitPrice = value
        End Set
    End Property

    Public Property vendorCode() As String
        Get
            Return _vendorCode
        End Get
        Set(ByVal value As String)
            _vendorCode = value
        End Set
    End Property

    Public Property salesOrderId() As String
        Get
            Return _salesOrderId
        End Get
        Set(ByVal value As String)
            _salesOrderId = value
        End Set
    End Property

    Public Property returnId() As String
        Get
            Return _returnId
        End Get
        Set(ByVal value As String)
            _returnId = value
        End Set
    End Property

    Public Property numberOfReturn() As Double
        Get
            Return _numberOfReturn
        End Get
        Set(ByVal value As Double)
            _numberOfReturn = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any Double, including 0 and negative values; nothing here compares it against
    ''' shippedQuantity or numberOfReturn.
    ''' </summary>
    Public Property quantity() As Double
        Get
            Return _quantity
        End Get
        Set(ByVal value As Double)
            _quantity = value
        End Set
    End Property

    Public Property shippedQuantity() As Double
        Get
            Return _shippedQuantity
        End Get
        Set(ByVal value As Double)
            _shippedQuantity = value
        End Set
    End Property

    Public Property profit() As Double
        Get
            Return _profit
        End Get
        Set(ByVal value As Double)
            _profit = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of profit and unitPrice; profit is not recomputed when cost changes.
    ''' </summary>
    Public Property cost() As Double
        Get
            Return _cost
        End Get
        Set(ByVal value As Double)
            _cost = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here checks that the value lies between 0 and 100 or applies it to subTotal or
    ''' totalDiscountAmount.
    ''' </summary>
    Public Property discountPercentage() As Double
        Get
            Return _discountPercentage
        End Get
        Set(ByVal value As Double)
            _discountPercentage = value
        End Set
    End Property

    Public Property instoreLocation() As String
        Get
            Return _instoreLocation
        End Get
        Set(ByVal value As String)
            _instoreLocation = value
        End Set
    End Property

    Public Property brand() As String
        Get
            Return _brand
        End Get
        Set(ByVal value As String)
            _brand = value
        End Set
    End Property

    Public Property clientId() As String
        Get
            Return _clientId
        End Get
        Set(ByVal value As String)
            _clientId = value
        End Set
    End Property

    Public Property clientName() As String
        Get
            Return _clientName
        End Get
        Set(ByVal value As String)
            _clientName = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets let the keyword Date serve as the property name; the value itself is a String,
    ''' not a Date.
    ''' </summary>
    Public Property [date]() As String
        Get
            Return _date
        End Get
        Set(ByVal value As String)
            _date = value
        End Set
    End Property

    Public Property outlet() As String
        Get
            Return _outlet
        End Get
        Set(ByVal value As String)
            _outlet = value
        End Set
    End Property

    Public Property itemCode() As String
        Get
            Return _itemCode
        End Get
        Set(ByVal value As String)
            _itemCode = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the reference it is given, so assigning another item's Prices object makes
    ''' both items share one instance, and assigning Nothing discards the one the constructor
    ''' created, after which item.prices returns Nothing.
    ''' </summary>
    Public Property prices() As Prices
        Get
            Return _prices
        End Get
        Set(ByVal value As Prices)
            _prices = value
        End Set
    End Property

    Public Property isUniqueItem() As Boolean
        Get
            Return _isUniqueItem
        End Get
        Set(ByVal value As Boolean)
            _isUniqueItem = value
        End Set
    End Property

    Public Property uniqueId() As String
        Get
            Return _uniqueId
        End Get
        Set(ByVal value As String)
            _uniqueId = value
        End Set
    End Property

    Public Property isPackage() As Boolean
        Get
            Return _isPackage
        End Get
        Set(ByVal value As Boolean)
            _isPackage = value
        End Set
    End Property

    Public Property isService() As Boolean
        Get
            Return _isService
        End Get
        Set(ByVal value As Boolean)
            _isService = value
        End Set
    End Property

    Public Property isPrepack() As Boolean
        Get
            Return _isPrepack
        End Get
        Set(ByVal value As Boolean)
            _isPrepack = value
        End Set
    End Property

    ''' <summary>
    ''' Each commission amount and its matching rate property are read and written separately, with
    ''' no calculation linking them.
    ''' </summary>
    Public Property commissionOne() As Double
        Get
            Return _commissionOne
        End Get
        Set(ByVal value As Double)
            _commissionOne = value
        End Set
    End Property

    Public Property commissionRateOne() As Double
        Get
            Return _commissionRateOne
        End Get
        Set(ByVal value As Double)
            _commissionRateOne = value
        End Set
    End Property

    Public Property commissionTwo() As Double
        Get
            Return _commissionTwo
        End Get
        Set(ByVal value As Double)
            _commissionTwo = value
        End Set
    End Property

    Public Property commissionRateTwo() As Double
        Get
            Return _commissionRateTwo
        End Get
        Set(ByVal value As Double)
            _commissionRateTwo = value
        End Set
    End Property

    Public Property commissionThree() As Double
        Get
            Return _commissionThree
        End Get
        Set(ByVal value As Double)
            _commissionThree = value
        End Set
    End Property

    Public Property commissionRateThree() As Double
        Get
            Return _commissionRateThree
        End Get
        Set(ByVal value As Double)
            _commissionRateThree = value
        End Set
    End Property

    Public Property commissionFour() As Double
        Get
            Return _commissionFour
        End Get
        Set(ByVal value As Double)
            _commissionFour = value
        End Set
    End Property

    Public Property commissionRateFour() As Double
        Get
            Return _commissionRateFour
        End Get
        Set(ByVal value As Double)
            _commissionRateFour = value
        End Set
    End Property

    Public Property itemCategory() As String
        Get
            Return _itemCategory
        End Get
        Set(ByVal value As String)
            _itemCategory = value
        End Set
    End Property

    Public Property remark() As String
        Get
            Return _remark
        End Get
        Set(ByVal value As String)
            _remark = value
        End Set
    End Property

    Public Property packageCode() As String
        Get
            Return _packageCode
        End Get
        Set(ByVal value As String)
            _packageCode = value
        End Set
    End Property

    Public Property isPrint() As Boolean
        Get
            Return _isPrint
        End Get
        Set(ByVal value As Boolean)
            _isPrint = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text with no check that it names any item; the object tree is formed by subItems,
    ''' not by this value.
    ''' </summary>
    Public Property parentId() As String
        Get
            Return _parentId
        End Get
        Set(ByVal value As String)
            _parentId = value
        End Set
    End Property

    Public Property pcId() As String
        Get
            Return _pcId
        End Get
        Set(ByVal value As String)
            _pcId = value
        End Set
    End Property

    Public Property itemIndex() As String
        Get
            Return _itemIndex
        End Get
        Set(ByVal value As String)
            _itemIndex = value
        End Set
    End Property

    Public Property isMatrix() As Boolean
        Get
            Return _isMatrix
        End Get
        Set(ByVal value As Boolean)
            _isMatrix = value
        End Set
    End Property

    Public Property matrixId() As String
        Get
            Return _matrixId
        End Get
        Set(ByVal value As String)
            _matrixId = value
        End Set
    End Property

    Public Property matrixBarcode() As String
        Get
            Return _matrixBarcode
        End Get
        Set(ByVal value As String)
            _matrixBarcode = value
        End Set
    End Property

    Public Property matrixX() As String
        Get
            Return _matrixX
        End Get
        Set(ByVal value As String)
            _matrixX = value
        End Set
    End Property

    Public Property matrixY() As String
        Get
            Return _matrixY
        End Get
        Set(ByVal value As String)
            _matrixY = value
        End Set
    End Property

    Public Property isFOC() As Boolean
        Get
            Return _isFOC
        End Get
        Set(ByVal value As Boolean)
            _isFOC = value
        End Set
    End Property

    Public Property salesOrderPerson() As String
        Get
            Return _salesOrderPerson
        End Get
        Set(ByVal value As String)
            _salesOrderPerson = value
        End Set
    End Property

    Public Property alternateLookUp() As String
        Get
            Return _alternateLookUp
        End Get
        Set(ByVal value As String)
            _alternateLookUp = value
        End Set
    End Property

    Public Property uom() As String
        Get
            Return _uom
        End Get
        Set(ByVal value As String)
            _uom = value
        End Set
    End Property

    Public Property size() As String
        Get
            Return _size
        End Get
        Set(ByVal value As String)
            _size = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever Integer was stored; a caller testing it as a flag must decide itself how
    ''' values other than 0 and 1 are treated.
    ''' </summary>
    Public Property isWeighted() As Integer
        Get
            Return _isWeighted
        End Get
        Set(ByVal value As Integer)
            _isWeighted = value
        End Set
    End Property

    Public Property scanCode() As String
        Get
            Return _scanCode
        End Get
        Set(ByVal value As String)
            _scanCode = value
        End Set
    End Property

    Public Property epayTransactionId() As String
        Get
            Return _epayTransactionId
        End Get
        Set(ByVal value As String)
            _epayTransactionId = value
        End Set
    End Property

    Public Property salesNo() As String
        Get
            Return _salesNo
        End Get
        Set(ByVal value As String)
            _salesNo = value
        End Set
    End Property

    Public Property status() As String
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            _status = value
        End Set
    End Property

    Public Property quotationsNo() As String
        Get
            Return _quotationsNo
        End Get
        Set(ByVal value As String)
            _quotationsNo = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of postingQuantity below; neither is adjusted when the other or quantity
    ''' changes.
    ''' </summary>
    Public Property postedQuantity() As Double
        Get
            Return _postedQuantity
        End Get
        Set(ByVal value As Double)
            _postedQuantity = value
        End Set
    End Property

    Public Property postingQuantity() As Double
        Get
            Return _postingQuantity
        End Get
        Set(ByVal value As Double)
            _postingQuantity = value
        End Set
    End Property

    Public Property multiLevelDiscount() As String
        Get
            Return _multiLevelDiscount
        End Get
        Set(ByVal value As String)
            _multiLevelDiscount = value
        End Set
    End Property

    Public Property declarationSessionId() As String
        Get
            Return _declarationSessionId
        End Get
        Set(ByVal value As String)
            _declarationSessionId = value
        End Set
    End Property

    Public Property eodLogId() As String
        Get
            Return _eodLogId
        End Get
        Set(ByVal value As String)
            _eodLogId = value
        End Set
    End Property

    Public Property promoIgnore() As Boolean
        Get
            Return _promoIgnore
        End Get
        Set(ByVal value As Boolean)
            _promoIgnore = value
        End Set
    End Property

    Public Property promoGuid() As String
        Get
            Return _promoGuid
        End Get
        Set(ByVal value As String)
            _promoGuid = value
        End Set
    End Property

    Public Property customField1() As String
        Get
            Return _customField1
        End Get
        Set(ByVal value As String)
            _customField1 = value
        End Set
    End Property

    Public Property customField2() As String
        Get
            Return _customField2
        End Get
        Set(ByVal value As String)
            _customField2 = value
        End Set
    End Property

    Public Property customField3() As String
        Get
            Return _customField3
        End Get
        Set(ByVal value As String)
            _customField3 = value
        End Set
    End Property

    Public Property customField4() As String
        Get
            Return _customField4
        End Get
        Set(ByVal value As String)
            _customField4 = value
        End Set
    End Property

    Public Property customField5() As String
        Get
            Return _customField5
        End Get
        Set(ByVal value As String)
            _customField5 = value
        End Set
    End Property

    Public Property promoGroup() As String
        Get
            Return _promoGroup
        End Get
        Set(ByVal value As String)
            _promoGroup = value
        End Set
    End Property

    Public Property gstTaxCode() As String
        Get
            Return _gstTaxCode
        End Get
        Set(ByVal value As String)
            _gstTaxCode = value
        End Set
    End Property

    ''' <summary>
    ''' Changing this does not update gstAmount or totalTaxAmount; all three must be set by the
    ''' caller to stay consistent.
    ''' </summary>
    Public Property gstPercentage() As Double
        Get
            Return _gstPercentage
        End Get
        Set(ByVal value As Double)
            _gstPercentage = value
        End Set
    End Property

    Public Property gstAmount() As Double
        Get
            Return _gstAmount
        End Get
        Set(ByVal value As Double)
            _gstAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Only records the flag; nothing in this class adds tax to or removes it from unitPrice or
    ''' subTotal based on it.
    ''' </summary>
    Public Property gstInclusive() As Boolean
        Get
            Return _gstInclusive
        End Get
        Set(ByVal value As Boolean)
            _gstInclusive = value
        End Set
    End Property

    Public Property enterPrice() As Double
        Get
            Return _enterPrice
        End Get
        Set(ByVal value As Double)
            _enterPrice = value
        End Set
    End Property

    Public Property isAdhoc() As Boolean
        Get
            Return _isAdhoc
        End Get
        Set(ByVal value As Boolean)
            _isAdhoc = value
        End Set
    End Property

    Public Property recursiveDateFrom() As String
        Get
            Return _recursiveDateFrom
        End Get
        Set(ByVal value As String)
            _recursiveDateFrom = value
        End Set
    End Property

    Public Property recursiveDateTo() As String
        Get
            Return _recursiveDateTo
        End Get
        Set(ByVal value As String)
            _recursiveDateTo = value
        End Set
    End Property

    Public Property foreignUnitPrice() As Double
        Get
            Return _foreignUnitPrice
        End Get
        Set(ByVal value As Double)
            _foreignUnitPrice = value
        End Set
    End Property

    Public Property foreignSubtotal() As Double
        Get
            Return _foreignSubtotal
        End Get
        Set(ByVal value As Double)
            _foreignSubtotal = value
        End Set
    End Property

    ''' <summary>
    ''' Plain stored value; the class never multiplies quantity by unitPrice or subtracts discounts
    ''' to produce it, so it is only as current as its last assignment.
    ''' </summary>
    Public Property subTotal() As Double
        Get
            Return _subTotal
        End Get
        Set(ByVal value As Double)
            _subTotal = value
        End Set
    End Property

    Public Property totalTaxAmount() As Double
        Get
            Return _totalTaxAmount
        End Get
        Set(ByVal value As Double)
            _totalTaxAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Not derived from discountPercentage or multiLevelDiscount; the three are stored side by side
    ''' without any link.
    ''' </summary>
    Public Property totalDiscountAmount() As Double
        Get
            Return _totalDiscountAmount
        End Get
        Set(ByVal value As Double)
            _totalDiscountAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to True only changes the flag; the item stays in whatever subItems list holds
    ''' it until a caller removes it.
    ''' </summary>
    Public Property deleted() As Boolean
        Get
            Return _deleted
        End Get
        Set(ByVal value As Boolean)
            _deleted = value
        End Set
    End Property

    ''' <summary>
    ''' Integer default is 0, so an item built with New and never assigned here reports 0.
    ''' </summary>
    Public Property prioritizedByItemId() As Integer
        Get
            Return _prioritizedByItemId
        End Get
        Set(ByVal value As Integer)
            _prioritizedByItemId = value
        End Set
    End Property

    Public Property prioritizedByItemCode() As String
        Get
            Return _prioritizedByItemCode
        End Get
        Set(ByVal value As String)
            _prioritizedByItemCode = value
        End Set
    End Property

    Public Property prioritizedByBarcode() As String
        Get
            Return _prioritizedByBarcode
        End Get
        Set(ByVal value As String)
            _prioritizedByBarcode = value
        End Set
    End Property

    Public Property prioritizedByAlternatelookup() As String
        Get
            Return _prioritizedByAlternatelookup
        End Get
        Set(ByVal value As String)
            _prioritizedByAlternatelookup = value
        End Set
    End Property

    Public Property quotationsItemId() As String
        Get
            Return _quotationsItemId
        End Get
        Set(ByVal value As String)
            _quotationsItemId = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the live list, not a copy, so Add or Remove on the returned list
    ''' changes this item directly; for example, adding two children, each with one child of its
    ''' own, gives a tree three levels deep with this item at the top.
    ''' </summary>
    Public Property subItems() As List(Of SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Item)
        Get
            Return _subItems
        End Get
        Set(ByVal value As List(Of SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data_Item))
            ' Stores the caller's list by reference, so later changes to that list show through
            ' this item; assigning Nothing replaces the empty list from the constructor, and
            ' item.subItems then returns Nothing.
            _subItems = value
        End Set
    End Property

End Class
