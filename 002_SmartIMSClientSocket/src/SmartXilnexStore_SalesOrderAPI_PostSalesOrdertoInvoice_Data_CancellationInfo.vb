''' <summary>
''' Holds four cancellation values as plain get/set properties, each reading and writing its own
''' private field with no validation, conversion or side effects. The three string properties start
''' as Nothing, and so does IsoCancelDateTime, until a caller assigns them. The class stores
''' whatever it is given, so any checking of these values has to happen where they are set or
''' consumed.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_CancellationInfo

    Private _cancelBy As String
    Private _cancelRemark As String
    Private _IsoCancelDateTime As Isocanceldatetime
    Private _cancelOutlet As String

    Public Property cancelBy As String
        Get
            Return Me._cancelBy
        End Get
        Set(value As String)
            Me._cancelBy = value
        End Set
    End Property

    Public Property cancelRemark As String
        Get
            Return Me._cancelRemark
        End Get
        Set(value As String)
            Me._cancelRemark = value
        End Set
    End Property

    Public Property IsoCancelDateTime As Isocanceldatetime

        Get
            Return Me._IsoCancelDateTime
        End Get
        Set(value As Isocanceldatetime)
            Me._IsoCancelDateTime = value
        End Set
    End Property

    Public Property cancelOutlet As String
        Get
            Return Me._cancelOutlet
        End Get
        Set(value As String)
            Me._cancelOutlet = value
        End Set
    End Property
End Class
