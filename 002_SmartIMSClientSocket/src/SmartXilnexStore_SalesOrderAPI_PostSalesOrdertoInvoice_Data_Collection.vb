''' <summary>
''' Holds one collection record as a flat set of properties, each stored in its own private field
''' and returned unchanged, with no validation or cross-field logic. The constructor is the only
''' code that does work: it assigns a fresh Xcard instance, so xCard is never Nothing right after
''' construction. The setter still accepts Nothing, so code reading xCard.cardNumber after outside
''' assignment should check for it. Until set, the other strings are Nothing, numbers are 0 and
''' Booleans are False. Dates stay as unparsed strings. No rule links amount, tenderAmount and
''' change, so any balancing must be enforced by callers.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection

    Private _id As String
    Private _clientId As String
    Private _invoiceId As String
    Private _amount As Double
    Private _method As String
    Private _xCard As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard
    Private _reference As String
    Private _outlet As String
    Private _paymentDate As String
    Private _isVoid As Boolean
    Private _creditCardRate As Integer
    Private _siteId As Integer
    Private _cardAppCode As String
    Private _cardType As String
    Private _status As String
    Private _receivedBy As String
    Private _cardExpiry As String
    Private _traceNumber As String
    Private _remark As String
    Private _tenderAmount As Double
    Private _change As Double
    Private _declarationSessionId As Integer
    Private _eodLogId As Integer
    Private _isDeposit As Boolean
    Private _salesOrderId As String
    Private _cardType2 As String
    Private _cardType3 As String
    Private _businessDate As String
    Private _internalReferenceId As String
    Private _availableBalance As Double
    Private _usedDate As String
    Private _prepaidCardNumber As String
    Private _prepaidReferenceNumber As String
    Private _exchangeRate As Double
    Private _currencyCode As String
    Private _cardLookup As String
    Private _receivedByCashierName As String
    Private _externalRefID As String
    Private _deleted As Boolean

    Public Sub New()
        xCard = New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard()
    End Sub

    Public Property id As String
        Get
            Return Me._id
        End Get
        Set(value As String)
            Me._id = value
        End Set
    End Property

    Public Property clientId As String
        Get
            Return Me._clientId
        End Get
        Set(value As String)
            Me._clientId = value
        End Set
    End Property

    Public Property invoiceId As String
        Get
            Return Me._invoiceId
        End Get
        Set(value As String)
            Me._invoiceId = value
        End Set
    End Property

    Public Property amount As Double
        Get
            Return Me._amount
        End Get
        Set(value As Double)
            Me._amount = value
        End Set
    End Property

    Public Property method As String
        Get
            Return Me._method
        End Get
        Set(value As String)
            Me._method = value
        End Set
    End Property

    Public Property xCard As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard

        Get
            Return Me._xCard
        End Get
        Set(value As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard)
            Me._xCard = value
        End Set
    End Property

    Public Property reference As String
        Get
            Return Me._reference
        End Get
        Set(value As String)
            Me._reference = value
        End Set
    End Property

    Public Property outlet As String
        Get
            Return Me._outlet
        End Get
        Set(value As String)
            Me._outlet = value
        End Set
    End Property

    Public Property paymentDate As String
        Get
            Return Me._paymentDate
        End Get
        Set(value As String)
            Me._paymentDate = value
        End Set
    End Property

    Public Property isVoid As Boolean
        Get
            Return Me._isVoid
        End Get
        Set(value As Boolean)
            Me._isVoid = value
        End Set
    End Property

    Public Property creditCardRate As Integer
        Get
            Return Me._creditCardRate
        End Get
        Set(value As Integer)
            Me._creditCardRate = value
        End Set
    End Property

    Public Property siteId As Integer
        Get
            Return Me._siteId
        End Get
        Set(value As Integer)
            Me._siteId = value
        End Set
    End Property

    Public Property cardAppCode As String
        Get
            Return Me._cardAppCode
        End Get
        Set(value As String)
            Me._cardAppCode = value
        End Set
    End Property

    Public Property cardType As String
        Get
            Return Me._cardType
        End Get
        Set(value As String)
            Me._cardType = value
        End Set
    End Property

    Public Property status As String
        Get
            Return Me._status
        End Get
        Set(value As String)
            Me._status = value
        End Set
    End Property

    Public Property receivedBy As String
        Get
            Return Me._receivedBy
        End Get
        Set(value As String)
            Me._receivedBy = value
        End Set
    End Property

    Public Property cardExpiry As String
        Get
            Return Me._cardExpiry
        End Get
        Set(value As String)
            Me._cardExpiry = value
        End Set
    End Property

    Public Property traceNumber As String
        Get
            Return Me._traceNumber
        End Get
        Set(value As String)
            Me._traceNumber = value
        End Set
    End Property

    Public Property remark As String
        Get
            Return Me._remark
        End Get
        Set(value As String)
            Me._remark = value
        End Set
    End Property

    Public Property tenderAmount As Double
        Get
            Return Me._tenderAmount
        End Get
        Set(value As Double)
            Me._tenderAmount = value
        End Set
    End Property

    Public Property change As Double
        Get
            Return Me._change
        End Get
        Set(value As Double)
            Me._change = value
        End Set
    End Property

    Public Property declarationSessionId As Integer
        Get
            Return Me._declarationSessionId
        End Get
        Set(value As Integer)
            Me._declarationSessionId = value
        End Set
    End Property

    Public Property eodLogId As Integer
        Get
            Return Me._eodLogId
        End Get
        Set(value As Integer)
            Me._eodLogId = value
        End Set
    End Property

    Public Property isDeposit As Boolean
        Get
            Return Me._isDeposit
        End Get
        Set(value As Boolean)
            Me._isDeposit = value
        End Set
    End Property

    Public Property salesOrderId As String
        Get
            Return Me._salesOrderId
        End Get
        Set(value As String)
            Me._salesOrderId = value
        End Set
    End Property

    Public Property cardType2 As String
        Get
            Return Me._cardType2
        End Get
        Set(value As String)
            Me._cardType2 = value
        End Set
    End Property

    Public Property cardType3 As String
        Get
            Return Me._cardType3
        End Get
        Set(value As String)
            Me._cardType3 = value
        End Set
    End Property

    Public Property businessDate As String
        Get
            Return Me._businessDate
        End Get
        Set(value As String)
            Me._businessDate = value
        End Set
    End Property

    Public Property internalReferenceId As String
        Get
            Return Me._internalReferenceId
        End Get
        Set(value As String)
            Me._internalReferenceId = value
        End Set
    End Property

    Public Property availableBalance As Double
        Get
            Return Me._availableBalance
        End Get
        Set(value As Double)
            Me._availableBalance = value
        End Set
    End Property

    Public Property usedDate As String
        Get
            Return Me._usedDate
        End Get
        Set(value As String)
            Me._usedDate = value
        End Set
    End Property

    Public Property prepaidCardNumber As String
        Get
            Return Me._prepaidCardNumber
        End Get
        Set(value As String)
            Me._prepaidCardNumber = value
        End Set
    End Property

    Public Property prepaidReferenceNumber As String
        Get
            Return Me._prepaidReferenceNumber
        End Get
        Set(value As String)
            Me._prepaidReferenceNumber = value
        End Set
    End Property

    Public Property exchangeRate As Double
        Get
            Return Me._exchangeRate
        End Get
        Set(value As Double)
            Me._exchangeRate = value
        End Set
    End Property

    Public Property currencyCode As String
        Get
            Return Me._currencyCode
        End Get
        Set(value As String)
            Me._currencyCode = value
        End Set
    End Property

    Public Property cardLookup As String
        Get
            Return Me._cardLookup
        End Get
        Set(value As String)
            Me._cardLookup = value
        End Set
    End Property

    Public Property receivedByCashierName As String
        Get
            Return Me._receivedByCashierName
        End Get
        Set(value As String)
            Me._receivedByCashierName = value
        End Set
    End Property

    Public Property externalRefID As String
        Get
            Return Me._externalRefID
        End Get
        Set(value As String)
            Me._externalRefID = value
        End Set
    End Property

    Public Property deleted As Boolean
        Get
            Return Me._deleted
        End Get
        Set(value As Boolean)
            Me._deleted = value
        End Set
    End Property
End Class
