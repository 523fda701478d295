' Pulls Notice2Go store, user and store-user-approval rows from a server query and rewrites the
' matching AcNotice2Go tables by running one generated SQL script per table. SynchronizeData runs
' the three steps in a fixed order: store, user, approval. All three share the caller's error list
' and the inherited dtServerData field, and each step overwrites dtServerData. Once any step adds
' an error, the later steps still run their select but skip their write. Version checks on the POS
' and DynaMod text decide which procedures, columns and parameters each step uses.
Imports System.Text
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

''' <summary>
''' Builds on SmartSync, which supplies dtServerData, SyncProcessBatchID and the progress-bar invoke
''' helpers used below.
''' </summary>
Public Class SyncNotice2GoStore
    Inherits SmartSync

    ''' <summary>
    ''' Stores the caller's download-all choice in the inherited IsFreshDownloadAll flag after base
    ''' construction.
    ''' </summary>
    Public Sub New(DownloadAll As Boolean)
        MyBase.New()
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Entry point. eRscMaster collects errors from all three steps, so after the call the caller
    ''' can check its Count to see whether any step failed.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The whole Notice2Go sync is skipped, with no log lines, unless both version strings
        ' compare at or above these values. The comparison is on the text, not on parsed numbers.
        If SmartUpdaterInfo.Instance().POSVersion >= "2023.3 Build 0007" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2023.3 Build 0000 Hotfix 0004" Then
            SyncNotice2GoStoreData(pbarMaster, eRscMaster)
            SyncNotice2GoUser(pbarMaster, eRscMaster)
            SyncNotice2GoStoreUserApproval(pbarMaster, eRscMaster)
        End If
    End Sub

    ''' <summary>
    ''' Replaces AcNotice2GoStore with the server's rows inside a single transaction. The TRUNCATE
    ''' and every insert travel in one script, so a failure leaves the earlier contents in place.
    ''' </summary>
    Private Sub SyncNotice2GoStoreData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")
        ' The select runs even if eRscMaster already holds errors. Its result is only used when
        ' the list is still empty afterwards.
        Dim c As New SmartCommand("Exec pfSyncNotice2GoStoreSelect")
        dtServerData = c.ExecuteDataTable(eRscMaster)
        ' Any error in the list skips the write. That includes errors left by an earlier caller or
        ' step, not only this select.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The bar is reset and sized to the row count, and each loop pass adds one. With 3
            ' rows the maximum is 3 and the position goes 1, 2, 3.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim _SQL As New Text.StringBuilder()
            _SQL.AppendLine("SET NOCOUNT ON")
            ' With XACT_ABORT on, a runtime error in any statement aborts the batch and rolls back
            ' the open transaction. A failed insert therefore also undoes the TRUNCATE.
            _SQL.AppendLine("SET XACT_ABORT ON")

            Try
                _SQL.AppendLine("BEGIN TRAN")

                ' Emptying the table before inserting makes the result a full copy of the server
                ' rows. Rows deleted on the server disappear here too.
                _SQL.AppendLine("Truncate Table AcNotice2GoStore")

                Dim dr As DataRow
                For Each dr In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' Lets the UI repaint the bar while the script is being built, since the loop
                    ' runs on the calling thread.
                    Application.DoEvents()
                    ' The base command has 24 parameters. The two version gates below can append
                    ' one or two more, making 25 or 26.
                    Dim _cmd As String = "Exec pfSyncAcNotice2GoStoreInsert @AcNotice2GoStoreID#s, @AcNotice2GoStoreDesc#s, @AcCompanyID#s, @Notice2GoBaseUrl#s, @Notice2GoGetTokenEndPoint#s, @Notice2GoRefreshTokenEndPoint#s, @Notice2GoNewUserEndPoint#s, @Notice2GoEditUserEndPoint#s, @Notice2GoRemoveUserEndPoint#s, @Notice2GoSendNotificationEndPoint#s, @Notice2GoGetNotificationResultEndPoint#s, @Notice2GoClientID#s, @Notice2GoClientSecret#s, @Notice2GoTenantId#s, @Notice2GoAccessToken#s, @Notice2GoRefreshToken#s, @Notice2GoAccessTokenExpiresOn#t, @Notice2GoRefreshTokenExpiresOn#t, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n"
                    ' Any parameter appended to the text here must also get its matching
                    ' SetParameter call further down, under the identical condition. Otherwise the
                    ' text and the parameter set go out of step.
                    If SmartUpdaterInfo.Instance().POSVersion >= "2024.1 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0000" Then
                        _cmd = _cmd + ", @Notice2GoCancelNotificationEndPoint#s"
                    End If
                    If SmartUpdaterInfo.Instance().POSVersion >= "2026.1 Build 0006" AndAlso SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2026.1 Build 0000 Hotfix 0006" Then
                        _cmd = _cmd + ", @Notice2GoSendCashOutAlertEndPoint#s"
                    End If
                    Dim _Command As New SmartSQLClientCommand(_cmd)
                    _Command.SetParameter("AcNotice2GoStoreID", dr("AcNotice2GoStoreID").ToString())
                    _Command.SetParameter("AcNotice2GoStoreDesc", dr("AcNotice2GoStoreDesc").ToString())
                    _Command.SetParameter("AcCompanyID", dr("AcCompanyID").ToString())
                    _Command.SetParameter("Notice2GoBaseUrl", dr("Notice2GoBaseUrl").ToString())
                    _Command.SetParameter("Notice2GoGetTokenEndPoint", dr("Notice2GoGetTokenEndPoint").ToString())
                    _Command.SetParameter("Notice2GoRefreshTokenEndPoint", dr("Notice2GoRefreshTokenEndPoint").ToString())
                    _Command.SetParameter("Notice2GoNewUserEndPoint", dr("Notice2GoNewUserEndPoint").ToString())
                    _Command.SetParameter("Notice2GoEditUserEndPoint", dr("Notice2GoEditUserEndPoint").ToString())
                    _Command.SetParameter("Notice2GoRemoveUserEndPoint", dr("Notice2GoRemoveUserEndPoint").ToString())
                    _Command.SetParameter("Notice2GoSendNotificationEndPoint", dr("Notice2GoSendNotificationEndPoint").ToString())
                    _Command.SetParameter("Notice2GoGetNotificationResultEndPoint", dr("Notice2GoGetNotificationResultEndPoint").ToString())
                    _Command.SetParameter("Notice2GoClientID", dr("Notice2GoClientID").ToString())
                    _Command.SetParameter("Notice2GoClientSecret", dr("Notice2GoClientSecret").ToString())
                    _Command.SetParameter("Notice2GoTenantId", dr("Notice2GoTenantId").ToString())
                    _Command.SetParameter("Notice2GoAccessToken", dr("Notice2GoAccessToken").ToString())
                    _Command.SetParameter("Notice2GoRefreshToken", dr("Notice2GoRefreshToken").ToString())
                    ' CType on a DBNull date throws. The exception lands in the Catch before
                    ' anything is executed, and it is recorded as an error.
                    _Command.SetParameter("Notice2GoAccessTokenExpiresOn", CType(dr("Notice2GoAccessTokenExpiresOn"), Date))
                    _Command.SetParameter("Notice2GoRefreshTokenExpiresOn", CType(dr("Notice2GoRefreshTokenExpiresOn"), Date))
                    _Command.SetParameter("IsActive", dr("IsActive").ToString())
                    _Command.SetParameter("CreateBy", dr("CreateBy").ToString())
                    _Command.SetParameter("CreateDate", CType(dr("CreateDate"), Date))
                    _Command.SetParameter("EditBy", dr("EditBy").ToString())
                    _Command.SetParameter("EditDate", CType(dr("EditDate"), Date))
                    _Command.SetParameter("Stamp", CInt(dr("Stamp")))
                    ' Same condition as the text gate above, so the extra value is only read from
                    ' dr when the column was added to the command.
                    If SmartUpdaterInfo.Instance().POSVersion >= "2024.1 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0000" Then
                        _Command.SetParameter("Notice2GoCancelNotificationEndPoint", dr("Notice2GoCancelNotificationEndPoint").ToString())
                    End If
                    If SmartUpdaterInfo.Instance().POSVersion >= "2026.1 Build 0006" AndAlso SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2026.1 Build 0000 Hotfix 0006" Then
                        _Command.SetParameter("Notice2GoSendCashOutAlertEndPoint", dr("Notice2GoSendCashOutAlertEndPoint").ToString())
                    End If
                    ' Each row becomes literal script text rather than a separate round trip. The
                    ' whole transaction is sent at once in the single execute below.
                    _SQL.AppendLine(_Command.GenerateScript(_Command.SQL))
                Next

                _SQL.AppendLine("COMMIT")

                ' Nothing is written until this one call. Every earlier exception means no
                ' statement reaches the database.
                Dim sqlCmd As New SmartSQLClientCommand(_SQL.ToString())
                sqlCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                ' The exception message joins eRscMaster. The user and approval steps then skip
                ' their writes because the list is no longer empty.
                _SQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' The end log includes the full error text, which can contain messages from earlier steps
        ' and not only this one.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Notice2Go Store Download", SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the store step, for AcNotice2GoUser.
    ''' </summary>
    Private Sub SyncNotice2GoUser(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")
        Dim c As New SmartCommand("Exec pfSyncNotice2GoUserSelect")
        dtServerData = c.ExecuteDataTable(eRscMaster)
        ' A store-step error makes this check fail, so users are not rewritten after a failed
        ' store download.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim _SQL As New Text.StringBuilder()
            _SQL.AppendLine("SET NOCOUNT ON")
            _SQL.AppendLine("SET XACT_ABORT ON")

            Try
                _SQL.AppendLine("BEGIN TRAN")

                ' Clears the user table inside the same transaction as the inserts, so the
                ' TRUNCATE is undone if any insert fails.
                _SQL.AppendLine("Truncate Table AcNotice2GoUser")

                Dim dr As DataRow
                For Each dr In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Fixed list of 15 parameters with no version gating. Each one below is filled
                    ' from the column of the same name.
                    Dim _Command As New SmartSQLClientCommand("Exec pfSyncAcNotice2GoUserInsert @AcNotice2GoUserID#s, @AcPersonalCode#s, @AcEmail#s, @AcContactNumber#s, @Notice2GoUserCode#s, @Notice2GoUserSecretKey#s, @IsActivate2FA#s, @IsActivateActionNotification#s, @IsActive#s, @AcNotice2GoStoreID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    _Command.SetParameter("AcNotice2GoUserID", dr("AcNotice2GoUserID").ToString())
                    _Command.SetParameter("AcPersonalCode", dr("AcPersonalCode").ToString())
                    _Command.SetParameter("AcEmail", dr("AcEmail").ToString())
                    _Command.SetParameter("AcContactNumber", dr("AcContactNumber").ToString())
                    _Command.SetParameter("Notice2GoUserCode", dr("Notice2GoUserCode").ToString())
                    _Command.SetParameter("Notice2GoUserSecretKey", dr("Notice2GoUserSecretKey").ToString())
                    _Command.SetParameter("IsActivate2FA", dr("IsActivate2FA").ToString())
                    _Command.SetParameter("IsActivateActionNotification", dr("IsActivateActionNotification").ToString())
                    _Command.SetParameter("IsActive", dr("IsActive").ToString())
                    _Command.SetParameter("AcNotice2GoStoreID", dr("AcNotice2GoStoreID").ToString())
                    _Command.SetParameter("CreateBy", dr("CreateBy").ToString())
                    _Command.SetParameter("CreateDate", CType(dr("CreateDate"), Date))
                    _Command.SetParameter("EditBy", dr("EditBy").ToString())
                    _Command.SetParameter("EditDate", CType(dr("EditDate"), Date))
                    _Command.SetParameter("Stamp", CInt(dr("Stamp")))
                    _SQL.AppendLine(_Command.GenerateScript(_Command.SQL))
                Next

                _SQL.AppendLine("COMMIT")

                Dim sqlCmd As New SmartSQLClientCommand(_SQL.ToString())
                ' Runs the user script as a single batch, with the same all-or-nothing behaviour
                ' as the store step.
                sqlCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                _SQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Notice2Go User Download", SyncProcessBatchID), "", "")
        End If
    End Sub
    ''' <summary>
    ''' Same pattern, for AcNotice2GoStoreUserApproval. Only the source procedure and the column set
    ''' vary by version.
    ''' </summary>
    Private Sub SyncNotice2GoStoreUserApproval(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")
        Dim c As New SmartCommand("Exec pfSyncNotice2GoStoreUserApprovalSelect")
        ' On qualifying versions, the v02 procedure is used instead of the default select. It is
        ' passed the embedded client's last database name as its only parameter.
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.1 Build 0000" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
            c = New SmartCommand("Exec pfSyncNotice2GoStoreUserApprovalSelect_v02 @ServerSocketDatabaseName#s")
            c.SetParameter("ServerSocketDatabaseName", SmartClientEmbeddedDB.Instance().LastDatabaseName)
        End If
        dtServerData = c.ExecuteDataTable(eRscMaster)
        ' Skipped if either earlier step recorded an error, even though the select above has
        ' already run.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim _SQL As New Text.StringBuilder()
            _SQL.AppendLine("SET NOCOUNT ON")
            _SQL.AppendLine("SET XACT_ABORT ON")

            Try
                _SQL.AppendLine("BEGIN TRAN")

                ' Clears the approval table inside the transaction, as in the other two steps.
                _SQL.AppendLine("Truncate Table AcNotice2GoStoreUserApproval")

                Dim dr As DataRow
                For Each dr In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim _cmd As String = "Exec pfSyncAcNotice2GoStoreUserApprovalInsert @AcNotice2GoStoreUserApprovalId#s, @AcNotice2GoUserID#s, @AcNotificationApprovalUserID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n"
                    ' Adds RequestorPosUserCode as a ninth parameter on newer versions. This
                    ' condition must match the SetParameter gate below.
                    If SmartUpdaterInfo.Instance().POSVersion >= "2024.2 Build 0011" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0015" Then
                        _cmd = _cmd + ", @RequestorPosUserCode#s"
                    End If
                    Dim _Command As New SmartSQLClientCommand(_cmd)
                    _Command.SetParameter("AcNotice2GoStoreUserApprovalId", dr("AcNotice2GoStoreUserApprovalId").ToString())
                    _Command.SetParameter("AcNotice2GoUserID", dr("AcNotice2GoUserID").ToString())
                    _Command.SetParameter("AcNotificationApprovalUserID", dr("AcNotificationApprovalUserID").ToString())
                    _Command.SetParameter("CreateBy", dr("CreateBy").ToString())
                    _Command.SetParameter("CreateDate", CType(dr("CreateDate"), Date))
                    _Command.SetParameter("EditBy", dr("EditBy").ToString())
                    _Command.SetParameter("EditDate", CType(dr("EditDate"), Date))
                    _Command.SetParameter("Stamp", CInt(dr("Stamp")))
                    ' Reads RequestorPosUserCode only when the parameter was added. Without this,
                    ' older server results lacking the column would fail on the dr lookup.
                    If SmartUpdaterInfo.Instance().POSVersion >= "2024.2 Build 0011" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0015" Then
                        _Command.SetParameter("RequestorPosUserCode", dr("RequestorPosUserCode").ToString())
                    End If
                    _SQL.AppendLine(_Command.GenerateScript(_Command.SQL))
                Next

                _SQL.AppendLine("COMMIT")

                Dim sqlCmd As New SmartSQLClientCommand(_SQL.ToString())
                ' Sends the approval script in one execute, the last write of the whole sync.
                sqlCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                _SQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' This log closes the sync. Its error text is the list accumulated across all three steps.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Notice2Go Store User Approval Download", SyncProcessBatchID), "", "")
        End If
    End Sub
End Class
