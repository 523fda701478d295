' Copies POS e-receipt email settings and email message templates into local tables, settings
' first and then messages. Each step reads every source row with SmartCommand and upserts each one
' through a pfSync stored procedure run by SmartSQLClient. It then reads the local IDs and
' deletes, in one batched script, those with no matching source row. Both steps share the error
' list erscMaster and check that it is empty before upserting and again before pruning, so any
' failure in the settings step leaves the messages unsynced.
Imports SmartAccClass.AdmUsers
Imports SmartAccLibrary
Imports System.Text
Imports DevExpress.XtraEditors

Public Class SyncPOSReceiptEmail : Inherits SmartSync

    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs the two steps in order on the calling thread and logs the start and end with the batch
    ''' ID. The end entry carries the error text when either step recorded an error.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "POS Receipt Email Download", SyncProcessBatchID))

        ' Must run first, because its errors stay in the shared list and make the message step
        ' skip its writes.
        POSReceiptEmailSetting(pbarMaster, eRscMaster)
        POSReceiptEmailMessage(pbarMaster, eRscMaster)

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "POS Receipt Email Download", SyncProcessBatchID))
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "POS Receipt Email Download", SyncProcessBatchID))
        End If
    End Sub

    ''' <summary>
    ''' Upserts run only if the source select succeeded, and pruning runs only if no upsert failed,
    ''' so a partial read never causes local deletes.
    ''' </summary>
    Private Sub POSReceiptEmailSetting(ByVal pbarMaster As ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim cmd As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailSetting")
        Dim dt As DataTable

        dt = cmd.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar maximum is the source row count; the pruning loop does not move the bar.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        If erscMaster.Count = 0 Then
            For Each dr As DataRow In dt.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using sqlscmd As New SqlClient.SqlCommand
                    sqlscmd.CommandType = CommandType.StoredProcedure
                    sqlscmd.CommandText = "pfSyncAcPOSEReceiptEmailSettingAddNewUpdateExists"
                    ' Gives each upsert up to 120 seconds instead of the SqlCommand default of 30.
                    sqlscmd.CommandTimeout = 120

                    sqlscmd.Parameters.Add("@AcPOSEReceiptEmailSettingID", SqlDbType.NVarChar).Value = dr("AcPOSEReceiptEmailSettingID").ToString()
                    sqlscmd.Parameters.Add("@AcPOSEReceiptEmailSettingDesc", SqlDbType.NVarChar).Value = dr("AcPOSEReceiptEmailSettingDesc").ToString()
                    sqlscmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString()
                    sqlscmd.Parameters.Add("@CompanyEmailAddress", SqlDbType.NVarChar).Value = dr("CompanyEmailAddress").ToString()
                    sqlscmd.Parameters.Add("@CompanyEmailName", SqlDbType.NVarChar).Value = dr("CompanyEmailName").ToString()
                    sqlscmd.Parameters.Add("@OutgoingMailServerSMTP", SqlDbType.NVarChar).Value = dr("OutgoingMailServerSMTP").ToString()
                    ' A null port, timeout, stamp or date is passed on as DBNull. The text
                    ' columns use ToString, which turns a null into an empty string.
                    sqlscmd.Parameters.Add("@OutgoingMailServerPort", SqlDbType.Int).Value = If(IsDBNull(dr("OutgoingMailServerPort")), CObj(DBNull.Value), Convert.ToInt32(dr("OutgoingMailServerPort")))
                    sqlscmd.Parameters.Add("@MailServerTimeout", SqlDbType.Int).Value = If(IsDBNull(dr("MailServerTimeout")), CObj(DBNull.Value), Convert.ToInt32(dr("MailServerTimeout")))
                    ' Passed as the raw column value rather than through ToString, so a null here
                    ' reaches the procedure as DBNull, while the other flag columns arrive as
                    ' empty strings.
                    sqlscmd.Parameters.Add("@IsEnableAuthentication", SqlDbType.NVarChar).Value = dr("IsEnableAuthentication")
                    sqlscmd.Parameters.Add("@LoginUserName", SqlDbType.NVarChar).Value = dr("LoginUserName").ToString()
                    sqlscmd.Parameters.Add("@LoginPassword", SqlDbType.NVarChar).Value = dr("LoginPassword").ToString()
                    sqlscmd.Parameters.Add("@IsRememberPassword", SqlDbType.NVarChar).Value = dr("IsRememberPassword").ToString()
                    sqlscmd.Parameters.Add("@IsEnableSSL", SqlDbType.NVarChar).Value = dr("IsEnableSSL").ToString()
                    sqlscmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr("IsActive").ToString()
                    sqlscmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString()
                    sqlscmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = If(IsDBNull(dr("CreateDate")), CObj(DBNull.Value), Convert.ToDateTime(dr("CreateDate")))
                    sqlscmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString()
                    sqlscmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = If(IsDBNull(dr("EditDate")), CObj(DBNull.Value), Convert.ToDateTime(dr("EditDate")))
                    sqlscmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = If(IsDBNull(dr("Stamp")), CObj(DBNull.Value), Convert.ToInt32(dr("Stamp")))

                    Dim scriptRsc As New SmartAccErrMsgList
                    ' Waits on the task with .Result. An error for one row is appended, and the
                    ' loop continues with the next row.
                    scriptRsc = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlscmd).Result
                    If scriptRsc.Count > 0 Then erscMaster.Add(scriptRsc.Text)
                End Using
            Next

            ' Collects one DELETE line per stale local ID, so all deletes go to the server in a
            ' single call.
            Dim strBuilder As New StringBuilder
            Dim scGetLocalData As New SmartSQLClientCommand("SELECT AcPOSEReceiptEmailSettingID FROM AcPOSEReceiptEmailSetting")
            Dim dtLocalData As DataTable

            dtLocalData = scGetLocalData.ExecuteDataTable(erscMaster)
            If erscMaster.Count = 0 Then
                For Each drLocalData As DataRow In dtLocalData.Rows
                    Dim cmFindData As New SmartCommand("AcPOSEReceiptEmailSettingID = @AcPOSEReceiptEmailSettingID#s")
                    cmFindData.SetParameter("AcPOSEReceiptEmailSettingID", drLocalData("AcPOSEReceiptEmailSettingID").ToString)
                    ' DataTable.Select looks up the local ID among the source rows already in dt.
                    ' An empty result means the setting was removed at the source.
                    Dim drFillResult() As DataRow = dt.Select(cmFindData.GenerateScript(False))
                    If drFillResult.Length = 0 Then
                        Dim cmd2 As New SmartCommand("DELETE FROM AcPOSEReceiptEmailSetting WHERE AcPOSEReceiptEmailSettingID = @AcPOSEReceiptEmailSettingID#s")
                        cmd2.SetParameter("AcPOSEReceiptEmailSettingID", drLocalData("AcPOSEReceiptEmailSettingID").ToString)
                        strBuilder.AppendLine(cmd2.GenerateScript(cmd2.SQL, False))
                    End If
                Next
                ' Nothing is sent when no local row is stale. Example: local IDs S1 and S2 against
                ' source S1 yield one DELETE for S2, run as a one-line script.
                If strBuilder.ToString <> String.Empty Then
                    Dim ScriptReturn As New SmartAccErrMsgList
                    ScriptReturn = SmartSQLClient.Instance().ExecuteNonQueryAsync(strBuilder.ToString).Result
                    If ScriptReturn.Count > 0 Then erscMaster.Add(ScriptReturn.Text)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the settings step, for email message templates: upsert each source row by
    ''' AcPOSEReceiptEmailMessageID, then delete local IDs missing from the source.
    ''' </summary>
    Private Sub POSReceiptEmailMessage(ByVal pbarMaster As ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim cmd As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailMessage")
        Dim dt As DataTable

        dt = cmd.ExecuteDataTable(erscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
        ' Also false when the settings step left errors in the shared list; in that case no
        ' message row is written or deleted.
        If erscMaster.Count = 0 Then
            For Each dr As DataRow In dt.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using sqlscmd As New SqlClient.SqlCommand
                    sqlscmd.CommandType = CommandType.StoredProcedure
                    sqlscmd.CommandText = "pfSyncAcPOSEReceiptEmailMessageAddNewUpdateExists"
                    sqlscmd.CommandTimeout = 120

                    sqlscmd.Parameters.Add("@AcPOSEReceiptEmailMessageID", SqlDbType.NVarChar).Value = dr("AcPOSEReceiptEmailMessageID").ToString()
                    sqlscmd.Parameters.Add("@AcPOSEReceiptEmailMessageDesc", SqlDbType.NVarChar).Value = dr("AcPOSEReceiptEmailMessageDesc").ToString()
                    sqlscmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString()
                    sqlscmd.Parameters.Add("@EmailSubject", SqlDbType.NVarChar).Value = dr("EmailSubject").ToString()
                    sqlscmd.Parameters.Add("@EmailMessageBodyMode", SqlDbType.NVarChar).Value = dr("EmailMessageBodyMode").ToString()
                    sqlscmd.Parameters.Add("@EmailMessageBodyPlainText", SqlDbType.NVarChar).Value = dr("EmailMessageBodyPlainText").ToString()
                    sqlscmd.Parameters.Add("@EmailMessageBodyHTML", SqlDbType.NVarChar).Value = dr("EmailMessageBodyHTML").ToString()
                    sqlscmd.Parameters.Add("@Email_CC", SqlDbType.NVarChar).Value = dr("Email_CC").ToString()
                    sqlscmd.Parameters.Add("@Email_BCC", SqlDbType.NVarChar).Value = dr("Email_BCC").ToString()
                    sqlscmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr("IsActive").ToString()
                    sqlscmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString()
                    ' The dates and the stamp map a null to DBNull. The text columns, including
                    ' the subject and both body forms, become empty strings through ToString.
                    sqlscmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = If(IsDBNull(dr("CreateDate")), CObj(DBNull.Value), Convert.ToDateTime(dr("CreateDate")))
                    sqlscmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString()
                    sqlscmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = If(IsDBNull(dr("EditDate")), CObj(DBNull.Value), Convert.ToDateTime(dr("EditDate")))
                    sqlscmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = If(IsDBNull(dr("Stamp")), CObj(DBNull.Value), Convert.ToInt32(dr("Stamp")))

                    Dim scriptRsc As New SmartAccErrMsgList
                    scriptRsc = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlscmd).Result
                    If scriptRsc.Count > 0 Then erscMaster.Add(scriptRsc.Text)
                End Using
            Next

            Dim strBuilder As New StringBuilder
            Dim scGetLocalData As New SmartSQLClientCommand("SELECT AcPOSEReceiptEmailMessageID FROM AcPOSEReceiptEmailMessage")
            Dim dtLocalData As DataTable

            dtLocalData = scGetLocalData.ExecuteDataTable(erscMaster)
            ' Any error from the upserts or from this local select skips the deletes.
            If erscMaster.Count = 0 Then
                For Each drLocalData As DataRow In dtLocalData.Rows
                    Dim cmFindData As New SmartCommand("AcPOSEReceiptEmailMessageID = @AcPOSEReceiptEmailMessageID#s")
                    cmFindData.SetParameter("AcPOSEReceiptEmailMessageID", drLocalData("AcPOSEReceiptEmailMessageID").ToString)
                    Dim drFillResult() As DataRow = dt.Select(cmFindData.GenerateScript(False))
                    ' No source row has this ID, so its DELETE is added to the batch.
                    If drFillResult.Length = 0 Then
                        Dim cmd2 As New SmartCommand("DELETE FROM AcPOSEReceiptEmailMessage WHERE AcPOSEReceiptEmailMessageID = @AcPOSEReceiptEmailMessageID#s")
                        cmd2.SetParameter("AcPOSEReceiptEmailMessageID", drLocalData("AcPOSEReceiptEmailMessageID").ToString)
                        strBuilder.AppendLine(cmd2.GenerateScript(cmd2.SQL, False))
                    End If
                Next
                ' The batch runs once, and its errors are appended after any per-row upsert
                ' errors.
                If strBuilder.ToString <> String.Empty Then
                    Dim ScriptReturn As New SmartAccErrMsgList
                    ScriptReturn = SmartSQLClient.Instance().ExecuteNonQueryAsync(strBuilder.ToString).Result
                    If ScriptReturn.Count > 0 Then erscMaster.Add(ScriptReturn.Text)
                End If
            End If
        End If
    End Sub
End Class
