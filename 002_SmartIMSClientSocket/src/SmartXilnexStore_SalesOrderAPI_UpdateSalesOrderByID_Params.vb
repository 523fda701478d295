' Builds the sales-order endpoint path from id, reading id again on every access.
Imports System
Imports SmartAccLibrary
Imports RemObjects.DataAbstract

Public Class SmartXilnexStore_SalesOrderAPI_UpdateSalesOrderByID_Params
    Public ReadOnly Property APIEndPoint() As String
        Get
            ' For example, id "42" yields /logic/v2/salesorder/42.
            Return $"/logic/v2/salesorder/{id}"
        End Get
    End Property
    Public Property id As String

End Class
