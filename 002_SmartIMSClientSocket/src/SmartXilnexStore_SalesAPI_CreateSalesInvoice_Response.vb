''' <summary>
''' Holds one sales-invoice reply; data is created with the instance, so it is not Nothing unless
''' reassigned.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_Response
    Public Property ok As String
    Public Property status As String
    Public Property warning As String
    Public Property [error] As String

    Public Property data() As New SmartXilnexStore_SalesAPI_CreateSalesInvoice

End Class
