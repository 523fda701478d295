' Copies tax codes and tax settings from the SmartCommand database into the SmartSQLClient
' database, showing progress on a DevExpress bar and label. SynchronizeData runs four passes in a
' fixed order. It upserts each tax code returned by pfSyncAcTaxSelect; on a full download it
' deletes codes that result lacks; it copies the company's setting row into three tables; then it
' rebuilds AcTaxEffectiveAs from one generated script. The inherited dtServerData field is reused
' between passes, and every pass appends failures to the shared eRscMaster list, which gates
' deletion and shapes the closing log entry.
Imports DevExpress.XtraEditors
Imports System.Text
Imports System.Data.SqlClient
Imports SmartAccLibrary

Public Class SyncAcTax
    Inherits SmartSync
    ''' <summary>
    ''' DownloadAll is kept in the inherited IsFreshDownloadAll flag, which later picks the
    ''' IsUpdateOnly argument and decides whether codes may be deleted.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' eRscMaster is read with Count and appended to throughout, so the caller must pass an
    ''' existing list.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        ' DoEvents pumps pending window messages so the label and bar repaint; the same call
        ' inside each loop keeps the form responsive between rows.
        Application.DoEvents()
        SmartFileLogger.Instance.WriteToLog("Start Tax Setting", String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start Tax Setting"), String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting Tax Codes..."))

        Dim sqlClientCmd As New SmartCommand("Exec pfSyncAcTaxSelect @AcClientSocketID#s, @IsUpdateOnly#s")
        sqlClientCmd.SetParameter("AcClientSocketID", AcClientSocketID)
        ' IsFreshDownloadAll sends N for IsUpdateOnly, and any other case sends Y; the same flag
        ' gates the deletion pass below.
        If IsFreshDownloadAll Then
            sqlClientCmd.SetParameter("IsUpdateOnly", "N")
        Else
            sqlClientCmd.SetParameter("IsUpdateOnly", "Y")
        End If

        ' dtServerData keeps these tax codes until the settings query further down overwrites it,
        ' so the deletion pass, which filters it, must stay before that query.
        dtServerData = sqlClientCmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The bar is reset and sized to the row count, and each row moves it by one; with no rows
        ' the loop is skipped and nothing is upserted.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Each row becomes one call to pfSyncAcTaxAddNewUpdateExists, and the parameters
            ' rename the source columns: for example, AcTaxID is sent as @AcGstTaxCode and
            ' TaxPercent as @GstTax, typed Decimal.
            Dim sqlCmdAddUpdate As New SqlCommand
            sqlCmdAddUpdate.CommandType = Data.CommandType.StoredProcedure
            sqlCmdAddUpdate.CommandText = "pfSyncAcTaxAddNewUpdateExists"
            Using sqlCmdAddUpdate
                sqlCmdAddUpdate.Parameters.Add("@AcGstTaxCode", Data.SqlDbType.NVarChar).Value = dr("AcTaxID")
                sqlCmdAddUpdate.Parameters.Add("@AcGstTaxDesc", Data.SqlDbType.NVarChar).Value = dr("AcTaxDesc")
                sqlCmdAddUpdate.Parameters.Add("@TaxOption", Data.SqlDbType.NVarChar).Value = dr("TaxOption")
                sqlCmdAddUpdate.Parameters.Add("@GstTax", Data.SqlDbType.Decimal).Value = dr("TaxPercent")
                sqlCmdAddUpdate.Parameters.Add("@TaxType", Data.SqlDbType.NVarChar).Value = dr("TaxType")
                ' Result blocks until the call finishes, so rows are written one after another; a
                ' failing row adds its error text to eRscMaster and the loop goes on with the next
                ' row.
                Dim eRscRow As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmdAddUpdate).Result
                If eRscRow.Count > 0 Then
                    eRscMaster.Add(eRscRow.Text)
                End If
            End Using
        Next

        'Clear Data
        Dim sqlClientCmdClear As New SmartSQLClientCommand("Select AcGstTaxCode From AcGstTax")
        ' Every code in AcGstTax is read here even when the deletion pass is skipped; a failure of
        ' this read also adds to eRscMaster and so itself prevents deletion.
        Dim dtClear As DataTable = sqlClientCmdClear.ExecuteDataTable(eRscMaster)

        ' Deletion runs only when eRscMaster is still empty, so no local code is removed after an
        ' error earlier in this run. It also runs only on a fresh download, when the server returns
        ' every code.
        If eRscMaster.Count = 0 AndAlso IsFreshDownloadAll Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtClear.Rows.Count)

            For Each dr As DataRow In dtClear.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' This SmartCommand is never executed: GenerateScript turns it into a filter
                ' expression AcTaxID=<code> for DataTable.Select on the codes fetched above.
                Dim sqlCmd As New SmartCommand("AcTaxID=@AcGstTaxCode#s")
                sqlCmd.SetParameter("AcGstTaxCode", dr("AcGstTaxCode").ToString)

                ' A code with no matching AcTaxID row is deleted; for example, with codes A, B, C
                ' in AcGstTax and fetched codes A, C, only B is removed.
                If dtServerData.Select(sqlCmd.GenerateScript(sqlCmd.SQL)).Length = 0 Then
                    Dim sqlCmdDel As New SmartSQLClientCommand("Delete From AcGSTTax Where AcGstTaxCode=@AcGstTaxCode#s")
                    sqlCmdDel.SetParameter("AcGstTaxCode", dr("AcGstTaxCode").ToString)

                    Dim eRscD As New SmartAccErrMsgList
                    ' The delete is sent as one generated SQL string and awaited through Result;
                    ' its errors join eRscMaster but do not stop the remaining deletions.
                    eRscD = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmdDel.GenerateScript(sqlCmdDel.SQL)).Result

                    If eRscD.Count > 0 Then
                        eRscMaster.Add(eRscD.Text)
                    End If
                End If
            Next
        End If

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting Tax Setting..."))
        Dim sqlCmdSelect As New SmartCommand("SELECT a.IsEnableGst, a.GstEffectiveDate, a.GstEffectiveToDate, a.IsEnableSVT, a.SVTEffectiveFromDate, a.SVTEffectiveToDate, a.IsEnableSLT, a.SLTEffectiveFromDate, a.SLTEffectiveToDate, a.AcTaxIDServiceChargeSVT, a.AcTaxIDSupplySST, b.TaxSVTRegistrationNo, b.TaxSLTRegistrationNo FROM AcCompanySystemSetting a JOIN AcCompany b ON b.AcCompanyID = a.AcCompanyID WHERE a.AcCompanyID = @AcCompanyID#s")
        ' The settings row is chosen by the company ID from GetPOSCounterCompanyUpload and joined
        ' to AcCompany for the two registration numbers.
        sqlCmdSelect.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload)
        dtServerData = sqlCmdSelect.ExecuteDataTable(eRscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        ' Each row is written into three tables; these UPDATE statements carry no WHERE clause, so
        ' each one sets every row of its table to the values of this row.
        For Each dr As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sqlClientCmdUpdate As New SmartSQLClientCommand("UPDATE SysCompanyProfile SET TaxSVTRegistrationNo = @TaxSVTRegistrationNo#s, TaxSLTRegistrationNo = @TaxSLTRegistrationNo#s")
            sqlClientCmdUpdate.SetParameter("TaxSVTRegistrationNo", dr("TaxSVTRegistrationNo").ToString)
            sqlClientCmdUpdate.SetParameter("TaxSLTRegistrationNo", dr("TaxSLTRegistrationNo").ToString)
            sqlClientCmdUpdate.ExecuteNonQueryCommand(eRscMaster)

            Dim sqlCmdUpdateSyssetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsGstEnable=@IsEnableGst#s, GstEffectiveDate = @GstEffectiveDate#d, IsEnableSVT = @IsEnableSVT#s, SVTEffectiveFromDate = @SVTEffectiveFromDate#d, SVTEffectiveToDate = @SVTEffectiveToDate#d, IsEnableSLT = @IsEnableSLT#s, SLTEffectiveFromDate = @SLTEffectiveFromDate#d, SLTEffectiveToDate = @SLTEffectiveToDate#d")
            sqlCmdUpdateSyssetting.SetParameter("IsEnableGst", dr("IsEnableGst").ToString)
            ' Convert.ToDateTime throws on a DBNull or non-date value, and nothing here catches
            ' it, so every date column in the settings row must be filled or the method ends with
            ' that exception.
            sqlCmdUpdateSyssetting.SetParameter("GstEffectiveDate", Convert.ToDateTime(dr("GstEffectiveDate")))
            sqlCmdUpdateSyssetting.SetParameter("IsEnableSVT", dr("IsEnableSVT").ToString)
            sqlCmdUpdateSyssetting.SetParameter("SVTEffectiveFromDate", Convert.ToDateTime(dr("SVTEffectiveFromDate")))
            sqlCmdUpdateSyssetting.SetParameter("SVTEffectiveToDate", Convert.ToDateTime(dr("SVTEffectiveToDate")))
            sqlCmdUpdateSyssetting.SetParameter("IsEnableSLT", dr("IsEnableSLT").ToString)
            sqlCmdUpdateSyssetting.SetParameter("SLTEffectiveFromDate", Convert.ToDateTime(dr("SLTEffectiveFromDate")))
            sqlCmdUpdateSyssetting.SetParameter("SLTEffectiveToDate", Convert.ToDateTime(dr("SLTEffectiveToDate")))
            sqlCmdUpdateSyssetting.ExecuteNonQueryCommandAsync(eRscMaster)

            Dim sqlCmdUpdateDefAcc As New SmartSQLClientCommand("UPDATE AcDefAcc SET AcTaxIDServiceChargeSVT = @AcTaxIDServiceChargeSVT#s, AcTaxIDSupplySST = @AcTaxIDSupplySST#s")
            sqlCmdUpdateDefAcc.SetParameter("AcTaxIDServiceChargeSVT", dr("AcTaxIDServiceChargeSVT").ToString)
            sqlCmdUpdateDefAcc.SetParameter("AcTaxIDSupplySST", dr("AcTaxIDSupplySST").ToString)
            sqlCmdUpdateDefAcc.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting Tax Effective Date..."))
        Dim sqlCmdSelectEffAs As New SmartCommand("SELECT * FROM AcTaxEffectiveAs")
        Dim dt As DataTable = sqlCmdSelectEffAs.ExecuteDataTable(eRscMaster)

        Dim strB As New StringBuilder
        If dt IsNot Nothing Then

            ' With no rows nothing is truncated, so the table keeps its old content; with rows the
            ' table is emptied and refilled inside one transaction.
            If dt.Rows.Count > 0 Then
                strB.AppendLine("SET NOCOUNT ON")
                ' XACT_ABORT ON makes a runtime error roll back the whole transaction, so the
                ' TRUNCATE and all inserts take effect together or not at all.
                strB.AppendLine("SET XACT_ABORT ON")
                strB.AppendLine("BEGIN TRAN")
                strB.AppendLine("TRUNCATE TABLE AcTaxEffectiveAs")

                For Each dr As DataRow In dt.Rows
                    Dim sqlCmd As New SmartCommand("INSERT INTO AcTaxEffectiveAs(AcTaxEffectiveAsID, AcTaxID, EffectiveFrom, EffectiveTo, TaxPercent, AcSystemTaxID, CreateBy, CreateDate, EditBy, EditDate, Stamp) VALUES (@AcTaxEffectiveAsID#s, @AcTaxID#s, @EffectiveFrom#d, @EffectiveTo#d, @TaxPercent#n, @AcSystemTaxID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n)")
                    sqlCmd.SetParameter("AcTaxEffectiveAsID", dr("AcTaxEffectiveAsID").ToString)
                    sqlCmd.SetParameter("AcTaxID", dr("AcTaxID").ToString)
                    sqlCmd.SetParameter("EffectiveFrom", Convert.ToDateTime(dr("EffectiveFrom")))
                    sqlCmd.SetParameter("EffectiveTo", Convert.ToDateTime(dr("EffectiveTo")))
                    sqlCmd.SetParameter("TaxPercent", Convert.ToDecimal(dr("TaxPercent")))
                    sqlCmd.SetParameter("AcSystemTaxID", dr("AcSystemTaxID").ToString)
                    sqlCmd.SetParameter("CreateBy", dr("CreateBy").ToString)
                    sqlCmd.SetParameter("CreateDate", Convert.ToDateTime(dr("CreateDate")))
                    sqlCmd.SetParameter("EditBy", dr("EditBy").ToString)
                    sqlCmd.SetParameter("EditDate", Convert.ToDateTime(dr("EditDate")))
                    ' Stamp is set to 0 on every copied row rather than taken from the source.
                    sqlCmd.SetParameter("Stamp", 0)
                    strB.AppendLine(sqlCmd.GenerateScript())
                Next
                strB.AppendLine("COMMIT TRAN")
            End If

            Dim sqlClientCmdEffAs As New SmartSQLClientCommand(strB.ToString)
            sqlClientCmdEffAs.ExecuteNonQueryCommandAsync(eRscMaster)
        End If

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()

        ' The closing entry carries the collected error text whenever eRscMaster is not empty,
        ' including errors that were already in it when the method began.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End Tax Setting {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Tax Setting {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance.WriteToLog("End Tax Setting ", String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog("End Tax Setting ", String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub
End Class
