' Pulls settings from the master server database and writes them into the local POS database, with
' one SmartSync subclass per area. Each public SynchronizeData runs its private steps only when
' both the POS version and the module version reach a threshold. Each step reports progress on the
' shared progress bar and gathers errors in the caller's list. The e-invoice step runs one
' parameterised UPDATE per server row. The three Notice2Go steps each rebuild a local table by
' scripting a truncate plus one insert per server row inside a single transaction, run in a fixed
' order, and skip their write whenever the shared error list already holds errors.
Imports System.Data.SqlClient
Imports System.Text
Imports SmartAccLibrary

''' <summary>
''' Copies the EInvoiceMYS columns of the counter's company from the server's AcCompanySystemSetting
''' into the local SysSetting table.
''' </summary>
Public Class SyncEInvoiceSetting
    Inherits SmartSync

    ''' <summary>
    ''' Keeps the fresh-download choice in the inherited IsFreshDownloadAll flag; the sync code in
    ''' this class does not branch on it.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Versions are compared as strings, character by character, so "2024.2 Build 0011" passes
        ' a "2024.2 Build 0000" gate. Both versions must reach the threshold, otherwise nothing is
        ' fetched, written or logged.
        If (SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0000") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000") Then
            DoSyncSysSetting(pbarMaster, eRscMaster)
        End If
    End Sub

    Private Sub DoSyncSysSetting(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The start and end log entries carry the same title and SyncProcessBatchID, so one run
        ' can be paired in the log.
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "E-Invoice Setting Download", SyncProcessBatchID), "", "")

        SmartSQLClient.Instance.GetPOSCounterUpload()
        SmartSQLClient.Instance.GetPOSCounterCompanyUpload()

        ' Get Data in Server Side
        Dim smartComm As New SmartCommand("SELECT a.IsEnableEInvoiceMYS, a.EInvoiceMYSEffectiveFromDate, a.EInvoiceMYSEffectiveToDate, a.EInvoiceMYSConsolidateByDaysAfterMonth FROM AcCompanySystemSetting a WHERE a.AcCompanyID = @AcCompanyID#s")
        ' The company ID comes from the counter's upload settings, so only that company's settings
        ' rows are returned.
        smartComm.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload())
        ' dtServerData is the inherited field that every sync step overwrites, so it is only read
        ' inside this method after this assignment.
        dtServerData = smartComm.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar's maximum is the row count; with zero rows the loop is skipped and local
        ' SysSetting is left unchanged.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        ' Each server row runs its own UPDATE; if more than one row comes back, the values of the
        ' last row are what remain locally.
        For Each _r As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Processes pending window messages so the progress bar can repaint between rows.
            Application.DoEvents()

            Dim _strSQL As New StringBuilder
            ' The UPDATE has no WHERE clause, so every row of local SysSetting takes the server
            ' values.
            _strSQL.AppendLine("UPDATE SysSetting SET IsEnableEInvoiceMYS = @IsEnableEInvoiceMYS, EInvoiceMYSEffectiveFromDate = @EInvoiceMYSEffectiveFromDate, EInvoiceMYSEffectiveToDate = @EInvoiceMYSEffectiveToDate, EInvoiceMYSConsolidateByDaysAfterMonth = @EInvoiceMYSConsolidateByDaysAfterMonth")

            Using _sqlCommand As New SqlCommand With {.CommandType = CommandType.Text, .CommandText = _strSQL.ToString, .CommandTimeout = 120}
                With _sqlCommand
                    ' Whatever the server column type, the flag is sent as the text returned by
                    ' ToString.
                    .Parameters.Add("@IsEnableEInvoiceMYS", SqlDbType.NVarChar).Value = _r.Item("IsEnableEInvoiceMYS").ToString()
                    ' Null dates are passed on as DBNull, so the local columns are cleared instead
                    ' of keeping an old date.
                    If IsDBNull(_r.Item("EInvoiceMYSEffectiveFromDate")) Then
                        .Parameters.Add("@EInvoiceMYSEffectiveFromDate", SqlDbType.DateTime).Value = DBNull.Value
                    Else
                        .Parameters.Add("@EInvoiceMYSEffectiveFromDate", SqlDbType.DateTime).Value = Convert.ToDateTime(_r.Item("EInvoiceMYSEffectiveFromDate"))
                    End If

                    If IsDBNull(_r.Item("EInvoiceMYSEffectiveToDate")) Then
                        .Parameters.Add("@EInvoiceMYSEffectiveToDate", SqlDbType.DateTime).Value = DBNull.Value
                    Else
                        .Parameters.Add("@EInvoiceMYSEffectiveToDate", SqlDbType.DateTime).Value = Convert.ToDateTime(_r.Item("EInvoiceMYSEffectiveToDate"))
                    End If

                    ' There is no null check here, so this column must hold a value;
                    ' Convert.ToInt32 throws on DBNull.
                    .Parameters.Add("@EInvoiceMYSConsolidateByDaysAfterMonth", SqlDbType.Int).Value = Convert.ToInt32(_r.Item("EInvoiceMYSConsolidateByDaysAfterMonth"))

                    Dim _msg As New SmartAccErrMsgList

                    ' Result blocks until the asynchronous call finishes. Failures come back in
                    ' the returned list, whose text is added to the caller's list without stopping
                    ' the loop.
                    _msg = SmartSQLClient.Instance.ExecuteNonQueryAsync(_sqlCommand).Result
                    If _msg.Count > 0 Then eRscMaster.Add(_msg.Text)
                End With

            End Using
        Next

        ' The end entry lists every message in eRscMaster, including any that were already there
        ' when this method was called.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", String.Format("{0} ({1})", "E-Invoice Setting Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "E-Invoice Setting Download", SyncProcessBatchID), "", "")
        End If
    End Sub

End Class

''' <summary>
''' Rebuilds the local Notice2Go store, user and store-user approval tables from the server's
''' copies.
''' </summary>
Public Class SyncNotice2GoStore
    Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Each step below checks the shared error list before writing. An error from an earlier
        ' step, or one already passed in, therefore makes the later steps fetch and log but leave
        ' their local tables untouched.
        If (SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0007") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2023.3 Build 0000 Hotfix 0004") Then
            DoSyncNotice2GoStore(pbarMaster, eRscMaster)
            SyncNotice2GoUser(pbarMaster, eRscMaster)
            SyncNotice2GoStoreUserApproval(pbarMaster, eRscMaster)
        End If
    End Sub

    Private Sub DoSyncNotice2GoStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")

        '' get data from MasterServer db
        Dim _msc As New SmartCommand("Exec pfSyncNotice2GoStoreSelect")
        ' A failed fetch adds to eRscMaster, which makes the check below skip the rebuild.
        dtServerData = _msc.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            ' The whole rebuild is built as one SQL script and sent in a single call. NOCOUNT
            ' suppresses row-count messages, and XACT_ABORT makes any runtime error roll back the
            ' open transaction, so the truncate and all inserts take effect together or not at
            ' all.
            Dim _strSQL As New StringBuilder

            _strSQL.AppendLine("SET NOCOUNT ON")
            _strSQL.AppendLine("SET XACT_ABORT ON")

            Try
                _strSQL.AppendLine("BEGIN TRAN") 'Start the transaction
                ' The truncate sits inside the transaction and runs even when the server returned
                ' no rows; in that case the local table ends up empty.
                _strSQL.AppendLine("Truncate Table AcNotice2GoStore")
                For Each DR As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The cancel-notification argument is added only on newer versions. The
                    ' SetParameter call below uses the same condition, and the two must stay in
                    ' step so the script's placeholders and its parameters match.
                    Dim _smartSQLClientCommand As New SmartSQLClientCommand("Exec pfSyncAcNotice2GoStoreInsert @AcNotice2GoStoreID#s, @AcNotice2GoStoreDesc#s, @AcCompanyID#s, @Notice2GoBaseUrl#s, @Notice2GoGetTokenEndPoint#s, @Notice2GoRefreshTokenEndPoint#s, @Notice2GoNewUserEndPoint#s, @Notice2GoEditUserEndPoint#s, @Notice2GoRemoveUserEndPoint#s, @Notice2GoSendNotificationEndPoint#s, @Notice2GoGetNotificationResultEndPoint#s, @Notice2GoClientID#s, @Notice2GoClientSecret#s, @Notice2GoTenantId#s, @Notice2GoAccessToken#s, @Notice2GoRefreshToken#s, @Notice2GoAccessTokenExpiresOn#t, @Notice2GoRefreshTokenExpiresOn#t, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n" & If((SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0000") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0000"), ", @Notice2GoCancelNotificationEndPoint#s", ""))
                    _smartSQLClientCommand.SetParameter("AcNotice2GoStoreID", DR.Item("AcNotice2GoStoreID").ToString)
                    _smartSQLClientCommand.SetParameter("AcNotice2GoStoreDesc", DR.Item("AcNotice2GoStoreDesc").ToString)
                    _smartSQLClientCommand.SetParameter("AcCompanyID", DR.Item("AcCompanyID").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoBaseUrl", DR.Item("Notice2GoBaseUrl").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoGetTokenEndPoint", DR.Item("Notice2GoGetTokenEndPoint").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoRefreshTokenEndPoint", DR.Item("Notice2GoRefreshTokenEndPoint").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoNewUserEndPoint", DR.Item("Notice2GoNewUserEndPoint").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoEditUserEndPoint", DR.Item("Notice2GoEditUserEndPoint").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoRemoveUserEndPoint", DR.Item("Notice2GoRemoveUserEndPoint").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoSendNotificationEndPoint", DR.Item("Notice2GoSendNotificationEndPoint").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoGetNotificationResultEndPoint", DR.Item("Notice2GoGetNotificationResultEndPoint").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoClientID", DR.Item("Notice2GoClientID").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoClientSecret", DR.Item("Notice2GoClientSecret").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoTenantId", DR.Item("Notice2GoTenantId").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoAccessToken", DR.Item("Notice2GoAccessToken").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoRefreshToken", DR.Item("Notice2GoRefreshToken").ToString)
                    ' CDate and CInt throw if these columns are null. That exception is caught
                    ' below before the script is run, so the local table keeps its previous rows.
                    _smartSQLClientCommand.SetParameter("Notice2GoAccessTokenExpiresOn", CDate(DR.Item("Notice2GoAccessTokenExpiresOn")))
                    _smartSQLClientCommand.SetParameter("Notice2GoRefreshTokenExpiresOn", CDate(DR.Item("Notice2GoRefreshTokenExpiresOn")))
                    _smartSQLClientCommand.SetParameter("IsActive", DR.Item("IsActive").ToString)
                    _smartSQLClientCommand.SetParameter("CreateBy", DR.Item("CreateBy").ToString)
                    _smartSQLClientCommand.SetParameter("CreateDate", CDate(DR.Item("CreateDate")))
                    _smartSQLClientCommand.SetParameter("EditBy", DR.Item("EditBy").ToString)
                    _smartSQLClientCommand.SetParameter("EditDate", CDate(DR.Item("EditDate")))
                    _smartSQLClientCommand.SetParameter("Stamp", CInt(DR.Item("Stamp")))

                    If (SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0000") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0000") Then
                        _smartSQLClientCommand.SetParameter("Notice2GoCancelNotificationEndPoint", DR.Item("Notice2GoCancelNotificationEndPoint").ToString)
                    End If

                    ' Appends the text that GenerateScript produces from the command and the
                    ' values set above; nothing reaches the database until the script is executed
                    ' after the loop.
                    _strSQL.AppendLine(_smartSQLClientCommand.GenerateScript(_smartSQLClientCommand.SQL))
                Next

                _strSQL.AppendLine("COMMIT")
                ' The finished script runs as one batch, so a 3-row result sends the transaction,
                ' the truncate, 3 inserts and the COMMIT together.
                Dim _smartSQLClientCommand2 As New SmartSQLClientCommand(_strSQL.ToString)
                _smartSQLClientCommand2.ExecuteNonQueryCommand()
            Catch ex As Exception
                _strSQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' The end entry lists every message in eRscMaster at this point, not only those from this
        ' step.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Runs second and follows the same truncate-and-reinsert pattern as the store step, this time
    ''' for AcNotice2GoUser.
    ''' </summary>
    Private Sub SyncNotice2GoUser(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")

        '' get data from MasterServer db
        Dim _msc As New SmartCommand("Exec pfSyncNotice2GoUserSelect")
        ' This overwrites the store rows held in the shared dtServerData; the store step no longer
        ' needs them.
        dtServerData = _msc.ExecuteDataTable(eRscMaster)

        ' Skipped when the store step, this fetch or an earlier caller left errors in the list.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim _strSQL As New StringBuilder

            _strSQL.AppendLine("SET NOCOUNT ON")
            _strSQL.AppendLine("SET XACT_ABORT ON")

            Try
                _strSQL.AppendLine("BEGIN TRAN") 'Start the transaction
                ' As with the store table, an empty server result leaves AcNotice2GoUser empty
                ' after the COMMIT.
                _strSQL.AppendLine("Truncate Table AcNotice2GoUser")
                For Each DR As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' This insert has a fixed argument list with no version-dependent parts,
                    ' unlike the store and approval steps.
                    Dim _smartSQLClientCommand As New SmartSQLClientCommand("Exec pfSyncAcNotice2GoUserInsert @AcNotice2GoUserID#s, @AcPersonalCode#s, @AcEmail#s, @AcContactNumber#s, @Notice2GoUserCode#s, @Notice2GoUserSecretKey#s, @IsActivate2FA#s, @IsActivateActionNotification#s, @IsActive#s, @AcNotice2GoStoreID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    _smartSQLClientCommand.SetParameter("AcNotice2GoUserID", DR.Item("AcNotice2GoUserID").ToString)
                    _smartSQLClientCommand.SetParameter("AcPersonalCode", DR.Item("AcPersonalCode").ToString)
                    _smartSQLClientCommand.SetParameter("AcEmail", DR.Item("AcEmail").ToString)
                    _smartSQLClientCommand.SetParameter("AcContactNumber", DR.Item("AcContactNumber").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoUserCode", DR.Item("Notice2GoUserCode").ToString)
                    _smartSQLClientCommand.SetParameter("Notice2GoUserSecretKey", DR.Item("Notice2GoUserSecretKey").ToString)
                    _smartSQLClientCommand.SetParameter("IsActivate2FA", DR.Item("IsActivate2FA").ToString)
                    _smartSQLClientCommand.SetParameter("IsActivateActionNotification", DR.Item("IsActivateActionNotification").ToString)
                    _smartSQLClientCommand.SetParameter("IsActive", DR.Item("IsActive").ToString)
                    _smartSQLClientCommand.SetParameter("AcNotice2GoStoreID", DR.Item("AcNotice2GoStoreID").ToString)
                    _smartSQLClientCommand.SetParameter("CreateBy", DR.Item("CreateBy").ToString)
                    ' Null CreateDate, EditDate or Stamp values throw here and abort the whole
                    ' user rebuild before anything is sent.
                    _smartSQLClientCommand.SetParameter("CreateDate", CDate(DR.Item("CreateDate")))
                    _smartSQLClientCommand.SetParameter("EditBy", DR.Item("EditBy").ToString)
                    _smartSQLClientCommand.SetParameter("EditDate", CDate(DR.Item("EditDate")))
                    _smartSQLClientCommand.SetParameter("Stamp", CInt(DR.Item("Stamp")))

                    _strSQL.AppendLine(_smartSQLClientCommand.GenerateScript(_smartSQLClientCommand.SQL))
                Next

                _strSQL.AppendLine("COMMIT")
                Dim _smartSQLClientCommand2 As New SmartSQLClientCommand(_strSQL.ToString)
                ' Truncate and inserts reach the database only through this single call.
                _smartSQLClientCommand2.ExecuteNonQueryCommand()
            Catch ex As Exception
                _strSQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Runs last and rebuilds AcNotice2GoStoreUserApproval with the same single-transaction script
    ''' pattern.
    ''' </summary>
    Private Sub SyncNotice2GoStoreUserApproval(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")

        Dim _smartCommand As New SmartCommand("Exec pfSyncNotice2GoStoreUserApprovalSelect")

        ' From this version on, the _v02 procedure is used and is given the embedded database's
        ' last database name as ServerSocketDatabaseName; older versions keep the parameterless
        ' select.
        If (SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0000") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006") Then
            _smartCommand = New SmartCommand("Exec pfSyncNotice2GoStoreUserApprovalSelect_v02 @ServerSocketDatabaseName#s")
            _smartCommand.SetParameter("ServerSocketDatabaseName", SmartClientEmbeddedDB.Instance.LastDatabaseName)
        End If

        dtServerData = _smartCommand.ExecuteDataTable(eRscMaster)

        ' Skipped when any earlier step or this fetch added errors.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim _strSQL As New StringBuilder

            _strSQL.AppendLine("SET NOCOUNT ON")
            _strSQL.AppendLine("SET XACT_ABORT ON")

            Try
                _strSQL.AppendLine("BEGIN TRAN") 'Start the transaction
                ' An empty server result leaves the approval table empty after the COMMIT.
                _strSQL.AppendLine("Truncate Table AcNotice2GoStoreUserApproval")
                For Each DR As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The command text is rebuilt for each row because the optional requestor
                    ' argument depends on the version check below.
                    Dim _cmdText As String = "Exec pfSyncAcNotice2GoStoreUserApprovalInsert @AcNotice2GoStoreUserApprovalId#s, @AcNotice2GoUserID#s, @AcNotificationApprovalUserID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n"

                    ' This condition must match the one guarding the RequestorPosUserCode
                    ' parameter, or the script's arguments and parameters would disagree.
                    If (SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0011") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0015") Then
                        _cmdText = _cmdText & ", @RequestorPosUserCode#s"
                    End If

                    Dim _smartSQLClientCommand As New SmartSQLClientCommand(_cmdText)
                    _smartSQLClientCommand.SetParameter("AcNotice2GoStoreUserApprovalId", DR.Item("AcNotice2GoStoreUserApprovalId").ToString)
                    _smartSQLClientCommand.SetParameter("AcNotice2GoUserID", DR.Item("AcNotice2GoUserID").ToString)
                    _smartSQLClientCommand.SetParameter("AcNotificationApprovalUserID", DR.Item("AcNotificationApprovalUserID").ToString)
                    _smartSQLClientCommand.SetParameter("CreateBy", DR.Item("CreateBy").ToString)
                    ' CDate and CInt require non-null values; an exception here abandons the batch
                    ' before any statement runs.
                    _smartSQLClientCommand.SetParameter("CreateDate", CDate(DR.Item("CreateDate")))
                    _smartSQLClientCommand.SetParameter("EditBy", DR.Item("EditBy").ToString)
                    _smartSQLClientCommand.SetParameter("EditDate", CDate(DR.Item("EditDate")))
                    _smartSQLClientCommand.SetParameter("Stamp", CInt(DR.Item("Stamp")))

                    If (SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0011") And (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0015") Then
                        ' The server row must contain RequestorPosUserCode whenever this version
                        ' gate passes, because the column is read by name.
                        _smartSQLClientCommand.SetParameter("RequestorPosUserCode", DR.Item("RequestorPosUserCode").ToString)
                    End If

                    _strSQL.AppendLine(_smartSQLClientCommand.GenerateScript(_smartSQLClientCommand.SQL))

                Next

                _strSQL.AppendLine("COMMIT")
                Dim _smartSQLClientCommand2 As New SmartSQLClientCommand(_strSQL.ToString)
                ' Runs the truncate, every insert and the COMMIT as one batch.
                _smartSQLClientCommand2.ExecuteNonQueryCommand()
            Catch ex As Exception
                _strSQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' The end entry carries every error collected so far across all three Notice2Go steps.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")
        End If
    End Sub

End Class
