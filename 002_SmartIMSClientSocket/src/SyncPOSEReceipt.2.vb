' Replaces four local POS e-receipt tables (WhatsApp store, WhatsApp template, email store, email
' template) with rows read through SmartCommand, but only when the POS and DynaMod version gate in
' SynchronizeData passes. Each step takes the same path. It logs a start entry, fills the
' inherited dtServerData field with a SELECT *, and builds one T-SQL batch that deletes every
' local row and re-inserts the read rows through a per-table stored procedure inside one
' transaction. It then runs the batch with SmartSQLClientCommand and logs an end entry. All steps
' share eRscMaster, so once one step records an error, every later step still queries but skips
' its replace phase.
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Store
Imports RemObjects.DataAbstract.Linq
Imports System.Data.SqlClient

''' <summary>
''' Inherits SmartSync for dtServerData, SyncProcessBatchID, IsFreshDownloadAll and the progress-bar
''' helpers, none of which are declared in this class.
''' </summary>
Public Class SyncPOSEReceipt
    Inherits SmartSync

    ''' <summary>
    ''' Only stores the flag in IsFreshDownloadAll; no method here reads it, and the four steps
    ''' replace whole tables whatever its value.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order, each to completion before the next. The versions are
    ''' compared as strings, so the gate relies on the fixed-width format: "2024.1 Build 0010"
    ''' passes against "2024.1 Build 0004" because '1' sorts after '0' at the first differing
    ''' character. When the gate fails, nothing is done and no message is added.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        If SmartUpdaterInfo.Instance().POSVersion >= "2024.1 Build 0004" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0003" Then
            SyncPOSEReceiptWhatsAppStore(pbarMaster, eRscMaster)
            SyncPOSEReceiptWhatsAppTemplate(pbarMaster, eRscMaster)
            SyncPOSEReceiptEmailStore(pbarMaster, eRscMaster)
            SyncPOSEReceiptEmailTemplate(pbarMaster, eRscMaster)
        End If
    End Sub


