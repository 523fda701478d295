' Backs up a POS terminal's records to a server. SynchronizeData resolves the company, location
' and terminal for the client socket, checks that backup is enabled, runs a fixed series of
' per-table backup steps that all share the caller's error list, and then records the end of the
' backup process. The AcCSM step shown here reads pending document headers and each header's
' payment, detail, bonus point plan, promotion type and stock remark rows. Each row becomes an
' add-or-update stored procedure call built from the server's parameter metadata; the document's
' calls run as one script, and the document is then marked. Progress goes to a DevExpress progress
' bar and label through the InvokeIfRequired helpers, and the start and end of the run are written
' to the file log.
Imports System.Text

Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports RemObjects.SDK
Imports RemObjects.SDK.IO
Imports System.Linq
Imports System.Net.NetworkInformation

Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports System.Xml
Imports Newtonsoft.Json
Imports System.Math
Imports System.IO.Compression
Imports DevExpress.XtraGrid.Columns
Imports UltimateZip
Partial Public Class SyncPOSDataBackup
    Inherits SmartSync

    ''' <summary>
    ''' Runs the base SmartSync constructor first, then stores the flag in IsFreshDownloadAll.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        MyBase.New()

        IsFreshDownloadAll = DownloadAll 'for POS backup upload

    End Sub

    ''' <summary>
    ''' Entry point for one backup run. Every step adds failures as text to eRscMaster instead of
    ''' returning a result, so the caller reads the outcome from eRscMaster.Count. The run's start
    ''' and end log entries are both tagged with SyncProcessBatchID.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                               lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                               ByRef eRscMaster As SmartAccErrMsgList)
        'Backlog: None

        SmartFileLogger.Instance.WriteToLog("Start", $"POS Data Backup Upload ({SyncProcessBatchID})", "", "")

        ' AcClientSocketID and the three FAc identifier fields go to this lookup, and the same
        ' fields are passed to every later call in the run. When the lookup returns anything other
        ' than True, no backup step runs and only the error below is recorded.
        If SmartSQLClient.Instance.GetCompanyLocationTerminalByClientSocketID(AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID) = True Then

            Dim dtbl_POSDataIsBackupEnabled As DataTable = Nothing
            ' Asks the server whether backup is enabled for this socket, company, location and
            ' terminal. This method does not read the DataTable that comes back through the last
            ' argument.
            Dim blnIsBackupEnabled As Boolean = SmartSQLClient.Instance.GetPOSDataIsBackupEnabled(AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID, dtbl_POSDataIsBackupEnabled)

            ' When backup is disabled, nothing is uploaded, no error is added and the process-end
            ' call is skipped, but the End entry is still logged.
            If blnIsBackupEnabled = True Then
                ' The steps run in the order written, each with the same error list. Nothing
                ' between the calls stops the sequence. DoBackup_AcCSM, however, does nothing if
                ' the list already holds any entry when it starts.
                DoBackup_AcCSM(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcAuditTrack(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcAuditTrailD(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcAuditTrailM(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCshCnt(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCshCntD(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCshInOut(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCSMCouponAward(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCSMFullTaxInv(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCSMInCardPrePaidTrx(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCSMInCardStampTrx(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCSMPaymentSettle(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCSMRazerDirectPaymentLink(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCSMRazerMerchantServices(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcCSMSurveyResult(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcDeliveryOrderStatusHistory(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcHomeDeliveryServiceOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcHomeDeliveryServiceDocNo(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcInCardRenew(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcLalamoveDeliveryOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcLalamoveDeliveryOrderD(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcLalamoveDODocumentNo(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcLalamoveDoQuotation(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcLalamoveDriver(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcMagentoOrderM(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcMagentoOrderD(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcMagentoOrderVoucher(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcRazerRMSExceptionalTrxRecords(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_AcRazerRMSUploadTNGTrxRecords(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_SysDocNo(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_SysLogAPITrxRow(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_SysLogCreditCardTerminal(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_SysLogRMSTNGTerminal(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_SysLogUserLogin(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_SysTerminalCounterHist(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_SysTerminalCounterShiftHist(pbarMaster, lblProgressStatus, eRscMaster)
                DoBackup_SysTerminalSetting(pbarMaster, lblProgressStatus, eRscMaster)
                ' The process-end call follows the last step whether or not earlier steps added
                ' errors, and it also receives the shared error list.
                DoBackup_SysSetting(pbarMaster, lblProgressStatus, eRscMaster)

                'Backlog: Set Backup Process End

                SmartSQLClient.Instance.DoSetAcClientSocketBackupPOSSetProcessEnd(AcClientSocketID, FAcCompanyID, FAcLocationID, FAcTerminalID, eRscMaster)

            End If

        Else
            'Backlog: Show Error "Failed to Company ID; Location ID; Terminal ID from DynaMod."

            eRscMaster.Add("Failed to get Company ID; Location ID; Terminal ID from DynaMod.")

        End If

        'Backlog: None

        Call InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Status:")

        ' The count covers every entry in the list, including any the caller put there before this
        ' method ran. When it is non-zero, the collected error text is appended to the End log
        ' entry.
        If eRscMaster.Count > 0 Then
            'Backlog: Display Error Message

            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS Data Backup Upload ({SyncProcessBatchID})", "", "")

        Else

            ' With no errors the End entry carries no detail, so a plain End in the log marks a
            ' run with an empty error list.
            SmartFileLogger.Instance.WriteToLog($"End", $"POS Data Backup Upload ({SyncProcessBatchID})", "", "")

        End If

    End Sub

    ''' <summary>
    ''' Backs up AcCSM document headers with their child rows, one document at a time. Each
    ''' document's rows go to the server as a single script, and only a document with no new errors
    ''' is then marked by pfSyncBackupAcCSMUpdateByDocument. A failure in one document is recorded
    ''' and the loop moves on to the next.
    ''' </summary>
    Private Sub DoBackup_AcCSM(pbarMaster As DevExpress.XtraEditors.ProgressBarControl,
                               lblProgressStatus As DevExpress.XtraEditors.LabelControl,
                               ByRef erscMaster As SmartAccErrMsgList)

        ' The label is updated through the InvokeIfRequired helper so that the control is set from
        ' its own UI thread.
        Call InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcCSM...")

        ' Errors from the document select go to this local list and are copied into the caller's
        ' list.
        Dim ersMaster As New SmartAccErrMsgList

        ' Lists the pending documents. The later steps read a DocumentNo column from each returned
        ' row.
        Dim SmartSQLCommand As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMSelect ")
        Dim dtblAcCSM As DataTable = SmartSQLCommand.ExecuteDataTable(ersMaster)
        ' All errors from the select are copied over as one combined text entry, so the caller's
        ' count grows by at most one here.
        If ersMaster.Count > 0 Then erscMaster.Add(ersMaster.Text)

        ' Tests the caller's whole list, not just the select result. An error left by the select,
        ' or any entry added earlier, skips the step entirely, and the progress bar is then left
        ' untouched.
        If erscMaster.Count = 0 Then

            ' The bar is reset and sized to the document count, so each document moves it by one.
            ' With zero rows the maximum is 0.
            Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Call InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtblAcCSM.Rows.Count)

            'Backlog: Check and upload record into DynaPos DB

            Dim i As Integer = 0
            ' y is the total shown in the per-document label, for example "[3/10]".
            Dim y As Integer = dtblAcCSM.Rows.Count

            ' Without documents, the parameter metadata is never fetched.
            If y <> 0 Then
                ' Fetches the parameter list of each of the six target procedures once per run
                ' rather than once per document. The builders below rely on the columns
                ' ORDINAL_POSITION, SmartCommandParam and PARAMETER_NAME_ONLY.
                Dim dtbl_AcCSMAddNewUpdateExists_Parameters As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMAddNewUpdateExists", erscMaster)
                Dim dtbl_AcCSMPaymentAddNewUpdateExists_Parameters As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSMPaymentAddNewUpdateExists", erscMaster)
                Dim dtbl_AcCSDAddNewUpdateExists_Parameters As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSDAddNewUpdateExists", erscMaster)
                Dim dtbl_AcCSDItemBonusPointPlanAddNewUpdateExists_Parameters As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSDItemBonusPointPlanAddNewUpdateExists", erscMaster)
                Dim dtbl_ACCSDPromotionTypeAddNewUpdateExists_Parameters As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSDPromotionTypeAddNewUpdateExists", erscMaster)
                Dim dtbl_AcCSDStockRemarkAddNewUpdateExists_Parameters As DataTable = GetServerStoredProcParameters("pfSyncPOS_AcCSDStockRemarkAddNewUpdateExists", erscMaster)
                ' Any error from the metadata fetches ends the step before any document is sent or
                ' marked.
                If erscMaster.Count > 0 Then Exit Sub

                ' Each document is handled in full before the next: header, payments, details,
                ' bonus point plans, promotion types, stock remarks, execute, mark.
                For Each dtrow As DataRow In dtblAcCSM.Rows
                    i += 1
                    ' Advances the bar by one from its current position rather than setting it to
                    ' i. Both give the same result only because the bar was reset to 0 above.
                    Call InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Call InvokeIfRequired_lblProgressStatus(lblProgressStatus, $"Backup AcCSM [{i.ToString}/{y.ToString}]...")

                    ' Lets the UI process pending messages between documents so the bar and label
                    ' repaint during a long run.
                    Application.DoEvents()

                    ' The DocumentNo read once here is the key for all five child selects.
                    Dim strDocumentNo As String = dtrow("DocumentNo").ToString
                    ' Snapshot of the error count before this document. Any later increase, from a
                    ' child select, the script or the marking, identifies an error raised by this
                    ' document alone. For example, with 2 errors already in the list, a failed
                    ' payment select makes it 3, so this document is neither executed nor marked,
                    ' and the next document starts with a snapshot of 3.
                    Dim intErrCount As Integer = erscMaster.Count

                    'Backlog: Check existing UniqueID in DynaPos. If not exists, insert a new record else update the existing record

                    Dim SCPStringBuilder As New StringBuilder
                    ' Builds the call text: the procedure name, a line break, then every
                    ' SmartCommandParam value joined by commas. For three metadata rows A, B and C
                    ' this gives the name line followed by "A,B,C".
                    With SCPStringBuilder
                        .AppendLine("Exec pfSyncPOS_AcCSMAddNewUpdateExists ")
                        Dim cnt As Integer = 1
                        ' An empty filter makes DataTable.Select return every metadata row, sorted
                        ' by ORDINAL_POSITION ascending, so placeholders appear in the procedure's
                        ' declared order.
                        For Each column In dtbl_AcCSMAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                            ' cnt only decides whether a comma goes before the value. The first
                            ' placeholder gets none and every later one gets a leading comma.
                            If cnt = 1 Then
                                .Append($"{column("SmartCommandParam").ToString}")
                            Else
                                .Append($",{column("SmartCommandParam").ToString}")
                            End If
                            cnt += 1
                        Next
                    End With

                    ' SCStringBuilder collects the whole script for this document. The header call
                    ' goes first, and each child call is appended after it in the order of the
                    ' selects below.
                    Dim SCStringBuilder As New StringBuilder
                    Dim SC As New SmartCommand(SCPStringBuilder.ToString)
                    With SC

                        ' Sets a value only for procedure parameters whose plain name matches a
                        ' column of the header row. Parameters without a matching column are not
                        ' set here.
                        For Each column In dtbl_AcCSMAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                            Dim strParamName As String = column("PARAMETER_NAME_ONLY").ToString

                            ' Columns.IndexOf returns -1 for a missing column, so the check keeps
                            ' dtrow(strParamName) from being read for a name the row lacks.
                            If dtrow.Table.Columns.IndexOf(column("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                .SetParameter(strParamName, dtrow(strParamName))
                            End If
                        Next

                        ' Sync stamp parameters are set after the row values on every generated
                        ' call. Today carries only the date part, while Now is read separately for
                        ' SyncPOSDateTime and BackupSyncDate, so those two can differ slightly.
                        .SetParameter("SyncPOSDate", Today)
                        .SetParameter("SyncPOSDateTime", Now)
                        .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                        .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                        .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                        ' IsBackupSync "Y" and BackupSyncDate are set for this backup run on every
                        ' call generated in this method.
                        .SetParameter("IsBackupSync", "Y")
                        .SetParameter("BackupSyncDate", Now)

                        'Create Insert Statement Scm = SyncPOS
                        SCStringBuilder.AppendLine(SC.GenerateScript(False))

                    End With

                    'Backlog: Create Backup Sync AcCSMPayment Insert Scripts

                    Dim SSQLCommand As New SmartSQLClientCommand("EXEC pfSyncBackupAcCSMPaymentSelectByDocumentNo @DocumentNo#s ")
                    ' The same DocumentNo parameter pattern is used for all five child selects of
                    ' this document.
                    SSQLCommand.SetParameter("DocumentNo", strDocumentNo)

                    ' Child select errors go straight into the caller's list, so the intErrCount
                    ' comparison below sees them.
                    Dim dtblAcCSMPayment As DataTable = SSQLCommand.ExecuteDataTable(erscMaster)
                    ' A select that returns Nothing is replaced by an empty table, so its loop
                    ' runs zero times instead of failing.
                    If dtblAcCSMPayment Is Nothing Then dtblAcCSMPayment = New DataTable

                    For Each dtrowPayment As DataRow In dtblAcCSMPayment.Rows

                        ' The call header is rebuilt for every child row from the same metadata,
                        ' so every payment call has the same placeholder text.
                        Dim SCPStringBuilder2 As New StringBuilder
                        With SCPStringBuilder2
                            .AppendLine("Exec pfSyncPOS_AcCSMPaymentAddNewUpdateExists ")
                            Dim cnt As Integer = 1
                            For Each column In dtbl_AcCSMPaymentAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                If cnt = 1 Then
                                    .Append($"{column("SmartCommandParam").ToString}")
                                Else
                                    .Append($",{column("SmartCommandParam").ToString}")
                                End If
                                cnt += 1
                            Next
                        End With

                        ' SCStringBuilder2 holds the script of one child row only and is discarded
                        ' after being appended to the document script.
                        Dim SCStringBuilder2 As New StringBuilder
                        Dim SC2 As New SmartCommand(SCPStringBuilder2.ToString)
                        With SC2

                            For Each column In dtbl_AcCSMPaymentAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                Dim strParamName As String = column("PARAMETER_NAME_ONLY").ToString

                                ' Matching is done against the payment row's own table columns, so
                                ' a payment column that shares a header column's name supplies its
                                ' own value.
                                If dtrowPayment.Table.Columns.IndexOf(column("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                    .SetParameter(strParamName, dtrowPayment(strParamName))
                                End If
                            Next

                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            'Create Insert Statement Scm = SyncPOS
                            SCStringBuilder2.AppendLine(SC2.GenerateScript(False))
                            ' Appending here keeps the payment calls in the order the select
                            ' returned them, directly after the header call.
                            SCStringBuilder.AppendLine(SCStringBuilder2.ToString)

                        End With

                    Next

                    'Backlog: Create Backup Sync AcCSD Insert Scripts

                    SSQLCommand = New SmartSQLClientCommand("EXEC pfSyncBackupAcCSDSelectByDocumentNo @DocumentNo#s ")
                    ' Detail rows are selected by the same DocumentNo, and their calls follow all
                    ' of the payment calls.
                    SSQLCommand.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtblAcCSD As DataTable = SSQLCommand.ExecuteDataTable(erscMaster)
                    ' As with payments, a missing table turns into an empty one, so a document
                    ' without details still proceeds.
                    If dtblAcCSD Is Nothing Then dtblAcCSD = New DataTable

                    For Each dtrowCSD As DataRow In dtblAcCSD.Rows

                        Dim SCPStringBuilder2 As New StringBuilder
                        With SCPStringBuilder2
                            .AppendLine("Exec pfSyncPOS_AcCSDAddNewUpdateExists ")
                            Dim cnt As Integer = 1
                            For Each column In dtbl_AcCSDAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                If cnt = 1 Then
                                    .Append($"{column("SmartCommandParam").ToString}")
                                Else
                                    .Append($",{column("SmartCommandParam").ToString}")
                                End If
                                cnt += 1
                            Next
                        End With

                        Dim SCStringBuilder2 As New StringBuilder
                        Dim SC2 As New SmartCommand(SCPStringBuilder2.ToString)
                        With SC2

                            For Each column In dtbl_AcCSDAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                Dim strParamName As String = column("PARAMETER_NAME_ONLY").ToString

                                If dtrowCSD.Table.Columns.IndexOf(column("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                    .SetParameter(strParamName, dtrowCSD(strParamName))
                                End If
                            Next

                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            'Create Insert Statement Scm = SyncPOS
                            SCStringBuilder2.AppendLine(SC2.GenerateScript(False))
                            ' Each detail call is appended after the payment calls, in the order
                            ' the select returned the rows.
                            SCStringBuilder.AppendLine(SCStringBuilder2.ToString)

                        End With

                    Next

                    'Backlog: Create Backup Sync AcCSDItemBonusPointPlan Insert Scripts

                    SSQLCommand = New SmartSQLClientCommand("EXEC pfSyncBackupAcCSDItemBonusPointPlanSelectByDocumentNo @DocumentNo#s ")
                    ' Bonus point plan rows follow the detail calls, and their header is built
                    ' from their own procedure metadata.
                    SSQLCommand.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtblAcCSDItemBonusPointPlan As DataTable = SSQLCommand.ExecuteDataTable(erscMaster)
                    ' A missing table means no bonus point plan calls for this document.
                    If dtblAcCSDItemBonusPointPlan Is Nothing Then dtblAcCSDItemBonusPointPlan = New DataTable

                    For Each dtrowBonusPointPlan As DataRow In dtblAcCSDItemBonusPointPlan.Rows

                        Dim SCPStringBuilder2 As New StringBuilder
                        With SCPStringBuilder2
                            .AppendLine("Exec pfSyncPOS_AcCSDItemBonusPointPlanAddNewUpdateExists ")
                            Dim cnt2 As Integer = 1
                            For Each column In dtbl_AcCSDItemBonusPointPlanAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                If cnt2 = 1 Then
                                    .Append($"{column("SmartCommandParam").ToString}")
                                Else
                                    .Append($",{column("SmartCommandParam").ToString}")
                                End If
                                cnt2 += 1
                            Next
                        End With

                        Dim SCStringBuilder2 As New StringBuilder
                        Dim SC2 As New SmartCommand(SCPStringBuilder2.ToString)
                        With SC2

                            For Each column In dtbl_AcCSDItemBonusPointPlanAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                Dim strParamName As String = column("PARAMETER_NAME_ONLY").ToString

                                If dtrowBonusPointPlan.Table.Columns.IndexOf(column("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                    .SetParameter(strParamName, dtrowBonusPointPlan(strParamName))
                                End If

                            Next

                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            'Create Insert Statement Scm = SyncPOS
                            SCStringBuilder2.AppendLine(SC2.GenerateScript(False))
                            ' Same per-row pattern as above; only the source table and the target
                            ' procedure differ.
                            SCStringBuilder.AppendLine(SCStringBuilder2.ToString)

                        End With

                    Next

                    'Backlog: Create Backup Sync ACCSDPromotionType Insert Scripts

                    SSQLCommand = New SmartSQLClientCommand("EXEC pfSyncBackupACCSDPromotionTypeSelectByDocumentNo @DocumentNo#s ")
                    ' Promotion type rows are selected and scripted in the same way, after the
                    ' bonus point plan calls.
                    SSQLCommand.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtblACCSDPromotionType As DataTable = SSQLCommand.ExecuteDataTable(erscMaster)
                    ' A missing table means no promotion type calls for this document.
                    If dtblACCSDPromotionType Is Nothing Then dtblACCSDPromotionType = New DataTable

                    For Each dtrowPromotionType As DataRow In dtblACCSDPromotionType.Rows

                        Dim SCPStringBuilder2 As New StringBuilder
                        With SCPStringBuilder2
                            .AppendLine("Exec pfSyncPOS_ACCSDPromotionTypeAddNewUpdateExists ")
                            Dim cnt As Integer = 1
                            For Each column In dtbl_ACCSDPromotionTypeAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                If cnt = 1 Then
                                    .Append($"{column("SmartCommandParam").ToString}")
                                Else
                                    .Append($",{column("SmartCommandParam").ToString}")
                                End If
                                cnt += 1
                            Next
                        End With

                        Dim SCStringBuilder2 As New StringBuilder
                        Dim SC2 As New SmartCommand(SCPStringBuilder2.ToString)
                        With SC2

                            For Each column In dtbl_ACCSDPromotionTypeAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                Dim strParamName As String = column("PARAMETER_NAME_ONLY").ToString

                                If dtrowPromotionType.Table.Columns.IndexOf(column("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                    .SetParameter(strParamName, dtrowPromotionType(strParamName))
                                End If

                            Next

                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            'Create Insert Statement Scm = SyncPOS
                            SCStringBuilder2.AppendLine(SC2.GenerateScript(False))
                            ' Each promotion type call is appended after the bonus point plan
                            ' calls.
                            SCStringBuilder.AppendLine(SCStringBuilder2.ToString)

                        End With

                    Next

                    'Backlog: Create Backup Sync AcCSDStockRemark Insert Scripts

                    SSQLCommand = New SmartSQLClientCommand("EXEC pfSyncBackupAcCSDStockRemarkSelectByDocumentNo @DocumentNo#s ")
                    ' Stock remark rows come last in the document script.
                    SSQLCommand.SetParameter("DocumentNo", strDocumentNo)

                    Dim dtblACCSDStockRemark As DataTable = SSQLCommand.ExecuteDataTable(erscMaster)
                    ' A missing table means no stock remark calls for this document.
                    If dtblACCSDStockRemark Is Nothing Then dtblACCSDStockRemark = New DataTable

                    For Each dtrowStockRemark As DataRow In dtblACCSDStockRemark.Rows

                        Dim SCPStringBuilder2 As New StringBuilder
                        With SCPStringBuilder2
                            .AppendLine("Exec pfSyncPOS_AcCSDStockRemarkAddNewUpdateExists ")
                            Dim cnt As Integer = 1
                            For Each column In dtbl_AcCSDStockRemarkAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                If cnt = 1 Then
                                    .Append($"{column("SmartCommandParam").ToString}")
                                Else
                                    .Append($",{column("SmartCommandParam").ToString}")
                                End If
                                cnt += 1
                            Next
                        End With

                        Dim SCStringBuilder2 As New StringBuilder
                        Dim SC2 As New SmartCommand(SCPStringBuilder2.ToString)
                        With SC2

                            For Each column In dtbl_AcCSDStockRemarkAddNewUpdateExists_Parameters.Select("", "ORDINAL_POSITION")
                                Dim strParamName As String = column("PARAMETER_NAME_ONLY").ToString

                                If dtrowStockRemark.Table.Columns.IndexOf(column("PARAMETER_NAME_ONLY").ToString) >= 0 Then
                                    .SetParameter(strParamName, dtrowStockRemark(strParamName))
                                End If

                            Next

                            .SetParameter("SyncPOSDate", Today)
                            .SetParameter("SyncPOSDateTime", Now)
                            .SetParameter("AcClientSocketIDSyncPOS", AcClientSocketID)
                            .SetParameter("AcLocationIDSyncPOS", FAcLocationID)
                            .SetParameter("AcTerminalIDSyncPOS", FAcTerminalID)
                            .SetParameter("IsBackupSync", "Y")
                            .SetParameter("BackupSyncDate", Now)

                            'Create Insert Statement Scm = SyncPOS
                            SCStringBuilder2.AppendLine(SC2.GenerateScript(False))
                            ' After this append, SCStringBuilder holds the complete script for the
                            ' document, ready to run as one command.
                            SCStringBuilder.AppendLine(SCStringBuilder2.ToString)

                        End With

                    Next

                    'Backlog: Execute the Insert Script of the Synchronisation

                    Dim ers As New SmartAccErrMsgList

                    ' Any exception while running or marking this document is turned into error
                    ' text, so the loop continues with the next document.
                    Try

                        ' The whole document, with all its children, goes in one command, and
                        ' only when none of its selects failed. Errors from this command go
                        ' straight to the caller's list.
                        Dim sCommand As New SmartCommand(SCStringBuilder.ToString)
                        ' If any select for this document added an error, the script is skipped
                        ' entirely, so a document is never sent with only part of its child rows.
                        If erscMaster.Count = intErrCount Then sCommand.ExecuteNonQueryCommand(erscMaster)

                        ' If no error for this document
                        If erscMaster.Count = intErrCount Then

                            ' The marking runs as a plain SqlCommand through
                            ' SmartSQLClient.Instance, not through SmartCommand. The Using block
                            ' disposes the command even when an exception is thrown.
                            Using dbCmd As New System.Data.SqlClient.SqlCommand

                                With dbCmd ' General

                                    .CommandType = System.Data.CommandType.Text
                                    ' The document is marked only after its selects and script
                                    ' added no error to the caller's list, so one failed document
                                    ' does not stop the marking of later ones.
                                    .CommandText = $"EXEC pfSyncBackupAcCSMUpdateByDocument @DocumentNo "

                                End With ' General

                                ' The value is read from the header row again, so it is the same
                                ' as strDocumentNo.
                                dbCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = dtrow("DocumentNo").ToString

                                ' .Result blocks until the asynchronous call finishes. A fault in
                                ' that task surfaces as an AggregateException and is caught below.
                                ers = SmartSQLClient.Instance.ExecuteNonQueryAsync(dbCmd).Result

                                ' Marking errors are added to the caller's list, so the next
                                ' document's snapshot starts from the higher count.
                                If ers.Count > 0 Then


                                    erscMaster.Add(ers.Text)


                                End If

                            End Using

                        End If

                    Catch ex As Exception
                        ' ex.ToString keeps the exception type and stack trace in the error text.
                        ' It is then copied to the caller's list as one entry.
                        ers.Add(ex.ToString)
                        erscMaster.Add(ers.Text)
                    End Try
                Next

            End If

        End If

    End Sub

End Class
