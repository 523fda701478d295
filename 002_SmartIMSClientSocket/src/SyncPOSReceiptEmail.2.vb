' Downloads the POS e-receipt email setting table and then the message table, using the same
' pattern for each. Rows read through SmartCommand are upserted one at a time by a stored
' procedure through SmartSQLClient. Then the IDs listed by SmartSQLClientCommand are checked
' against the rows read, and each ID not found among them is removed in one batch of deletes. Each
' write step first checks the shared erscMaster list and writes nothing if it holds any error. So
' no delete runs once a read or an upsert has reported an error. Start and end are logged under
' SyncProcessBatchID.
Option Explicit On

Imports SmartAccLibrary
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports RemObjects.SDK

Public Class SyncPOSReceiptEmail
    Inherits SmartSync

    ''' <summary>
    ''' Stores DownloadAll in the inherited IsFreshDownloadAll flag.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Both tables use the same error list. An error reported by the setting step, or one already
    ''' in the list from the caller, makes the message step skip its writes, though it still reads
    ''' its table and resets the bar. No exception is caught here, so a throw from either step ends
    ''' the call before the end log is written.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance.WriteToLog("Start", $"{"POS Receipt Email Download"} ({SyncProcessBatchID})")

        POSReceiptEmailSetting(pbarMaster, eRscMaster)
        POSReceiptEmailMessage(pbarMaster, eRscMaster)

        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog($"End{vbCrLf}{eRscMaster.Text}", $"{"POS Receipt Email Download"} ({SyncProcessBatchID})")
        Else
            SmartFileLogger.Instance.WriteToLog($"End", $"{"POS Receipt Email Download"} ({SyncProcessBatchID})")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AcPOSEReceiptEmailSetting: it upserts every row read, then deletes IDs that this
    ''' read did not return.
    ''' </summary>
    Private Sub POSReceiptEmailSetting(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim cmd As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailSetting")
        Dim dtData As DataTable
        ' dtData is kept for the whole method because the delete pass below tests each listed ID
        ' against it.
        dtData = cmd.ExecuteDataTable(erscMaster)
        Dim drData As DataRow

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar is reset for each table, so it fills twice during one SynchronizeData call.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)


        ' This gate also counts errors added before this method, so a non-empty list on entry
        ' means nothing is written or deleted for this table. It also keeps the delete pass from
        ' comparing against a table whose read reported an error.
        If erscMaster.Count = 0 Then
            For Each drData In dtData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' CommandTimeout is in seconds, so each upsert may run for up to two minutes
                ' before it fails.
                Using sqlCmd As New SqlClient.SqlCommand With {
                    .CommandType = CommandType.StoredProcedure,
                    .CommandText = "pfSyncAcPOSEReceiptEmailSettingAddNewUpdateExists",
                    .CommandTimeout = 120}

                    sqlCmd.Parameters.Add("@AcPOSEReceiptEmailSettingID", SqlDbType.NVarChar).Value = drData("AcPOSEReceiptEmailSettingID").ToString
                    sqlCmd.Parameters.Add("@AcPOSEReceiptEmailSettingDesc", SqlDbType.NVarChar).Value = drData("AcPOSEReceiptEmailSettingDesc").ToString
                    sqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drData("AcCompanyID").ToString
                    sqlCmd.Parameters.Add("@CompanyEmailAddress", SqlDbType.NVarChar).Value = drData("CompanyEmailAddress").ToString
                    sqlCmd.Parameters.Add("@CompanyEmailName", SqlDbType.NVarChar).Value = drData("CompanyEmailName").ToString
                    sqlCmd.Parameters.Add("@OutgoingMailServerSMTP", SqlDbType.NVarChar).Value = drData("OutgoingMailServerSMTP").ToString
                    ' A null port, timeout, date or stamp is passed on as DBNull. Null
                    ' text columns become empty strings through ToString.
                    sqlCmd.Parameters.Add("@OutgoingMailServerPort", SqlDbType.Int).Value = If(IsDBNull(drData("OutgoingMailServerPort")), CObj(DBNull.Value), Convert.ToInt32(drData("OutgoingMailServerPort")))
                    sqlCmd.Parameters.Add("@MailServerTimeout", SqlDbType.Int).Value = If(IsDBNull(drData("MailServerTimeout")), CObj(DBNull.Value), Convert.ToInt32(drData("MailServerTimeout")))
                    ' IsEnableAuthentication is passed as the raw column value rather than through
                    ' ToString. A null therefore reaches the procedure as DBNull, while the other
                    ' flag columns turn a null into an empty string.
                    sqlCmd.Parameters.Add("@IsEnableAuthentication", SqlDbType.NVarChar).Value = drData("IsEnableAuthentication")
                    sqlCmd.Parameters.Add("@LoginUserName", SqlDbType.NVarChar).Value = drData("LoginUserName").ToString
                    sqlCmd.Parameters.Add("@LoginPassword", SqlDbType.NVarChar).Value = drData("LoginPassword").ToString
                    sqlCmd.Parameters.Add("@IsRememberPassword", SqlDbType.NVarChar).Value = drData("IsRememberPassword").ToString
                    sqlCmd.Parameters.Add("@IsEnableSSL", SqlDbType.NVarChar).Value = drData("IsEnableSSL").ToString
                    sqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drData("IsActive").ToString
                    sqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drData("CreateBy").ToString
                    sqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = If(IsDBNull(drData("CreateDate")), CObj(DBNull.Value), Convert.ToDateTime(drData("CreateDate")))
                    sqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drData("EditBy").ToString
                    sqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = If(IsDBNull(drData("EditDate")), CObj(DBNull.Value), Convert.ToDateTime(drData("EditDate")))
                    sqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = If(IsDBNull(drData("Stamp")), CObj(DBNull.Value), Convert.ToInt32(drData("Stamp")))

                    Dim eSyncMReturnData As New SmartAccErrMsgList
                    ' .Result blocks until the procedure finishes. Reported errors are appended
                    ' and the loop goes on to the next row, but an exception is not caught and
                    ' leaves the method.
                    eSyncMReturnData = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result

                    If eSyncMReturnData.Count > 0 Then
                        erscMaster.Add(eSyncMReturnData.Text)
                    End If
                End Using
            Next

            ' One DELETE line is appended for each ID to remove, so all removals go out as a
            ' single script.
            Dim sb As New System.Text.StringBuilder
            Dim cmdSync As New SmartSQLClientCommand("SELECT AcPOSEReceiptEmailSettingID FROM AcPOSEReceiptEmailSetting")
            ' Any error from this read goes into the same list. The next check tests it together
            ' with errors from the upserts above, so one failed upsert is enough to skip every
            ' delete.
            Dim dtSync As DataTable = cmdSync.ExecuteDataTable(erscMaster)

            If erscMaster.Count = 0 Then
                For Each drSync As DataRow In dtSync.Rows
                    Dim cmFindData As SmartCommand

                    ' The filter text from GenerateScript is used as a DataTable.Select expression
                    ' on the rows read at the top. Example: if the read returned IDs A and B and
                    ' this list holds A, B and C, only C matches nothing and gets a delete line.
                    cmFindData = New SmartCommand("AcPOSEReceiptEmailSettingID = @AcPOSEReceiptEmailSettingID#s")
                    cmFindData.SetParameter("AcPOSEReceiptEmailSettingID", drSync("AcPOSEReceiptEmailSettingID").ToString)
                    If dtData.Select(cmFindData.GenerateScript()).Length = 0 Then

                        Dim cmdDelete As SmartCommand = New SmartCommand("DELETE FROM AcPOSEReceiptEmailSetting WHERE AcPOSEReceiptEmailSettingID = @AcPOSEReceiptEmailSettingID#s")
                        cmdDelete.SetParameter("AcPOSEReceiptEmailSettingID", drSync("AcPOSEReceiptEmailSettingID").ToString)
                        ' The delete text is produced by passing cmdDelete.SQL to GenerateScript,
                        ' while the filter above uses the overload with no argument.
                        sb.AppendLine(cmdDelete.GenerateScript(cmdDelete.SQL))

                    End If
                Next

                ' An empty builder means every listed ID was found, so no call is made.
                If sb.ToString <> String.Empty Then
                    Dim eSyncMReturnData As New SmartAccErrMsgList
                    ' The whole delete script goes out in one call, and its errors join the list
                    ' as one entry.
                    eSyncMReturnData = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result

                    If eSyncMReturnData.Count > 0 Then
                        erscMaster.Add(eSyncMReturnData.Text)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same upsert-then-delete pattern to AcPOSEReceiptEmailMessage and its ID column.
    ''' It reads its table even when the list already holds errors, but the gate below stops any
    ''' writes.
    ''' </summary>
    Private Sub POSReceiptEmailMessage(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim cmd As New SmartCommand("SELECT * FROM AcPOSEReceiptEmailMessage")
        Dim dtData As DataTable
        dtData = cmd.ExecuteDataTable(erscMaster)
        Dim drData As DataRow

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtData.Rows.Count)

        ' This gate leaves the message table untouched whenever the setting step or the caller has
        ' left an error in the list.
        If erscMaster.Count = 0 Then
            For Each drData In dtData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Using sqlCmd As New SqlClient.SqlCommand With {
                    .CommandType = CommandType.StoredProcedure,
                    .CommandText = "pfSyncAcPOSEReceiptEmailMessageAddNewUpdateExists",
                    .CommandTimeout = 120}

                    sqlCmd.Parameters.Add("@AcPOSEReceiptEmailMessageID", SqlDbType.NVarChar).Value = drData("AcPOSEReceiptEmailMessageID").ToString
                    sqlCmd.Parameters.Add("@AcPOSEReceiptEmailMessageDesc", SqlDbType.NVarChar).Value = drData("AcPOSEReceiptEmailMessageDesc").ToString
                    sqlCmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drData("AcCompanyID").ToString
                    sqlCmd.Parameters.Add("@EmailSubject", SqlDbType.NVarChar).Value = drData("EmailSubject").ToString
                    sqlCmd.Parameters.Add("@EmailMessageBodyMode", SqlDbType.NVarChar).Value = drData("EmailMessageBodyMode").ToString
                    sqlCmd.Parameters.Add("@EmailMessageBodyPlainText", SqlDbType.NVarChar).Value = drData("EmailMessageBodyPlainText").ToString
                    sqlCmd.Parameters.Add("@EmailMessageBodyHTML", SqlDbType.NVarChar).Value = drData("EmailMessageBodyHTML").ToString
                    sqlCmd.Parameters.Add("@Email_CC", SqlDbType.NVarChar).Value = drData("Email_CC").ToString
                    sqlCmd.Parameters.Add("@Email_BCC", SqlDbType.NVarChar).Value = drData("Email_BCC").ToString
                    sqlCmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drData("IsActive").ToString
                    sqlCmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drData("CreateBy").ToString
                    ' Dates and Stamp map a null to DBNull. The subject, both bodies and the CC
                    ' and BCC text go through ToString, so a null reaches the procedure as an
                    ' empty string.
                    sqlCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = If(IsDBNull(drData("CreateDate")), CObj(DBNull.Value), Convert.ToDateTime(drData("CreateDate")))
                    sqlCmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drData("EditBy").ToString
                    sqlCmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = If(IsDBNull(drData("EditDate")), CObj(DBNull.Value), Convert.ToDateTime(drData("EditDate")))
                    sqlCmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = If(IsDBNull(drData("Stamp")), CObj(DBNull.Value), Convert.ToInt32(drData("Stamp")))

                    Dim eSyncMReturnData As New SmartAccErrMsgList
                    ' .Result blocks for each row. Reported errors are appended and the next row
                    ' is processed, while an exception leaves the method.
                    eSyncMReturnData = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmd).Result

                    If eSyncMReturnData.Count > 0 Then
                        erscMaster.Add(eSyncMReturnData.Text)
                    End If
                End Using
            Next

            Dim sb As New System.Text.StringBuilder
            Dim cmdSync As New SmartSQLClientCommand("SELECT AcPOSEReceiptEmailMessageID FROM AcPOSEReceiptEmailMessage")
            Dim dtSync As DataTable = cmdSync.ExecuteDataTable(erscMaster)

            ' Errors from the message upserts, from this ID read or from any earlier step stop the
            ' delete pass, so no message is removed in such a run.
            If erscMaster.Count = 0 Then
                For Each drSync As DataRow In dtSync.Rows
                    Dim cmFindData As SmartCommand

                    cmFindData = New SmartCommand("AcPOSEReceiptEmailMessageID = @AcPOSEReceiptEmailMessageID#s")
                    cmFindData.SetParameter("AcPOSEReceiptEmailMessageID", drSync("AcPOSEReceiptEmailMessageID").ToString)
                    ' Any listed ID with no matching row in dtData is queued for deletion.
                    If dtData.Select(cmFindData.GenerateScript()).Length = 0 Then

                        Dim cmdDelete As SmartCommand = New SmartCommand("DELETE FROM AcPOSEReceiptEmailMessage WHERE AcPOSEReceiptEmailMessageID = @AcPOSEReceiptEmailMessageID#s")
                        cmdDelete.SetParameter("AcPOSEReceiptEmailMessageID", drSync("AcPOSEReceiptEmailMessageID").ToString)
                        sb.AppendLine(cmdDelete.GenerateScript(cmdDelete.SQL))

                    End If
                Next

                ' This runs only when at least one delete was queued.
                If sb.ToString <> String.Empty Then
                    Dim eSyncMReturnData As New SmartAccErrMsgList
                    eSyncMReturnData = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result

                    If eSyncMReturnData.Count > 0 Then
                        erscMaster.Add(eSyncMReturnData.Text)
                    End If
                End If
            End If
        End If
    End Sub

End Class
