' Plain data shapes for point-of-sale API JSON: a set of item prices, a sales-return response
' wrapping one sale, and a sales-order cancellation with its key, module and reason.
Imports Newtonsoft.Json

#Region "POS API"

Public Class Response_Priceschemes
    Public Property manufacturerPrice As Double
    Public Property salePrice As Double
    Public Property employeePrice As Double
    Public Property wholesalePrice As Double
    Public Property customPrice As Double
    Public Property webPrice As Double
    Public Property webDealerPrice As Double
    Public Property cost As Double
End Class
Public Class SmartXilnexStore_SalesAPI_SalesReturn_Response_Header
    ''' <summary>
    ''' Created with the object, so it is not Nothing when the JSON has no sale field.
    ''' </summary>
    Public Property sale As New SmartXilnexStore_SalesAPI_SalesReturn_Response_Data

End Class
Public Class SmartXilnexStore_SalesOrderAPI_CancelSalesOrder
    ''' <summary>
    ''' Created up front, so callers can fill its fields without creating it first.
    ''' </summary>
    Public Property salesOrder As New SmartXilnexStore_SalesOrderAPI_CancelSalesOrder_Data

    Public Property key As String
    Public Property integrationModule As String
    Public Property forceCompleteReason As String

End Class

#End Region
