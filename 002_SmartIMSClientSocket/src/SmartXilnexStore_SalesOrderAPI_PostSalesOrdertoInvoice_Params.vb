''' <summary>
''' Holds a sales order id and outlet, and builds from them the route that converts that order to an
''' invoice.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Params
    Public ReadOnly Property APIEndPoint As String
        Get
            ' Read on each access, so it reflects the current id and outlet, and an unset one
            ' leaves that path segment empty.
            Return $"/logic/v2/salesorder/{id}/invoice/{outlet}"
        End Get
    End Property

    Public Property id As String
    Public Property outlet As String


End Class
