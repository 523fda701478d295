' Copies Magento store rows, and for newer POS versions the per-location Magento store rows, from
' tables read through SmartCommand into tables written through SmartSQLClient. It then deletes
' rows on the SmartSQLClient side whose IDs the SmartCommand read did not return. SynchronizeData
' is the entry point: it logs the start, runs the store sync, runs the location sync when the POS
' version string meets the gate, and logs the end with any collected error text. Every step shares
' one error list passed ByRef, and later steps test its count, so an earlier failure can suppress
' later writes or deletions. Each pass resets the same progress bar to zero, sets its maximum to
' the row count and steps it once per row.
Imports System.Text
Imports RemObjects.SDK
Imports SmartAccLibrary

''' <summary>
''' Declares no fields of its own; IsFreshDownloadAll, dtServerData, SyncProcessBatchID and the
''' progress-bar helpers all come from SmartSync.
''' </summary>
Public Class SyncShoppe2GoStore
    Inherits SmartSync

    ''' <summary>
    ''' Stores the requested full-download choice on the inherited IsFreshDownloadAll member before
    ''' any sync runs.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub


    ''' <summary>
    ''' Both passes share eRscMaster and the progress bar. When the location pass runs, the bar ends
    ''' showing its rows, not the store rows.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' The end entry below uses the same label and batch ID as this start entry, so the two
        ' entries pair up in the log.
        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Shoppe2Go (Magento) Download", SyncProcessBatchID), "", "")

        'magento store
        DoSyncMagentoStore(pbarMaster, eRscMaster)
        '2021.3 Build 0141 shopee2go many location as
        If SmartUpdaterInfo.Instance().POSVersion >= "2021.3 Build 0141" Then
            ' The gate is a string comparison, not a numeric one, so it depends on versions
            ' keeping the same fixed-width layout. For example, "2021.3 Build 0200" passes and
            ' "2021.2 Build 0999" does not.
            DoSyncMagentoStoreLocationAs(pbarMaster, eRscMaster)
        End If
        ' The list holds errors from both passes. When any are present, its Text is appended to
        ' the end entry after a line break.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Shoppe2Go (Magento) Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Shoppe2Go (Magento) Download", SyncProcessBatchID), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Reads Shoppe2Go store settings, the vendor, and O2O e-commerce settings through three
    ''' selects keyed by the counter's download location and upload company, then writes each set
    ''' locally. When a select returns no rows, the matching local values are blanked instead.
    ''' </summary>
    Private Sub DoSyncShoppe2GoStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim scCheck As New SmartCommand("Exec pfSyncShoppe2GoStoreSelect @AcLocationID#s, @AcCompanyID#s")
        scCheck.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload)
        scCheck.SetParameter("AcCompanyID", SmartSQLClient.Instance().GetPOSCounterCompanyUpload)
        ' The result goes into the inherited dtServerData member, which the vendor select below
        ' overwrites.
        dtServerData = scCheck.ExecuteDataTable(erscMaster)
        ' Writes happen only if the list is still empty, and that includes any errors the caller
        ' passed in.
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            ' Each row calls the update procedure once. With an empty result, the else branch
            ' calls it once with every parameter empty, clearing the stored settings.
            If dtServerData.Rows.Count > 0 Then
                For Each dr As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    ' DoEvents lets the form repaint the bar while the loop blocks on each
                    ' database call.
                    Application.DoEvents()

                    Dim cmd As New SqlClient.SqlCommand
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "pfSyncShoppe2GoStoreUpdate"
                    Using cmd
                        ' Raw column objects are passed, so a null column reaches the procedure as
                        ' a database null rather than the empty string used in the else branch.
                        cmd.Parameters.Add("@Shoppe2GoHostName", SqlDbType.NVarChar).Value = dr("Shoppe2GoHostName")
                        cmd.Parameters.Add("@Shoppe2GoLicenseID", SqlDbType.NVarChar).Value = dr("Shoppe2GoLicenseID")
                        cmd.Parameters.Add("@Shoppe2GoIdentity", SqlDbType.NVarChar).Value = dr("Shoppe2GoIdentity")
                        cmd.Parameters.Add("@Shoppe2GoUserID", SqlDbType.NVarChar).Value = dr("Shoppe2GoUserID")
                        cmd.Parameters.Add("@Shoppe2GoPassword", SqlDbType.NVarChar).Value = dr("Shoppe2GoPassword")
                        cmd.Parameters.Add("@Shoppe2GoAPIUrl", SqlDbType.NVarChar).Value = dr("Shoppe2GoAPIUrl")
                        cmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = dr("AcStockIDShipping")
                        cmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = dr("AcStockUOMIDShipping")
                        cmd.Parameters.Add("@IsEnableShoppe2GoDeliveryApp", SqlDbType.NVarChar).Value = dr("IsEnableShoppe2GoDeliveryApp")
                        ' The call is awaited by blocking on Result, and its errors are added to
                        ' erscMaster.
                        Dim erscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                        ' A failing row adds its error text to the master list, and the loop
                        ' continues with the next row.
                        If erscMasterRow.Count > 0 Then erscMaster.Add(erscMasterRow.Text)
                    End Using

                Next
            Else
                Dim cmd As New SqlClient.SqlCommand
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "pfSyncShoppe2GoStoreUpdate"
                Using cmd
                    cmd.Parameters.Add("@Shoppe2GoHostName", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@Shoppe2GoLicenseID", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@Shoppe2GoIdentity", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@Shoppe2GoUserID", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@Shoppe2GoPassword", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@Shoppe2GoAPIUrl", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@IsEnableShoppe2GoDeliveryApp", SqlDbType.NVarChar).Value = String.Empty
                    ' Assigning the result replaces the ByRef list the caller sees. This branch
                    ' runs only when the list was empty, so no earlier entries are dropped.
                    erscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                End Using

            End If
        End If
        ' Or evaluates both string comparisons. If either version is below its threshold, the bar
        ' is filled and the vendor and O2O settings are left as they are.
        If SmartUpdaterInfo.Instance().POSVersion < "2021.2 Build 0000" Or SmartUpdaterInfo.Instance().DynaModVersionWithHotfix < "2021.1 Build 0000 Hotfix 0005" Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            Exit Sub
        End If

        Dim scCheck1 As New SmartCommand("Exec pfSyncShoppe2GoSettingSelect @AcLocationID#s, @AcCompanyID#s")
        scCheck1.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload)
        scCheck1.SetParameter("AcCompanyID", SmartSQLClient.Instance().GetPOSCounterCompanyUpload)
        ' If the first block recorded an error, this select still runs, but the Count test below
        ' then skips every write.
        dtServerData = scCheck1.ExecuteDataTable(erscMaster)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)
            If dtServerData.Rows.Count > 0 Then
                For Each dr As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Dim cmd As New SqlClient.SqlCommand
                    cmd.CommandType = CommandType.Text
                    ' The UPDATE has no WHERE clause, so it sets the column on every SysSetting
                    ' row. With several result rows, the last row's vendor is what remains.
                    cmd.CommandText = "UPDATE SysSetting SET Shoppe2GoVendor = @Shoppe2GoVendor"
                    Using cmd
                        ' ToString turns a null vendor into an empty string, so a null clears the
                        ' setting just as the empty-result branch does.
                        cmd.Parameters.Add("@Shoppe2GoVendor", SqlDbType.NVarChar).Value = dr("Shoppe2GoVendor").ToString
                        Dim erscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                        If erscMasterRow.Count > 0 Then erscMaster.Add(erscMasterRow.Text)
                    End Using
                Next
            Else
                Dim cmd As New SqlClient.SqlCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "UPDATE SysSetting SET Shoppe2GoVendor = @Shoppe2GoVendor"
                Using cmd
                    cmd.Parameters.Add("@Shoppe2GoVendor", SqlDbType.NVarChar).Value = String.Empty
                    ' As in the store branch, the returned list replaces erscMaster, which is
                    ' empty at this point.
                    erscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                End Using
            End If
        End If

        ' This result is read into a local table, so dtServerData keeps the vendor rows.
        Dim scCheck3 As New SmartCommand("Exec pfSyncAcO2OEComStoreSelect @AcLocationID#s, @AcCompanyID#s")
        scCheck3.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload)
        scCheck3.SetParameter("AcCompanyID", SmartSQLClient.Instance().GetPOSCounterCompanyUpload)
        Dim dt As DataTable = scCheck3.ExecuteDataTable(erscMaster)
        If erscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Dim cmd As New SqlClient.SqlCommand
                    cmd.CommandType = CommandType.Text
                    ' URL and key are written together in one whole-table UPDATE, so each row sets
                    ' both, and the last row's pair is what remains.
                    cmd.CommandText = "UPDATE SysSetting SET O2OEcomAPIURL = @O2OEcomAPIURL, O2OEcomAPIKey = @O2OEcomAPIKey"
                    Using cmd
                        cmd.Parameters.Add("@O2OEcomAPIURL", SqlDbType.NVarChar).Value = dr("O2OEcomAPIURL").ToString
                        cmd.Parameters.Add("@O2OEcomAPIKey", SqlDbType.NVarChar).Value = dr("O2OEcomAPIKey").ToString
                        Dim erscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                        If erscMasterRow.Count > 0 Then erscMaster.Add(erscMasterRow.Text)
                    End Using
                Next
            Else

                Dim cmd As New SqlClient.SqlCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "UPDATE SysSetting SET O2OEcomAPIURL = @O2OEcomAPIURL, O2OEcomAPIKey = @O2OEcomAPIKey"
                Using cmd
                    cmd.Parameters.Add("@O2OEcomAPIURL", SqlDbType.NVarChar).Value = String.Empty
                    cmd.Parameters.Add("@O2OEcomAPIKey", SqlDbType.NVarChar).Value = String.Empty
                    ' The returned list replaces the empty erscMaster, as in the other
                    ' empty-result branches.
                    erscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                End Using

            End If
        End If
    End Sub

    ''' <summary>
    ''' Upserts every AcMagentoStore row read through SmartCommand, then deletes rows from the
    ''' SmartSQLClient side whose IDs that read did not return.
    ''' </summary>
    Private Sub DoSyncMagentoStore(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim scCheck As New SmartCommand("SELECT * FROM AcMagentoStore")
        ' Errors from this read go into erscMaster, and the delete step below runs only while that
        ' list is still empty.
        Dim dt As DataTable = scCheck.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        ' Each row is upserted by its own procedure call, so rows written before a failing row
        ' stay written.
        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim cmd As New SqlClient.SqlCommand
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcMagentoStoreAddNewUpdateExists"
            ' Each upsert call may run for up to 120 seconds before it times out.
            cmd.CommandTimeout = 120
            Using cmd
                cmd.Parameters.Add("@AcMagentoStoreID", SqlDbType.NVarChar).Value = dr("AcMagentoStoreID").ToString
                cmd.Parameters.Add("@AcMagentoStoreDesc", SqlDbType.NVarChar).Value = dr("AcMagentoStoreDesc").ToString
                cmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString
                cmd.Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = dr("IsActive").ToString
                cmd.Parameters.Add("@MagentoStoreID", SqlDbType.NVarChar).Value = dr("MagentoStoreID").ToString
                cmd.Parameters.Add("@MagentoAPIUrl", SqlDbType.NVarChar).Value = dr("MagentoAPIUrl").ToString
                cmd.Parameters.Add("@MagentoUserName", SqlDbType.NVarChar).Value = dr("MagentoUserName").ToString
                cmd.Parameters.Add("@MagentoPassword", SqlDbType.NVarChar).Value = dr("MagentoPassword").ToString
                cmd.Parameters.Add("@IsIncludeShippingFee", SqlDbType.NVarChar).Value = dr("IsIncludeShippingFee").ToString
                cmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = dr("AcStockIDShipping").ToString
                cmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = dr("AcStockUOMIDShipping").ToString
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                ' A null date or Stamp is passed through as a database null. The ToString calls
                ' turn nulls into empty strings
                ' instead.
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr("Stamp")

                Dim erscDetail As New SmartAccErrMsgList
                ' The freshly created list is replaced by the call's result. Blocking on Result
                ' makes the calls run one at a time, in row order.
                erscDetail = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If erscDetail.Count > 0 Then
                    erscMaster.Add(erscDetail.Text)
                End If
            End Using
        Next

        'Delete not exist in Server
        Dim sb As New StringBuilder
        ' IDs are read through SmartSQLClientCommand after the upserts, so the comparison sees the
        ' rows just written.
        Dim scCheckServer As New SmartSQLClientCommand("SELECT AcMagentoStoreID FROM AcMagentoStore")
        Dim dtServer As DataTable = scCheckServer.ExecuteDataTable(erscMaster)
        ' Deletion needs an empty list, so one failed upsert or read, from this method or an
        ' earlier step, leaves stale rows in place until a later run succeeds.
        If erscMaster.Count = 0 Then
            For Each drS As DataRow In dtServer.Rows
                Dim sc As New SmartCommand("AcMagentoStoreID = @AcMagentoStoreID#s")
                sc.SetParameter("AcMagentoStoreID", drS("AcMagentoStoreID").ToString)
                ' Finds the ID in the in-memory source table using a DataTable.Select filter built
                ' by GenerateScript. An empty match means the source no longer has that store.
                Dim drPOS As DataRow() = dt.Select(sc.GenerateScript(False))
                If drPOS.Length = 0 Then
                    Dim sc1 As New SmartCommand("DELETE FROM AcMagentoStore WHERE AcMagentoStoreID = @AcMagentoStoreID#s")
                    sc1.SetParameter("AcMagentoStoreID", drS("AcMagentoStoreID").ToString)
                    ' For example, local IDs A, B and C against source IDs A and C produce a
                    ' single DELETE for B. Statements are added one per line and run later as one
                    ' batch.
                    sb.AppendLine(sc1.GenerateScript(sc1.SQL, False))
                End If
            Next
            'Eksekusi hapus data depreciate
            If sb.ToString <> String.Empty Then
                Dim erscDetail As New SmartAccErrMsgList
                ' The whole batch is one call, so its error text, if any, is added to the list
                ' once.
                erscDetail = SmartSQLClient.Instance().ExecuteNonQueryAsync(sb.ToString).Result
                If erscDetail.Count > 0 Then
                    erscMaster.Add(erscDetail.Text)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same upsert-then-delete pattern as the store sync, for AcMagentoLocationAs, but
    ''' the source read is limited to this counter's location.
    ''' </summary>
    Private Sub DoSyncMagentoStoreLocationAs(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)
        ' This uses the counter's upload location, whereas the Shoppe2Go selects use the download
        ' location.
        Dim sAcLocationID As String = SmartSQLClient.Instance().GetPOSCounterUpload
        Dim scCheck As New SmartCommand("SELECT * FROM AcMagentoLocationAs WHERE AcLocationID = @AcLocationID#s")
        scCheck.SetParameter("AcLocationID", sAcLocationID)
        Dim dt As DataTable = scCheck.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dt.Rows.Count)

        For Each dr As DataRow In dt.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim cmd As New SqlClient.SqlCommand
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcMagentoLocationAsAddNewUpdateExists"
            ' Each upsert call may run for up to 120 seconds, as in the store sync.
            cmd.CommandTimeout = 120
            Using cmd
                cmd.Parameters.Add("@AcMagentoLocationAsID", SqlDbType.NVarChar).Value = dr("AcMagentoLocationAsID").ToString
                cmd.Parameters.Add("@AcMagentoStoreID", SqlDbType.NVarChar).Value = dr("AcMagentoStoreID").ToString
                cmd.Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = dr("AcLocationID").ToString
                cmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr("AcCompanyID").ToString
                cmd.Parameters.Add("@StoreName", SqlDbType.NVarChar).Value = dr("StoreName").ToString
                cmd.Parameters.Add("@StoreCountry", SqlDbType.NVarChar).Value = dr("StoreCountry").ToString
                cmd.Parameters.Add("@StoreCity", SqlDbType.NVarChar).Value = dr("StoreCity").ToString
                cmd.Parameters.Add("@StoreState", SqlDbType.NVarChar).Value = dr("StoreState").ToString
                cmd.Parameters.Add("@StoreZip", SqlDbType.NVarChar).Value = dr("StoreZip").ToString
                cmd.Parameters.Add("@StoreAddress", SqlDbType.NVarChar).Value = dr("StoreAddress").ToString
                cmd.Parameters.Add("@StoreStatus", SqlDbType.NVarChar).Value = dr("StoreStatus").ToString
                cmd.Parameters.Add("@StoreLatitude", SqlDbType.Decimal).Value = dr("StoreLatitude")
                cmd.Parameters.Add("@StoreLongitude", SqlDbType.Decimal).Value = dr("StoreLongitude")
                cmd.Parameters.Add("@StorePosition", SqlDbType.Int).Value = dr("StorePosition")
                cmd.Parameters.Add("@StoreDescription", SqlDbType.NVarChar).Value = dr("StoreDescription").ToString
                cmd.Parameters.Add("@StorePhone", SqlDbType.NVarChar).Value = dr("StorePhone").ToString
                cmd.Parameters.Add("@StoreEmail", SqlDbType.NVarChar).Value = dr("StoreEmail").ToString
                cmd.Parameters.Add("@StoreWebsite", SqlDbType.NVarChar).Value = dr("StoreWebsite").ToString
                cmd.Parameters.Add("@IsUploaded", SqlDbType.NVarChar).Value = dr("IsUploaded").ToString
                cmd.Parameters.Add("@IsProcessError", SqlDbType.NVarChar).Value = dr("IsProcessError").ToString
                cmd.Parameters.Add("@ProcessLog", SqlDbType.NVarChar).Value = dr("ProcessLog").ToString
                cmd.Parameters.Add("@ProcessBy", SqlDbType.NVarChar).Value = dr("ProcessBy").ToString
                ' A null ProcessDate, latitude, longitude, position or Stamp is passed through as
                ' a database null, as in the store loop.
                cmd.Parameters.Add("@ProcessDate", SqlDbType.DateTime).Value = dr("ProcessDate")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr("CreateBy").ToString
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr("EditBy").ToString
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr("Stamp")
                cmd.Parameters.Add("@StoreLocationID", SqlDbType.NVarChar).Value = dr("StoreLocationID").ToString
                cmd.Parameters.Add("@POSApiUrl", SqlDbType.NVarChar).Value = dr("POSApiUrl").ToString
                cmd.Parameters.Add("@StoreURLKey", SqlDbType.NVarChar).Value = dr("StoreURLKey").ToString
                cmd.Parameters.Add("@POSApiKey", SqlDbType.NVarChar).Value = dr("POSApiKey").ToString
                cmd.Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = dr("AcTerminalID").ToString
                Dim erscDetail As New SmartAccErrMsgList
                ' Calls run one at a time in row order, and a failing row's text is merged while
                ' the loop continues.
                erscDetail = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If erscDetail.Count > 0 Then
                    erscMaster.Add(erscDetail.Text)
                End If

            End Using
        Next

        'Delete not exist in Server
        Dim sb As New StringBuilder
        ' This ID read has no location filter, but dt holds only this counter's location. Rows for
        ' any other location therefore never match and are deleted too. For example, local rows
        ' for L1 and L2 with this counter at L1 leave only the L1 rows that the source returned.
        Dim scCheckServer As New SmartSQLClientCommand("SELECT AcMagentoLocationAsID FROM AcMagentoLocationAs")
        Dim dtServer As DataTable = scCheckServer.ExecuteDataTable(erscMaster)
        ' Any error so far, including one from the store pass, skips all deletions here.
        If erscMaster.Count = 0 Then
            For Each drS As DataRow In dtServer.Rows
                Dim sc As New SmartCommand("AcMagentoLocationAsID = @AcMagentoLocationAsID#s")
                sc.SetParameter("AcMagentoLocationAsID", drS("AcMagentoLocationAsID").ToString)
                ' A missing match in the location-filtered source table marks the row for
                ' deletion.
                Dim drPOS As DataRow() = dt.Select(sc.GenerateScript(False))
                If drPOS.Length = 0 Then
                    Dim sc1 As New SmartCommand("DELETE FROM AcMagentoLocationAs WHERE AcMagentoLocationAsID = @AcMagentoLocationAsID#s")
                    sc1.SetParameter("AcMagentoLocationAsID", drS("AcMagentoLocationAsID").ToString)
                    ' Statements are collected one per line and executed together below.
                    sb.AppendLine(sc1.GenerateScript(sc1.SQL, False))
                End If
            Next
            'Eksekusi hapus data depreciate
            If sb.ToString <> String.Empty Then
                Dim erscDetail As New SmartAccErrMsgList
                ' The collected DELETE statements run in a single call, and any failure is added
                ' to the list as one entry.
                erscDetail = SmartSQLClient.Instance().ExecuteNonQueryAsync(sb.ToString).Result
                If erscDetail.Count > 0 Then
                    erscMaster.Add(erscDetail.Text)
                End If
            End If
        End If
    End Sub

End Class
