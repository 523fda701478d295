''' <summary>
''' Stores a card number and PIN as two unvalidated string properties, both Nothing until set. The
''' Collection constructor creates one of these, so it starts out empty.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard
    Private _cardNumber As String
    Private _cardPin As String

    Public Property cardNumber As String
        Get
            Return Me._cardNumber
        End Get
        Set(value As String)
            Me._cardNumber = value
        End Set
    End Property

    Public Property cardPin As String
        Get
            Return Me._cardPin
        End Get
        Set(value As String)
            Me._cardPin = value
        End Set
    End Property
End Class
