''' <summary>
''' The head-office AcCompanySystemSetting row of one company: the posting accounts, department,
''' job and batch-posting switch that the cash sales upload applies to every sale.
''' </summary>
Public Class SmartCompanySystemSetting

#Region "Properties"
    ''' <summary>
    ''' Each field starts as String.Empty, and callers see that value when the company has no
    ''' AcCompanySystemSetting row.
    ''' </summary>
    Private FAcAccountDepartmentID As String = String.Empty
    Public ReadOnly Property AcAccountDepartmentID As String
        Get
            Return FAcAccountDepartmentID
        End Get
    End Property

    Private FAcAccountJobID As String = String.Empty
    Public ReadOnly Property AcAccountJobID As String
        Get
            Return FAcAccountJobID
        End Get
    End Property

    Private FAccountNoBankCharge As String = String.Empty
    Public ReadOnly Property AccountNoBankCharge As String
        Get
            Return FAccountNoBankCharge
        End Get
    End Property

    Private FAccountNoServiceCharge As String = String.Empty
    Public ReadOnly Property AccountNoServiceCharge As String
        Get
            Return FAccountNoServiceCharge
        End Get
    End Property

    Private FAccountNoSalesDiscount As String = String.Empty
    Public ReadOnly Property AccountNoSalesDiscount As String
        Get
            Return FAccountNoSalesDiscount
        End Get
    End Property

    Private FAccountNoSalesTax As String = String.Empty
    Public ReadOnly Property AccountNoSalesTax As String
        Get
            Return FAccountNoSalesTax
        End Get
    End Property

    Private FAccountNoRoundCent As String = String.Empty
    Public ReadOnly Property AccountNoRoundCent As String
        Get
            Return FAccountNoRoundCent
        End Get
    End Property

    Private FAccountNoOtherBalance As String = String.Empty
    Public ReadOnly Property AccountNoOtherBalance As String
        Get
            Return FAccountNoOtherBalance
        End Get
    End Property

    Private FAccountNoSalesCashCollect As String = String.Empty
    Public ReadOnly Property AccountNoSalesCashCollect As String
        Get
            Return FAccountNoSalesCashCollect
        End Get
    End Property

    Private FAccountNoServiceChargeSVT As String = String.Empty
    Public ReadOnly Property AccountNoServiceChargeSVT As String
        Get
            Return FAccountNoServiceChargeSVT
        End Get
    End Property

    Private FAccountNoServiceChargeGST As String = String.Empty
    Public ReadOnly Property AccountNoServiceChargeGST As String
        Get
            Return FAccountNoServiceChargeGST
        End Get
    End Property

    Private FAccountNoGSTOutputControl As String = String.Empty
    Public ReadOnly Property AccountNoGSTOutputControl As String
        Get
            Return FAccountNoGSTOutputControl
        End Get
    End Property

    Private FAccountNoSVTOutputControl As String = String.Empty
    Public ReadOnly Property AccountNoSVTOutputControl As String
        Get
            Return FAccountNoSVTOutputControl
        End Get
    End Property

    Private FAccountNoSales As String = String.Empty
    Public ReadOnly Property AccountNoSales As String
        Get
            Return FAccountNoSales
        End Get
    End Property

    Private FAccountNoSalesReturn As String = String.Empty
    Public ReadOnly Property AccountNoSalesReturn As String
        Get
            Return FAccountNoSalesReturn
        End Get
    End Property

    ''' <summary>
    ''' This flag defaults to False; only a stored value of exactly "Y" turns it on.
    ''' </summary>
    Private FIsEnabledBatchPostingPOSCashSales As Boolean = False
    Public ReadOnly Property IsEnabledBatchPostingPOSCashSales As Boolean
        Get
            Return FIsEnabledBatchPostingPOSCashSales
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Reads the company's row from head office. A failed read raises its error text; a company
    ''' without a row keeps empty accounts and batch posting off.
    ''' </summary>
    Public Sub New(ByVal AcCompanyID As String)
        ' ExecuteDataTable records failures in eRsc rather than throwing them. The count must
        ' therefore be checked before dt is trusted.
        Dim eRsc As New SmartAccErrMsgList
        ' The company id is bound through SetParameter rather than joined into the SQL text, so
        ' quotes in an id cannot change the statement.
        Dim cmd As New SmartCommand("SELECT * FROM AcCompanySystemSetting WHERE AcCompanyID = @AcCompanyID#s")
        cmd.SetParameter("AcCompanyID", AcCompanyID)
        Dim dt As DataTable = cmd.ExecuteDataTable(eRsc)
        ' A failed query raises one exception that carries all the collected error text. The
        ' constructor then never returns a half-filled setting object.
        If eRsc.Count > 0 Then
            Throw New Exception(eRsc.Text)
        End If
        ' An unknown company is not an error here. The constructor returns with every account
        ' empty and batch posting off, so callers must check the values they need.
        If dt.Rows.Count = 0 Then
            Exit Sub
        End If

        ' Only the first row is read; if several rows share the company id, the others are
        ' ignored.
        With dt.Rows(0)
            ' ToString turns a DBNull column into an empty string. A null account in the table
            ' therefore looks the same as a missing row.
            FAcAccountDepartmentID = .Item("AcAccountDepartmentID").ToString
            FAcAccountJobID = .Item("AcAccountJobID").ToString
            FAccountNoBankCharge = .Item("AccountNoBankCharge").ToString
            FAccountNoServiceCharge = .Item("AccountNoServiceCharge").ToString
            FAccountNoSalesDiscount = .Item("AccountNoSalesDiscount").ToString
            FAccountNoSalesTax = .Item("AccountNoSalesTax").ToString
            FAccountNoRoundCent = .Item("AccountNoRoundCent").ToString
            FAccountNoOtherBalance = .Item("AccountNoOtherBalance").ToString
            FAccountNoSalesCashCollect = .Item("AccountNoSalesCashCollect").ToString
            FAccountNoServiceChargeSVT = .Item("AccountNoServiceChargeSVT").ToString
            FAccountNoServiceChargeGST = .Item("AccountNoServiceChargeGST").ToString
            FAccountNoGSTOutputControl = .Item("AccountNoGSTOutputControl").ToString
            FAccountNoSVTOutputControl = .Item("AccountNoSVTOutputControl").ToString
            FAccountNoSales = .Item("AccountNoSales").ToString
            FAccountNoSalesReturn = .Item("AccountNoSalesReturn").ToString
            ' The comparison is exact and case-sensitive, so "y", "Yes", "N" or a null column all
            ' leave batch posting off.
            FIsEnabledBatchPostingPOSCashSales = .Item("IsEnabledBatchPostingPOSCashSales").ToString.Equals("Y")
        End With
    End Sub
#End Region

End Class
