' Downloads tax data in three passes and applies it locally, reporting progress on the bar and
' label and collecting every failure in the caller's error list. Tax codes from pfSyncAcTaxSelect
' are upserted row by row. On a fresh full download, any local AcGstTax code missing from those
' rows is then deleted. Next, company tax settings are copied into three local setting tables, and
' AcTaxEffectiveAs is replaced wholesale in one transaction. The inherited dtServerData field
' holds the tax-code rows until the deletion pass has used them, and only afterwards is it reused
' for the settings rows.
Imports SmartAccLibrary

Public Class SyncAcTax
    Inherits SmartSync

    ''' <summary>
    ''' The flag picks the mode: True means a full download followed by the stale-code deletion
    ''' pass, and False means an update-only download with no deletions.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' The Application.DoEvents calls let the bar and label repaint between rows. eRscMaster is
    ''' shared with the caller and may already hold entries on entry; any such entry also suppresses
    ''' the deletion pass below.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()
        ' Start and end entries go to both the file log and the database log, each tagged with
        ' SyncProcessBatchID so the entries of one run can be matched.
        SmartFileLogger.Instance.WriteToLog("Start Tax Setting", String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance.WriteToLog(String.Format("Start Tax Setting"), String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting Tax Codes..."))
        Dim cmd As New SmartCommand("Exec pfSyncAcTaxSelect @AcClientSocketID#s, @IsUpdateOnly#s")
        cmd.SetParameter("AcClientSocketID", Me.AcClientSocketID)
        ' A full download sends IsUpdateOnly = 'N' and an incremental one sends 'Y'.
        If IsFreshDownloadAll = True Then
            cmd.SetParameter("IsUpdateOnly", "N")
        Else
            cmd.SetParameter("IsUpdateOnly", "Y")
        End If

        dtServerData = cmd.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the row count and each row advances the bar by one, so with zero rows
        ' the bar stays at 0 and the loop is skipped.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each rowSource As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' Server columns map onto differently named local parameters: AcTaxID feeds
            ' AcGstTaxCode, AcTaxDesc feeds AcGstTaxDesc and TaxPercent feeds GstTax.
            Dim com As New SqlClient.SqlCommand
            com.CommandType = CommandType.StoredProcedure
            com.CommandText = "pfSyncAcTaxAddNewUpdateExists"
            Using com
                With com
                    .Parameters.Add("@AcGstTaxCode", SqlDbType.NVarChar).Value = rowSource("AcTaxID")
                    .Parameters.Add("@AcGstTaxDesc", SqlDbType.NVarChar).Value = rowSource("AcTaxDesc")
                    .Parameters.Add("@TaxOption", SqlDbType.NVarChar).Value = rowSource("TaxOption")
                    .Parameters.Add("@GstTax", SqlDbType.Decimal).Value = rowSource("TaxPercent")
                    .Parameters.Add("@TaxType", SqlDbType.NVarChar).Value = rowSource("TaxType")
                    ' .Result blocks until the call finishes, so rows are applied one at a time in
                    ' server order. A failing row adds its text to eRscMaster and the loop
                    ' continues with the next row.
                    Dim eRscRow As SmartAccErrMsgList = SmartSQLClient.Instance.ExecuteNonQueryAsync(com).Result
                    If eRscRow.Count > 0 Then
                        eRscMaster.Add(eRscRow.Text)
                    End If
                End With
            End Using

        Next

        ' Local codes are read after the upserts, so every code just written is also present in
        ' dtServerData and survives the comparison below.
        Dim cmdSelectExId As New SmartSQLClientCommand("Select AcGstTaxCode From AcGstTax")
        Dim dtAcGstTax = cmdSelectExId.ExecuteDataTable(eRscMaster)

        ' Deletion is skipped once any error is recorded. If the server select had failed,
        ' dtServerData would hold no rows, and every local code would otherwise look stale and be
        ' deleted. It also runs only on a fresh download, when the server returns every code.
        If eRscMaster.Count = 0 AndAlso IsFreshDownloadAll = True Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAcGstTax.Rows.Count)

            For Each rowLocal As DataRow In dtAcGstTax.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' The parameterised template is rendered by GenerateScript into a filter
                ' expression for DataTable.Select over the server rows. An empty result marks the
                ' local code for deletion: with local codes A, B and C and server rows A and C,
                ' only B is deleted.
                Dim cmdSearchId As New SmartCommand("AcTaxID=@AcGstTaxCode#s")
                cmdSearchId.SetParameter("AcGstTaxCode", rowLocal("AcGstTaxCode").ToString)
                Dim rowData = dtServerData.Select(cmdSearchId.GenerateScript(cmdSearchId.SQL, False))
                If rowData.Length = 0 Then

                    Dim cmdDelete As New SmartSQLClientCommand("Delete From AcGSTTax Where AcGstTaxCode=@AcGstTaxCode#s")
                    cmdDelete.SetParameter("AcGstTaxCode", rowLocal("AcGstTaxCode").ToString)
                    Dim eRsc As New SmartAccErrMsgList
                    eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmdDelete.GenerateScript(cmdDelete.SQL)).Result
                    If eRsc.Count > 0 Then
                        eRscMaster.Add(eRsc.Text)
                    End If

                End If
            Next
        End If

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting Tax Setting..."))
        ' The settings come from AcCompanySystemSetting joined to AcCompany for the company
        ' returned by GetPOSCounterCompanyUpload.
        Dim cmdTaxSetting As New SmartCommand("SELECT a.IsEnableGst, a.GstEffectiveDate, a.GstEffectiveToDate, a.IsEnableSVT, a.SVTEffectiveFromDate, a.SVTEffectiveToDate, a.IsEnableSLT, a.SLTEffectiveFromDate, a.SLTEffectiveToDate, a.AcTaxIDServiceChargeSVT, a.AcTaxIDSupplySST, b.TaxSVTRegistrationNo, b.TaxSLTRegistrationNo FROM AcCompanySystemSetting a JOIN AcCompany b ON b.AcCompanyID = a.AcCompanyID WHERE a.AcCompanyID = @AcCompanyID#s")
        cmdTaxSetting.SetParameter("AcCompanyID", SmartSQLClient.Instance.GetPOSCounterCompanyUpload())

        ' This reassignment discards the tax-code rows, so it must stay after the deletion pass,
        ' which still reads them.
        dtServerData = cmdTaxSetting.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each rowSource As DataRow In dtServerData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            ' These updates carry no WHERE clause, so each one sets every row of its table. If the
            ' select returned several rows, the values from the last row remain.
            Dim cmdSysCompanyProfile As New SmartSQLClientCommand("UPDATE SysCompanyProfile SET TaxSVTRegistrationNo = @TaxSVTRegistrationNo#s, TaxSLTRegistrationNo = @TaxSLTRegistrationNo#s")
            cmdSysCompanyProfile.SetParameter("TaxSVTRegistrationNo", rowSource("TaxSVTRegistrationNo").ToString())
            cmdSysCompanyProfile.SetParameter("TaxSLTRegistrationNo", rowSource("TaxSLTRegistrationNo").ToString())
            cmdSysCompanyProfile.ExecuteNonQueryCommand(eRscMaster)

            Dim cmdSysSetting As New SmartSQLClientCommand("UPDATE SysSetting SET IsGstEnable=@IsEnableGst#s, GstEffectiveDate = @GstEffectiveDate#d, IsEnableSVT = @IsEnableSVT#s, SVTEffectiveFromDate = @SVTEffectiveFromDate#d, SVTEffectiveToDate = @SVTEffectiveToDate#d, IsEnableSLT = @IsEnableSLT#s, SLTEffectiveFromDate = @SLTEffectiveFromDate#d, SLTEffectiveToDate = @SLTEffectiveToDate#d")
            cmdSysSetting.SetParameter("IsEnableGst", rowSource("IsEnableGst").ToString())
            ' Convert.ToDateTime throws on a DBNull column. Nothing here catches that, so the
            ' method would end before the remaining steps and the end log.
            cmdSysSetting.SetParameter("GstEffectiveDate", Convert.ToDateTime(rowSource("GstEffectiveDate")))
            cmdSysSetting.SetParameter("IsEnableSVT", rowSource("IsEnableSVT").ToString())
            cmdSysSetting.SetParameter("SVTEffectiveFromDate", Convert.ToDateTime(rowSource("SVTEffectiveFromDate")))
            cmdSysSetting.SetParameter("SVTEffectiveToDate", Convert.ToDateTime(rowSource("SVTEffectiveToDate")))
            cmdSysSetting.SetParameter("IsEnableSLT", rowSource("IsEnableSLT").ToString())
            cmdSysSetting.SetParameter("SLTEffectiveFromDate", Convert.ToDateTime(rowSource("SLTEffectiveFromDate")))
            cmdSysSetting.SetParameter("SLTEffectiveToDate", Convert.ToDateTime(rowSource("SLTEffectiveToDate")))
            cmdSysSetting.ExecuteNonQueryCommandAsync(eRscMaster)

            ' The two tax IDs used for service-charge and supply tax are copied into AcDefAcc.
            Dim cmdAcDefAcc As New SmartSQLClientCommand("UPDATE AcDefAcc SET AcTaxIDServiceChargeSVT = @AcTaxIDServiceChargeSVT#s, AcTaxIDSupplySST = @AcTaxIDSupplySST#s")
            cmdAcDefAcc.SetParameter("AcTaxIDServiceChargeSVT", rowSource("AcTaxIDServiceChargeSVT").ToString())
            cmdAcDefAcc.SetParameter("AcTaxIDSupplySST", rowSource("AcTaxIDSupplySST").ToString())
            cmdAcDefAcc.ExecuteNonQueryCommandAsync(eRscMaster)
        Next

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Getting Tax Effective Date..."))
        ' The whole table is read through SmartCommand and rebuilt locally below.
        Dim cmdTaxEff As New SmartCommand("SELECT * FROM AcTaxEffectiveAs")
        Dim dtTaxEff As DataTable = cmdTaxEff.ExecuteDataTable(eRscMaster)

        Dim sb As New System.Text.StringBuilder

        If dtTaxEff IsNot Nothing Then
            If dtTaxEff.Rows.Count > 0 Then
                ' With XACT_ABORT on, any failing statement rolls back the whole transaction, so
                ' the TRUNCATE never stands without the inserts that follow it.
                sb.AppendLine("SET NOCOUNT ON")
                sb.AppendLine("SET XACT_ABORT ON")
                sb.AppendLine("BEGIN TRAN")

                sb.AppendLine("TRUNCATE TABLE AcTaxEffectiveAs")
                For Each rNew As DataRow In dtTaxEff.Rows
                    Dim cmdIns As New SmartCommand("INSERT INTO AcTaxEffectiveAs(AcTaxEffectiveAsID, AcTaxID, EffectiveFrom, EffectiveTo, TaxPercent, AcSystemTaxID, CreateBy, CreateDate, EditBy, EditDate, Stamp) VALUES (@AcTaxEffectiveAsID#s, @AcTaxID#s, @EffectiveFrom#d, @EffectiveTo#d, @TaxPercent#n, @AcSystemTaxID#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n)")
                    With cmdIns
                        .SetParameter("AcTaxEffectiveAsID", rNew("AcTaxEffectiveAsID").ToString())
                        .SetParameter("AcTaxID", rNew("AcTaxID").ToString())
                        .SetParameter("EffectiveFrom", Convert.ToDateTime(rNew("EffectiveFrom")))
                        .SetParameter("EffectiveTo", Convert.ToDateTime(rNew("EffectiveTo")))
                        ' TaxPercent is converted from decimal to double before it is bound. Stamp
                        ' is always written as 0 rather than copied from the row.
                        .SetParameter("TaxPercent", Convert.ToDouble(Convert.ToDecimal(rNew("TaxPercent"))))
                        .SetParameter("AcSystemTaxID", rNew("AcSystemTaxID").ToString())
                        .SetParameter("CreateBy", rNew("CreateBy").ToString())
                        .SetParameter("CreateDate", Convert.ToDateTime(rNew("CreateDate")))
                        .SetParameter("EditBy", rNew("EditBy").ToString())
                        .SetParameter("EditDate", Convert.ToDateTime(rNew("EditDate")))
                        .SetParameter("Stamp", 0)
                    End With
                    ' Each insert is rendered with its values into the script, so the truncate and
                    ' all inserts reach the local database as one batch.
                    sb.AppendLine(cmdIns.GenerateScript(False))
                Next
                sb.AppendLine("COMMIT TRAN")
            End If

            Dim cmdUpd As New SmartSQLClientCommand(sb.ToString())
            cmdUpd.ExecuteNonQueryCommandAsync(eRscMaster)

        End If

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
        Application.DoEvents()
        ' The end entry includes the accumulated error text, which also covers any entries the
        ' caller passed in.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End Tax Setting {0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Tax Setting {0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance.WriteToLog(String.Format("End Tax Setting "), String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance.WriteToLog(String.Format("End Tax Setting "), String.Format("{0} ({1})", "Tax Setting Download", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub


End Class
