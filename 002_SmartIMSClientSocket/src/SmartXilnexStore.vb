''' <summary>
''' Classes that model a sales payment request and its reply, plus the start of a sales invoice
''' request. A payment request holds a list of collection entries. The Params class builds the
''' endpoint path from a sale id. The response wraps status strings and a data block whose
''' collections repeat the request's fields, so a sent entry and its echo have the same shape.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_AddPayment

    ''' <summary>
    ''' This can accept more than one payment. The format of the body request would be: {“collections”:[{collection1…},{collection2…}]}
    ''' </summary>
    Public Property collections As New List(Of SmartXilnexStore_SalesAPI_AddPayment_Collections)

End Class
Public Class SmartXilnexStore_SalesAPI_AddPayment_Collections

    Public Property clientId As String
    Public Property amount As String
    Public Property method As String
    ''' <summary>
    ''' Created with New, so a fresh entry holds an empty card object rather than Nothing.
    ''' </summary>
    Public Property xCard As New SmartXilnexStore_SalesAPI_AddPayment_Collections_xCard
    Public Property reference As String
    Public Property paymentDate As String
    ''' <summary>
    ''' Unlike amount, which is text, this and tenderAmount are Double and default to 0 when never
    ''' set.
    ''' </summary>
    Public Property creditCardRate As Double
    Public Property cardAppCode As String
    Public Property cardType As String
    Public Property outlet As String
    Public Property tenderAmount As Double
    Public Property businessDate As String
    Public Property internalReferenceId As String
    Public Property receivedByCashierName As String

End Class
Public Class SmartXilnexStore_SalesAPI_AddPayment_Collections_xCard

    Public Property cardNumber As String
    Public Property cardPin As String

End Class
Public Class SmartXilnexStore_SalesAPI_AddPayment_Params

    ''' <summary>
    ''' Accepts cashless payments paid via credit card or bank transfer for temporary sales invoice resources owned by the resource parent.
    ''' </summary>
    Public ReadOnly Property APIEndPoint() As String
        Get
            ' The id goes into the path as is. For example, id "123" gives
            ' "/logic/v2/sales/123/payments", and a Nothing id gives "/logic/v2/sales//payments".
            Return String.Format("/logic/v2/sales/{0}/payments", id)
        End Get
    End Property

    ''' <summary>
    ''' Set this before reading APIEndPoint, because the path is built from it on each read.
    ''' </summary>
    Public Property id As String

End Class
Public Class SmartXilnexStore_SalesAPI_AddPayment_Response

    Public Property ok As String
    Public Property status As String
    Public Property warning As String
    ''' <summary>
    ''' The JsonProperty attribute makes Newtonsoft match this property to the key named
    ''' "error".
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("error")>
    Public Property _error As String
    ''' <summary>
    ''' Created up front, so code can read data without a Nothing check on a newly built response.
    ''' </summary>
    Public Property data As New SmartXilnexStore_SalesAPI_AddPayment_Response_Data

End Class
Public Class SmartXilnexStore_SalesAPI_AddPayment_Response_Data

    Public Property metadata As String
    Public Property collection As String
    Public Property collections As New List(Of SmartXilnexStore_SalesAPI_AddPayment_Response_Data_Collections)
    Public Property collectionInfo As String
    Public Property otherPaymentTypes As String

End Class
Public Class SmartXilnexStore_SalesAPI_AddPayment_Response_Data_Collections

    Public Property clientId As String
    Public Property amount As String
    Public Property method As String
    ''' <summary>
    ''' Uses the same card type as the request entry.
    ''' </summary>
    Public Property xCard As New SmartXilnexStore_SalesAPI_AddPayment_Collections_xCard
    Public Property reference As String
    Public Property paymentDate As String
    Public Property creditCardRate As Double
    Public Property cardAppCode As String
    Public Property cardType As String
    Public Property outlet As String
    Public Property tenderAmount As Double
    Public Property businessDate As String
    Public Property internalReferenceId As String
    Public Property receivedByCashierName As String

End Class
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice

    ''' <summary>
    ''' Both members start filled, so callers can set fields or add vouchers right away.
    ''' </summary>
    Public Property sale As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_Data

    Public Property listVoucherMaster As New List(Of SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList)

End Class
