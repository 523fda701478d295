' Defines plain data classes for a sales service: a voucher record, a request holder for looking
' up one sale by id, and the reply to that lookup. The request's id is turned into a relative
' endpoint path, and the reply wraps the found sale under status and message fields. None of the
' classes has methods, so any serialization or sending is done by other code.
Option Strict On
Option Explicit On
Option Infer Off


''' <summary>
''' One voucher entry from a sales invoice, holding redemption, external-issue and lock details;
''' every date field is kept as an uninterpreted string.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList_Voucher
#Region "Class Properties Declaration"
	Public Property id As String
	Public Property redemptionOutlet As String
	Public Property clientId As String
	Public Property voucherNumber As String
	Public Property salesId As String
	Public Property paymentId As String
	''' <summary>
	''' Amounts here are Integer, so any fractional value cannot be stored in this field.
	''' </summary>
	Public Property paymentAmount As Integer

	Public Property promotionType As String
	Public Property issueBy As String
	Public Property voucherDate As String
	Public Property generationSalesId As String
	Public Property isRedeemed As Boolean
	Public Property groupName As String
	Public Property isActivation As Boolean
    Public Property voucherDescription As String
    Public Property outlet As String
    Public Property expiryDate As String
    Public Property openClientId As String
    Public Property performType As String
    Public Property performRemark As String
    Public Property performDate As String
    Public Property effectiveDate As String
    Public Property isApiVoucher As Boolean
    Public Property cardNumber As String
    Public Property voucherMasterId As Integer
    Public Property requireHideDate As Boolean
    Public Property externalSalesID As String
    Public Property externalTitle As String
    Public Property externalDescription As String
    Public Property externalRedeemOnlineOnly As Boolean
    Public Property externalRedeemUrl As String
    Public Property externalRedeemOutletID As String
    Public Property externalRedeemOutletName As String
    Public Property externalRedeemSalesAmount As Integer
    Public Property externalGenerateOutletID As String
    Public Property externalGenerateOutletName As String
    Public Property externalGenerateSalesAmount As Integer
    Public Property externalGenerateReferenceNo As String
    Public Property voucherValue As Integer
    ''' <summary>
    ''' Created with New, so it is not Nothing unless it is replaced.
    ''' </summary>
    Public Property redemptionTypeDTO As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList_RedemptionType
    Public Property isLock As Boolean
    Public Property lockExpiredOn As String
    Public Property lockByClientID As Integer
    Public Property lockByOutletID As String
    Public Property isTransferredVoucher As Boolean

#End Region

#Region "Public Method Declaration"

#End Region
End Class
''' <summary>
''' Holds the id used to build the path of a single-sale lookup.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_GetSalesByID_Params
#Region "API End Point"
    Public ReadOnly Property APIEndPoint As String
        Get
            ' Inserts id as is, with no escaping: "S100" gives "/logic/v2/sales/S100", and a
            ' Nothing id leaves an empty segment.
            Return $"/logic/v2/sales/{id}"
        End Get
    End Property
#End Region

#Region "Class Properties Declaration"
    Public Property id As String

#End Region

#Region "Public Method Declaration"

#End Region
End Class


Public Class SmartXilnexStore_SalesAPI_GetSalesByID_Response
#Region "Class Properties Declaration"
    Public Property ok As String
    Public Property status As String
    Public Property warning As String
    ''' <summary>
    ''' Brackets let Error, a reserved word, serve as the property name.
    ''' </summary>
    Public Property [error] As String
    ''' <summary>
    ''' Created with New, so the sale header is present even before data is filled in.
    ''' </summary>
    Public Property data As New SmartXilnexStore_SalesAPI_GetSalesByID_Response_Header

#End Region

#Region "Public Method Declaration"

#End Region
End Class
