''' <summary>
''' Plain value holders for a sales-return call: a parameter class with a fixed endpoint path and a
''' rounding flag, a line-item class with price, quantity and discount fields, and a payment-record
''' class. None of them has logic, so values reach or leave them only through property assignment.
''' Nothing here links the item or payment classes to the parameter class; any linking happens where
''' they are used.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_SalesReturn_Params


    ''' <summary>
    ''' Read-only, and it returns the same literal on every call. It holds no host, so a base
    ''' address has to come from elsewhere.
    ''' </summary>
    Public ReadOnly Property APIEndPoint() As String
        Get
            Return "/logic/v2/sales/salesreturn/"
        End Get
    End Property
    ''' <summary>
    ''' This is an Integer rather than a Boolean, so any whole number can be assigned; it is 0
    ''' unless set.
    ''' </summary>
    Public Property disableRounding As Integer = 0
End Class
Public Class SmartXilnexStore_SalesAPI_SalesReturn_Data_Items
    Public Property id() As String
    Public Property unitPrice() As Double
    Public Property quantity() As Double
    Public Property deliveryQuantity() As Double
    Public Property discountPercentage() As Double
    Public Property discountAmount() As Double

    Public Property remark() As String
    Public Property salesPerson() As String
    Public Property enterPrice() As Double
    ''' <summary>
    ''' Typed as Object, so it accepts a value of any type, including Nothing.
    ''' </summary>
    Public Property discountRemark() As Object
    Public Property totalDiscountAmount() As Double
End Class
Public Class SmartXilnexStore_SalesAPI_SalesReturn_Data_Collections
    Public Property id() As String
    Public Property clientId() As String
    Public Property invoiceId() As String
    Public Property amount() As Double
    Public Property method() As String
    ''' <summary>
    ''' Reuses the card type from the create-sales-invoice classes, so a change to that type changes
    ''' this field too.
    ''' </summary>
    Public Property xCard() As SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections_Xcard
    Public Property reference() As String
    Public Property outlet() As String
    Public Property paymentDate() As String
    Public Property isVoid() As Boolean
    ''' <summary>
    ''' This is an Integer, unlike the Double money fields, so a fractional rate cannot be held.
    ''' </summary>
    Public Property creditCardRate() As Integer
    Public Property siteId() As Integer
    Public Property cardAppCode() As String
    Public Property cardType() As String
    Public Property status() As String
    Public Property receivedBy() As String
    Public Property cardExpiry() As String
    Public Property traceNumber() As String
    Public Property remark() As String
    Public Property tenderAmount() As Double
    Public Property change() As Double
    Public Property declarationSessionId() As Integer
    Public Property eodLogId() As Integer
    Public Property isDeposit() As Boolean
    Public Property salesOrderId() As String
    Public Property cardType2() As String
    Public Property cardType3() As String
    Public Property businessDate() As String
    Public Property internalReferenceId() As String
    Public Property availableBalance() As Double
    Public Property usedDate() As String
    Public Property prepaidCardNumber() As String
    Public Property prepaidReferenceNumber() As String
    Public Property exchangeRate() As Double
    Public Property currencyCode() As String
    Public Property cardLookup() As String
    Public Property receivedByCashierName() As String
    Public Property externalRefID() As String
    Public Property deleted() As Boolean
End Class
