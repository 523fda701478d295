''' <summary>
''' Downloads company and store profile data for the local POS counter location and applies it to
''' the local database. SynchronizeData asks the server for location rows, either in full or
''' updates-only depending on FIsFreshDownloadAll. For each row it then builds a local
''' stored-procedure call that adds or updates the company profile. Two attribute parameters are
''' passed only when both the server result and the local procedure's declared parameters include
''' them. Errors from every step accumulate in eRscMaster, and the progress bar advances once per
''' server row.
''' </summary>
Public Class SyncPOSSetting : Inherits SmartSync

    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        SmartFileLogger.Instance.WriteToLog("Start", "POS Setting Download" & " (" & SyncProcessBatchID & ")", "", "")
        ' GetPOSCounterUpload supplies the location ID sent to the server query.
        Dim strAcLocationID As String = SmartSQLClient.Instance.GetPOSCounterUpload()
        Dim mComm As New SmartCommand("Exec pfSyncAcLocationSelect @AcLocationID#s, @AcClientSocketID#s, @IsUpdateOnly#s")
        mComm.SetParameter("AcLocationID", strAcLocationID)
        mComm.SetParameter("AcClientSocketID", AcClientSocketID)
        ' A fresh download sends IsUpdateOnly N, and any other case sends Y. The flag read here is
        ' FIsFreshDownloadAll, while the constructor writes IsFreshDownloadAll.
        If FIsFreshDownloadAll = True Then
            mComm.SetParameter("IsUpdateOnly", "N")
        Else
            mComm.SetParameter("IsUpdateOnly", "Y")
        End If

        ' No error check guards the loop, so rows are processed even if eRscMaster already holds
        ' errors. The Rows.Count below needs a table back even when the query fails.
        Dim dtServerData As DataTable = mComm.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each dr As DataRow In dtServerData.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            System.Windows.Forms.Application.DoEvents()
            ' A new stored-procedure command is built for every server row and disposed by the
            ' Using block at the end of that row. Its 120-second timeout applies to this call
            ' only.
            Dim sSQLCmd As New SqlClient.SqlCommand()
            sSQLCmd.CommandType = CommandType.StoredProcedure
            sSQLCmd.CommandText = "pfSyncSysCompanyProfileAddNewUpdateExists"
            sSQLCmd.CommandTimeout = 120
            Using sSQLCmd
                With sSQLCmd
                    ' CARFullCompCodeName feeds both @CompanyName and @CARFullCompCodeName, and
                    ' CARRegistrationNo feeds both @ROCNo and @CARRegistrationNo. ToString turns
                    ' DBNull into an empty string, so missing text columns are sent as empty
                    ' rather than null.
                    .Parameters.Add("@CompanyName", SqlDbType.NVarChar).Value = dr("CARFullCompCodeName").ToString
                    .Parameters.Add("@ROCNo", SqlDbType.NVarChar).Value = dr("CARRegistrationNo").ToString
                    .Parameters.Add("@Address1", SqlDbType.NVarChar).Value = dr("Address1").ToString
                    .Parameters.Add("@Address2", SqlDbType.NVarChar).Value = dr("Address2").ToString
                    .Parameters.Add("@Address3", SqlDbType.NVarChar).Value = dr("Address3").ToString
                    .Parameters.Add("@Address4", SqlDbType.NVarChar).Value = dr("Address4").ToString
                    .Parameters.Add("@TelNo", SqlDbType.NVarChar).Value = dr("Phone1").ToString
                    .Parameters.Add("@FaxNo", SqlDbType.NVarChar).Value = dr("Fax").ToString
                    .Parameters.Add("@POSReceiptText01", SqlDbType.NVarChar).Value = dr("POSReceiptText01").ToString
                    .Parameters.Add("@POSReceiptText02", SqlDbType.NVarChar).Value = dr("POSReceiptText02").ToString
                    .Parameters.Add("@POSReceiptText03", SqlDbType.NVarChar).Value = dr("POSReceiptText03").ToString
                    .Parameters.Add("@CARStoreName", SqlDbType.NVarChar).Value = dr("CARStoreName").ToString
                    .Parameters.Add("@CARCompCodeName", SqlDbType.NVarChar).Value = dr("CARCompCodeName").ToString
                    .Parameters.Add("@CARStreetName", SqlDbType.NVarChar).Value = dr("CARStreetName").ToString
                    .Parameters.Add("@CARPosCode", SqlDbType.NVarChar).Value = dr("CARPosCode").ToString
                    .Parameters.Add("@CARCity", SqlDbType.NVarChar).Value = dr("CARCity").ToString
                    .Parameters.Add("@CARRegion", SqlDbType.NVarChar).Value = dr("CARRegion").ToString
                    .Parameters.Add("@CARCountry", SqlDbType.NVarChar).Value = dr("CARCountry").ToString
                    .Parameters.Add("@CARTelNo", SqlDbType.NVarChar).Value = dr("CARTelNo").ToString
                    .Parameters.Add("@CARFaxNo", SqlDbType.NVarChar).Value = dr("CARFaxNo").ToString
                    .Parameters.Add("@CARMobile", SqlDbType.NVarChar).Value = dr("CARMobile").ToString
                    .Parameters.Add("@CARBranchManager", SqlDbType.NVarChar).Value = dr("CARBranchManager").ToString
                    .Parameters.Add("@CARAreaManager", SqlDbType.NVarChar).Value = dr("CARAreaManager").ToString
                    .Parameters.Add("@CARFullCompCodeName", SqlDbType.NVarChar).Value = dr("CARFullCompCodeName").ToString
                    .Parameters.Add("@CARLongitude", SqlDbType.NVarChar).Value = dr("CARLongitude").ToString
                    .Parameters.Add("@CARLatitude", SqlDbType.NVarChar).Value = dr("CARLatitude").ToString
                    .Parameters.Add("@CARRegistrationNo", SqlDbType.NVarChar).Value = dr("CARRegistrationNo").ToString
                    .Parameters.Add("@CARPriceZone", SqlDbType.NVarChar).Value = dr("CARPriceZone").ToString
                    ' Date columns keep DBNull as a real SQL null rather than an empty string.
                    ' CObj gives both branches of If the Object type so either value can be
                    ' assigned.
                    .Parameters.Add("@CAROpeningDate", SqlDbType.DateTime).Value = If(IsDBNull(dr("CAROpeningDate")), DBNull.Value, CObj(Convert.ToDateTime(dr("CAROpeningDate"))))
                    .Parameters.Add("@CARClosingDate", SqlDbType.DateTime).Value = If(IsDBNull(dr("CARClosingDate")), DBNull.Value, CObj(Convert.ToDateTime(dr("CARClosingDate"))))
                    .Parameters.Add("@CARBlockingReason", SqlDbType.NVarChar).Value = dr("CARBlockingReason").ToString
                    .Parameters.Add("@CARBlockFromDate", SqlDbType.DateTime).Value = If(IsDBNull(dr("CARBlockFromDate")), DBNull.Value, CObj(Convert.ToDateTime(dr("CARBlockFromDate"))))
                    .Parameters.Add("@CARBlockToDate", SqlDbType.DateTime).Value = If(IsDBNull(dr("CARBlockToDate")), DBNull.Value, CObj(Convert.ToDateTime(dr("CARBlockToDate"))))
                    .Parameters.Add("@CARRegionDescription", SqlDbType.NVarChar).Value = dr("CARRegionDescription").ToString
                    .Parameters.Add("@CARSearchTerm1", SqlDbType.NVarChar).Value = dr("CARSearchTerm1").ToString
                    .Parameters.Add("@CARStreet4", SqlDbType.NVarChar).Value = dr("CARStreet4").ToString
                    .Parameters.Add("@CARStreet5", SqlDbType.NVarChar).Value = dr("CARStreet5").ToString

                    ' Asks the local database's catalog how many of the two attribute parameters
                    ' the procedure declares, so the count is 0, 1 or 2. This query runs again for
                    ' every server row.
                    Dim gCmdCheckParameter As New SmartSQLClientCommand("SELECT COUNT(*) as RecordCount FROM sys.parameters p JOIN sys.procedures pr ON pr.object_id = p.object_id 
                                                                     WHERE pr.name = 'pfSyncSysCompanyProfileAddNewUpdateExists'
                                                                     AND p.name IN ('@CARAttribute2ID', '@CARAttribute2Description')")
                    Dim dtCheckParameter As DataTable = gCmdCheckParameter.ExecuteDataTable(eRscMaster)
                    ' Both attribute columns must be in the server result, and the count must be
                    ' above zero. For example, with both columns present and a count of 1 or 2,
                    ' both parameters are added; with a column missing, neither is added whatever
                    ' the count. And does not short-circuit, so Rows(0) is read even when a column
                    ' is missing.
                    If dtServerData.Columns.Contains("CARAttribute2ID") And dtServerData.Columns.Contains("CARAttribute2Description") And CDec(dtCheckParameter.Rows(0).Item("RecordCount").ToString) > 0 Then
                        .Parameters.Add("@CARAttribute2ID", SqlDbType.NVarChar).Value = dr("CARAttribute2ID").ToString
                        .Parameters.Add("@CARAttribute2Description", SqlDbType.NVarChar).Value = dr("CARAttribute2Description").ToString
                    End If


                    Dim Errmsg As New SmartAccErrMsgList
                    ' Result blocks this thread until the asynchronous execute finishes, so rows
                    ' are applied one after another. A row's failure is added to eRscMaster, and
                    ' the next row still runs.
                    Errmsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(sSQLCmd).Result
                    If Errmsg.Count > 0 Then eRscMaster.Add(Errmsg.Text)
                End With
            End Using
        Next
        ' The closing log line includes all collected error text, including any the caller passed
        ' in.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog("End" & vbCrLf & eRscMaster.Text, "POS Setting Download" & " (" & SyncProcessBatchID & ")", "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", "POS Setting Download" & " (" & SyncProcessBatchID & ")", "", "")
        End If
    End Sub
End Class
