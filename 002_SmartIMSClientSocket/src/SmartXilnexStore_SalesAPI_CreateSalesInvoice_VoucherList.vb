''' <summary>
''' Describes one voucher campaign entry: its rule text, redemption limits, dates, images and nested
''' redemption and voucher data. Dates are kept as raw strings and limits as Integer counts, so
''' callers parse or compare them themselves. redemptionType and voucher are instantiated with the
''' object, while clientTypeMappings starts as Nothing.
''' </summary>
Public Class SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList

    Public Property voucherMasterId As String
    Public Property ruleTitle As String
    Public Property ruleDescription As String
    Public Property rewardRuleId As Integer
    Public Property rewardCode As String
    Public Property campaignTarget As Integer
    Public Property ternAndCondition As String
    Public Property isActivate As Boolean
    Public Property childLifeTimeDay As Integer
    ''' <summary>
    ''' The date fields from here down are plain strings with no enforced format, so parsing falls
    ''' to the caller.
    ''' </summary>
    Public Property childLastDate As String
    Public Property createDate As String
    Public Property expiryDate As String
    Public Property activateDate As String
    Public Property childActiveDate As String
    Public Property advancedChildExpiryDate As String
    ''' <summary>
    ''' These two limits and the running count are separate Integers, and nothing here checks
    ''' currentRedemptionCount against either maximum.
    ''' </summary>
    Public Property maxRedemptionPerClient As Integer
    Public Property maxRedemptionPerCampaign As Integer
    Public Property currentRedemptionCount As Integer
    Public Property thumbnailUrl As String
    Public Property thumbnailHqUrl As String
    Public Property photoUrl As String
    Public Property photoHqUrl As String
    Public Property promoRuleId As Integer
    Public Property voucherMasterType As Integer
    Public Property voucherPrefix As String
    Public Property redemptionTypeId As Integer
    Public Property redeemCode As String
    Public Property renewFrequentlyPerClient As Integer
    Public Property displayPriority As Integer
    Public Property redeemQuantity As Integer
    ''' <summary>
    ''' Created with the object so its fields can be read without a null check; the empty
    ''' parentheses are a parameter list, so this is a single object.
    ''' </summary>
    Public Property redemptionType() As New SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList_RedemptionType
    Public Property voucher() As New List(Of SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList_Voucher)
    ''' <summary>
    ''' Not instantiated, so it is Nothing until assigned, unlike the two properties above; it holds
    ''' one mapping, not a list.
    ''' </summary>
    Public Property clientTypeMappings() As SmartXilnexStore_SalesAPI_CreateSalesInvoice_VoucherList_ClientTypeMapping
End Class
