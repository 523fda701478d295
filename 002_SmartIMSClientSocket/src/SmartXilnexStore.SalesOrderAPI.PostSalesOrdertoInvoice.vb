''' <summary>
''' Bundles a sales order object, created at construction, with key, module and reason strings.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice
    Public Property salesOrder As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data
    Public Property key As String
    Public Property integrationModule As String
    Public Property forceCompleteReason As String
End Class
