''' <summary>
''' Holds a card number and its pin as two plain strings.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data_Collections_Xcard
    Public Property cardNumber As String
    Public Property cardPin As String
End Class
