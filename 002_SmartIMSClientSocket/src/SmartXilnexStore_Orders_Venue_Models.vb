' Plain property classes for sales order responses and updates, with no behaviour of their own.
' Each one nests a sales order data object created at construction.
Imports Newtonsoft

Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response_Header
    ''' <summary>
    ''' Created up front, so callers can set its fields directly without a Nothing check unless it
    ''' is reassigned.
    ''' </summary>
    Public Property salesOrder As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response_Data = New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response_Data()
    Public Property key As String
    Public Property salesId As String
    Public Property status As String
    Public Property documentkey As String
End Class

Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response_Header_SalesItemID
End Class

Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID

    ''' <summary>
    ''' Initialized like the response header's sales order, so its fields can be filled at once.
    ''' </summary>
    Public Property salesOrder As SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data = New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Data()
    Public Property key As String
    Public Property integrationModule As String
    Public Property forceCompleteReason As String
End Class
