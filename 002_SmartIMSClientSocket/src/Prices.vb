''' <summary>
''' Holds a set of price values, each behind a plain get/set property over its own private field,
''' with no shared state, checks or required call order. Seven of the prices are kept as strings and
''' stored exactly as assigned, without parsing or format checks. Cost alone is numeric.
''' </summary>
Public Class Prices
    ''' <summary>
    ''' The string price fields stay Nothing until a caller assigns them, so readers must allow for
    ''' unset values.
    ''' </summary>
    Private _manufacturerPrice As String
    Private _salePrice As String
    Private _employeePrice As String
    Private _wholesalePrice As String

    Private _customPrice As String
    Private _webPrice As String
    Private _webDealerPrice As String
    ''' <summary>
    ''' As a Single, cost defaults to 0 rather than Nothing, so an unset cost looks the same as a
    ''' cost of zero.
    ''' </summary>
    Private _cost As Single
    Public Property manufacturerPrice As String
        Get
            Return _manufacturerPrice
        End Get
        Set(value As String)
            _manufacturerPrice = value
        End Set
    End Property
    Public Property salePrice As String
        Get
            Return _salePrice
        End Get
        Set(value As String)
            _salePrice = value
        End Set
    End Property
    Public Property employeePrice As String
        Get
            Return _employeePrice
        End Get
        Set(value As String)
            _employeePrice = value
        End Set
    End Property
    Public Property wholesalePrice As String
        Get
            Return _wholesalePrice
        End Get
        Set(value As String)
            _wholesalePrice = value
        End Set
    End Property
    Public Property customPrice As String
        Get
            Return _customPrice
        End Get
        Set(value As String)
            _customPrice = value
        End Set
    End Property
    Public Property webPrice As String
        Get
            Return _webPrice
        End Get
        Set(value As String)
            _webPrice = value
        End Set
    End Property
    Public Property webDealerPrice As String
        Get
            Return _webDealerPrice
        End Get
        Set(value As String)
            _webDealerPrice = value
        End Set
    End Property
    ''' <summary>
    ''' Single holds about seven significant digits, so large or finely divided amounts may round.
    ''' </summary>
    Public Property cost As Single
        Get
            Return _cost
        End Get
        Set(value As Single)
            _cost = value
        End Set
    End Property
End Class