#Region "POS E-Receipt WhatsApp Store Download"
    ''' <summary>
    ''' Replaces AcPOSEReceiptWhatsAppStore; the three later methods follow this same pattern with
    ''' their own table, procedure and columns.
    ''' </summary>
    Private Sub SyncPOSEReceiptWhatsAppStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS E-Receipt WhatsApp Store Download", SyncProcessBatchID), "", "")

        Dim qStore As New SmartCommand("SELECT * FROM AcPOSEReceiptWhatsAppStore")
        ' Errors from the read go into eRscMaster rather than being thrown; the Count check below
        ' relies on that, and it also sees errors left by earlier steps.
        dtServerData = qStore.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            ' Resets and sizes the bar for each step; with 3 rows, Maximum is 3 and the loop moves
            ' Position to 1, 2, 3. An empty result sets Maximum to 0, and the batch still deletes
            ' every local row, leaving the table empty.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            Dim TSQL As New System.Text.StringBuilder
            ' NOCOUNT suppresses row-count messages for the many statements; XACT_ABORT makes any
            ' run-time error in the batch roll back the whole transaction, so the table keeps its
            ' old rows instead of being left half-filled.
            TSQL.AppendLine("SET NOCOUNT ON")
            TSQL.AppendLine("SET XACT_ABORT ON")
            Try
                TSQL.AppendLine("BEGIN TRAN")
                ' The DELETE sits in the same transaction as the inserts, so with XACT_ABORT a
                ' failing insert also undoes the delete.
                TSQL.AppendLine("DELETE FROM AcPOSEReceiptWhatsAppStore")
                For Each RCD As DataRow In dtServerData.Rows
                    ' Position is read straight from the control but set through the
                    ' InvokeIfRequired helper; DoEvents then lets the form repaint the bar during
                    ' a long loop.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Each placeholder's #s, #t or #n suffix matches the kind of value set below:
                    ' strings from ToString, dates from CDate, integers from CInt.
                    Dim ProcCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptWhatsAppStoreInsert @AcPOSEReceiptWhatsAppStoreID#s, @AcPOSEReceiptWhatsAppStoreDesc#s, @AcCompanyID#s, @IsActive#s, @ClientId#s, @ClientPassword#s, @BaseUrl#s, @WhatsAppRegisterEndPoint#s, @WhatsAppAuthEndPoint#s, @WhatsAppSendMsgEndPoint#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")

                    ' ToString turns a DBNull column into an empty string, so null text columns
                    ' are sent as empty strings, not NULL.
                    ProcCmd.SetParameter("AcPOSEReceiptWhatsAppStoreID", RCD("AcPOSEReceiptWhatsAppStoreID").ToString)
                    ProcCmd.SetParameter("AcPOSEReceiptWhatsAppStoreDesc", RCD("AcPOSEReceiptWhatsAppStoreDesc").ToString)
                    ProcCmd.SetParameter("AcCompanyID", RCD("AcCompanyID").ToString)
                    ProcCmd.SetParameter("IsActive", RCD("IsActive").ToString)
                    ProcCmd.SetParameter("ClientId", RCD("ClientId").ToString)
                    ProcCmd.SetParameter("ClientPassword", RCD("ClientPassword").ToString)
                    ProcCmd.SetParameter("BaseUrl", RCD("BaseUrl").ToString)
                    ProcCmd.SetParameter("WhatsAppRegisterEndPoint", RCD("WhatsAppRegisterEndPoint").ToString)
                    ProcCmd.SetParameter("WhatsAppAuthEndPoint", RCD("WhatsAppAuthEndPoint").ToString)
                    ProcCmd.SetParameter("WhatsAppSendMsgEndPoint", RCD("WhatsAppSendMsgEndPoint").ToString)
                    ProcCmd.SetParameter("CreateBy", RCD("CreateBy").ToString)
                    ' CDate and CInt throw on DBNull, so a null date or Stamp ends the loop before
                    ' anything is executed; the catch records the message and the local table is
                    ' left as it was.
                    ProcCmd.SetParameter("CreateDate", CDate(RCD("CreateDate")))
                    ProcCmd.SetParameter("EditBy", RCD("EditBy").ToString)
                    ProcCmd.SetParameter("EditDate", CDate(RCD("EditDate")))
                    ProcCmd.SetParameter("Stamp", CInt(RCD("Stamp")))
                    ' GenerateScript returns the command with its parameter values as script text,
                    ' so the whole table goes to the database as one batch executed once below,
                    ' rather than one call per row.
                    TSQL.AppendLine(ProcCmd.GenerateScript(ProcCmd.SQL))

                Next
                TSQL.AppendLine("COMMIT")

                Dim CmdMaster As New SmartSQLClientCommand(TSQL.ToString())
                ' Runs the complete batch in a single call; it takes no error list, so any
                ' exception it throws is recorded by the catch below.
                CmdMaster.ExecuteNonQueryCommand()

            Catch ex As Exception
                TSQL.AppendLine("ROLLBACK")
                ' Adding to eRscMaster instead of rethrowing lets SynchronizeData go on to the
                ' next step, which then sees Count > 0 and skips its own replace.
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        ' The End entry carries every message in eRscMaster, including ones from earlier steps,
        ' since the list is shared and not cleared here.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS E-Receipt WhatsApp Store Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS E-Receipt WhatsApp Store Download", SyncProcessBatchID), "", "")
        End If

    End Sub
#End Region

