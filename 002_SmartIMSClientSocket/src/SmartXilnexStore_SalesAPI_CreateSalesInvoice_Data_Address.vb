''' <summary>
''' Holds one postal address as five plain, settable string properties; the client type uses it for
''' both billing and shipping addresses.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Address
    Public Property street As String
    Public Property city As String
    Public Property state As String
    Public Property zipcode As String
    Public Property country As String
End Class
