''' <summary>
''' Read-only holder for one constant relative API path.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Params
    Public ReadOnly Property APIEndPoint As String
        Get
            Return "/logic/v2/salesorder"
        End Get
    End Property
End Class
