' Holds the state shared by one synchronisation run and the lookups it needs. The batch ID, sync
' ID, fresh-download flag and server data table are plain properties that callers set and read.
' The client socket ID comes from the embedded-database singleton, and it keys both SmartCommand
' queries against the local sync tables. GetSyncTaskByName turns a task's text name into a
' SystemSyncTask value. The InvokeIfRequired helpers let code on a worker thread update a
' DevExpress label and progress bar without touching them off the UI thread.
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports RemObjects.DataAbstract
Imports RemObjects.SDK
Imports System.Timers
Imports SmartIMSClientSocket.RemoteFileService
Imports SmartAccLibrary.FormatModule
Imports UltimateZip
Imports DevExpress.XtraEditors

Public Class SmartSync
    'Global Variable
    Protected FIsFreshDownloadAll As Boolean = False
    Protected FdtServerData As DataTable

    ''' <summary>
    ''' Guid.ToString() returns the 36-character hyphenated form, so Substring(0, 8) keeps only the
    ''' first 8 hex digits before the first hyphen. Each new instance therefore starts with a short
    ''' random ID such as "3f2a9c1b". The interpolation returns that string unchanged.
    ''' </summary>
    Private FSyncProcessBatchID As String = $"{Guid.NewGuid().ToString().Substring(0, 8)}"
    Public Property IsFreshDownloadAll As Boolean
        Get
            Return FIsFreshDownloadAll
        End Get
        Set(value As Boolean)
            FIsFreshDownloadAll = value
        End Set
    End Property
    Public Property dtServerData As DataTable
        Get
            Return FdtServerData
        End Get
        Set(value As DataTable)
            FdtServerData = value
        End Set
    End Property
    Private FAcClientSocketSyncID As String
    Public Property AcClientSocketSyncID As String
        Get
            Return FAcClientSocketSyncID
        End Get
        Set(value As String)
            FAcClientSocketSyncID = value
        End Set
    End Property
    Public Property SyncProcessBatchID As String
        Get
            Return FSyncProcessBatchID
        End Get
        Set(value As String)
            FSyncProcessBatchID = value
        End Set
    End Property
    ''' <summary>
    ''' Read from the singleton on every access rather than cached, so both queries below always use
    ''' the current socket ID.
    ''' </summary>
    Public ReadOnly Property AcClientSocketID As String
        Get
            Return SmartClientEmbeddedDB.Instance().AcClientSocketID
        End Get
    End Property

    ''' <summary>
    ''' Starts the sync ID as an empty string rather than Nothing, so callers can compare it with
    ''' String.Empty.
    ''' </summary>
    Public Sub New()
        AcClientSocketSyncID = String.Empty
    End Sub

    ''' <summary>
    ''' Members without an explicit value count up from AcTax = 1, so POSMenu is 15 and
    ''' XilnexSetting is 43. NONE is declared last but set to 0, which makes it the default value of
    ''' the type. Inserting a member in the middle renumbers every member after it, which matters
    ''' anywhere the numbers are stored.
    ''' </summary>
    Public Enum SystemSyncTask
        AcTax = 1
        CashCount
        CashInOut
        CashSales
        ClientSocketScript
        ConfirmSales
        INCardSetting
        Member
        MIFARESetting
        POSCashCountType
        POSConfiguration
        POSDiscountReason
        POSDiscountType
        POSGHLCardType
        POSMenu
        POSModifier
        POSNews
        POSPaymentType
        POSUser
        Promotion
        Salesman
        StaffMeal
        Stock
        StockImage
        TimeAttendance
        Voucher
        Shoppe2GoStore
        POSUpdate
        POSSetting
        POSReportFormat
        Survey
        Referral
        POSCashBankIn
        Lalamove
        RazerEWallet
        RazerInvoice
        RazerRMS
        POSReceiptEmail
        POSLogCreditCard
        POSLogRazerRMS
        INCardCouponBatch
        POSTerminalShift
        XilnexSetting
        NONE = 0
    End Enum

    ''' <summary>
    ''' Each Case string is spelled exactly as its enum member, so "POSMenu" returns
    ''' SystemSyncTask.POSMenu (15). Any unmatched text, including an empty string or Nothing, falls
    ''' to Case Else and returns NONE. A new enum member needs its own Case here, or its name also
    ''' maps to NONE.
    ''' </summary>
    Public Shared Function GetSyncTaskByName(ByVal paramTaskName As String) As SystemSyncTask

        Dim paraReturn As SystemSyncTask = SystemSyncTask.NONE

        Select paramTaskName

            Case "AcTax" : paraReturn = SystemSyncTask.AcTax
            Case "CashCount" : paraReturn = SystemSyncTask.CashCount
            Case "CashInOut" : paraReturn = SystemSyncTask.CashInOut
            Case "CashSales" : paraReturn = SystemSyncTask.CashSales
            Case "ClientSocketScript" : paraReturn = SystemSyncTask.ClientSocketScript
            Case "ConfirmSales" : paraReturn = SystemSyncTask.ConfirmSales
            Case "INCardSetting" : paraReturn = SystemSyncTask.INCardSetting
            Case "Member" : paraReturn = SystemSyncTask.Member
            Case "MIFARESetting" : paraReturn = SystemSyncTask.MIFARESetting
            Case "POSCashCountType" : paraReturn = SystemSyncTask.POSCashCountType
            Case "POSConfiguration" : paraReturn = SystemSyncTask.POSConfiguration
            Case "POSDiscountReason" : paraReturn = SystemSyncTask.POSDiscountReason
            Case "POSDiscountType" : paraReturn = SystemSyncTask.POSDiscountType
            Case "POSGHLCardType" : paraReturn = SystemSyncTask.POSGHLCardType
            Case "POSMenu" : paraReturn = SystemSyncTask.POSMenu
            Case "POSModifier" : paraReturn = SystemSyncTask.POSModifier
            Case "POSNews" : paraReturn = SystemSyncTask.POSNews
            Case "POSPaymentType" : paraReturn = SystemSyncTask.POSPaymentType
            Case "POSUser" : paraReturn = SystemSyncTask.POSUser
            Case "Promotion" : paraReturn = SystemSyncTask.Promotion
            Case "Salesman" : paraReturn = SystemSyncTask.Salesman
            Case "StaffMeal" : paraReturn = SystemSyncTask.StaffMeal
            Case "Stock" : paraReturn = SystemSyncTask.Stock
            Case "StockImage" : paraReturn = SystemSyncTask.StockImage
            Case "TimeAttendance" : paraReturn = SystemSyncTask.TimeAttendance
            Case "Voucher" : paraReturn = SystemSyncTask.Voucher
            Case "Shoppe2GoStore" : paraReturn = SystemSyncTask.Shoppe2GoStore
            Case "POSUpdate" : paraReturn = SystemSyncTask.POSUpdate
            Case "POSSetting" : paraReturn = SystemSyncTask.POSSetting
            Case "POSReportFormat" : paraReturn = SystemSyncTask.POSReportFormat
            Case "Survey" : paraReturn = SystemSyncTask.Survey
            Case "Referral" : paraReturn = SystemSyncTask.Referral
            Case "POSCashBankIn" : paraReturn = SystemSyncTask.POSCashBankIn
            Case "Lalamove" : paraReturn = SystemSyncTask.Lalamove
            Case "RazerEWallet" : paraReturn = SystemSyncTask.RazerEWallet
            Case "RazerInvoice" : paraReturn = SystemSyncTask.RazerInvoice
            Case "RazerRMS" : paraReturn = SystemSyncTask.RazerRMS
            Case "POSReceiptEmail" : paraReturn = SystemSyncTask.POSReceiptEmail
            Case "POSLogCreditCard" : paraReturn = SystemSyncTask.POSLogCreditCard
            Case "POSLogRazerRMS" : paraReturn = SystemSyncTask.POSLogRazerRMS
            Case "INCardCouponBatch" : paraReturn = SystemSyncTask.INCardCouponBatch
            Case "POSTerminalShift" : paraReturn = SystemSyncTask.POSTerminalShift
            Case "XilnexSetting" : paraReturn = SystemSyncTask.XilnexSetting
            Case Else
                paraReturn = SystemSyncTask.NONE
        End Select

        Return paraReturn

    End Function

    Public Function GetLastSyncDateByType(ByVal enumSyncID As SmartSyncControl.AcClientSocketSyncIDEnum) As DateTime
        ' IsNull swaps a null SyncDate for the current date minus 99 years, so a type that has
        ' never synced returns a very old date and every record counts as newer. A matching row
        ' must already exist, because IsNull covers only a null column, not a missing row.
        Dim cmd = New SmartCommand("Select IsNull(SyncDate,DateAdd(yyyy,-99,GetDate())) As SyncDate From AcClientSocketSQLSyncAs WHERE AcClientSocketSQLID = @AcClientSocketSQLID#s AND AcClientSocketSQLSyncID = @AcClientSocketSQLSyncID#s")

        cmd.SetParameter("AcClientSocketSQLID", AcClientSocketID)
        ' ToString on the enum passes the member name, such as "Stock", so the stored sync IDs
        ' must match the enum names exactly.
        cmd.SetParameter("AcClientSocketSQLSyncID", enumSyncID.ToString())
        Dim objectErrorMsgList As New SmartAccErrMsgList
        Dim dtSource = cmd.ExecuteDataTable(objectErrorMsgList)

        ' Reads the first row only; the socket ID and sync ID are expected to pick out a single
        ' row.
        Return CDate(dtSource.Rows(0)("SyncDate"))

    End Function

    ''' <summary>
    ''' Looks up the company of the current client socket row with the same query pattern and the
    ''' same first-row read.
    ''' </summary>
    Public Function GetCompanyID() As String
        Dim cmd = New SmartCommand("Select AcCompanyID FROM AcClientSocketSQL WHERE AcClientSocketSQLID= @AcClientSocketSQLID#s ")
        cmd.SetParameter("AcClientSocketSQLID", AcClientSocketID)
        Dim objectErrorMsgList As New SmartAccErrMsgList
        Dim dtSource = cmd.ExecuteDataTable(objectErrorMsgList)

        Return CStr(dtSource.Rows(0)("AcCompanyID"))
    End Function

    ''' <summary>
    ''' InvokeRequired is true when the caller is not on the control's UI thread. In that case,
    ''' Invoke runs the assignment on the UI thread and waits for it to finish before returning.
    ''' </summary>
    Protected Sub InvokeIfRequired_lblProgressStatus(param_lblProgressStatus As LabelControl, strText As String)
        If param_lblProgressStatus.InvokeRequired Then
            param_lblProgressStatus.Invoke(Sub() param_lblProgressStatus.Text = strText)
        Else
            param_lblProgressStatus.Text = strText
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling as the label helper, applied to the bar's Position.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetPosition(param_pbarMaster As ProgressBarControl, paramPosition As Integer)
        If param_pbarMaster.InvokeRequired Then
            param_pbarMaster.Invoke(Sub() param_pbarMaster.Position = paramPosition)
        Else
            param_pbarMaster.Position = paramPosition
        End If
    End Sub

    ''' <summary>
    ''' Maximum sits on the DevExpress Properties object, not on the control itself, so it is set
    ''' there through the same marshalling.
    ''' </summary>
    Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(param_pbarMaster As ProgressBarControl, paramMaximum As Integer)
        If param_pbarMaster.InvokeRequired Then
            param_pbarMaster.Invoke(Sub() param_pbarMaster.Properties.Maximum = paramMaximum)
        Else
            param_pbarMaster.Properties.Maximum = paramMaximum
        End If
    End Sub

End Class
