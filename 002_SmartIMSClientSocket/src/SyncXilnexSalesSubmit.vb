' Resubmits pending point-of-sale records to Xilnex. SynchronizeData first resolves the company,
' location and terminal for this client socket, then runs one pass each over unsubmitted sales,
' vouchers, shipments, new deposit sales orders and deposit refunds. Each pass queries its own
' submit table for rows whose result column is still null or empty. It hands each document number
' to a SmartXilnexProcessManager call, so a row stays queued until that column is filled. An
' exception in a pass is caught and appended to the shared error list, and the passes after it
' still run.
Imports System.Security.AccessControl
Imports Newtonsoft.Json.Linq
Imports SmartAccLibrary
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports Atp.Ftp
Imports Atp.FileSystem
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports DevExpress.XtraEditors

Public Class SyncXilnexSalesSubmit
    Inherits SmartSync
#Region "Init"
    ''' <summary>
    ''' These three fields are filled through ByRef arguments by
    ''' GetCompanyLocationTerminalByClientSocketID. The resubmit passes below do not read them.
    ''' </summary>
    Private FAcCompanyID As String = String.Empty
    Private FAcLocationID As String = String.Empty
    Private FAcTerminalID As String = String.Empty
    Private FProcessLog As SmartAccErrMsgList
    ''' <summary>
    ''' Returns the same list object the caller passed to SynchronizeData, so errors added during a
    ''' run are visible here. It is Nothing until SynchronizeData has been called.
    ''' </summary>
    Public ReadOnly Property ProcessLog As SmartAccErrMsgList
        Get
            Return FProcessLog
        End Get
    End Property

    ''' <summary>
    ''' Only sets the inherited IsFreshDownloadAll flag.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub
