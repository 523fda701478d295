''' <summary>
''' SmartSync holds the state of one synchronisation run: a fresh-download-all flag, a table of
''' server data, a short batch ID and a sync ID. It also supplies the helpers that sync tasks share.
''' GetSyncTaskByName turns a task name into a SystemSyncTask. GetLastSyncDateByType and
''' GetCompanyID query the client socket tables, using the AcClientSocketID read from the
''' SmartClientEmbeddedDB singleton. The protected InvokeIfRequired_ methods update DevExpress label
''' and progress bar controls from any thread by marshalling the change onto the control's owning
''' thread.
''' </summary>
Public Class SmartSync
  Protected FIsFreshDownloadAll As Boolean = False
  Protected FdtServerData As DataTable
  ''' <summary>
  ''' Each instance gets its own batch ID at construction: the first 8 characters of a new GUID
  ''' string, so "3f2a9c1d-7b..." becomes "3f2a9c1d". The setter can replace it.
  ''' </summary>
  Private FSyncProcessBatchID As String = String.Format("{0}", Guid.NewGuid.ToString.Substring(0, 8))
  ''' <summary>
  ''' Stays empty until a caller assigns it through AcClientSocketSyncID.
  ''' </summary>
  Private FAcClientSocketSyncID As String = String.Empty

  ''' <summary>
  ''' Every member except NONE has a name string that GetSyncTaskByName maps to it. NONE marks an
  ''' unrecognised name.
  ''' </summary>
  Public Enum SystemSyncTask
    NONE
    AcTax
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
    POSReportFormat
    INCardCouponBatch
    POSLogCreditCard
    Notice2GoStore
    POSEReceipt
    RazerRMS
    POSLogRazerRMS
    RazerInvoice
    POSSetting
    EInvoiceSetting
    GrabFoodMenuBatch
  End Enum
  ''' <summary>
  ''' Maps an exact task name to its enum member, so "POSMenu" gives POSMenu. Any unlisted string,
  ''' including an empty string or Nothing, falls through to NONE.
  ''' </summary>
  Public Shared Function GetSyncTaskByName(paramTaskName As String) As SystemSyncTask
    GetSyncTaskByName = SystemSyncTask.NONE
    Select Case paramTaskName
      Case "AcTax"
        GetSyncTaskByName = SystemSyncTask.AcTax
      Case "CashCount"
        GetSyncTaskByName = SystemSyncTask.CashCount
      Case "CashInOut"
        GetSyncTaskByName = SystemSyncTask.CashInOut
      Case "CashSales"
        GetSyncTaskByName = SystemSyncTask.CashSales
      Case "ClientSocketScript"
        GetSyncTaskByName = SystemSyncTask.ClientSocketScript
      Case "ConfirmSales"
        GetSyncTaskByName = SystemSyncTask.ConfirmSales
      Case "INCardSetting"
        GetSyncTaskByName = SystemSyncTask.INCardSetting
      Case "Member"
        GetSyncTaskByName = SystemSyncTask.Member
      Case "MIFARESetting"
        GetSyncTaskByName = SystemSyncTask.MIFARESetting
      Case "POSCashCountType"
        GetSyncTaskByName = SystemSyncTask.POSCashCountType
      Case "POSConfiguration"
        GetSyncTaskByName = SystemSyncTask.POSConfiguration
      Case "POSDiscountReason"
        GetSyncTaskByName = SystemSyncTask.POSDiscountReason
      Case "POSDiscountType"
        GetSyncTaskByName = SystemSyncTask.POSDiscountType
      Case "POSGHLCardType"
        GetSyncTaskByName = SystemSyncTask.POSGHLCardType
      Case "POSMenu"
        GetSyncTaskByName = SystemSyncTask.POSMenu
      Case "POSModifier"
        GetSyncTaskByName = SystemSyncTask.POSModifier
      Case "POSNews"
        GetSyncTaskByName = SystemSyncTask.POSNews
      Case "POSPaymentType"
        GetSyncTaskByName = SystemSyncTask.POSPaymentType
      Case "POSUser"
        GetSyncTaskByName = SystemSyncTask.POSUser
      Case "Promotion"
        GetSyncTaskByName = SystemSyncTask.Promotion
      Case "Salesman"
        GetSyncTaskByName = SystemSyncTask.Salesman
      Case "StaffMeal"
        GetSyncTaskByName = SystemSyncTask.StaffMeal
      Case "Stock"
        GetSyncTaskByName = SystemSyncTask.Stock
      Case "StockImage"
        GetSyncTaskByName = SystemSyncTask.StockImage
      Case "TimeAttendance"
        GetSyncTaskByName = SystemSyncTask.TimeAttendance
      Case "Voucher"
        GetSyncTaskByName = SystemSyncTask.Voucher
      Case "Shoppe2GoStore"
        GetSyncTaskByName = SystemSyncTask.Shoppe2GoStore
      Case "POSReportFormat"
        GetSyncTaskByName = SystemSyncTask.POSReportFormat
      Case "INCardCouponBatch"
        GetSyncTaskByName = SystemSyncTask.INCardCouponBatch
      Case "POSLogCreditCard"
        GetSyncTaskByName = SystemSyncTask.POSLogCreditCard
      Case "Notice2GoStore"
        GetSyncTaskByName = SystemSyncTask.Notice2GoStore
      Case "POSEReceipt"
        GetSyncTaskByName = SystemSyncTask.POSEReceipt
      Case "RazerRMS"
        GetSyncTaskByName = SystemSyncTask.RazerRMS
      Case "POSLogRazerRMS"
        GetSyncTaskByName = SystemSyncTask.POSLogRazerRMS
      Case "RazerInvoice"
        GetSyncTaskByName = SystemSyncTask.RazerInvoice
      Case "POSSetting"
        GetSyncTaskByName = SystemSyncTask.POSSetting
      Case "EInvoiceSetting"
        GetSyncTaskByName = SystemSyncTask.EInvoiceSetting
      Case "GrabFoodMenuBatch"
        GetSyncTaskByName = SystemSyncTask.GrabFoodMenuBatch
      Case Else
        GetSyncTaskByName = SystemSyncTask.NONE
    End Select
  End Function

