''' <summary>
''' Groups reply status text with a data object created at construction.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Response
    Public Property ok As String
    Public Property status As String
    Public Property warning As String
    ''' <summary>
    ''' Brackets escape Error, a Visual Basic keyword.
    ''' </summary>
    Public Property [error] As String
    Public Property data As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder
End Class
