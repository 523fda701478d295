' Copies four POS e-receipt configuration tables from the server into the local database: the
' WhatsApp store, WhatsApp template, email store and email template tables. Each copy replaces the
' local table's contents. SynchronizeData runs the four copies in a fixed order, and only when
' both version checks pass. Each copy reads its server table into the dtServerData field and turns
' every row into a stored-procedure call inside one generated T-SQL batch. That batch first
' deletes the local table and is run in a single call. All four copies share the eRscMaster error
' list, so after an error in one copy, every later copy skips its rewrite but still writes its log
' entries.
Imports System.Data.SqlClient
Imports System.Text
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraEditors
Imports RemObjects.SDK.FileTransfer
Imports SmartAccLibrary.Common

Public Class SyncPOSEReceipt
    Inherits SmartSync

    ''' <summary>
    ''' Keeps the caller's flag in IsFreshDownloadAll; the copies below replace whole tables
    ''' whatever its value.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Entry point; eRscMaster is passed ByRef and collects messages from every step, so the caller
    ''' can check it afterwards to see whether any copy failed.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' Both versions are compared as strings, so the check relies on their fixed-width format:
        ' "2024.1 Build 0010" sorts after "2024.1 Build 0004" because the zero-padded digits
        ' compare character by character. If either check fails, nothing is read, written or
        ' logged.
        If SmartUpdaterInfo.Instance().POSVersion() >= "2024.1 Build 0004" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix() >= "2024.1 Build 0000 Hotfix 0003" Then
            ' The order matters through eRscMaster: once a copy records an error, the later copies
            ' still query the server but skip deleting and reinserting their tables.
            SyncPOSEReceiptWhatsAppStore(pbarMaster, eRscMaster)
            SyncPOSEReceiptWhatsAppTemplate(pbarMaster, eRscMaster)
            SyncPOSEReceiptEmailStore(pbarMaster, eRscMaster)
            SyncPOSEReceiptEmailTemplate(pbarMaster, eRscMaster)
        End If

    End Sub

    ''' <summary>
    ''' Mirrors AcPOSEReceiptWhatsAppStore from the server into the local database; the other three
    ''' copy methods follow the same steps with different columns.
    ''' </summary>
    Private Sub SyncPOSEReceiptWhatsAppStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' The Start and End entries carry the same label and batch id, so the two can be paired in
        ' the log.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS E-Receipt WhatsApp Store Download", SyncProcessBatchID()))

        Dim sCmd As New SmartCommand("SELECT * FROM AcPOSEReceiptWhatsAppStore")
        ' The read overwrites dtServerData, which every copy reuses; a failed read adds to
        ' eRscMaster, and the rewrite below is then skipped.
        dtServerData = sCmd.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then

            'set progress bar maximum
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' The maximum equals the row count and the loop adds one per row, so with 3 server
            ' rows the bar moves 1, 2, 3 and ends full. The bar tracks script building, not the
            ' final execution.
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim scriptBuilder As New StringBuilder()
            ' NOCOUNT suppresses the row-count messages from the many inserts. XACT_ABORT makes
            ' any runtime error in the batch roll back the whole transaction, so the local table
            ' is never left deleted but only partly refilled.
            scriptBuilder.AppendLine("SET NOCOUNT ON")
            scriptBuilder.AppendLine("SET XACT_ABORT ON")

            Try

                scriptBuilder.AppendLine("BEGIN TRAN")

                ' The delete and the inserts share one transaction, so the local table ends up
                ' holding exactly the server rows. With zero server rows the batch is only this
                ' delete, and the local table is emptied.
                scriptBuilder.AppendLine("DELETE FROM AcPOSEReceiptWhatsAppStore")

                'Sample data table
                'AcPOSEReceiptWhatsAppStoreID, AcPOSEReceiptWhatsAppStoreDesc, AcCompanyID, IsActive, 
                'ClientId, ClientPassword, BaseUrl, WhatsAppRegisterEndPoint, WhatsAppAuthEndPoint, 
                'WhatsAppSendMsgEndPoint, CreateBy, CreateDate, EditBy, EditDate, Stamp

                For Each drLog As DataRow In dtServerData.Rows
                    'update progress bar
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' Lets pending window messages run, so the progress bar can repaint while the
                    ' loop builds the script.
                    Application.DoEvents()

                    ' Each row becomes one generated Exec statement. The suffix on each
                    ' placeholder pairs with the value passed below: #s with ToString text, #t
                    ' with CDate, #n with CInt.
                    Dim iCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptWhatsAppStoreInsert @AcPOSEReceiptWhatsAppStoreID#s, @AcPOSEReceiptWhatsAppStoreDesc#s, @AcCompanyID#s, @IsActive#s, " & _
                        "@ClientId#s, @ClientPassword#s, @BaseUrl#s, @WhatsAppRegisterEndPoint#s, @WhatsAppAuthEndPoint#s, @WhatsAppSendMsgEndPoint#s, " &
                        "@CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    ' DBNull.ToString gives an empty string, so null text columns are sent as
                    ' empty text rather than NULL.
                    iCmd.SetParameter("AcPOSEReceiptWhatsAppStoreID", drLog("AcPOSEReceiptWhatsAppStoreID").ToString)
                    iCmd.SetParameter("AcPOSEReceiptWhatsAppStoreDesc", drLog("AcPOSEReceiptWhatsAppStoreDesc").ToString)
                    iCmd.SetParameter("AcCompanyID", drLog("AcCompanyID").ToString)
                    iCmd.SetParameter("IsActive", drLog("IsActive").ToString)
                    iCmd.SetParameter("ClientId", drLog("ClientId").ToString)
                    iCmd.SetParameter("ClientPassword", drLog("ClientPassword").ToString)
                    iCmd.SetParameter("BaseUrl", drLog("BaseUrl").ToString)
                    iCmd.SetParameter("WhatsAppRegisterEndPoint", drLog("WhatsAppRegisterEndPoint").ToString)
                    iCmd.SetParameter("WhatsAppAuthEndPoint", drLog("WhatsAppAuthEndPoint").ToString)
                    iCmd.SetParameter("WhatsAppSendMsgEndPoint", drLog("WhatsAppSendMsgEndPoint").ToString)
                    iCmd.SetParameter("CreateBy", drLog("CreateBy").ToString)
                    ' CDate and CInt throw on a null or unconvertible value. The exception lands
                    ' in the Catch before anything has run, so the local table is left unchanged.
                    iCmd.SetParameter("CreateDate", CDate(drLog("CreateDate")))
                    iCmd.SetParameter("EditBy", drLog("EditBy").ToString)
                    iCmd.SetParameter("EditDate", CDate(drLog("EditDate")))
                    iCmd.SetParameter("Stamp", CInt(drLog("Stamp")))
                    ' The generated SQL text is appended to the batch rather than run now.
                    scriptBuilder.AppendLine(iCmd.GenerateScript(iCmd.SQL))
                Next
                scriptBuilder.AppendLine("COMMIT")

                Dim uCmd As New SmartSQLClientCommand(scriptBuilder.ToString())
                ' The whole batch runs as one command; for 3 rows it holds the delete and three
                ' Exec lines between BEGIN TRAN and COMMIT.
                uCmd.ExecuteNonQueryCommand()

            Catch ex As Exception
                scriptBuilder.AppendLine("ROLLBACK")
                ' A failure while building or running the batch is recorded as its message in
                ' eRscMaster. That list decides which log entry is written below and stops the
                ' later copies from rewriting.
                eRscMaster.AddFmt(ex.Message)
            End Try

        End If


        If eRscMaster.Count > 0 Then
            ' Because the list is shared, this entry also repeats any messages recorded by earlier
            ' copies in the same run.
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS E-Receipt WhatsApp Store Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS E-Receipt WhatsApp Store Download", SyncProcessBatchID))
        End If

    End Sub

    ''' <summary>
    ''' Same steps as the store copy, for AcPOSEReceiptWhatsAppTemplate. It runs second, so an error
    ''' from the store copy makes it skip its rewrite.
    ''' </summary>
    Private Sub SyncPOSEReceiptWhatsAppTemplate(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS E-Receipt WhatsApp Template Download", SyncProcessBatchID()))

        Dim sCmd As New SmartCommand("SELECT * FROM AcPOSEReceiptWhatsAppTemplate")
        dtServerData = sCmd.ExecuteDataTable(eRscMaster)

        ' A non-empty list here may come from the read just above or from the WhatsApp store copy.
        If eRscMaster.Count = 0 Then

            'set progress bar maximum
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim scriptBuilder As New StringBuilder()
            scriptBuilder.AppendLine("SET NOCOUNT ON")
            scriptBuilder.AppendLine("SET XACT_ABORT ON")

            Try

                scriptBuilder.AppendLine("BEGIN TRAN")

                scriptBuilder.AppendLine("DELETE FROM AcPOSEReceiptWhatsAppTemplate")

                'Sample data table
                'AcPOSEReceiptWhatsAppTemplateID, AcPOSEReceiptWhatsAppTemplateDesc, AcCompanyID, WhatsAppMessageBodyText, WhatsApp_CC, 
                'IsActive, CreateBy, CreateDate, EditBy, EditDate, Stamp

                For Each drLog As DataRow In dtServerData.Rows
                    'update progress bar
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The message body and CC columns are sent as #s text; only the two dates and
                    ' Stamp are converted.
                    Dim iCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptWhatsAppTemplateInsert @AcPOSEReceiptWhatsAppTemplateID#s, @AcPOSEReceiptWhatsAppTemplateDesc#s, @AcCompanyID#s, @WhatsAppMessageBodyText#s, @WhatsApp_CC#s, @IsActive#s, " &
                        "@CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    iCmd.SetParameter("AcPOSEReceiptWhatsAppTemplateID", drLog("AcPOSEReceiptWhatsAppTemplateID").ToString)
                    iCmd.SetParameter("AcPOSEReceiptWhatsAppTemplateDesc", drLog("AcPOSEReceiptWhatsAppTemplateDesc").ToString)
                    iCmd.SetParameter("AcCompanyID", drLog("AcCompanyID").ToString)
                    iCmd.SetParameter("WhatsAppMessageBodyText", drLog("WhatsAppMessageBodyText").ToString)
                    iCmd.SetParameter("WhatsApp_CC", drLog("WhatsApp_CC").ToString)
                    iCmd.SetParameter("IsActive", drLog("IsActive").ToString)
                    iCmd.SetParameter("CreateBy", drLog("CreateBy").ToString)
                    iCmd.SetParameter("CreateDate", CDate(drLog("CreateDate")))
                    iCmd.SetParameter("EditBy", drLog("EditBy").ToString)
                    iCmd.SetParameter("EditDate", CDate(drLog("EditDate")))
                    iCmd.SetParameter("Stamp", CInt(drLog("Stamp")))
                    scriptBuilder.AppendLine(iCmd.GenerateScript(iCmd.SQL))
                Next
                scriptBuilder.AppendLine("COMMIT")

                Dim uCmd As New SmartSQLClientCommand(scriptBuilder.ToString())
                uCmd.ExecuteNonQueryCommand()

            Catch ex As Exception
                scriptBuilder.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try

        End If


        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS E-Receipt WhatsApp Template Download", SyncProcessBatchID))
        Else
            ' Written only when the shared list is empty, meaning both WhatsApp copies completed.
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS E-Receipt WhatsApp Template Download", SyncProcessBatchID))
        End If

    End Sub

    ''' <summary>
    ''' Copies AcPOSEReceiptEmailStore the same way; it is the only table here with numeric settings
    ''' besides Stamp.
    ''' </summary>
    Private Sub SyncPOSEReceiptEmailStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS E-Receipt Email Store Download", SyncProcessBatchID()))

        Dim sCmd As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailStore")
        dtServerData = sCmd.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then

            'set progress bar maximum
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim scriptBuilder As New StringBuilder()
            scriptBuilder.AppendLine("SET NOCOUNT ON")
            scriptBuilder.AppendLine("SET XACT_ABORT ON")

            Try

                scriptBuilder.AppendLine("BEGIN TRAN")

                scriptBuilder.AppendLine("DELETE FROM AcPOSEReceiptEmailStore")

                'Sample data table
                'AcPOSEReceiptEmailStoreID, AcPOSEReceiptEmailStoreDesc, AcCompanyID, CompanyEmailAddress, CompanyEmailName, OutgoingMailServerSMTP, OutgoingMailServerPort, MailServerTimeout, 
                'IsEnableAuthentication, LoginUserName, LoginPassword, IsRememberPassword, IsEnableSSL, IsActive, 
                'CreateBy, CreateDate, EditBy, EditDate, Stamp

                For Each drLog As DataRow In dtServerData.Rows
                    'update progress bar
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' Port and timeout go as #n because they are converted with CInt below. Flag
                    ' columns such as IsEnableSSL are passed as text through ToString.
                    Dim iCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptEmailStoreInsert @AcPOSEReceiptEmailStoreID#s, @AcPOSEReceiptEmailStoreDesc#s, @AcCompanyID#s, @CompanyEmailAddress#s, @CompanyEmailName#s, @OutgoingMailServerSMTP#s, @OutgoingMailServerPort#n, @MailServerTimeout#n, " &
                        "@IsEnableAuthentication#s, @LoginUserName#s, @LoginPassword#s, @IsRememberPassword#s, @IsEnableSSL#s, @IsActive#s, " &
                        "@CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    iCmd.SetParameter("AcPOSEReceiptEmailStoreID", drLog("AcPOSEReceiptEmailStoreID").ToString)
                    iCmd.SetParameter("AcPOSEReceiptEmailStoreDesc", drLog("AcPOSEReceiptEmailStoreDesc").ToString)
                    iCmd.SetParameter("AcCompanyID", drLog("AcCompanyID").ToString)
                    iCmd.SetParameter("CompanyEmailAddress", drLog("CompanyEmailAddress").ToString)
                    iCmd.SetParameter("CompanyEmailName", drLog("CompanyEmailName").ToString)
                    iCmd.SetParameter("OutgoingMailServerSMTP", drLog("OutgoingMailServerSMTP").ToString)
                    ' A null or non-numeric port or timeout throws here, so one bad row stops the
                    ' whole email store copy and nothing is deleted locally.
                    iCmd.SetParameter("OutgoingMailServerPort", CInt(drLog("OutgoingMailServerPort")))
                    iCmd.SetParameter("MailServerTimeout", CInt(drLog("MailServerTimeout")))
                    iCmd.SetParameter("IsEnableAuthentication", drLog("IsEnableAuthentication").ToString)
                    iCmd.SetParameter("LoginUserName", drLog("LoginUserName").ToString)
                    iCmd.SetParameter("LoginPassword", drLog("LoginPassword").ToString)
                    iCmd.SetParameter("IsRememberPassword", drLog("IsRememberPassword").ToString)
                    iCmd.SetParameter("IsEnableSSL", drLog("IsEnableSSL").ToString)
                    iCmd.SetParameter("IsActive", drLog("IsActive").ToString)
                    iCmd.SetParameter("CreateBy", drLog("CreateBy").ToString)
                    iCmd.SetParameter("CreateDate", CDate(drLog("CreateDate")))
                    iCmd.SetParameter("EditBy", drLog("EditBy").ToString)
                    iCmd.SetParameter("EditDate", CDate(drLog("EditDate")))
                    iCmd.SetParameter("Stamp", CInt(drLog("Stamp")))
                    scriptBuilder.AppendLine(iCmd.GenerateScript(iCmd.SQL))
                Next
                scriptBuilder.AppendLine("COMMIT")

                Dim uCmd As New SmartSQLClientCommand(scriptBuilder.ToString())
                ' Runs only if the loop finished for every row, so the local email store table is
                ' either fully replaced or left as it was.
                uCmd.ExecuteNonQueryCommand()

            Catch ex As Exception
                scriptBuilder.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try

        End If


        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS E-Receipt Email Store Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS E-Receipt Email Store Download", SyncProcessBatchID))
        End If

    End Sub

    ''' <summary>
    ''' Copies AcPOSEReceiptEmailTemplate last; it rewrites its table only if the three earlier
    ''' copies left eRscMaster empty.
    ''' </summary>
    Private Sub SyncPOSEReceiptEmailTemplate(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS E-Receipt Email Template Download", SyncProcessBatchID()))

        Dim sCmd As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailTemplate")
        dtServerData = sCmd.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then

            'set progress bar maximum
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            Dim scriptBuilder As New StringBuilder()
            scriptBuilder.AppendLine("SET NOCOUNT ON")
            scriptBuilder.AppendLine("SET XACT_ABORT ON")

            Try

                scriptBuilder.AppendLine("BEGIN TRAN")

                scriptBuilder.AppendLine("DELETE FROM AcPOSEReceiptEmailTemplate")

                'Sample data table
                'AcPOSEReceiptEmailTemplateID, AcPOSEReceiptEmailTemplateDesc, AcCompanyID, EmailSubject, EmailMessageBodyMode, EmailMessageBodyPlainText, EmailMessageBodyHTML, Email_CC, Email_BCC,
                'IsActive, CreateBy, CreateDate, EditBy, EditDate, Stamp

                For Each drLog As DataRow In dtServerData.Rows
                    'update progress bar
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The plain-text and HTML bodies are both copied whatever EmailMessageBodyMode
                    ' holds, since every such column is passed as text.
                    Dim iCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptEmailTemplateInsert @AcPOSEReceiptEmailTemplateID#s, @AcPOSEReceiptEmailTemplateDesc#s, @AcCompanyID#s, @EmailSubject#s, @EmailMessageBodyMode#s, @EmailMessageBodyPlainText#s, @EmailMessageBodyHTML#s, @Email_CC#s, @Email_BCC#s, @IsActive#s, " &
                        "@CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
                    iCmd.SetParameter("AcPOSEReceiptEmailTemplateID", drLog("AcPOSEReceiptEmailTemplateID").ToString)
                    iCmd.SetParameter("AcPOSEReceiptEmailTemplateDesc", drLog("AcPOSEReceiptEmailTemplateDesc").ToString)
                    iCmd.SetParameter("AcCompanyID", drLog("AcCompanyID").ToString)
                    iCmd.SetParameter("EmailSubject", drLog("EmailSubject").ToString)
                    iCmd.SetParameter("EmailMessageBodyMode", drLog("EmailMessageBodyMode").ToString)
                    iCmd.SetParameter("EmailMessageBodyPlainText", drLog("EmailMessageBodyPlainText").ToString)
                    iCmd.SetParameter("EmailMessageBodyHTML", drLog("EmailMessageBodyHTML").ToString)
                    iCmd.SetParameter("Email_CC", drLog("Email_CC").ToString)
                    iCmd.SetParameter("Email_BCC", drLog("Email_BCC").ToString)
                    iCmd.SetParameter("IsActive", drLog("IsActive").ToString)
                    iCmd.SetParameter("CreateBy", drLog("CreateBy").ToString)
                    iCmd.SetParameter("CreateDate", CDate(drLog("CreateDate")))
                    iCmd.SetParameter("EditBy", drLog("EditBy").ToString)
                    iCmd.SetParameter("EditDate", CDate(drLog("EditDate")))
                    ' Stamp is converted with CInt like the other tables, so a null Stamp in any
                    ' row stops this copy.
                    iCmd.SetParameter("Stamp", CInt(drLog("Stamp")))
                    scriptBuilder.AppendLine(iCmd.GenerateScript(iCmd.SQL))
                Next
                scriptBuilder.AppendLine("COMMIT")

                Dim uCmd As New SmartSQLClientCommand(scriptBuilder.ToString())
                uCmd.ExecuteNonQueryCommand()

            Catch ex As Exception
                scriptBuilder.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try

        End If


        ' As the last step, this End entry holds every message in the shared list at the end of
        ' SynchronizeData.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS E-Receipt Email Template Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS E-Receipt Email Template Download", SyncProcessBatchID))
        End If

    End Sub

End Class
