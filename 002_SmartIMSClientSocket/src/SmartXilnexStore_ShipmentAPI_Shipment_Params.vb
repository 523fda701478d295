''' <summary>
''' Supplies the fixed shipment endpoint path and an autoShipment setting that defaults to -1.
''' </summary>
Public Class SmartXilnexStore_ShipmentAPI_Shipment_Params
    Public ReadOnly Property APIEndPoint As String
        Get
            Return "/logic/v2/shipment/"
        End Get
    End Property
    Public Property autoShipment As Integer = -1
End Class
