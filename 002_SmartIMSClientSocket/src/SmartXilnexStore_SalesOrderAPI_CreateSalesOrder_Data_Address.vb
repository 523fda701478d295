''' <summary>
''' Holds one address as five unchecked String fields, used for both billing and shipment.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Address
    Public Property street As String
    Public Property city As String
    Public Property state As String
    Public Property zipcode As String
    Public Property country As String
End Class
