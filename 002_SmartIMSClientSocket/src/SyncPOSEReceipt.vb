' Copies e-receipt settings and email-sending configuration tables from the server into the local
' client database, replacing each local table's contents. SynchronizeData is the entry point.
' Depending on the POS and module version strings held by SmartUpdaterInfo, it calls up to seven
' table-specific methods in a fixed order. Each method reads every row with SmartCommand into the
' inherited dtServerData field, builds one T-SQL script that deletes the local table and
' re-inserts each row through a pfSync stored procedure, and runs that script as one
' SmartSQLClientCommand. All methods share the ByRef error list eRscMaster: once it holds any
' message, later methods still log but skip their write step.
Imports System.Text
Imports DevExpress.XtraEditors
Imports SmartAccLibrary

''' <summary>
''' Declares no fields of its own and relies on inherited SmartSync members: dtServerData,
''' SyncProcessBatchID, IsFreshDownloadAll and the InvokeIfRequired progress-bar helpers.
''' </summary>
Public Class SyncPOSEReceipt
    Inherits SmartSync
    Public Sub New(ByVal DownloadAll As Boolean)
        ' Records the caller's choice in the inherited IsFreshDownloadAll member. The methods in
        ' this class replace whole tables whatever its value.
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs the table syncs one after another on the caller's thread. Each method skips writing
    ''' once eRscMaster has any entry, so a failure in one table, or an error already in the list on
    ''' entry, leaves every later table in this call unchanged locally. Each of those tables still
    ''' logs its Start and End.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Both version strings are compared as text with >= against fixed thresholds, and And
        ' evaluates both sides, so both must pass. For example, a POS version of "2024.1 Build
        ' 0003" skips all four e-receipt tables even if the module hotfix qualifies.
        If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0004" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0003" Then
            SyncPOSEReceiptWhatsAppStore(pbarMaster, eRscMaster)
            SyncPOSEReceiptWhatsAppTemplate(pbarMaster, eRscMaster)
            SyncPOSEReceiptEmailStore(pbarMaster, eRscMaster)
            SyncPOSEReceiptEmailTemplate(pbarMaster, eRscMaster)
        End If

        ' The three email credential tables need the newer threshold. Email store rows may carry
        ' IDs from these tables, yet the store is refreshed first, before these three run.
        If SmartUpdaterInfo.Instance.POSVersion >= "2025.4 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.4 Build 0000 Hotfix 0000" Then
            SyncAcEmailOAuthClient(pbarMaster, eRscMaster)
            SyncAcEmailOAuthToken(pbarMaster, eRscMaster)
            SyncAcEmailServiceClient(pbarMaster, eRscMaster)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the local WhatsApp store table with the server copy. The count check after the read
    ''' is what stops the write when the read, or any earlier step, has added an error to
    ''' eRscMaster.
    ''' </summary>
    Private Sub SyncPOSEReceiptWhatsAppStore(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Start and End entries share a title that includes SyncProcessBatchID, so one run's
        ' entries can be matched in the log.
        SmartFileLogger.Instance.WriteToLog("Start", $"POS E-Receipt WhatsApp Store Download ({SyncProcessBatchID})", "", "")

        Dim cCommand As New SmartCommand("SELECT * FROM AcPOSEReceiptWhatsAppStore")
        ' dtServerData is the inherited field and every sync method overwrites it, so it holds
        ' this table's rows only until the next method runs.
        dtServerData = cCommand.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            ' Each table restarts the shared progress bar at position 0 with its maximum set to
            ' the server row count. For example, 12 rows give 0 of 12, advanced once per row
            ' below.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim xSQLClientString As New Text.StringBuilder
            ' NOCOUNT ON stops the script returning a row-count message per statement. XACT_ABORT
            ' ON makes SQL Server roll back the whole transaction on a runtime error, so a failing
            ' insert also undoes the DELETE and the local table keeps its previous rows.
            xSQLClientString.AppendLine("SET NOCOUNT ON")
            xSQLClientString.AppendLine("SET XACT_ABORT ON")

            Try
                ' Only script text is built inside the Try, and nothing touches the local database
                ' until ExecuteNonQueryCommand. An exception while building, such as CDate or CInt
                ' on a DBNull value, means no statement is sent at all.
                xSQLClientString.AppendLine("BEGIN TRAN")

                ' Delete all transactions before inserting
                xSQLClientString.AppendLine("DELETE FROM AcPOSEReceiptWhatsAppStore")

                ' Insert
                For Each r As DataRow In dtServerData.Rows
                    ' Position is read back from the control and incremented, so it matches the
                    ' row number only because it was reset to 0 above. DoEvents processes pending
                    ' window messages so the form repaints during long loops.
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The fifteen placeholders pair by name with the fifteen SetParameter calls
                    ' below. Each suffix matches the kind of value passed: #s with ToString text,
                    ' #t with CDate values, #n with CInt numbers. A new column needs a
                    ' placeholder, a SetParameter call and the stored-procedure argument together.
                    Dim cClientCommand As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptWhatsAppStoreInsert @AcPOSEReceiptWhatsAppStoreID#s, @AcPOSEReceiptWhatsAppStoreDesc#s, @AcCompanyID#s, @IsActive#s, @ClientId#s, @ClientPassword#s, @BaseUrl#s, @WhatsAppRegisterEndPoint#s, @WhatsAppAuthEndPoint#s, @WhatsAppSendMsgEndPoint#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    ' ToString turns a DBNull column into an empty string, so null text columns
                    ' arrive as empty text rather than NULL. Flags such as IsActive are also
                    ' passed in their text form.
                    cClientCommand.SetParameter("AcPOSEReceiptWhatsAppStoreID", r("AcPOSEReceiptWhatsAppStoreID").ToString)
                    cClientCommand.SetParameter("AcPOSEReceiptWhatsAppStoreDesc", r("AcPOSEReceiptWhatsAppStoreDesc").ToString)
                    cClientCommand.SetParameter("AcCompanyID", r("AcCompanyID").ToString)
                    cClientCommand.SetParameter("IsActive", r("IsActive").ToString)
                    cClientCommand.SetParameter("ClientId", r("ClientId").ToString)
                    cClientCommand.SetParameter("ClientPassword", r("ClientPassword").ToString)
                    cClientCommand.SetParameter("BaseUrl", r("BaseUrl").ToString)
                    cClientCommand.SetParameter("WhatsAppRegisterEndPoint", r("WhatsAppRegisterEndPoint").ToString)
                    cClientCommand.SetParameter("WhatsAppAuthEndPoint", r("WhatsAppAuthEndPoint").ToString)
                    cClientCommand.SetParameter("WhatsAppSendMsgEndPoint", r("WhatsAppSendMsgEndPoint").ToString)
                    cClientCommand.SetParameter("CreateBy", r("CreateBy").ToString)
                    ' CDate and CInt throw on DBNull or unconvertible values. The Catch below then
                    ' records the message, and this table is left unsynced for the run.
                    cClientCommand.SetParameter("CreateDate", CDate(r("CreateDate")))
                    cClientCommand.SetParameter("EditBy", r("EditBy").ToString)
                    cClientCommand.SetParameter("EditDate", CDate(r("EditDate")))
                    cClientCommand.SetParameter("Stamp", CInt(r("Stamp")))
                    ' The script generated for this row's statement is appended to the batch, so
                    ' all rows reach the client in one script rather than one call per row.
                    xSQLClientString.AppendLine(cClientCommand.GenerateScript(cClientCommand.SQL))
                Next

                ' COMMIT joins the script only if every row was appended without an exception.
                xSQLClientString.AppendLine("COMMIT")

                Dim cExecCmd As New SmartSQLClientCommand(xSQLClientString.ToString)
                ' Sends the DELETE and all inserts as one batch inside one transaction. An error
                ' raised here is caught below and added to eRscMaster.
                cExecCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                xSQLClientString.AppendLine("ROLLBACK")
                ' The message goes into the shared list, which makes every later sync method in
                ' this run skip its write step.
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' The list is not cleared between tables, so once it holds a message every later table in
        ' the run also takes this branch.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS E-Receipt WhatsApp Store Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"POS E-Receipt WhatsApp Store Download ({SyncProcessBatchID})", "", "")
        End If

    End Sub

    ''' <summary>
    ''' Uses the same delete-and-reinsert pattern for the WhatsApp template table. The message body
    ''' text and WhatsApp_CC travel as plain strings.
    ''' </summary>
    Private Sub SyncPOSEReceiptWhatsAppTemplate(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"POS E-Receipt WhatsApp Template Download ({SyncProcessBatchID})", "", "")

        Dim cCommand As New SmartCommand("SELECT * FROM AcPOSEReceiptWhatsAppTemplate")
        dtServerData = cCommand.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim xSQLClientString As New Text.StringBuilder
            xSQLClientString.AppendLine("SET NOCOUNT ON")
            xSQLClientString.AppendLine("SET XACT_ABORT ON")

            Try
                xSQLClientString.AppendLine("BEGIN TRAN")

                ' Delete all transactions before inserting
                xSQLClientString.AppendLine("DELETE FROM AcPOSEReceiptWhatsAppTemplate")

                ' Insert
                For Each r As DataRow In dtServerData.Rows
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The eleven placeholders pair one-to-one with the eleven SetParameter calls
                    ' below.
                    Dim cClientCommand As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptWhatsAppTemplateInsert @AcPOSEReceiptWhatsAppTemplateID#s, @AcPOSEReceiptWhatsAppTemplateDesc#s, @AcCompanyID#s, @WhatsAppMessageBodyText#s, @WhatsApp_CC#s, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    cClientCommand.SetParameter("AcPOSEReceiptWhatsAppTemplateID", r("AcPOSEReceiptWhatsAppTemplateID").ToString)
                    cClientCommand.SetParameter("AcPOSEReceiptWhatsAppTemplateDesc", r("AcPOSEReceiptWhatsAppTemplateDesc").ToString)
                    cClientCommand.SetParameter("AcCompanyID", r("AcCompanyID").ToString)
                    cClientCommand.SetParameter("WhatsAppMessageBodyText", r("WhatsAppMessageBodyText").ToString)
                    cClientCommand.SetParameter("WhatsApp_CC", r("WhatsApp_CC").ToString)
                    cClientCommand.SetParameter("IsActive", r("IsActive").ToString)
                    cClientCommand.SetParameter("CreateBy", r("CreateBy").ToString)
                    cClientCommand.SetParameter("CreateDate", CDate(r("CreateDate")))
                    cClientCommand.SetParameter("EditBy", r("EditBy").ToString)
                    cClientCommand.SetParameter("EditDate", CDate(r("EditDate")))
                    cClientCommand.SetParameter("Stamp", CInt(r("Stamp")))
                    xSQLClientString.AppendLine(cClientCommand.GenerateScript(cClientCommand.SQL))
                Next

                xSQLClientString.AppendLine("COMMIT")

                Dim cExecCmd As New SmartSQLClientCommand(xSQLClientString.ToString)
                ' If the server returned no templates, this still runs the DELETE and leaves the
                ' local template table empty.
                cExecCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                xSQLClientString.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS E-Receipt WhatsApp Template Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"POS E-Receipt WhatsApp Template Download ({SyncProcessBatchID})", "", "")
        End If

    End Sub

    ''' <summary>
    ''' Follows the same pattern with two version-dependent differences. The stored-procedure call
    ''' gains four authentication-related arguments on newer POS builds, and LoginPassword is cut to
    ''' 100 characters on older ones.
    ''' </summary>
    Private Sub SyncPOSEReceiptEmailStore(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"POS E-Receipt Email Store Download ({SyncProcessBatchID})", "", "")

        Dim cCommand As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailStore")
        dtServerData = cCommand.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim xSQLClientString As New Text.StringBuilder
            xSQLClientString.AppendLine("SET NOCOUNT ON")
            xSQLClientString.AppendLine("SET XACT_ABORT ON")

            Try
                xSQLClientString.AppendLine("BEGIN TRAN")

                ' Delete all transactions before inserting
                xSQLClientString.AppendLine("DELETE FROM AcPOSEReceiptEmailStore")

                ' Insert
                For Each r As DataRow In dtServerData.Rows
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The statement gets its own builder because its argument list depends on the
                    ' version check below.
                    Dim xSQL As New Text.StringBuilder

                    ' The base call lists 19 placeholders. AppendLine ends it with a line break,
                    ' which T-SQL accepts inside an EXEC argument list, so the optional arguments
                    ' can follow on their own lines, each starting with a comma.
                    xSQL.AppendLine("Exec pfSyncAcPOSEReceiptEmailStoreInsert @AcPOSEReceiptEmailStoreID#s, @AcPOSEReceiptEmailStoreDesc#s, @AcCompanyID#s, @CompanyEmailAddress#s, @CompanyEmailName#s, @OutgoingMailServerSMTP#s, @OutgoingMailServerPort#n, @MailServerTimeout#n, @IsEnableAuthentication#s, @LoginUserName#s, @LoginPassword#s, @IsRememberPassword#s, @IsEnableSSL#s, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")

                    ' This check must stay identical to the one guarding the four extra
                    ' SetParameter calls further down, or the script carries placeholders with no
                    ' value. For example, POS "2025.4 Build 0001" passes the password check (Build
                    ' 0000) but not this one, so it keeps the full password yet sends only the 19
                    ' base arguments.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2025.4 Build 0002" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.4 Build 0000 Hotfix 0000" Then
                        With xSQL
                            .AppendLine(", @AuthMethod#s")
                            .AppendLine(", @AcEmailOAuthClientID#s")
                            .AppendLine(", @AcEmailOAuthTokenID#s")
                            .AppendLine(", @AcEmailServiceClientID#s")
                        End With
                    End If

                    Dim cClientCommand As New SmartSQLClientCommand(xSQL.ToString)

                    cClientCommand.SetParameter("AcPOSEReceiptEmailStoreID", r("AcPOSEReceiptEmailStoreID").ToString)
                    cClientCommand.SetParameter("AcPOSEReceiptEmailStoreDesc", r("AcPOSEReceiptEmailStoreDesc").ToString)
                    cClientCommand.SetParameter("AcCompanyID", r("AcCompanyID").ToString)
                    cClientCommand.SetParameter("CompanyEmailAddress", r("CompanyEmailAddress").ToString)
                    cClientCommand.SetParameter("CompanyEmailName", r("CompanyEmailName").ToString)
                    cClientCommand.SetParameter("OutgoingMailServerSMTP", r("OutgoingMailServerSMTP").ToString)
                    ' Port and timeout are converted with CInt and sent as #n numbers. A null port
                    ' or timeout throws and abandons the whole email-store sync for this run.
                    cClientCommand.SetParameter("OutgoingMailServerPort", CInt(r("OutgoingMailServerPort")))
                    cClientCommand.SetParameter("MailServerTimeout", CInt(r("MailServerTimeout")))
                    cClientCommand.SetParameter("IsEnableAuthentication", r("IsEnableAuthentication").ToString)
                    cClientCommand.SetParameter("LoginUserName", r("LoginUserName").ToString)
                    ' The password is read as text once so the older-build branch can shorten it
                    ' before it is bound.
                    Dim xPasswd As String = r("LoginPassword").ToString
                    If SmartUpdaterInfo.Instance.POSVersion >= "2025.4 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.4 Build 0000 Hotfix 0000" Then
                        'i) From Build Patch 2025.4.0 & above, a) use 2000 as PasswordLength, b) use two-way encrypted password
                        cClientCommand.SetParameter("LoginPassword", xPasswd)
                    Else
                        'j) From Build Patch 2025.3.0 & Below, 
                        'a) use 100 as PasswordLength (SmartIMS Corporate Setting > Email Store Setting for IMS), 
                        'b) use return null in OnGetValueNT property (unable to encrypted password)
                        If xPasswd.Length > 100 Then
                            ' Keeps only the first 100 characters, so a 150-character value is
                            ' sent as characters 0 to 99. A value of 100 characters or fewer
                            ' passes unchanged. Both branches bind the same parameter name, so the
                            ' statement text is unaffected.
                            xPasswd = xPasswd.Substring(0, 100)
                        End If
                        cClientCommand.SetParameter("LoginPassword", xPasswd)
                    End If
                    cClientCommand.SetParameter("IsRememberPassword", r("IsRememberPassword").ToString)
                    cClientCommand.SetParameter("IsEnableSSL", r("IsEnableSSL").ToString)
                    cClientCommand.SetParameter("IsActive", r("IsActive").ToString)
                    cClientCommand.SetParameter("CreateBy", r("CreateBy").ToString)
                    cClientCommand.SetParameter("CreateDate", CDate(r("CreateDate")))
                    cClientCommand.SetParameter("EditBy", r("EditBy").ToString)
                    cClientCommand.SetParameter("EditDate", CDate(r("EditDate")))
                    cClientCommand.SetParameter("Stamp", CInt(r("Stamp")))

                    ' Binds the four extra placeholders appended earlier under the same condition.
                    ' These columns are read from the server row only here, so older builds never
                    ' ask dtServerData for them.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2025.4 Build 0002" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2025.4 Build 0000 Hotfix 0000" Then
                        cClientCommand.SetParameter("AuthMethod", r("AuthMethod").ToString)
                        cClientCommand.SetParameter("AcEmailOAuthClientID", r("AcEmailOAuthClientID").ToString)
                        cClientCommand.SetParameter("AcEmailOAuthTokenID", r("AcEmailOAuthTokenID").ToString)
                        cClientCommand.SetParameter("AcEmailServiceClientID", r("AcEmailServiceClientID").ToString)
                    End If

                    xSQLClientString.AppendLine(cClientCommand.GenerateScript(cClientCommand.SQL))
                Next

                xSQLClientString.AppendLine("COMMIT")

                Dim cExecCmd As New SmartSQLClientCommand(xSQLClientString.ToString)
                cExecCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                xSQLClientString.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS E-Receipt Email Store Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"POS E-Receipt Email Store Download ({SyncProcessBatchID})", "", "")
        End If

    End Sub

    ''' <summary>
    ''' Uses the same delete-and-reinsert pattern for e-receipt email templates. Subject, body mode,
    ''' plain-text and HTML bodies, CC and BCC all go as text, with DBNull becoming an empty string.
    ''' </summary>
    Private Sub SyncPOSEReceiptEmailTemplate(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"POS E-Receipt Email Template Download ({SyncProcessBatchID})", "", "")

        Dim cCommand As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailTemplate")
        dtServerData = cCommand.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim xSQLClientString As New Text.StringBuilder
            xSQLClientString.AppendLine("SET NOCOUNT ON")
            xSQLClientString.AppendLine("SET XACT_ABORT ON")

            Try
                xSQLClientString.AppendLine("BEGIN TRAN")

                ' Delete all transactions before inserting
                xSQLClientString.AppendLine("DELETE FROM AcPOSEReceiptEmailTemplate")

                ' Insert
                For Each r As DataRow In dtServerData.Rows
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The fifteen placeholders pair one-to-one with the SetParameter calls below.
                    ' Both body variants are sent for every row together with
                    ' EmailMessageBodyMode.
                    Dim cClientCommand As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptEmailTemplateInsert @AcPOSEReceiptEmailTemplateID#s, @AcPOSEReceiptEmailTemplateDesc#s, @AcCompanyID#s, @EmailSubject#s, @EmailMessageBodyMode#s, @EmailMessageBodyPlainText#s, @EmailMessageBodyHTML#s, @Email_CC#s, @Email_BCC#s, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    cClientCommand.SetParameter("AcPOSEReceiptEmailTemplateID", r("AcPOSEReceiptEmailTemplateID").ToString)
                    cClientCommand.SetParameter("AcPOSEReceiptEmailTemplateDesc", r("AcPOSEReceiptEmailTemplateDesc").ToString)
                    cClientCommand.SetParameter("AcCompanyID", r("AcCompanyID").ToString)
                    cClientCommand.SetParameter("EmailSubject", r("EmailSubject").ToString)
                    cClientCommand.SetParameter("EmailMessageBodyMode", r("EmailMessageBodyMode").ToString)
                    cClientCommand.SetParameter("EmailMessageBodyPlainText", r("EmailMessageBodyPlainText").ToString)
                    cClientCommand.SetParameter("EmailMessageBodyHTML", r("EmailMessageBodyHTML").ToString)
                    cClientCommand.SetParameter("Email_CC", r("Email_CC").ToString)
                    cClientCommand.SetParameter("Email_BCC", r("Email_BCC").ToString)
                    cClientCommand.SetParameter("IsActive", r("IsActive").ToString)
                    cClientCommand.SetParameter("CreateBy", r("CreateBy").ToString)
                    cClientCommand.SetParameter("CreateDate", CDate(r("CreateDate")))
                    cClientCommand.SetParameter("EditBy", r("EditBy").ToString)
                    cClientCommand.SetParameter("EditDate", CDate(r("EditDate")))
                    cClientCommand.SetParameter("Stamp", CInt(r("Stamp")))
                    xSQLClientString.AppendLine(cClientCommand.GenerateScript(cClientCommand.SQL))
                Next

                xSQLClientString.AppendLine("COMMIT")

                Dim cExecCmd As New SmartSQLClientCommand(xSQLClientString.ToString)
                cExecCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                xSQLClientString.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"POS E-Receipt Email Template Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"POS E-Receipt Email Template Download ({SyncProcessBatchID})", "", "")
        End If

    End Sub

    ''' <summary>
    ''' Runs only above the newer version threshold. Copies OAuth client definitions, including
    ''' ClientSecretEnc, as the text read from the server; nothing here decrypts or re-encrypts
    ''' them.
    ''' </summary>
    Private Sub SyncAcEmailOAuthClient(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"Email OAuth Client Download ({SyncProcessBatchID})", "", "")

        Dim cCommand As New SmartCommand("SELECT * FROM AcEmailOAuthClient")
        dtServerData = cCommand.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim xSQLClientString As New Text.StringBuilder
            xSQLClientString.AppendLine("SET NOCOUNT ON")
            xSQLClientString.AppendLine("SET XACT_ABORT ON")

            Try
                xSQLClientString.AppendLine("BEGIN TRAN")

                ' Delete all transactions before inserting
                xSQLClientString.AppendLine("DELETE FROM AcEmailOAuthClient")

                ' Insert
                For Each r As DataRow In dtServerData.Rows
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim xSQL As New Text.StringBuilder

                    ' The With block holds a single AppendLine, so the statement text equals the
                    ' literal passed straight to the command.
                    With xSQL
                        .AppendLine("Exec pfSyncAcEmailOAuthClientInsert @AcEmailOAuthClientID#s, @AcEmailOAuthClientDesc#s, @Remark#s, @IsActive#s, @AcCompanyID#s, @Provider#s, @ClientId#s, @ClientSecretEnc#s, @RedirectUri#s, @TenantId#s, @AuthUrl#s, @TokenUrl#s, @DefaultScopes#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    End With

                    Dim cClientCommand As New SmartSQLClientCommand(xSQL.ToString)
                    cClientCommand.SetParameter("AcEmailOAuthClientID", r("AcEmailOAuthClientID").ToString)
                    cClientCommand.SetParameter("AcEmailOAuthClientDesc", r("AcEmailOAuthClientDesc").ToString)
                    cClientCommand.SetParameter("Remark", r("Remark").ToString)
                    cClientCommand.SetParameter("IsActive", r("IsActive").ToString)
                    cClientCommand.SetParameter("AcCompanyID", r("AcCompanyID").ToString)
                    cClientCommand.SetParameter("Provider", r("Provider").ToString)
                    cClientCommand.SetParameter("ClientId", r("ClientId").ToString)
                    cClientCommand.SetParameter("ClientSecretEnc", r("ClientSecretEnc").ToString)
                    cClientCommand.SetParameter("RedirectUri", r("RedirectUri").ToString)
                    cClientCommand.SetParameter("TenantId", r("TenantId").ToString)
                    cClientCommand.SetParameter("AuthUrl", r("AuthUrl").ToString)
                    cClientCommand.SetParameter("TokenUrl", r("TokenUrl").ToString)
                    cClientCommand.SetParameter("DefaultScopes", r("DefaultScopes").ToString)
                    cClientCommand.SetParameter("CreateBy", r("CreateBy").ToString)
                    cClientCommand.SetParameter("CreateDate", CDate(r("CreateDate")))
                    cClientCommand.SetParameter("EditBy", r("EditBy").ToString)
                    cClientCommand.SetParameter("EditDate", CDate(r("EditDate")))
                    cClientCommand.SetParameter("Stamp", CInt(r("Stamp")))
                    xSQLClientString.AppendLine(cClientCommand.GenerateScript(cClientCommand.SQL))
                Next

                xSQLClientString.AppendLine("COMMIT")

                Dim cExecCmd As New SmartSQLClientCommand(xSQLClientString.ToString)
                cExecCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                xSQLClientString.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"Email OAuth Client Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Email OAuth Client Download ({SyncProcessBatchID})", "", "")
        End If

    End Sub

    ''' <summary>
    ''' Copies stored OAuth tokens. SynchronizeData runs this after SyncAcEmailOAuthClient, and each
    ''' token row carries the AcEmailOAuthClientID it belongs to.
    ''' </summary>
    Private Sub SyncAcEmailOAuthToken(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"Email OAuth Token Download ({SyncProcessBatchID})", "", "")

        Dim cCommand As New SmartCommand("SELECT * FROM AcEmailOAuthToken")
        dtServerData = cCommand.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim xSQLClientString As New Text.StringBuilder
            xSQLClientString.AppendLine("SET NOCOUNT ON")
            xSQLClientString.AppendLine("SET XACT_ABORT ON")

            Try
                xSQLClientString.AppendLine("BEGIN TRAN")

                ' Delete all transactions before inserting
                xSQLClientString.AppendLine("DELETE FROM AcEmailOAuthToken")

                ' Insert
                For Each r As DataRow In dtServerData.Rows
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim xSQL As New Text.StringBuilder

                    With xSQL
                        ' ItemNo and ItemDisplaySeq go as #n numbers and AccessTokenExpiresAtUtc
                        ' as a #t date. The UTC value is bound with CDate as read, with no
                        ' time-zone conversion here.
                        .AppendLine("Exec pfSyncAcEmailOAuthTokenInsert @AcEmailOAuthTokenID#s, @AcEmailOAuthClientID#s, @ItemNo#n, @ItemDisplaySeq#n, @AcCompanyID#s, @Provider#s, @UserEmail#s, @Scope#s, @RefreshTokenEnc#s, @AccessTokenEnc#s, @AccessTokenExpiresAtUtc#t, @IdTokenEnc#s, @IsRevoked#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    End With

                    Dim cClientCommand As New SmartSQLClientCommand(xSQL.ToString)
                    cClientCommand.SetParameter("AcEmailOAuthTokenID", r("AcEmailOAuthTokenID").ToString)
                    cClientCommand.SetParameter("AcEmailOAuthClientID", r("AcEmailOAuthClientID").ToString)
                    cClientCommand.SetParameter("ItemNo", CInt(r("ItemNo")))
                    ' Convert.ToDecimal accepts whatever numeric type the column holds, and CDbl
                    ' turns it into a Double, so 2.5 stays 2.5. A DBNull value throws and cancels
                    ' the whole token sync.
                    cClientCommand.SetParameter("ItemDisplaySeq", CDbl(Convert.ToDecimal(r("ItemDisplaySeq"))))
                    cClientCommand.SetParameter("AcCompanyID", r("AcCompanyID").ToString)
                    cClientCommand.SetParameter("Provider", r("Provider").ToString)
                    cClientCommand.SetParameter("UserEmail", r("UserEmail").ToString)
                    cClientCommand.SetParameter("Scope", r("Scope").ToString)
                    cClientCommand.SetParameter("RefreshTokenEnc", r("RefreshTokenEnc").ToString)
                    cClientCommand.SetParameter("AccessTokenEnc", r("AccessTokenEnc").ToString)
                    ' A row with no expiry time makes CDate throw, so every token row needs
                    ' AccessTokenExpiresAtUtc set for this table to sync.
                    cClientCommand.SetParameter("AccessTokenExpiresAtUtc", CDate(r("AccessTokenExpiresAtUtc")))
                    cClientCommand.SetParameter("IdTokenEnc", r("IdTokenEnc").ToString)
                    cClientCommand.SetParameter("IsRevoked", r("IsRevoked").ToString)
                    cClientCommand.SetParameter("CreateBy", r("CreateBy").ToString)
                    cClientCommand.SetParameter("CreateDate", CDate(r("CreateDate")))
                    cClientCommand.SetParameter("EditBy", r("EditBy").ToString)
                    cClientCommand.SetParameter("EditDate", CDate(r("EditDate")))
                    cClientCommand.SetParameter("Stamp", CInt(r("Stamp")))
                    xSQLClientString.AppendLine(cClientCommand.GenerateScript(cClientCommand.SQL))
                Next

                xSQLClientString.AppendLine("COMMIT")

                Dim cExecCmd As New SmartSQLClientCommand(xSQLClientString.ToString)
                ' Tokens are replaced as a set: afterwards the local table holds exactly the
                ' server rows, so tokens present only locally are deleted.
                cExecCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                xSQLClientString.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"Email OAuth Token Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Email OAuth Token Download ({SyncProcessBatchID})", "", "")
        End If

    End Sub

    ''' <summary>
    ''' Last step of SynchronizeData. Copies email service-provider settings such as ApiKeyEnc,
    ''' ApiBaseUrl and FromDomain with the same delete-and-reinsert script.
    ''' </summary>
    Private Sub SyncAcEmailServiceClient(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", $"Email Service Client Download ({SyncProcessBatchID})", "", "")

        Dim cCommand As New SmartCommand("SELECT * FROM AcEmailServiceClient")
        dtServerData = cCommand.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim xSQLClientString As New Text.StringBuilder
            xSQLClientString.AppendLine("SET NOCOUNT ON")
            xSQLClientString.AppendLine("SET XACT_ABORT ON")

            Try
                xSQLClientString.AppendLine("BEGIN TRAN")

                ' Delete all transactions before inserting
                xSQLClientString.AppendLine("DELETE FROM AcEmailServiceClient")

                ' Insert
                For Each r As DataRow In dtServerData.Rows
                    Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim xSQL As New Text.StringBuilder

                    With xSQL
                        ' The fourteen placeholders pair one-to-one with the fourteen SetParameter
                        ' calls below.
                        .AppendLine("Exec pfSyncAcEmailServiceClientInsert @AcEmailServiceClientID#s, @AcEmailServiceClientDesc#s, @Remark#s, @IsActive#s, @AcCompanyID#s, @ServiceProvider#s, @ApiKeyEnc#s, @ApiBaseUrl#s, @FromDomain#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    End With

                    Dim cClientCommand As New SmartSQLClientCommand(xSQL.ToString)
                    cClientCommand.SetParameter("AcEmailServiceClientID", r("AcEmailServiceClientID").ToString)
                    cClientCommand.SetParameter("AcEmailServiceClientDesc", r("AcEmailServiceClientDesc").ToString)
                    cClientCommand.SetParameter("Remark", r("Remark").ToString)
                    cClientCommand.SetParameter("IsActive", r("IsActive").ToString)
                    cClientCommand.SetParameter("AcCompanyID", r("AcCompanyID").ToString)
                    cClientCommand.SetParameter("ServiceProvider", r("ServiceProvider").ToString)
                    cClientCommand.SetParameter("ApiKeyEnc", r("ApiKeyEnc").ToString)
                    cClientCommand.SetParameter("ApiBaseUrl", r("ApiBaseUrl").ToString)
                    cClientCommand.SetParameter("FromDomain", r("FromDomain").ToString)
                    cClientCommand.SetParameter("CreateBy", r("CreateBy").ToString)
                    cClientCommand.SetParameter("CreateDate", CDate(r("CreateDate")))
                    cClientCommand.SetParameter("EditBy", r("EditBy").ToString)
                    cClientCommand.SetParameter("EditDate", CDate(r("EditDate")))
                    cClientCommand.SetParameter("Stamp", CInt(r("Stamp")))
                    xSQLClientString.AppendLine(cClientCommand.GenerateScript(cClientCommand.SQL))
                Next

                xSQLClientString.AppendLine("COMMIT")

                Dim cExecCmd As New SmartSQLClientCommand(xSQLClientString.ToString)
                ' This table is written last, so an error recorded by any earlier sync in the run
                ' means this call is never reached.
                cExecCmd.ExecuteNonQueryCommand()
            Catch ex As Exception
                xSQLClientString.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            ' This is the final log entry of the run, written with the accumulated eRscMaster text
            ' before control returns to the caller of SynchronizeData.
            SmartFileLogger.Instance.WriteToLog($"End{vbNewLine}{eRscMaster.Text}", $"Email Service Client Download ({SyncProcessBatchID})", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", $"Email Service Client Download ({SyncProcessBatchID})", "", "")
        End If

    End Sub

End Class
