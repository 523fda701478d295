''' <summary>
''' Holds the fields of a reply to the sales-order-to-invoice request, with data created at
''' construction rather than left Nothing.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response
    Public Property ok As String

    Public Property status As String

    Public Property warning As String

    Public Property [error] As String

    Public Property data As New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Response_Header


End Class
