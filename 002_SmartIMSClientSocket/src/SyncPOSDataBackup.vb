' Uploads backup copies of a POS terminal's tables for the current client socket, gated by the
' installed POS and DynaMod versions. SynchronizeData first resolves the company, location and
' terminal IDs for the socket into this class's fields. It then asks whether backup is enabled for
' that terminal. Depending on the DynaMod version, it runs either the tasks listed in a settings
' query or a fixed list of DoBackup_ routines, then marks the backup process as ended. Errors from
' every step go into the caller's eRscMaster list, which decides how the end entry is logged.
Imports System.Text
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

    ''' <summary>
    ''' Company, location and terminal IDs for this socket start empty and are passed into the
    ''' lookup in SynchronizeData, then into the enabled check and the process-end call; they are
    ''' only meaningful after that lookup succeeds.
    ''' </summary>
    Private FAcCompanyID As String = String.Empty
    Private FAcLocationID As String = String.Empty
    Private FAcTerminalID As String = String.Empty
    ''' <summary>
    ''' DownloadAll is only stored in IsFreshDownloadAll; this class does not read it back.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        MyBase.New()

        Me.IsFreshDownloadAll = DownloadAll
    End Sub
    ''' <summary>
    ''' eRscMaster is shared by every backup step and is never cleared here, so errors already in
    ''' the list when the caller passes it stay there and are counted in the final log decision. The
    ''' progress bar and label are passed unchanged to each backup routine.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' The start and end log entries both carry SyncProcessBatchID, so one run can be paired in
        ' the log file.
        SmartFileLogger.Instance.WriteToLog("Start", $"POS Data Backup Upload ({SyncProcessBatchID})", "", "")
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Status:")

        ' Both checks compare version text as strings, not as parsed numbers. If either check
        ' fails, nothing is backed up and no error is added, so the run logs a plain start and
        ' end.
        If SmartUpdaterInfo.Instance.POSVersion >= "2021.3 Build 0168" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2021.3 Build 0148" Then
            Dim bIsBackupEnabled As Boolean = False
            ' When this lookup fails, the run adds one error and stops, and no backup or
            ' process-end call is made. On success the three ID fields feed every later query in
            ' this method.
            Dim bOK As Boolean = SmartSQLClient.Instance.GetCompanyLocationTerminalByClientSocketID(Me.AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID)
            If bOK = True Then
                Dim tbl As DataTable = Nothing
                ' A False result skips all backup work without adding an error or marking the
                ' process end, so a terminal with backup off leaves eRscMaster unchanged.
                bIsBackupEnabled = SmartSQLClient.Instance.GetPOSDataIsBackupEnabled(Me.AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID, tbl)
                If bIsBackupEnabled = True Then
                    ' From this DynaMod version onward the task list comes from the server; older
                    ' versions fall to the Else branch and always run every task in a fixed order.
                    If SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.3 Build 0002" Then
                        ' Errors from the settings query collect in this local list first and
                        ' are copied to eRscMaster when the query fails.
                        Dim eRsc As New SmartAccErrMsgList
                        Dim sbQry As New StringBuilder

                        sbQry.AppendLine($"EXEC pfSyncAcClientSocketBackupTaskSettingSelect")

                        Dim cmd As New SmartCommand(sbQry.ToString)
                        ' The stored procedure takes no parameters here, so the same task list
                        ' applies to every socket that runs this path.
                        Dim dtTaskSetting As DataTable = cmd.ExecuteDataTable(eRsc)
                        ' Both tests are needed: an error or a Nothing table goes to the Else
                        ' branch and adds one error. An empty table passes, runs no tasks and
                        ' still marks the process ended.
                        If eRsc.Count = 0 AndAlso dtTaskSetting IsNot Nothing Then

                        ' Tasks run in row order. A TaskName matching no Case is skipped silently,
                        ' and a name that appears twice runs its backup twice. Matching is on
                        ' exact text, so case or spacing differences also skip the row.
                        For Each dtRow As DataRow In dtTaskSetting.Rows
                            Select Case dtRow.Item("TaskName").ToString
                                Case "AcCSM (Is Quotation Only)"
                                    ' The deleted-quotation check runs after the AcCSM backup and
                                    ' exists only on this settings-driven path; the fixed list
                                    ' below does not call it.
                                    Me.DoBackup_AcCSM(pbarMaster, lblProgressStatus, eRscMaster)
                                    Me.DoCheckAcCSMDeletedQuotation(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "AcAuditTrack"
                                    ' One AcAuditTrack setting row drives three uploads: track,
                                    ' then trail detail, then trail master.
                                    Me.DoBackup_AcAuditTrack(pbarMaster, lblProgressStatus, eRscMaster)
                                    Me.DoBackup_AcAuditTrailD(pbarMaster, lblProgressStatus, eRscMaster)
                                    Me.DoBackup_AcAuditTrailM(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "AcCshCnt"
                                    ' The cash count header and its detail are always uploaded
                                    ' together, header first.
                                    Me.DoBackup_AcCshCnt(pbarMaster, lblProgressStatus, eRscMaster)
                                    Me.DoBackup_AcCshCntD(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcCshInOut"
                                    Me.DoBackup_AcCshInOut(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "AcCSMCouponAward"
                                    Me.DoBackup_AcCSMCouponAward(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcCSMFullTaxInv"
                                    Me.DoBackup_AcCSMFullTaxInv(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcCSMInCardPrePaidTrx"
                                    Me.DoBackup_AcCSMInCardPrePaidTrx(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcCSMInCardStampTrx"
                                    Me.DoBackup_AcCSMInCardStampTrx(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcCSMPaymentSettle"
                                    Me.DoBackup_AcCSMPaymentSettle(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcCSMRazerDirectPaymentLink"
                                    Me.DoBackup_AcCSMRazerDirectPaymentLink(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcCSMRazerMerchantServices"
                                    Me.DoBackup_AcCSMRazerMerchantServices(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcCSMSurveyResult"
                                    Me.DoBackup_AcCSMSurveyResult(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "AcDeliveryOrderStatusHistory"
                                    Me.DoBackup_AcDeliveryOrderStatusHistory(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcHomeDeliveryServiceOrderM"
                                    Me.DoBackup_AcHomeDeliveryServiceOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcHomeDeliveryServiceDocNo"
                                    Me.DoBackup_AcHomeDeliveryServiceDocNo(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "AcInCardRenew"
                                    Me.DoBackup_AcInCardRenew(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "AcLalamoveDeliveryOrder"
                                    ' One setting row uploads the Lalamove order master and then
                                    ' its detail.
                                    Me.DoBackup_AcLalamoveDeliveryOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                                    Me.DoBackup_AcLalamoveDeliveryOrderD(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcLalamoveDODocumentNo"
                                    Me.DoBackup_AcLalamoveDODocumentNo(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcLalamoveDoQuotation"
                                    Me.DoBackup_AcLalamoveDoQuotation(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcLalamoveDriver"
                                    Me.DoBackup_AcLalamoveDriver(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "AcMagentoOrder"
                                    ' As with Lalamove, the Magento order master is uploaded
                                    ' before its detail under one setting row.
                                    Me.DoBackup_AcMagentoOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                                    Me.DoBackup_AcMagentoOrderD(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcMagentoOrderVoucher"
                                    Me.DoBackup_AcMagentoOrderVoucher(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "AcRazerRMSExceptionalTrxRecords"
                                    Me.DoBackup_AcRazerRMSExceptionalTrxRecords(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "AcRazerRMSUploadTNGTrxRecords"
                                    Me.DoBackup_AcRazerRMSUploadTNGTrxRecords(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "SysDocNo"
                                    Me.DoBackup_SysDocNo(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "SysLogAPITrxRow"
                                    Me.DoBackup_SysLogAPITrxRow(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "SysLogCreditCardTerminal"
                                    Me.DoBackup_SysLogCreditCardTerminal(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "SysLogRMSTNGTerminal"
                                    Me.DoBackup_SysLogRMSTNGTerminal(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "SysLogUserLogin"
                                    Me.DoBackup_SysLogUserLogin(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "SysTerminalCounterHist"
                                    Me.DoBackup_SysTerminalCounterHist(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "SysTerminalCounterShiftHist"
                                    Me.DoBackup_SysTerminalCounterShiftHist(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "SysTerminalSetting"
                                    Me.DoBackup_SysTerminalSetting(pbarMaster, lblProgressStatus, eRscMaster)

                                Case "SysSetting"
                                    Me.DoBackup_SysSetting(pbarMaster, lblProgressStatus, eRscMaster)
                                Case "SysLogUserActivity"
                                    Me.DoBackup_SysLogUserActivity(pbarMaster, lblProgressStatus, eRscMaster)
                            End Select
                        Next

                        ' The process end is marked once after the loop, even when individual
                        ' backups added errors to eRscMaster.
                        SmartSQLClient.Instance.DoSetAcClientSocketBackupPOSSetProcessEnd(Me.AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID, eRscMaster)
                        Else
                            ' eRsc holds only the settings-query errors, so its text is appended
                            ' to the caller's list here. The process end is not marked on this
                            ' path.
                            eRscMaster.Add($"Failed to get backup task settings from DynaMod.{vbNewLine}{eRsc.Text}")
                        End If

                    Else
                        ' Fixed sequence for older DynaMod versions. Each routine runs on every
                        ' call, in the same order as the Case groups above, with no settings
                        ' filter.
                        Me.DoBackup_AcCSM(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcAuditTrack(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcAuditTrailD(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcAuditTrailM(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCshCnt(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCshCntD(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCshInOut(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCSMCouponAward(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCSMFullTaxInv(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCSMInCardPrePaidTrx(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCSMInCardStampTrx(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCSMPaymentSettle(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCSMRazerDirectPaymentLink(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCSMRazerMerchantServices(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcCSMSurveyResult(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcDeliveryOrderStatusHistory(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcHomeDeliveryServiceOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcHomeDeliveryServiceDocNo(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcInCardRenew(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcLalamoveDeliveryOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcLalamoveDeliveryOrderD(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcLalamoveDODocumentNo(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcLalamoveDoQuotation(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcLalamoveDriver(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcMagentoOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcMagentoOrderD(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcMagentoOrderVoucher(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcRazerRMSExceptionalTrxRecords(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_AcRazerRMSUploadTNGTrxRecords(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysDocNo(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysLogAPITrxRow(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysLogCreditCardTerminal(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysLogRMSTNGTerminal(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysLogUserLogin(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysTerminalCounterHist(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysTerminalCounterShiftHist(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysTerminalSetting(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysSetting(pbarMaster, lblProgressStatus, eRscMaster)
                        Me.DoBackup_SysLogUserActivity(pbarMaster, lblProgressStatus, eRscMaster)

                        ' Reached after all fixed tasks, regardless of errors those tasks
                        ' recorded.
                        SmartSQLClient.Instance.DoSetAcClientSocketBackupPOSSetProcessEnd(Me.AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID, eRscMaster)
                    End If
                End If
            Else
                ' This is the only failure in the method that reports an error without trying any
                ' backup.
                eRscMaster.Add("Failed to get Company ID; Location ID; Terminal ID from DynaMod.")
            End If
        End If

        ' The status label is reset to the same text as at the start on every path, including when
        ' the version gate or the enabled check skipped all work.
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Status:")

        ' A non-empty list puts all collected error text into the end log entry. Because the list
        ' comes from the caller, earlier entries also appear here. For example, one failed task
        ' plus two prior errors logs three messages.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS Data Backup Upload ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog($"End", $"POS Data Backup Upload ({SyncProcessBatchID})", "", "")
        End If
    End Sub
End Class