#Region "declare properties"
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
  ''' Not cached: each read goes to the SmartClientEmbeddedDB singleton, so the value follows
  ''' whatever that instance currently holds.
  ''' </summary>
  Public ReadOnly Property AcClientSocketID As String
    Get
      Return SmartClientEmbeddedDB.Instance.AcClientSocketID
    End Get
  End Property
#End Region


  ''' <summary>
  ''' The sync ID column is matched against the enum member's name produced by ToString. When the
  ''' stored SyncDate is NULL, the query returns the server's current time minus 99 years, so every
  ''' record compares as newer than the last sync.
  ''' </summary>
  Public Function GetLastSyncDateByType(ByVal enumSyncID As SmartSyncControl.AcClientSocketSyncIDEnum) As DateTime
    Dim strSQL As String = "Select IsNull(SyncDate,DateAdd(yyyy,-99,GetDate())) As SyncDate " & _
                          "From AcClientSocketSQLSyncAs " & _
                          "WHERE AcClientSocketSQLID = @AcClientSocketSQLID#s " & _
                          "AND AcClientSocketSQLSyncID = @AcClientSocketSQLSyncID#s"
    Dim cmd As SmartCommand = New SmartCommand(strSQL)
    cmd.SetParameter("AcClientSocketSQLID", AcClientSocketID)
    cmd.SetParameter("AcClientSocketSQLSyncID", enumSyncID.ToString)
    Dim iSM As New SmartAccErrMsgList
    ' Rows(0) throws when no row matches this client socket and sync ID, so a missing tracking row
    ' surfaces as an exception, not a default date.
    Return CDate(cmd.ExecuteDataTable(iSM).Rows(0).Item("SyncDate"))
  End Function
  '=================================================================================
  Public Function GetCompanyID() As String
    Dim strSQL As String = "Select AcCompanyID " & _
                          "FROM AcClientSocketSQL " & _
                          "WHERE AcClientSocketSQLID= @AcClientSocketSQLID#s "
    Dim cmd As SmartCommand = New SmartCommand(strSQL)
    cmd.SetParameter("AcClientSocketSQLID", AcClientSocketID)
    Dim iSM As New SmartAccErrMsgList
    Return CStr(cmd.ExecuteDataTable(iSM).Rows(0).Item("AcCompanyID"))
  End Function

#Region "declare methods"

  ''' <summary>
  ''' When called from a worker thread, Invoke runs the text change on the label's UI thread and
  ''' blocks until it finishes. On the UI thread the text is set directly.
  ''' </summary>
  Protected Sub InvokeIfRequired_lblProgressStatus(ByVal param_lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByVal strText As String)
    If param_lblProgressStatus.InvokeRequired Then
      param_lblProgressStatus.Invoke(New MethodInvoker(Sub() param_lblProgressStatus.Text = strText))
    Else
      param_lblProgressStatus.Text = strText
    End If
  End Sub
  ''' <summary>
  ''' The same marshalling applies to the progress bar position: a worker thread waits until the UI
  ''' thread has applied it.
  ''' </summary>
  Protected Sub InvokeIfRequired_pbarMaster_SetPosition(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramPosition As Integer)
    If param_pbarMaster.InvokeRequired Then
      param_pbarMaster.Invoke(New MethodInvoker(Sub() param_pbarMaster.Position = paramPosition))
    Else
      param_pbarMaster.Position = paramPosition
    End If
  End Sub
  ''' <summary>
  ''' Sets the bar's Maximum through Properties, marshalled to the UI thread the same way as the
  ''' position setter.
  ''' </summary>
  Protected Sub InvokeIfRequired_pbarMaster_SetMaximum(ByVal param_pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal paramMaximum As Integer)
    If param_pbarMaster.InvokeRequired Then
      param_pbarMaster.Invoke(New MethodInvoker(Sub() param_pbarMaster.Properties.Maximum = paramMaximum))

    Else
      param_pbarMaster.Properties.Maximum = paramMaximum
    End If
  End Sub


#End Region

End Class
