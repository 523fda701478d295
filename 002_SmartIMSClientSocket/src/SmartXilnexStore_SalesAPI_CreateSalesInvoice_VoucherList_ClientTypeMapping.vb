''' <summary>
''' Pairs an identifier with a client type name and a deleted flag for one mapping entry.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList_ClientTypeMapping
    Public Property id As String
#Region "Voucher"
    Public Property clientType As String
    Public Property deleted As Boolean
#End Region
End Class
