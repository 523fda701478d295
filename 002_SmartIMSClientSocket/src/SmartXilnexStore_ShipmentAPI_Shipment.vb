''' <summary>
''' Shapes a shipment payload as an outer object whose single shipment property holds the outlet,
''' document reference, shipping date-time and per-item quantities.
''' </summary>
Public Class SmartXilnexStore_ShipmentAPI_Shipment
    Public Property shipment As New SmartXilnexStore_ShipmentAPI_Shipment_Data
End Class

Public Class SmartXilnexStore_ShipmentAPI_Shipment_Data
    Public Property shippingOutlet As String
    Public Property documentType As String
    Public Property documentId As String
    Public Property shippingDateTime As String
    ''' <summary>
    ''' Starts as an empty list, so items can be added without a null check.
    ''' </summary>
    Public Property shipmentItems As List(Of SmartXilnexStore_ShipmentAPI_Shipment_Data_Item) = New List(Of SmartXilnexStore_ShipmentAPI_Shipment_Data_Item)
End Class

Public Class SmartXilnexStore_ShipmentAPI_Shipment_Data_Item
    Public Property documentItemId As String
    Public Property shippingQuantity As String
End Class
