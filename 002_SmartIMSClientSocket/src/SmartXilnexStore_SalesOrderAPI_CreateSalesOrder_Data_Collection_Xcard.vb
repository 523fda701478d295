''' <summary>
''' Pairs a card number with its PIN, both held as strings.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data_Collection_Xcard
    Public Property cardNumber As String
    Public Property cardPin As String
End Class
