''' <summary>
''' Downloads three sets of Notice2Go data from the server and replaces the matching local tables
''' wholesale: stores, then users, then store user approvals. SynchronizeData checks two version
''' strings and only then runs the three loaders in that order. Each loader fills the inherited
''' dtServerData field from a server procedure and builds one SQL script that truncates the local
''' table and re-inserts every row inside a transaction. It then runs that script as a single batch.
''' All three share the ByRef eRscMaster error list, and each loader writes only while that list is
''' empty after its own select, so an error recorded earlier also holds back the later writes.
''' </summary>
Public Class SyncNotice2GoStore
    Inherits SmartSync

    ''' <summary>
    ''' The flag is kept on the inherited IsFreshDownloadAll; none of the methods in this class read
    ''' it.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' The progress bar and the error list are passed to all three loaders, and the bar is reset at
    ''' the start of each one, so it shows progress for the current table only.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The versions are compared as strings, character by character, not as numbers. For
        ' example, "2024.1 Build 0000" >= "2023.3 Build 0007" is true because '4' > '3' at the
        ' fourth character. The result is only meaningful while both strings keep this fixed-width
        ' layout. If either version is lower, nothing runs and nothing is logged.
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0007" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2023.3 Build 0000 Hotfix 0004" Then
            Sync_AcNotice2GoStore(pbarMaster, eRscMaster)
            SyncNotice2GoUser(pbarMaster, eRscMaster)
            SyncNotice2GoStoreUserApproval(pbarMaster, eRscMaster) 'call SyncNotice2GoStoreUserApproval
        End If
    End Sub

    Private Sub Sync_AcNotice2GoStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The start and end log entries carry SyncProcessBatchID, so entries from one sync run can
        ' be matched.
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")

        Dim cmdData As New SmartCommand("Exec pfSyncNotice2GoStoreSelect")
        ' The result goes into the shared dtServerData field. The two later loaders overwrite it,
        ' so it must be consumed before this method returns.
        dtServerData = cmdData.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            ' With zero rows the maximum becomes 0. The script then holds only the truncate, which
            ' empties the local table.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim strqry As New Text.StringBuilder
            ' NOCOUNT suppresses row-count messages from the many insert calls. XACT_ABORT makes
            ' SQL Server abort and roll back the whole transaction on a runtime error, so a failed
            ' insert cannot leave the table truncated but half filled.
            strqry.AppendLine("SET NOCOUNT ON")
            strqry.AppendLine("SET XACT_ABORT ON")
            Try
                strqry.AppendLine("BEGIN TRAN")
                ' The truncate sits inside the transaction, after BEGIN TRAN, so it is undone
                ' together with the inserts if the batch aborts.
                strqry.AppendLine("Truncate Table AcNotice2GoStore")
                For Each drData As DataRow In dtServerData.Rows
                    ' The new position is read straight from pbarMaster.Position. DoEvents lets
                    ' the form repaint while the script is being built.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Each placeholder suffix is paired with a matching value in the SetParameter
                    ' calls below. #s receives strings, #t receives CDate values and #n receives
                    ' the Integer Stamp. Because the call binds arguments by position, their order
                    ' must match the procedure's parameter list.
                    Dim SQLCQuerySource As String = "Exec pfSyncAcNotice2GoStoreInsert @AcNotice2GoStoreID#s, @AcNotice2GoStoreDesc#s, " + _
                                                                                        "@AcCompanyID#s, @Notice2GoBaseUrl#s, @Notice2GoGetTokenEndPoint#s, @Notice2GoRefreshTokenEndPoint#s, " + _
                                                                                        "@Notice2GoNewUserEndPoint#s, @Notice2GoEditUserEndPoint#s, @Notice2GoRemoveUserEndPoint#s, @Notice2GoSendNotificationEndPoint#s, " + _
                                                                                        "@Notice2GoGetNotificationResultEndPoint#s, @Notice2GoClientID#s, @Notice2GoClientSecret#s, @Notice2GoTenantId#s, @Notice2GoAccessToken#s, " + _
                                                                                        "@Notice2GoRefreshToken#s, @Notice2GoAccessTokenExpiresOn#t, @Notice2GoRefreshTokenExpiresOn#t, @IsActive#s, @CreateBy#s, " + _
                                                                                        "@CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n" '2023.3 Build 0007
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0000" Then
                        SQLCQuerySource += ", @Notice2GoCancelNotificationEndPoint#s"
                    End If
                    Dim cmdServer As New SmartSQLClientCommand(SQLCQuerySource)
                    ' ToString on a DBNull column gives an empty string, so missing text values
                    ' are sent as "" rather than NULL.
                    cmdServer.SetParameter("AcNotice2GoStoreID", drData("AcNotice2GoStoreID").ToString)
                    cmdServer.SetParameter("AcNotice2GoStoreDesc", drData("AcNotice2GoStoreDesc").ToString)
                    cmdServer.SetParameter("AcCompanyID", drData("AcCompanyID").ToString)
                    cmdServer.SetParameter("Notice2GoBaseUrl", drData("Notice2GoBaseUrl").ToString)
                    cmdServer.SetParameter("Notice2GoGetTokenEndPoint", drData("Notice2GoGetTokenEndPoint").ToString)
                    cmdServer.SetParameter("Notice2GoRefreshTokenEndPoint", drData("Notice2GoRefreshTokenEndPoint").ToString)
                    cmdServer.SetParameter("Notice2GoNewUserEndPoint", drData("Notice2GoNewUserEndPoint").ToString)
                    cmdServer.SetParameter("Notice2GoEditUserEndPoint", drData("Notice2GoEditUserEndPoint").ToString)
                    cmdServer.SetParameter("Notice2GoRemoveUserEndPoint", drData("Notice2GoRemoveUserEndPoint").ToString)
                    cmdServer.SetParameter("Notice2GoSendNotificationEndPoint", drData("Notice2GoSendNotificationEndPoint").ToString)
                    cmdServer.SetParameter("Notice2GoGetNotificationResultEndPoint", drData("Notice2GoGetNotificationResultEndPoint").ToString)
                    cmdServer.SetParameter("Notice2GoClientID", drData("Notice2GoClientID").ToString)
                    cmdServer.SetParameter("Notice2GoClientSecret", drData("Notice2GoClientSecret").ToString)
                    cmdServer.SetParameter("Notice2GoTenantId", drData("Notice2GoTenantId").ToString)
                    cmdServer.SetParameter("Notice2GoAccessToken", drData("Notice2GoAccessToken").ToString)
                    cmdServer.SetParameter("Notice2GoRefreshToken", drData("Notice2GoRefreshToken").ToString)
                    ' CDate on a DBNull value throws InvalidCastException. Any row with a missing
                    ' date therefore jumps to the Catch, and the script is never executed.
                    cmdServer.SetParameter("Notice2GoAccessTokenExpiresOn", CDate(drData("Notice2GoAccessTokenExpiresOn")))
                    cmdServer.SetParameter("Notice2GoRefreshTokenExpiresOn", CDate(drData("Notice2GoRefreshTokenExpiresOn")))
                    cmdServer.SetParameter("IsActive", drData("IsActive").ToString)
                    cmdServer.SetParameter("CreateBy", drData("CreateBy").ToString)
                    cmdServer.SetParameter("CreateDate", CDate(drData("CreateDate")))
                    cmdServer.SetParameter("EditBy", drData("EditBy").ToString)
                    cmdServer.SetParameter("EditDate", CDate(drData("EditDate")))
                    ' CType to Integer also throws on DBNull or a non-numeric Stamp, with the same
                    ' effect as a bad date.
                    cmdServer.SetParameter("Stamp", CType(drData("Stamp"), Integer))
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0000" Then
                        cmdServer.SetParameter("Notice2GoCancelNotificationEndPoint", drData("Notice2GoCancelNotificationEndPoint").ToString)
                    End If

                    strqry.AppendLine(cmdServer.GenerateScript(cmdServer.SQL))
                Next
                strqry.AppendLine("COMMIT")

                Dim cmdScript4ExtMaster As New SmartSQLClientCommand(strqry.ToString)
                ' The single batch runs the truncate, every insert and the COMMIT together, so the
                ' local table sees either the full new set or, on abort, its old contents.
                cmdScript4ExtMaster.ExecuteNonQueryCommand()
            Catch ex As Exception
                strqry.AppendLine("ROLLBACK")
                ' The message joins eRscMaster. That stops this method's own write, makes the end
                ' log include the error text, and also blocks the following loaders' writes.
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' eRscMaster.Text can also contain errors added before this method was called, since the
        ' list is shared across the whole sync.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" + vbNewLine + eRscMaster.Text, String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")
        End If
    End Sub
    'Add New Syncronize AcNotice2GoUser Download
    Private Sub SyncNotice2GoUser(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")

        Dim cmdData As New SmartCommand("Exec pfSyncNotice2GoUserSelect")
        ' This reloads the shared dtServerData, replacing the store rows read by the previous
        ' method.
        dtServerData = cmdData.ExecuteDataTable(eRscMaster)

        ' If the store download failed, the list is still non-empty here, so the user table is
        ' left unchanged.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim strqry As New Text.StringBuilder
            strqry.AppendLine("SET NOCOUNT ON")
            ' XACT_ABORT keeps the truncate and the inserts all-or-nothing, as for the store
            ' table.
            strqry.AppendLine("SET XACT_ABORT ON")
            Try
                strqry.AppendLine("BEGIN TRAN")
                ' Every user row carries an AcNotice2GoStoreID, and the store table is reloaded
                ' just before this one.
                strqry.AppendLine("Truncate Table AcNotice2GoUser")
                For Each drData As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' This procedure call has no version-dependent arguments, unlike the store and
                    ' approval loaders. Its fixed argument list must match the SetParameter calls
                    ' one for one.
                    Dim SQLCQuerySource As String = "Exec pfSyncAcNotice2GoUserInsert @AcNotice2GoUserID#s, @AcPersonalCode#s, @AcEmail#s, @AcContactNumber#s, " + _
                                                                                        "@Notice2GoUserCode#s, @Notice2GoUserSecretKey#s, @IsActivate2FA#s, @IsActivateActionNotification#s, @IsActive#s, " + _
                                                                                        "@AcNotice2GoStoreID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n"

                    Dim cmdServer As New SmartSQLClientCommand(SQLCQuerySource)
                    cmdServer.SetParameter("AcNotice2GoUserID", drData("AcNotice2GoUserID").ToString)
                    cmdServer.SetParameter("AcPersonalCode", drData("AcPersonalCode").ToString)
                    cmdServer.SetParameter("AcEmail", drData("AcEmail").ToString)

                    cmdServer.SetParameter("AcContactNumber", drData("AcContactNumber").ToString)
                    cmdServer.SetParameter("Notice2GoUserCode", drData("Notice2GoUserCode").ToString)
                    cmdServer.SetParameter("Notice2GoUserSecretKey", drData("Notice2GoUserSecretKey").ToString)
                    cmdServer.SetParameter("IsActivate2FA", drData("IsActivate2FA").ToString)
                    cmdServer.SetParameter("IsActivateActionNotification", drData("IsActivateActionNotification").ToString)
                    cmdServer.SetParameter("IsActive", drData("IsActive").ToString)
                    cmdServer.SetParameter("AcNotice2GoStoreID", drData("AcNotice2GoStoreID").ToString)
                    cmdServer.SetParameter("CreateBy", drData("CreateBy").ToString)
                    ' A DBNull CreateDate or EditDate makes CDate throw, which skips execution of
                    ' the whole user script.
                    cmdServer.SetParameter("CreateDate", CDate(drData("CreateDate")))
                    cmdServer.SetParameter("EditBy", drData("EditBy").ToString)
                    cmdServer.SetParameter("EditDate", CDate(drData("EditDate")))
                    cmdServer.SetParameter("Stamp", CType(drData("Stamp"), Integer))

                    strqry.AppendLine(cmdServer.GenerateScript(cmdServer.SQL))
                Next
                strqry.AppendLine("COMMIT")

                Dim cmdScript4ExtMaster As New SmartSQLClientCommand(strqry.ToString)
                cmdScript4ExtMaster.ExecuteNonQueryCommand()
            Catch ex As Exception
                strqry.AppendLine("ROLLBACK")
                ' This error is visible to the approval loader, which then skips its write.
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' The end entry repeats all accumulated errors, including any carried over from the store
        ' download.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" + vbNewLine + eRscMaster.Text, String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")
        End If
    End Sub
    'Add New Syncronize AcNotice2GoStoreUserApproval
    Private Sub SyncNotice2GoStoreUserApproval(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")
        ' This default select is kept unless both version checks below pass.
        Dim cmdData As New SmartCommand("Exec pfSyncNotice2GoStoreUserApprovalSelect")
        ' The Hotfix suffix is compared as text too. For example, "2024.1 Build 0000 Hotfix 0006"
        ' passes because its remaining characters are equal or greater from the left.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
            ' The v02 procedure receives SmartClientEmbeddedDB.Instance.LastDatabaseName as a
            ' string parameter. It replaces the earlier command object entirely.
            cmdData = New SmartCommand("Exec pfSyncNotice2GoStoreUserApprovalSelect_v02 @ServerSocketDatabaseName#s")
            cmdData.SetParameter("ServerSocketDatabaseName", SmartClientEmbeddedDB.Instance.LastDatabaseName)
        End If
        dtServerData = cmdData.ExecuteDataTable(eRscMaster)

        ' The approval table is rewritten only if neither earlier loader nor this select added an
        ' error.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim strqry As New Text.StringBuilder
            strqry.AppendLine("SET NOCOUNT ON")
            strqry.AppendLine("SET XACT_ABORT ON")
            Try
                strqry.AppendLine("BEGIN TRAN")
                ' The truncate is undone with the inserts if the batch aborts, because it runs
                ' after BEGIN TRAN with XACT_ABORT on.
                strqry.AppendLine("Truncate Table AcNotice2GoStoreUserApproval")
                For Each drData As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim SQLCQuerySource As String = "Exec pfSyncAcNotice2GoStoreUserApprovalInsert @AcNotice2GoStoreUserApprovalId#s, @AcNotice2GoUserID#s, @AcNotificationApprovalUserID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n"
                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0011" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0015" Then
                        SQLCQuerySource &= ", @RequestorPosUserCode#s"
                    End If
                    Dim cmdServer As New SmartSQLClientCommand(SQLCQuerySource)
                    cmdServer.SetParameter("AcNotice2GoStoreUserApprovalId", drData("AcNotice2GoStoreUserApprovalId").ToString)
                    cmdServer.SetParameter("AcNotice2GoUserID", drData("AcNotice2GoUserID").ToString)
                    cmdServer.SetParameter("AcNotificationApprovalUserID", drData("AcNotificationApprovalUserID").ToString)

                    cmdServer.SetParameter("CreateBy", drData("CreateBy").ToString)
                    ' CDate throws on DBNull here, as in the other loaders, and the whole approval
                    ' script is then not executed.
                    cmdServer.SetParameter("CreateDate", CDate(drData("CreateDate")))
                    cmdServer.SetParameter("EditBy", drData("EditBy").ToString)
                    cmdServer.SetParameter("EditDate", CDate(drData("EditDate")))
                    ' A Stamp that is DBNull or not an integer throws in CType, with the same
                    ' outcome.
                    cmdServer.SetParameter("Stamp", CType(drData("Stamp"), Integer))

                    If SmartUpdaterInfo.Instance.POSVersion >= "2024.2 Build 0011" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0015" Then
                        cmdServer.SetParameter("RequestorPosUserCode", drData("RequestorPosUserCode").ToString)
                    End If

                    strqry.AppendLine(cmdServer.GenerateScript(cmdServer.SQL))
                Next
                strqry.AppendLine("COMMIT")

                Dim cmdScript4ExtMaster As New SmartSQLClientCommand(strqry.ToString)
                cmdScript4ExtMaster.ExecuteNonQueryCommand()
            Catch ex As Exception
                strqry.AppendLine("ROLLBACK")
                ' This is the last loader, so this error is reported through the end log and back
                ' to the caller of SynchronizeData.
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' The final log entry for the whole sync repeats every error collected by the three
        ' loaders.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" + vbNewLine + eRscMaster.Text, String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")
        End If
    End Sub
End Class
