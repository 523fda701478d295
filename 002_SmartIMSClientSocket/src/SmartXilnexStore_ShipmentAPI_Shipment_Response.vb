''' <summary>
''' Holds a shipment call's reply: status text fields, plus a data object created non-null by New.
''' </summary>
Public Class SmartXilnexStore_ShipmentAPI_Shipment_Response
    Public Property ok As String
    Public Property status As String
    Public Property warning As String
    Public Property [error] As String
    Public Property data As New SmartXilnexStore_ShipmentAPI_Shipment
End Class
