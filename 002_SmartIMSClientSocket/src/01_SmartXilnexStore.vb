' Holds one store's API connection settings, loaded from a database row, along with the data
' shapes for a voucher redemption call: the request body, the endpoint path and the response. The
' classes share no state. The voucher classes use lowercase property names, so a serializer that
' keeps names unchanged writes them as they stand.
Imports System.Xml.Serialization
Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Imports SmartAccLibrary.SmartAccFrontEnd
Imports SmartAccLibrary.SmartAccFrontEnd.FrontEndEngine
Imports SmartAccLibrary.SmartAccFrontEnd.ValueSetting
Imports SmartAccLibrary.SmartAccFrontEnd.ControlManagement


Public Class SmartXilnexStore

    Public Property AcXilnexStoreID As String = String.Empty
    Public Property AcXilnexStoreDesc As String = String.Empty
    Public Property AcCompanyID As String = String.Empty
    ''' <summary>
    ''' Stays "Y" only when the parameterless constructor is used. The DataRow constructor
    ''' overwrites it.
    ''' </summary>
    Public Property IsActive As String = "Y"

    Public Property XilnexAPIUrl As String = "https://api.xilnex.com/logic/v2"
    Public Property XilnexAPIKeyAppID As String = String.Empty
    Public Property XilnexAPIKeyToken As String = String.Empty
    Public Property XilnexAPIKeyAuth As String = String.Empty
    Public Property XilnexAPIKeyIdempotencyKey As String = String.Empty

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each named column must exist in the row, or the indexer throws. A DBNull column becomes an
    ''' empty string through ToString, replacing the defaults, including the base URL and "Y".
    ''' </summary>
    Public Sub New(ByVal oRow As DataRow)
        Me.AcXilnexStoreID = oRow("AcXilnexStoreID").ToString()
        Me.AcXilnexStoreDesc = oRow("AcXilnexStoreDesc").ToString()
        Me.AcCompanyID = oRow("AcCompanyID").ToString()
        Me.IsActive = oRow("IsActive").ToString()
        Me.XilnexAPIUrl = oRow("XilnexAPIUrl").ToString()
        Me.XilnexAPIKeyAppID = oRow("XilnexAPIKeyAppID").ToString()
        Me.XilnexAPIKeyToken = oRow("XilnexAPIKeyToken").ToString()
        Me.XilnexAPIKeyAuth = oRow("XilnexAPIKeyAuth").ToString()
        Me.XilnexAPIKeyIdempotencyKey = oRow("XilnexAPIKeyIdempotencyKey").ToString()
    End Sub

End Class

Public Class SmartXilnexStore_VoucherAPI_Redeem

    ''' <summary>
    ''' Starts as an empty list, so callers can add vouchers without a null check.
    ''' </summary>
    Public Property vouchers As New List(Of SmartXilnexStore_VoucherAPI_Redeem_Data)

End Class

Public Class SmartXilnexStore_VoucherAPI_Redeem_Data

    Public Property id As String
    Public Property clientId As String
    Public Property salesId As String
    Public Property externalSalesID As String
    Public Property redemptionOutlet As String
    Public Property isRedeemed As String
    Public Property voucherNumber As String
   
    Public Sub New()
    End Sub


End Class
Public Class SmartXilnexStore_VoucherAPI_Redeem_Params

    ReadOnly Property APIEndPoint As String
        Get
            ' The path is given from the host root. It already begins with the version segment and
            ' ends with a slash.
            Return "/logic/v2/redemptionvoucher/voucher/redeem/"
        End Get
    End Property

    Public Sub New()
    End Sub


End Class
Public Class SmartXilnexStore_VoucherAPI_Redeem_Response

    Public Property ok As String
    Public Property status As String
    Public Property warning As String
    Public Property [error] As String

    ''' <summary>
    ''' Kept as a single string rather than a nested object.
    ''' </summary>
    Public Property data As String

    Public Sub New()
    End Sub


End Class