#End Region
    ''' <summary>
    ''' The passes run in a fixed order: sales, voucher, shipment, then deposit order creation and
    ''' deposit refund cancellation. Each pass catches its own exceptions, so one failing pass does
    ''' not stop the ones after it.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        FProcessLog = eRscMaster
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "POS Data Backup Upload", SyncProcessBatchID), "", "")
        ' First one is do resubmit data. Second one is pending cancel.
        Dim bResult As Boolean = SmartSQLClient.Instance.GetCompanyLocationTerminalByClientSocketID(AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID)
        ' If the lookup fails, no pass runs and a single message is recorded instead.
        If bResult Then
            DoResubmit_XilnexSales(pbarMaster, lblProgressStatus, eRscMaster)
            DoResubmit_XilnexVoucher(pbarMaster, lblProgressStatus, eRscMaster)
            DoResubmit_XilnexShipment(pbarMaster, lblProgressStatus, eRscMaster)

            ' Sales Deposit....... 14/09/2021
            DoResubmit_XilnexCreateSalesOrder(pbarMaster, lblProgressStatus, eRscMaster)
            DoResubmit_XilnexCancelSalesOrder(pbarMaster, lblProgressStatus, eRscMaster)
        Else
            eRscMaster.Add("Failed to get Company ID; Location ID; Terminal ID from DynaMod.")
        End If
        ' eRscMaster belongs to the caller and may already hold entries, so the end entry can
        ' include messages from before this run.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS Data Backup Upload", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "POS Data Backup Upload", SyncProcessBatchID), "", "")
        End If
    End Sub

    Private Sub DoResubmit_XilnexSales(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim eRscDetl As New SmartAccErrMsgList
        Try
            Dim xilnexApiProcessManager As New SmartXilnexProcessManager
            Dim eRsc As New SmartAccErrMsgList

            ' A sales row is pending only while both XilnexDocumentNo and ResponseStatus are null
            ' or empty. A row that has any response status is not picked up again.
            Dim sqlCmd As New SmartSQLClientCommand("Select axss.DocumentNo, axss.LastSubmitedTime " &
                                                     " from AcXilnexSalesSubmit axss  " &
                                                     " where IsNull(XilnexDocumentNo,'') = '' and IsNull(ResponseStatus,'') = '' ")
            ' Query errors go to the local eRsc. Only exceptions reach erscMaster.
            Dim dtSales As DataTable = sqlCmd.ExecuteDataTable(eRsc)

            ' The Try wraps the whole loop, so an exception from one document's submit skips every
            ' remaining document in this pass until the next run.
            For Each dr As DataRow In dtSales.Rows
                xilnexApiProcessManager.XilnexSalesSubmit(dr.Item("DocumentNo").ToString)
            Next
        Catch ex As Exception
            ' ex.ToString includes the stack trace. The detail list's text is added to the master
            ' list as one entry.
            eRscDetl.Add(ex.ToString)
            erscMaster.Add(eRscDetl.Text)
        End Try
    End Sub

    Private Sub DoResubmit_XilnexVoucher(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim eRscDetl As New SmartAccErrMsgList
        Try
            Dim xilnexApiProcessManager As New SmartXilnexProcessManager
            Dim eRsc As New SmartAccErrMsgList
            ' A voucher counts as pending while SubmitStatus is null or empty.
            Dim sqlCmd As New SmartSQLClientCommand("Select * from AcXilnexVoucherSubmit where IsNull(SubmitStatus,'') = '' ")
            Dim dtMaster As DataTable = sqlCmd.ExecuteDataTable(eRsc)

            For Each dr As DataRow In dtMaster.Rows
                xilnexApiProcessManager.XilnexVoucherSubmit(dr.Item("DocumentNo").ToString)
            Next
        Catch ex As Exception
            eRscDetl.Add(ex.ToString)
            erscMaster.Add(eRscDetl.Text)
        End Try
    End Sub

    Private Sub DoResubmit_XilnexShipment(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim eRscDetl As New SmartAccErrMsgList
        Try
            Dim xilnexApiProcessManager As New SmartXilnexProcessManager
            Dim eRsc As New SmartAccErrMsgList

            Dim sqlCmd As New SmartSQLClientCommand("Select * from AcXilnexShipmentSubmit where IsNull(SubmitStatus,'') = '' ")
            Dim dtMaster As DataTable = sqlCmd.ExecuteDataTable(eRsc)

            For Each dr As DataRow In dtMaster.Rows
                ' "Documentno" still matches a DocumentNo column, because DataRow column lookup
                ' falls back to a case-insensitive match.
                xilnexApiProcessManager.XilnexShipmentSubmit(dr.Item("Documentno").ToString())
            Next
        Catch ex As Exception
            eRscDetl.Add(ex.ToString)
            erscMaster.Add(eRscDetl.Text)
        End Try
    End Sub

    ' Sales Deposit.......

    Private Sub DoResubmit_XilnexCreateSalesOrder(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim eRscDetl As New SmartAccErrMsgList
        Try
            Dim xilnexApiProcessManager As New SmartXilnexProcessManager
            Dim eRsc As New SmartAccErrMsgList
            ' A deposit sale is pending creation while no Xilnex deposit document number has been
            ' stored.
            Dim sqlCmd As New SmartSQLClientCommand(" Select *  from AcXilnexDepositSalesSubmit  where isNUll(XilnexDepositDocumentno,'') = '' ")
            Dim dtMaster As DataTable = sqlCmd.ExecuteDataTable(eRsc)

            For Each dr As DataRow In dtMaster.Rows
                xilnexApiProcessManager.XilnexSalesOrderSubmit(dr.Item("Documentno").ToString())
            Next
        Catch ex As Exception
            eRscDetl.Add(ex.ToString)
            erscMaster.Add(eRscDetl.Text)
        End Try
    End Sub

    Private Sub DoResubmit_XilnexCompleteSalesOrder(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim eRscDetl As New SmartAccErrMsgList
        Try
            Dim xilnexApiProcessManager As New SmartXilnexProcessManager
            Dim eRsc As New SmartAccErrMsgList
            ' Finds completed ('C') deposit transactions whose final sale has no Xilnex number.
            ' Because the WHERE clause tests m.Status, the accsm join acts as an inner join. For
            ' example, deposit D1 with an accsm row (receiptno D1, documentno S1, Status C) and no
            ' AcXilnexSalesSubmit row for S1 yields HoldSalesNo D1 and DocumentNo S1. The null
            ' from the missing sales row passes the IsNull test.
            Dim sqlCmd As New SmartSQLClientCommand(" Select  axdss.Documentno as HoldSalesNo,  axss.Documentno as DocumentNo" &
                                                    " from acxilnexdepositsalessubmit axdss  " &
                                                    " left join accsm m on m.receiptno = axdss.Documentno" &
                                                    " left join AcXilnexSalesSubmit axss on axss.documentno = m.documentno" &
                                                    " where m.Status = 'C' and  m.IsDepositTransaction  = 'Y'" &
                                                    " and isnull(axss.xilnexdocumentno,'') = '' ")
            Dim dtMaster As DataTable = sqlCmd.ExecuteDataTable(eRsc)

            For Each dr As DataRow In dtMaster.Rows
                ' The deposit's own number goes first and the completing sale's number second.
                xilnexApiProcessManager.XilnexSalesOrderUpdate(dr.Item("HoldSalesNo").ToString(), dr.Item("Documentno").ToString())
            Next
        Catch ex As Exception
            eRscDetl.Add(ex.ToString)
            erscMaster.Add(eRscDetl.Text)
        End Try
    End Sub

    Private Sub DoResubmit_XilnexCancelSalesOrder(pbarMaster As ProgressBarControl, lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim eRscDetl As New SmartAccErrMsgList
        Try
            Dim xilnexApiProcessManager As New SmartXilnexProcessManager
            Dim eRsc As New SmartAccErrMsgList
            ' A deposit is pending cancellation when it is flagged for refund and no refund
            ' receipt number has been recorded yet.
            Dim sqlCmd As New SmartSQLClientCommand(" Select * from AcXilnexDepositSalesSubmit " &
                                                      " where IsToRefundDeposit = 'Y' and isNUll(RefundReceiptNo,'') = '' ")
            Dim dtMaster As DataTable = sqlCmd.ExecuteDataTable(eRsc)

            For Each dr As DataRow In dtMaster.Rows
                xilnexApiProcessManager.XilnexSalesOrderCancel(dr.Item("Documentno").ToString())
            Next
        Catch ex As Exception
            eRscDetl.Add(ex.ToString)
            erscMaster.Add(eRscDetl.Text)
        End Try
    End Sub

End Class
