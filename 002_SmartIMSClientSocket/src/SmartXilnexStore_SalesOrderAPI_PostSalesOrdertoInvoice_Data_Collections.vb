''' <summary>
''' Has the same members, types and constructor as the Collection class but is a separate class. A
''' change made to one is not mirrored in the other, so both must be edited together to keep the
''' same JSON shape.
''' </summary>
Public Class SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collections

    ''' <summary>
    ''' Backing fields start at their type defaults: Nothing for each String, and for the card until
    ''' the constructor runs; 0 for numbers; False for Booleans. Every property reads and writes one
    ''' of these with no check.
    ''' </summary>
    Private _id As String
    Private _clientId As String
    Private _invoiceId As String
    Private _amount As Double
    Private _method As String
    ''' <summary>
    ''' The constructor sets this to a fresh card object, so each instance owns its own card unless
    ''' a caller assigns one that another instance also holds.
    ''' </summary>
    Private _xCard As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard
    Private _reference As String
    Private _outlet As String
    Private _paymentDate As String
    Private _isVoid As Boolean
    ''' <summary>
    ''' An Integer holds no fraction, so a rate such as 2.5 cannot be stored. Converting it with
    ''' CInt gives 2, because Visual Basic rounds halves to the even number.
    ''' </summary>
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
    ''' <summary>
    ''' declarationSessionId and eodLogId are Integers too, so a missing or unset value reads as 0
    ''' rather than as absent.
    ''' </summary>
    Private _declarationSessionId As Integer
    Private _eodLogId As Integer
    Private _isDeposit As Boolean
    Private _salesOrderId As String
    ''' <summary>
    ''' cardType, cardType2 and cardType3 are three independent strings, and setting one never fills
    ''' or clears the others.
    ''' </summary>
    Private _cardType2 As String
    Private _cardType3 As String
    Private _businessDate As String
    Private _internalReferenceId As String
    Private _availableBalance As Double
    Private _usedDate As String
    Private _prepaidCardNumber As String
    Private _prepaidReferenceNumber As String
    ''' <summary>
    ''' This is 0 when never set, so any amount multiplied by it comes out as 0.
    ''' </summary>
    Private _exchangeRate As Double
    Private _currencyCode As String
    Private _cardLookup As String
    Private _receivedByCashierName As String
    Private _externalRefID As String
    Private _deleted As Boolean

    ''' <summary>
    ''' Like Collection, this creates xCard up front so a new instance never holds a Nothing card. A
    ''' caller can still set xCard to Nothing afterwards.
    ''' </summary>
    Public Sub New()
        ' This assigns through the property setter rather than the field. Both end in _xCard, but
        ' any logic placed in the setter also runs during construction.
        xCard = New SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard()
    End Sub

    ''' <summary>
    ''' Under Newtonsoft.Json's default settings, property names are used as JSON keys verbatim.
    ''' Renaming or recasing a property changes the key sent, and diverges from the matching
    ''' Collection property.
    ''' </summary>
    Public Property id As String
        Get
            ' The getter returns the stored text with no trimming or check. A never-set id is
            ' Nothing, which Newtonsoft.Json writes as a null value under its default settings.
            Return Me._id
        End Get
        Set(value As String)
            ' The setter accepts any string, including Nothing or an empty string, and nothing
            ' here checks for duplicate ids across instances.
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

    ''' <summary>
    ''' amount, tenderAmount and change are Double and carry binary rounding; for example, 0.1 + 0.2
    ''' gives 0.30000000000000004. Round to currency precision before comparing or summing.
    ''' </summary>
    Public Property amount As Double
        Get
            Return Me._amount
        End Get
        Set(value As Double)
            ' The value is stored without rounding or a sign check, so a negative or NaN amount is
            ' held as given.
            Me._amount = value
        End Set
    End Property

    Public Property method As String
        Get
            Return Me._method
        End Get
        Set(value As String)
            ' The method is free text, and no list of allowed values is checked here.
            Me._method = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same card type as Collection, so edits to that type affect both classes.
    ''' </summary>
    Public Property xCard As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard

        Get
            ' The getter returns the card object itself, not a copy, so changing members on the
            ' returned card changes this instance's card.
            Return Me._xCard
        End Get
        Set(value As SmartXilnexStore_SalesOrderAPI_PostSalesOrdertoInvoice_Data_Collection_Xcard)
            ' The setter accepts Nothing. After that, reading any member through xCard throws
            ' NullReferenceException.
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

    ''' <summary>
    ''' Dates are plain strings with no parsing or format check here. Whatever text is assigned is
    ''' what is held and returned.
    ''' </summary>
    Public Property paymentDate As String
        Get
            Return Me._paymentDate
        End Get
        Set(value As String)
            ' Two texts naming the same day in different formats are held as different values.
            ' Nothing normalises them, so comparing paymentDate values is a string comparison.
            Me._paymentDate = value
        End Set
    End Property

    ''' <summary>
    ''' isVoid, isDeposit and deleted default to False, and the Integer members default to 0, when
    ''' never set. Those defaults look the same as values set on purpose.
    ''' </summary>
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
            ' Negative and zero rates are accepted alike, with no range check.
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

    ''' <summary>
    ''' tenderAmount and change are stored independently, and nothing here computes one from the
    ''' other. With tender 50 and amount 42.5, change stays 0 until it is set to 7.5.
    ''' </summary>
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
            ' availableBalance is stored as given. Nothing here compares it to amount or stops it
            ' going below zero.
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
            ' The currency code is held as any text. Nothing pairs it with exchangeRate or checks
            ' its format.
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
            ' The key is written as externalRefID, with "ID" in capitals, unlike
            ' internalReferenceId. When deserializing, Newtonsoft.Json falls back to a
            ' case-insensitive match, so an input key of externalRefId still fills this property.
            Me._externalRefID = value
        End Set
    End Property

    Public Property deleted As Boolean
        Get
            Return Me._deleted
        End Get
        Set(value As Boolean)
            ' deleted is a plain flag. Setting it True removes nothing and leaves every other
            ' property unchanged.
            Me._deleted = value
        End Set
    End Property
End Class
