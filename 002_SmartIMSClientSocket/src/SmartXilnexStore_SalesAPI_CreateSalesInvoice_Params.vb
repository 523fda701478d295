''' <summary>
''' Carries the sales-invoice endpoint path and two request flags whose defaults keep rounding on
''' and promotions enabled.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_Params
    Public ReadOnly Property APIEndPoint As String
        Get
            Return "/logic/v2/sales/salesinvoice/"
        End Get
    End Property

    Public Property disableRounding As Boolean = False
    Public Property enablePromo As Boolean = True
End Class