#Region "POS E-Receipt WhatsApp Template Download"
    ''' <summary>
    ''' Same pattern for AcPOSEReceiptWhatsAppTemplate; it reuses dtServerData, discarding the
    ''' previous step's rows.
    ''' </summary>
    Private Sub SyncPOSEReceiptWhatsAppTemplate(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS E-Receipt WhatsApp Template Download", SyncProcessBatchID), "", "")

        Dim qTemplate As New SmartCommand("SELECT * FROM AcPOSEReceiptWhatsAppTemplate")
        dtServerData = qTemplate.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            Dim TSQL As New System.Text.StringBuilder
            TSQL.AppendLine("SET NOCOUNT ON")
            TSQL.AppendLine("SET XACT_ABORT ON")
            Try
                TSQL.AppendLine("BEGIN TRAN")
                TSQL.AppendLine("DELETE FROM AcPOSEReceiptWhatsAppTemplate")
                For Each RCD As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' Every @name in this string needs a SetParameter call with the same name
                    ' below, so adding a column means changing both places.
                    Dim ProcCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptWhatsAppTemplateInsert @AcPOSEReceiptWhatsAppTemplateID#s, @AcPOSEReceiptWhatsAppTemplateDesc#s, @AcCompanyID#s, @WhatsAppMessageBodyText#s, @WhatsApp_CC#s, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")

                    ProcCmd.SetParameter("AcPOSEReceiptWhatsAppTemplateID", RCD("AcPOSEReceiptWhatsAppTemplateID").ToString)
                    ProcCmd.SetParameter("AcPOSEReceiptWhatsAppTemplateDesc", RCD("AcPOSEReceiptWhatsAppTemplateDesc").ToString)
                    ProcCmd.SetParameter("AcCompanyID", RCD("AcCompanyID").ToString)
                    ProcCmd.SetParameter("WhatsAppMessageBodyText", RCD("WhatsAppMessageBodyText").ToString)
                    ProcCmd.SetParameter("WhatsApp_CC", RCD("WhatsApp_CC").ToString)
                    ProcCmd.SetParameter("IsActive", RCD("IsActive").ToString)
                    ProcCmd.SetParameter("CreateBy", RCD("CreateBy").ToString)
                    ProcCmd.SetParameter("CreateDate", CDate(RCD("CreateDate")))
                    ProcCmd.SetParameter("EditBy", RCD("EditBy").ToString)
                    ProcCmd.SetParameter("EditDate", CDate(RCD("EditDate")))
                    ProcCmd.SetParameter("Stamp", CInt(RCD("Stamp")))
                    TSQL.AppendLine(ProcCmd.GenerateScript(ProcCmd.SQL))

                Next
                TSQL.AppendLine("COMMIT")

                Dim CmdMaster As New SmartSQLClientCommand(TSQL.ToString())
                CmdMaster.ExecuteNonQueryCommand()

            Catch ex As Exception
                TSQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS E-Receipt WhatsApp Template Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS E-Receipt WhatsApp Template Download", SyncProcessBatchID), "", "")
        End If

    End Sub
#End Region

#Region "POS E-Receipt Email Store Download"
    ''' <summary>
    ''' Same pattern for AcPOSEReceiptEmailStore, the only step that sends integer columns besides
    ''' Stamp.
    ''' </summary>
    Private Sub SyncPOSEReceiptEmailStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS E-Receipt Email Store Download", SyncProcessBatchID), "", "")

        Dim qStore As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailStore")
        dtServerData = qStore.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            Dim TSQL As New System.Text.StringBuilder
            TSQL.AppendLine("SET NOCOUNT ON")
            TSQL.AppendLine("SET XACT_ABORT ON")
            Try
                TSQL.AppendLine("BEGIN TRAN")
                TSQL.AppendLine("DELETE FROM AcPOSEReceiptEmailStore")
                For Each RCD As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim ProcCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptEmailStoreInsert @AcPOSEReceiptEmailStoreID#s, @AcPOSEReceiptEmailStoreDesc#s, @AcCompanyID#s, @CompanyEmailAddress#s, @CompanyEmailName#s, @OutgoingMailServerSMTP#s, @OutgoingMailServerPort#n, @MailServerTimeout#n, @IsEnableAuthentication#s, @LoginUserName#s, @LoginPassword#s, @IsRememberPassword#s, @IsEnableSSL#s, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")

                    ProcCmd.SetParameter("AcPOSEReceiptEmailStoreID", RCD("AcPOSEReceiptEmailStoreID").ToString)
                    ProcCmd.SetParameter("AcPOSEReceiptEmailStoreDesc", RCD("AcPOSEReceiptEmailStoreDesc").ToString)
                    ProcCmd.SetParameter("AcCompanyID", RCD("AcCompanyID").ToString)
                    ProcCmd.SetParameter("CompanyEmailAddress", RCD("CompanyEmailAddress").ToString)
                    ProcCmd.SetParameter("CompanyEmailName", RCD("CompanyEmailName").ToString)
                    ProcCmd.SetParameter("OutgoingMailServerSMTP", RCD("OutgoingMailServerSMTP").ToString)
                    ' Port and timeout go through CInt to match their #n placeholders; a null in
                    ' either throws and cancels this step's replace, as with the dates.
                    ProcCmd.SetParameter("OutgoingMailServerPort", CInt(RCD("OutgoingMailServerPort")))
                    ProcCmd.SetParameter("MailServerTimeout", CInt(RCD("MailServerTimeout")))
                    ProcCmd.SetParameter("IsEnableAuthentication", RCD("IsEnableAuthentication").ToString)
                    ProcCmd.SetParameter("LoginUserName", RCD("LoginUserName").ToString)
                    ProcCmd.SetParameter("LoginPassword", RCD("LoginPassword").ToString)
                    ProcCmd.SetParameter("IsRememberPassword", RCD("IsRememberPassword").ToString)
                    ProcCmd.SetParameter("IsEnableSSL", RCD("IsEnableSSL").ToString)
                    ProcCmd.SetParameter("IsActive", RCD("IsActive").ToString)
                    ProcCmd.SetParameter("CreateBy", RCD("CreateBy").ToString)
                    ProcCmd.SetParameter("CreateDate", CDate(RCD("CreateDate")))
                    ProcCmd.SetParameter("EditBy", RCD("EditBy").ToString)
                    ProcCmd.SetParameter("EditDate", CDate(RCD("EditDate")))
                    ProcCmd.SetParameter("Stamp", CInt(RCD("Stamp")))
                    TSQL.AppendLine(ProcCmd.GenerateScript(ProcCmd.SQL))

                Next
                TSQL.AppendLine("COMMIT")

                Dim CmdMaster As New SmartSQLClientCommand(TSQL.ToString())
                CmdMaster.ExecuteNonQueryCommand()

            Catch ex As Exception
                TSQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS E-Receipt Email Store Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS E-Receipt Email Store Download", SyncProcessBatchID), "", "")
        End If

    End Sub
#End Region

#Region "POS E-Receipt Email Template Download"
    ''' <summary>
    ''' Last step; it still runs after an earlier step has failed, but then it only reads and logs.
    ''' </summary>
    Private Sub SyncPOSEReceiptEmailTemplate(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS E-Receipt Email Template Download", SyncProcessBatchID), "", "")

        Dim qTemplate As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailTemplate")
        dtServerData = qTemplate.ExecuteDataTable(eRscMaster)

        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            Dim TSQL As New System.Text.StringBuilder
            TSQL.AppendLine("SET NOCOUNT ON")
            TSQL.AppendLine("SET XACT_ABORT ON")
            Try
                TSQL.AppendLine("BEGIN TRAN")
                TSQL.AppendLine("DELETE FROM AcPOSEReceiptEmailTemplate")
                For Each RCD As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim ProcCmd As New SmartSQLClientCommand("Exec pfSyncAcPOSEReceiptEmailTemplateInsert @AcPOSEReceiptEmailTemplateID#s, @AcPOSEReceiptEmailTemplateDesc#s, @AcCompanyID#s, @EmailSubject#s, @EmailMessageBodyMode#s, @EmailMessageBodyPlainText#s, @EmailMessageBodyHTML#s, @Email_CC#s, @Email_BCC#s, @IsActive#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")

                    ProcCmd.SetParameter("AcPOSEReceiptEmailTemplateID", RCD("AcPOSEReceiptEmailTemplateID").ToString)
                    ProcCmd.SetParameter("AcPOSEReceiptEmailTemplateDesc", RCD("AcPOSEReceiptEmailTemplateDesc").ToString)
                    ProcCmd.SetParameter("AcCompanyID", RCD("AcCompanyID").ToString)
                    ProcCmd.SetParameter("EmailSubject", RCD("EmailSubject").ToString)
                    ' The body mode is copied as text alongside both the plain-text and HTML
                    ' bodies; no choice between them is made here.
                    ProcCmd.SetParameter("EmailMessageBodyMode", RCD("EmailMessageBodyMode").ToString)
                    ProcCmd.SetParameter("EmailMessageBodyPlainText", RCD("EmailMessageBodyPlainText").ToString)
                    ProcCmd.SetParameter("EmailMessageBodyHTML", RCD("EmailMessageBodyHTML").ToString)
                    ProcCmd.SetParameter("Email_CC", RCD("Email_CC").ToString)
                    ProcCmd.SetParameter("Email_BCC", RCD("Email_BCC").ToString)
                    ProcCmd.SetParameter("IsActive", RCD("IsActive").ToString)
                    ProcCmd.SetParameter("CreateBy", RCD("CreateBy").ToString)
                    ProcCmd.SetParameter("CreateDate", CDate(RCD("CreateDate")))
                    ProcCmd.SetParameter("EditBy", RCD("EditBy").ToString)
                    ProcCmd.SetParameter("EditDate", CDate(RCD("EditDate")))
                    ProcCmd.SetParameter("Stamp", CInt(RCD("Stamp")))
                    TSQL.AppendLine(ProcCmd.GenerateScript(ProcCmd.SQL))

                Next
                TSQL.AppendLine("COMMIT")

                Dim CmdMaster As New SmartSQLClientCommand(TSQL.ToString())
                CmdMaster.ExecuteNonQueryCommand()

            Catch ex As Exception
                TSQL.AppendLine("ROLLBACK")
                eRscMaster.AddFmt(ex.Message)
            End Try
        End If

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "POS E-Receipt Email Template Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS E-Receipt Email Template Download", SyncProcessBatchID), "", "")
        End If

    End Sub
#End Region

End Class
