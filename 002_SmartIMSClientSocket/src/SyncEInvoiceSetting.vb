' Copies e-invoice settings for the counter's upload company from the server's
' AcCompanySystemSetting into the local SysSetting table. SynchronizeData does nothing unless both
' version strings reach the 2024.2 threshold. When they do, DoSyncSysSetting reads the server rows
' into dtServerData and runs one UPDATE per row. The threshold columns are added to the SELECT,
' the SET list and the parameters only at the 2025.3 threshold, and those three checks must stay
' identical so the statement never references a missing column or parameter. Errors go into the
' caller's eRscMaster and the closing log entry, and no local rows are ever deleted.
Imports System.Data.SqlClient
Imports System.Text

Public Class SyncEInvoiceSetting
    Inherits SmartSync

    Public Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' Versions are compared as text, so "2024.3 Build 0001" passes and "2024.1 Build 0999"
        ' does not; when the gate fails nothing is read, written or logged.
        If (SmartUpdaterInfo.Instance().POSVersion >= "2024.2 Build 0000") And (SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2024.2 Build 0000 Hotfix 0000") Then

            DoSyncSysSetting(pbarMaster, eRscMaster)
        End If

    End Sub

    Private Sub DoSyncSysSetting(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "E-Invoice Setting Download", SyncProcessBatchID), "", "")
        Dim syncAcCompanyID As String = SmartSQLClient.Instance().GetPOSCounterUpload()
        Dim syncAcCompanyIDBranch As String = SmartSQLClient.Instance().GetPOSCounterCompanyUpload()
        'DoSyncSysSetting
        'Get Server Data
        Dim sqlGetServerData As New StringBuilder

        sqlGetServerData.AppendLine("SELECT a.IsEnableEInvoiceMYS, a.EInvoiceMYSEffectiveFromDate, a.EInvoiceMYSEffectiveToDate, a.EInvoiceMYSConsolidateByDaysAfterMonth ")
        ' Adds the threshold columns to the server read only at 2025.3, matching the SET lines and
        ' parameters added later under the same condition.
        If (SmartUpdaterInfo.Instance().POSVersion >= "2025.3 Build 0000") And (SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000") Then
            sqlGetServerData.AppendLine(" , IsEnableEInvoiceMYSThresholdMandatory, EInvoiceMYSThresholdMandatoryEffectiveDate, EInvoiceMYSThresholdMandatory ")
        End If
        sqlGetServerData.AppendLine("FROM AcCompanySystemSetting a WHERE a.AcCompanyID = @AcCompanyID#s")

        Dim cmdGetServerData As New SmartCommand(sqlGetServerData.ToString)
        ' With no matching company row the loop body never runs and SysSetting is left unchanged.
        cmdGetServerData.SetParameter("AcCompanyID", SmartSQLClient.Instance().GetPOSCounterCompanyUpload())
        dtServerData = cmdGetServerData.ExecuteDataTable(eRscMaster)

        'Insert or Update records
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
        For Each drServer As DataRow In dtServerData.Rows
            'Increment Progress Bar
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sqlUpdate As New StringBuilder
            ' The UPDATE has no WHERE clause, so each server row sets these columns on every
            ' SysSetting row; if several server rows came back, the last one processed determines
            ' the stored values.
            sqlUpdate.AppendLine("UPDATE SysSetting SET ")
            sqlUpdate.AppendLine("   IsEnableEInvoiceMYS = @IsEnableEInvoiceMYS  ")
            sqlUpdate.AppendLine("   ,EInvoiceMYSEffectiveFromDate = @EInvoiceMYSEffectiveFromDate")
            sqlUpdate.AppendLine("   ,EInvoiceMYSEffectiveToDate = @EInvoiceMYSEffectiveToDate ")
            sqlUpdate.AppendLine("   ,EInvoiceMYSConsolidateByDaysAfterMonth = @EInvoiceMYSConsolidateByDaysAfterMonth")

            If (SmartUpdaterInfo.Instance().POSVersion >= "2025.3 Build 0000") And (SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000") Then
                sqlUpdate.AppendLine("   ,IsEnableEInvoiceMYSThresholdMandatory = @IsEnableEInvoiceMYSThresholdMandatory")
                sqlUpdate.AppendLine("   ,EInvoiceMYSThresholdMandatoryEffectiveDate = @EInvoiceMYSThresholdMandatoryEffectiveDate ")
                sqlUpdate.AppendLine("   ,EInvoiceMYSThresholdMandatory = @EInvoiceMYSThresholdMandatory")
            End If

            Dim cmdSQLServer As New SqlCommand
            cmdSQLServer.CommandType = CommandType.Text
            cmdSQLServer.CommandText = sqlUpdate.ToString
            ' Allows 120 seconds (2 * 60) for the update before the command times out.
            cmdSQLServer.CommandTimeout = (2 * 60)

            Using sqlServer As SqlCommand = cmdSQLServer

                ' ToString turns a NULL flag into an empty string rather than DBNull, so the
                ' column receives "" in that case.
                sqlServer.Parameters.Add("@IsEnableEInvoiceMYS", SqlDbType.NVarChar).Value = drServer.Item("IsEnableEInvoiceMYS").ToString
                ' NULL dates are passed as DBNull so the local column is cleared, because
                ' Convert.ToDateTime cannot convert DBNull.
                If IsDBNull(drServer.Item("EInvoiceMYSEffectiveFromDate")) Then
                    sqlServer.Parameters.Add("@EInvoiceMYSEffectiveFromDate", SqlDbType.DateTime).Value = DBNull.Value
                Else
                    sqlServer.Parameters.Add("@EInvoiceMYSEffectiveFromDate", SqlDbType.DateTime).Value =
                        Convert.ToDateTime(drServer.Item("EInvoiceMYSEffectiveFromDate"))
                End If

                If IsDBNull(drServer.Item("EInvoiceMYSEffectiveToDate")) Then
                    sqlServer.Parameters.Add("@EInvoiceMYSEffectiveToDate", SqlDbType.DateTime).Value = DBNull.Value
                Else
                    sqlServer.Parameters.Add("@EInvoiceMYSEffectiveToDate", SqlDbType.DateTime).Value =
                         Convert.ToDateTime(drServer.Item("EInvoiceMYSEffectiveToDate"))
                End If

                sqlServer.Parameters.Add("@EInvoiceMYSConsolidateByDaysAfterMonth", SqlDbType.Int).Value =
                    Convert.ToInt32(drServer.Item("EInvoiceMYSConsolidateByDaysAfterMonth"))
                ' Must use the same condition as the SELECT and SET branches above; otherwise the
                ' threshold parameters would be added without their columns, or the SET clause
                ' would name parameters that were never added.
                If (SmartUpdaterInfo.Instance().POSVersion >= "2025.3 Build 0000") And (SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0000") Then
                    sqlServer.Parameters.Add("@IsEnableEInvoiceMYSThresholdMandatory", SqlDbType.NVarChar).Value = drServer.Item("IsEnableEInvoiceMYSThresholdMandatory").ToString
                    ' Like the earlier dates, a NULL date or amount is passed through as DBNull.
                    If IsDBNull(drServer.Item("EInvoiceMYSThresholdMandatoryEffectiveDate")) Then
                        sqlServer.Parameters.Add("@EInvoiceMYSThresholdMandatoryEffectiveDate", SqlDbType.DateTime).Value = DBNull.Value
                    Else
                        sqlServer.Parameters.Add("@EInvoiceMYSThresholdMandatoryEffectiveDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drServer.Item("EInvoiceMYSThresholdMandatoryEffectiveDate"))
                    End If
                    If IsDBNull(drServer.Item("EInvoiceMYSThresholdMandatory")) Then
                        sqlServer.Parameters.Add("@EInvoiceMYSThresholdMandatory", SqlDbType.Decimal).Value = DBNull.Value
                    Else
                        sqlServer.Parameters.Add("@EInvoiceMYSThresholdMandatory", SqlDbType.Decimal).Value = Convert.ToDecimal(drServer.Item("EInvoiceMYSThresholdMandatory"))
                    End If
                End If


                Dim eRscInsertUpdate As New SmartAccErrMsgList
                ' .Result waits for the update to finish; an error is appended to eRscMaster and
                ' the loop moves on to the next row.
                eRscInsertUpdate = SmartSQLClient.Instance().ExecuteNonQueryAsync(sqlServer).Result
                If eRscInsertUpdate.Count > 0 Then
                    eRscMaster.Add(eRscInsertUpdate.Text)
                End If
            End Using

        Next

        ' Any error present in eRscMaster, including ones the caller passed in from earlier syncs,
        ' is written into the end entry.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "E-Invoice Setting Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "E-Invoice Setting Download", SyncProcessBatchID), "", "")

        End If
    End Sub
End Class
