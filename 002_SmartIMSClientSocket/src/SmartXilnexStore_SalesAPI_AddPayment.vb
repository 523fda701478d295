''' <summary>
''' Holds payment collection entries in a list that starts empty, never Nothing.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_AddPayment
    Property collections As New List(Of SmartXilnexStore_SalesAPI_AddPayment_Collections)
End Class
