''' <summary>
''' Holds the reply to an update-sales-order-by-ID call: status text fields, plus a data object that
''' New creates so it is never initially null.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Response
    Public Property ok As String
    Public Property status As String
    Public Property warning As String
    ''' <summary>
    ''' Error is a Visual Basic keyword, so the brackets let it serve as a property name.
    ''' </summary>
    Public Property [error] As String
    Public Property data As New SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID
End Class
