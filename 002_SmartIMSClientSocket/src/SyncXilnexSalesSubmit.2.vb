' Resends pending POS records to Xilnex. It reads local submit tables for rows that have not been
' acknowledged yet and passes each document number to SmartXilnexProcessManager. SynchronizeData
' first looks up the company, location and terminal IDs for the client socket. Only when that
' lookup succeeds does it run its resubmit passes in a fixed order: sales, vouchers, shipments,
' sales-order creation, then sales-order cancellation. Each pass catches its own exceptions and
' adds them to the shared error list, so a failing pass does not stop the passes after it.
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

Public Class SyncXilnexSalesSubmit
    Inherits SmartSync

    ''' <summary>
    ''' Company, location and terminal IDs for AcClientSocketID, filled through ByRef arguments by
    ''' the lookup in SynchronizeData; they stay empty until that lookup runs.
    ''' </summary>
    Private FAcCompanyID As String = String.Empty
    Private FAcLocationID As String = String.Empty
    Private FAcTerminalID As String = String.Empty

    ''' <summary>
    ''' IsFreshDownloadAll comes from SmartSync; the constructor only records the flag.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' The start and end log entries share one title that includes SyncProcessBatchID, so the
        ' entries of a single run can be matched.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS Data Backup Upload", SyncProcessBatchID), "", "")

        ' When this lookup returns False, no pass runs and a single error message is recorded
        ' instead.
        If SmartSQLClient.Instance.GetCompanyLocationTerminalByClientSocketID(AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID) = True Then
            DoResubmit_XilnexSales(pbarMaster,  lblProgressStatus, eRscMaster)
            DoResubmit_XilnexVoucher(pbarMaster,  lblProgressStatus, eRscMaster)
            DoResubmit_XilnexShipment(pbarMaster,  lblProgressStatus, eRscMaster)
            DoResubmit_XilnexCreateSalesOrder(pbarMaster,  lblProgressStatus, eRscMaster)
            DoResubmit_XilnexCancelSalesOrder(pbarMaster,  lblProgressStatus, eRscMaster)
        Else
            eRscMaster.Add("Failed to get Company ID; Location ID; Terminal ID from DynaMod.")
        End If

        ' If any pass added an error, the end entry carries the collected error text and the plain
        ' "End" entry below is skipped.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog("End" & ControlChars.NewLine & eRscMaster.Text, String.Format("{0} ({1})", "POS Data Backup Upload", SyncProcessBatchID), "", "")
            Exit Sub
        End If
        SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS Data Backup Upload", SyncProcessBatchID), "", "")
    End Sub


    ''' <summary>
    ''' A sale is pending only while both XilnexDocumentNo and ResponseStatus are null or empty, so
    ''' a row with either value is never resent. Each pending DocumentNo is submitted one at a time.
    ''' </summary>
    Private Sub DoResubmit_XilnexSales(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim e As New SmartAccErrMsgList
        Try
            Dim myXilnexProcessManager As New SmartXilnexProcessManager()
            Dim eReturn As New SmartAccErrMsgList
            Dim sqlStr As String = "Select axss.DocumentNo, axss.LastSubmitedTime  from AcXilnexSalesSubmit axss  " & _
                                   " where IsNull(XilnexDocumentNo,'') = '' and IsNull(ResponseStatus,'') = '' "

            Dim sqlCmd As New SmartSQLClientCommand(sqlStr)
            Dim dtPending As DataTable = sqlCmd.ExecuteDataTable(eReturn)

            For Each dr As DataRow In dtPending.Rows
                myXilnexProcessManager.XilnexSalesSubmit(dr.Item("DocumentNo").ToString())
            Next
        Catch ex As Exception
            ' An exception leaves the loop, so the remaining rows of this pass wait for a later
            ' run. The message goes into the master list and SynchronizeData continues with the
            ' next pass.
            e.Add(ex.ToString)
            erscMaster.Add(e.Text)
        End Try
    End Sub

    ''' <summary>
    ''' A voucher stays pending while SubmitStatus is null or empty.
    ''' </summary>
    Private Sub DoResubmit_XilnexVoucher(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim e As New SmartAccErrMsgList
        Try
            Dim myXilnexProcessManager As New SmartXilnexProcessManager()
            Dim eReturn As New SmartAccErrMsgList
            Dim sqlStr As String = "Select * from AcXilnexVoucherSubmit where IsNull(SubmitStatus,'') = '' "

            Dim sqlCmd As New SmartSQLClientCommand(sqlStr)
            Dim dtPending As DataTable = sqlCmd.ExecuteDataTable(eReturn)

            For Each dr As DataRow In dtPending.Rows
                myXilnexProcessManager.XilnexVoucherSubmit(dr.Item("DocumentNo").ToString())
            Next
        Catch ex As Exception
            e.Add(ex.ToString)
            erscMaster.Add(e.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Shipments follow the same pending rule as vouchers: SubmitStatus is null or empty.
    ''' </summary>
    Private Sub DoResubmit_XilnexShipment(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim e As New SmartAccErrMsgList
        Try
            Dim myXilnexProcessManager As New SmartXilnexProcessManager()
            Dim eReturn As New SmartAccErrMsgList
            Dim sqlStr As String = "Select * from AcXilnexShipmentSubmit where IsNull(SubmitStatus,'') = '' "

            Dim sqlCmd As New SmartSQLClientCommand(sqlStr)
            Dim dtPending As DataTable = sqlCmd.ExecuteDataTable(eReturn)

            For Each dr As DataRow In dtPending.Rows
                ' "Documentno" differs in case from "DocumentNo", but DataRow column lookup by
                ' name ignores case when only one column matches.
                myXilnexProcessManager.XilnexShipmentSubmit(dr.Item("Documentno").ToString())
            Next
        Catch ex As Exception
            e.Add(ex.ToString)
            erscMaster.Add(e.Text)
        End Try
    End Sub

    ''' <summary>
    ''' A deposit sales order counts as not yet created in Xilnex until XilnexDepositDocumentno is
    ''' filled; each one is sent with XilnexSalesOrderSubmit.
    ''' </summary>
    Private Sub DoResubmit_XilnexCreateSalesOrder(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim e As New SmartAccErrMsgList
        Try
        Dim myXilnexProcessManager As New SmartXilnexProcessManager()
        Dim eReturn As New SmartAccErrMsgList
        Dim sqlStr As String = " Select" & _
                               " *  " & _
                               "from AcXilnexDepositSalesSubmit " & _
                               " where isNUll(XilnexDepositDocumentno,'') = '' "
        Dim sqlCmd As New SmartSQLClientCommand(sqlStr)
        Dim dtPending As DataTable = sqlCmd.ExecuteDataTable(eReturn)

        For Each dr As DataRow In dtPending.Rows
            myXilnexProcessManager.XilnexSalesOrderSubmit(dr.Item("Documentno").ToString())
        Next
        Catch ex As Exception
            e.Add(ex.ToString)
            erscMaster.Add(e.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs each deposit document with the sale that completed it and sends both numbers to
    ''' XilnexSalesOrderUpdate. Because the WHERE clause tests accsm columns, the left join to accsm
    ''' behaves like an inner join. Example: deposit H1 matches the accsm row with receiptno H1,
    ''' documentno S1, Status 'C' and IsDepositTransaction 'Y'. If sale S1 has no XilnexDocumentNo
    ''' yet, the call is XilnexSalesOrderUpdate("H1", "S1").
    ''' </summary>
    Private Sub DoResubmit_XilnexCompleteSalesOrder(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim e As New SmartAccErrMsgList
        Try
            Dim myXilnexProcessManager As New SmartXilnexProcessManager()
            Dim eReturn As New SmartAccErrMsgList
            Dim sqlStr As String = " Select " & _
                                   " axdss.Documentno as HoldSalesNo, " & _
                                   " axss.Documentno as DocumentNo" & _
                                   " from acxilnexdepositsalessubmit axdss " & _
                                   " left join accsm m on m.receiptno = axdss.Documentno" & _
                                   " left join AcXilnexSalesSubmit axss on axss.documentno = m.documentno" & _
                                   " where m.Status = 'C' and  m.IsDepositTransaction  = 'Y' and isnull(axss.xilnexdocumentno,'') = '' "
            Dim sqlCmd As New SmartSQLClientCommand(sqlStr)
            Dim dtPending As DataTable = sqlCmd.ExecuteDataTable(eReturn)

            For Each dr As DataRow In dtPending.Rows
                myXilnexProcessManager.XilnexSalesOrderUpdate(dr.Item("HoldSalesNo").ToString,dr.Item("Documentno").ToString())
            Next
        Catch ex As Exception
            e.Add(ex.ToString)
            erscMaster.Add(e.Text)
        End Try
    End Sub

    ''' <summary>
    ''' A cancellation is pending when the deposit is flagged IsToRefundDeposit = 'Y' and no
    ''' RefundReceiptNo has been recorded.
    ''' </summary>
    Private Sub DoResubmit_XilnexCancelSalesOrder(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim e As New SmartAccErrMsgList
        Try
            Dim myXilnexProcessManager As New SmartXilnexProcessManager()
            Dim eReturn As New SmartAccErrMsgList
            Dim sqlStr As String = " Select * from AcXilnexDepositSalesSubmit  where IsToRefundDeposit = 'Y' and isNUll(RefundReceiptNo,'') = '' "
            Dim sqlCmd As New SmartSQLClientCommand(sqlStr)
            Dim dtPending As DataTable = sqlCmd.ExecuteDataTable(eReturn)

            For Each dr As DataRow In dtPending.Rows
                myXilnexProcessManager.XilnexSalesOrderCancel(dr.Item("Documentno").ToString())
            Next
        Catch ex As Exception
            e.Add(ex.ToString)
            erscMaster.Add(e.Text)
        End Try
    End Sub

End Class
