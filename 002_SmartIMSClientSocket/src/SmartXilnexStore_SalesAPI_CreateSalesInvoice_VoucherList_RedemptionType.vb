''' <summary>
''' Describes how a voucher campaign is redeemed: cash or point value, per-transaction use limits,
''' validity window, code format and third-party provider settings, along with its own list of
''' vouchers.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList_RedemptionType
    Public Property id As String
#Region "Voucher"
    ''' <summary>
    ''' Stored as String here, while the parent entry's redemptionTypeId is Integer, so matching the
    ''' two needs a conversion.
    ''' </summary>
    Public Property redemptionTypeId As String
    Public Property redemptionName As String
    Public Property cashValue As Integer
    Public Property pointToDeduct As Integer
    Public Property itemId As Integer
    Public Property maxUsePerTransaction As Integer
    Public Property reusable As Boolean
    Public Property type As Integer
    Public Property voucherType As String
    Public Property periodOfValidVoucher As Integer
    Public Property defaultLength As Integer
    Public Property redemptionCode As String
    Public Property groupName As String
    Public Property prefix As String
    Public Property devotedVoucher As Boolean
    Public Property enforceRemark As Boolean
    ''' <summary>
    ''' The validity bounds are raw strings, so range checks require parsing them first.
    ''' </summary>
    Public Property startDate As String
    Public Property endDate As String
    Public Property description As String
    Public Property redemptionApiKey As String
    Public Property isCentralizedVoucher As Boolean
    Public Property isThirdParty As Boolean
    Public Property providerName As String
    Public Property thirdPartyCampaignID As Integer
    ''' <summary>
    ''' Starts as an empty list, so callers can iterate or add without a null check.
    ''' </summary>
    Public Property listVoucher() As New List(Of SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList_Voucher)
    Public Property applyMethod As String

    Public Property thirdPartyIsRequiredXilnexControl As Boolean
    Public Property thirdPartyIsRequiredXilnexVoucherDate As Boolean
#End Region
End Class
