''' <summary>
''' Holds the customer details for an invoice as plain settable properties, with no checks or logic.
''' Each new client already has its own billingAddress and shippingAddress objects, so callers can
''' set street or city straight away without first creating the address. The shipping date is kept
''' as two separate strings, and nothing here keeps them in step.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Client
    Public Property id As String
    Public Property name As String
    Public Property email As String
    Public Property contactNo As String
    Public Property alternateContactNo As String
    Public Property clientCode As String

    Public Property recipientContact As String
    Public Property recipientName As String
    Public Property billingAddress As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Address
    Public Property shippingAddress As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Address
    Public Property billingRemark As String
    Public Property shippingRemark As String
    Public Property shippingDateTime As String
    Public Property IsoShippingDateTime As String
    Public Property type As String
    Public Property paymentTerms As Integer
    Public Property individualDiscount As Double
End Class
