''' <summary>
''' Holds a sales-return reply's status, warning and error text; data starts as a new header object,
''' not Nothing.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_SalesReturn_Response
    Public Property ok() As String
    Public Property status() As String
    Public Property warning() As String
    Public Property [error]() As String
    Public Property data() As SmartXilnexStore_SalesAPI_SalesReturn_Response_Header = New SmartXilnexStore_SalesAPI_SalesReturn_Response_Header()
End Class
