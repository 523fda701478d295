''' <summary>
''' Plain property classes hold a sale fetched by ID and a sales return, with its client, addresses
''' and price-scheme values, and carry no logic; nested objects and lists declared with New start as
''' empty instances rather than Nothing.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_GetSalesByID_Response_Header
    Public Property lastTimestamp As String
    Public Property sale As New SmartXilnexStore_SalesAPI_GetSalesByID_Response_Data
End Class
Public Class SmartXilnexStore_SalesAPI_SalesReturn
    Public Property sale As New SmartXilnexStore_SalesAPI_SalesReturn_Data
End Class

Public Class SmartXilnexStore_SalesAPI_SalesReturn_Data
    Public Property id As String
    Public Property dateTime As String
    ''' <summary>
    ''' term is the only Integer among these header fields, while dates and ids stay strings, so no
    ''' parsing or format check happens here.
    ''' </summary>
    Public Property term As Integer
    Public Property cashier As String
    Public Property status As String
    Public Property outlet As String
    Public Property remark As String
    Public Property customFieldValueOne As String
    Public Property customFieldValueTwo As String
    Public Property customFieldValueThree As String
    Public Property customFieldValueFour As String
    Public Property customFieldValueFive As String
    Public Property estimatedDeliveryDate As String
    ''' <summary>
    ''' Unlike items and collections, client has no New, so it stays Nothing until assigned, and
    ''' nested reads need a check first.
    ''' </summary>
    Public Property client As SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Client
    Public Property recipientContact As String
    Public Property recipientName As String
    Public Property salesPerson As String
    Public Property externalReferenceId As String
    Public Property rounding As Double
    ''' <summary>
    ''' Both lists start empty, so lines and payments can be added with Add without creating the
    ''' list first.
    ''' </summary>
    Public Property items As New List(Of SmartXilnexStore_SalesAPI_SalesReturn_Data_Items)
    Public Property collections As New List(Of SmartXilnexStore_SalesAPI_SalesReturn_Data_Collections)
End Class
Public Class SmartXilnexStore_SalesAPI_SalesReturn_Data_Client
    Public Property id As String
    Public Property name As String
    Public Property email As String
    Public Property contactNo As String
    Public Property alternateContactNo As String
    Public Property clientCode As String
    Public Property recipientContact As String
    Public Property recipientName As String
    ''' <summary>
    ''' Billing and shipping each get their own Address instance, so changing one leaves the other
    ''' untouched.
    ''' </summary>
    Public Property billingAddress As New SmartXilnexStore_SalesAPI_SalesReturn_Data_Address
    Public Property shippingAddress As New SmartXilnexStore_SalesAPI_SalesReturn_Data_Address
    Public Property billingRemark As String
    Public Property shippingRemark As String
    Public Property shippingDateTime As String
    Public Property IsoShippingDateTime As String
    Public Property type As String
    Public Property paymentTerms As Integer
    Public Property individualDiscount As Double
End Class

Public Class GetSalesID_Priceschemes
    ''' <summary>
    ''' Each price defaults to 0 when not set, so 0 cannot tell a missing price from a real zero.
    ''' </summary>
    Public Property manufacturerPrice As Double
    Public Property salePrice As Double
    Public Property employeePrice As Double
    Public Property wholesalePrice As Double
    Public Property customPrice As Double
    Public Property webPrice As Double
    Public Property webDealerPrice As Double
    Public Property cost As Double

End Class



Public Class SmartXilnexStore_SalesAPI_SalesReturn_Data_Address
    Public Property street As String
    Public Property city As String
    Public Property state As String
    ''' <summary>
    ''' Kept as a String, so leading zeros survive.
    ''' </summary>
    Public Property zipcode As String
    Public Property country As String
End Class
