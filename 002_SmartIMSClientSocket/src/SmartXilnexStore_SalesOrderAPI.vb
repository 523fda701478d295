' Request and response shapes for cancelling and creating sales orders through a remote API.
' Cancel parameters turn an order id into the request path, and the cancel response carries status
' text beside a data payload.
#Region "CancelSalesOrder"
Public Class SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Params
    Public ReadOnly Property APIEndPoint As String
        Get
            ' Set id first: an unset id leaves an empty segment, giving
            ' "/logic/v2/salesorder//cancel".
            Return $"/logic/v2/salesorder/{id}/cancel"
        End Get
    End Property
    Public Property id As String
End Class
Public Class SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Response
    Public Property ok As String
    Public Property status As String
    Public Property warning As String
    Public Property [error] As String
    Public Property data As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder
End Class
#End Region

#Region "CreateSalesOrder"
Public Class SmartXilnexStore_SalesOrderAPI_CreateSalesOrder
    ''' <summary>
    ''' Created with the object, so callers can fill its fields without a null check.
    ''' </summary>
    Public Property salesOrder As New SmartXilnexStore_SalesOrderAPI_CreateSalesOrder_Data
    Public Property key As String
    Public Property integrationModule As String
    Public Property forceCompleteReason As String
End Class
#End Region
