' Downloads store-level Shoppe2Go and O2O e-commerce settings and applies them locally, one phase
' after another, gated by the installed version strings. Each phase queries with the POS counter's
' download location and upload company, resets the progress bar to its row count and writes each
' row through SmartSQLClient. Errors from every phase collect in the caller's eRscMaster. Any
' error already in that list stops later phases from applying their rows, although their queries
' still run. The run is bracketed by Start and End log entries under the sync batch ID.
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartFileLogger
Imports SmartAccLibrary.SmartSQL
Imports System.Text
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient

''' <summary>
''' Inherited members used here are dtServerData, SyncProcessBatchID, IsFreshDownloadAll and the
''' thread-safe progress bar setters.
''' </summary>
Public Class SyncShoppe2GoStore : Inherits SmartSync
    ''' <summary>
    ''' Only records the flag in the inherited IsFreshDownloadAll member; SynchronizeData below
    ''' never reads it.
    ''' </summary>
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Runs up to four phases in order: store credentials, vendor setting, O2O API setting and
    ''' payment mappings. eRscMaster is ByRef and may be replaced, not only appended to, so callers
    ''' must read it after the call.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance().WriteToLog("Start", String.Format("{0} ({1})", "Shoppe2Go Download", SyncProcessBatchID), "", "")

        ' The version strings are compared as text with the < operator. An older POS skips every
        ' phase and jumps the bar to its maximum so it shows complete, with no End log entry
        ' written.
        If SmartUpdaterInfo.Instance().POSVersion < "2017.2 Build 0002" Then
            pbarMaster.Position = pbarMaster.Properties.Maximum
            Exit Sub
        End If

        ' The #s suffix on each placeholder goes with a SetParameter name given without the @ or
        ' the suffix.
        Dim Cmd As New SmartCommand("Exec pfSyncShoppe2GoStoreSelect @AcLocationID#s, @AcCompanyID#s")
        Cmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload())
        Cmd.SetParameter("AcCompanyID", SmartSQLClient.Instance().GetPOSCounterCompanyUpload())
        dtServerData = Cmd.ExecuteDataTable(eRscMaster)
        ' The rows are applied only if fetching them added no error. An empty result is not
        ' skipped; it takes the Else branch.
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            If dtServerData.Rows.Count > 0 Then
                For Each drServerData As DataRow In dtServerData.Rows
                    ' The bar advances before the row is written, so a failing row still counts as
                    ' done. DoEvents lets the UI repaint during the long loop.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                    Application.DoEvents()

                    ' Each column is passed as it comes from the row, so a DBNull reaches the
                    ' procedure as a database null rather than an empty string.
                    Using InsCmd = New SqlCommand
                        InsCmd.CommandType = CommandType.StoredProcedure
                        InsCmd.CommandText = "pfSyncShoppe2GoStoreUpdate"
                        InsCmd.Parameters.Add("@Shoppe2GoHostName", SqlDbType.NVarChar).Value = drServerData("Shoppe2GoHostName")
                        InsCmd.Parameters.Add("@Shoppe2GoLicenseID", SqlDbType.NVarChar).Value = drServerData("Shoppe2GoLicenseID")
                        InsCmd.Parameters.Add("@Shoppe2GoIdentity", SqlDbType.NVarChar).Value = drServerData("Shoppe2GoIdentity")
                        InsCmd.Parameters.Add("@Shoppe2GoUserID", SqlDbType.NVarChar).Value = drServerData("Shoppe2GoUserID")
                        InsCmd.Parameters.Add("@Shoppe2GoPassword", SqlDbType.NVarChar).Value = drServerData("Shoppe2GoPassword")
                        InsCmd.Parameters.Add("@Shoppe2GoAPIUrl", SqlDbType.NVarChar).Value = drServerData("Shoppe2GoAPIUrl")
                        InsCmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = drServerData("AcStockIDShipping")
                        InsCmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = drServerData("AcStockUOMIDShipping")
                        InsCmd.Parameters.Add("@IsEnableShoppe2GoDeliveryApp", SqlDbType.NVarChar).Value = drServerData("IsEnableShoppe2GoDeliveryApp")
                        ' .Result blocks until the asynchronous call finishes. A row's errors are
                        ' appended as one text entry, and the loop goes on to the next row.
                        Dim eRscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(InsCmd).Result
                        If eRscMasterRow.Count > 0 Then eRscMaster.Add(eRscMasterRow.Text)
                    End Using
                Next
            Else
                ' With no store rows on the server, the procedure is still called once with every
                ' parameter set to an empty string, so the local side is given blanks instead of
                ' keeping its earlier values.
                Using InsCmd = New SqlCommand
                    InsCmd.CommandType = CommandType.StoredProcedure
                    InsCmd.CommandText = "pfSyncShoppe2GoStoreUpdate"
                    InsCmd.Parameters.Add("@Shoppe2GoHostName", SqlDbType.NVarChar).Value = ""
                    InsCmd.Parameters.Add("@Shoppe2GoLicenseID", SqlDbType.NVarChar).Value = ""
                    InsCmd.Parameters.Add("@Shoppe2GoIdentity", SqlDbType.NVarChar).Value = ""
                    InsCmd.Parameters.Add("@Shoppe2GoUserID", SqlDbType.NVarChar).Value = ""
                    InsCmd.Parameters.Add("@Shoppe2GoPassword", SqlDbType.NVarChar).Value = ""
                    InsCmd.Parameters.Add("@Shoppe2GoAPIUrl", SqlDbType.NVarChar).Value = ""
                    InsCmd.Parameters.Add("@AcStockIDShipping", SqlDbType.NVarChar).Value = ""
                    InsCmd.Parameters.Add("@AcStockUOMIDShipping", SqlDbType.NVarChar).Value = ""
                    InsCmd.Parameters.Add("@IsEnableShoppe2GoDeliveryApp", SqlDbType.NVarChar).Value = ""
                    ' This branch is reached only while eRscMaster is empty, so replacing it with
                    ' the call's result loses nothing.
                    eRscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync(InsCmd).Result
                End Using
            End If
        End If

        ' Or evaluates both sides. Either version being too old ends the run after the store
        ' phase, with the bar set full.
        If SmartUpdaterInfo.Instance().POSVersion < "2021.2 Build 0000" Or SmartUpdaterInfo.Instance().DynaModVersionWithHotfix < "2021.1 Build 0000 Hotfix 0005" Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
            Exit Sub
        End If

        Dim SettingCmd As New SmartCommand("Exec pfSyncShoppe2GoSettingSelect @AcLocationID#s, @AcCompanyID#s")
        SettingCmd.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload())
        SettingCmd.SetParameter("AcCompanyID", SmartSQLClient.Instance().GetPOSCounterCompanyUpload())
        ' Reuses dtServerData, so the store rows are no longer available after this line.
        dtServerData = SettingCmd.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

            If dtServerData.Rows.Count > 0 Then
                For Each drServerData As DataRow In dtServerData.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                    Application.DoEvents()

                    Using InsCmd = New SqlCommand
                        InsCmd.CommandType = CommandType.Text
                        ' The UPDATE has no WHERE, so it sets every SysSetting row. With two
                        ' server rows carrying vendors A and B, SysSetting ends up holding B.
                        InsCmd.CommandText = "UPDATE SysSetting SET Shoppe2GoVendor = @Shoppe2GoVendor"
                        InsCmd.Parameters.Add("@Shoppe2GoVendor", SqlDbType.NVarChar).Value = drServerData("Shoppe2GoVendor").ToString
                        Dim eRscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(InsCmd).Result
                        If eRscMasterRow.Count > 0 Then eRscMaster.Add(eRscMasterRow.Text)
                    End Using
                Next
            Else
                Using InsCmd = New SqlCommand
                    InsCmd.CommandType = CommandType.Text
                    ' No setting rows clears the vendor to an empty string in all SysSetting rows.
                    InsCmd.CommandText = "UPDATE SysSetting SET Shoppe2GoVendor = @Shoppe2GoVendor"
                    InsCmd.Parameters.Add("@Shoppe2GoVendor", SqlDbType.NVarChar).Value = String.Empty
                    eRscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync(InsCmd).Result
                End Using
            End If
        End If

        ' This phase has no version gate of its own beyond the check above. It still skips
        ' applying its rows if either earlier phase left an error.
        Dim Cmd5 As New SmartCommand("Exec pfSyncAcO2OEComStoreSelect @AcLocationID#s, @AcCompanyID#s")
        Cmd5.SetParameter("AcLocationID", SmartSQLClient.Instance().GetPOSCounterDownload())
        Cmd5.SetParameter("AcCompanyID", SmartSQLClient.Instance().GetPOSCounterCompanyUpload())
        Dim dtO2OStore As DataTable = Cmd5.ExecuteDataTable(eRscMaster)
        If eRscMaster.Count = 0 Then
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtO2OStore.Rows.Count)

            If dtO2OStore.Rows.Count > 0 Then
                For Each drServerData As DataRow In dtO2OStore.Rows
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                    Application.DoEvents()

                    Using InsCmd = New SqlCommand
                        InsCmd.CommandType = CommandType.Text
                        ' As with the vendor update, the last returned row decides both columns.
                        ' ToString turns a DBNull into an empty string.
                        InsCmd.CommandText = "UPDATE SysSetting SET O2OEcomAPIURL = @O2OEcomAPIURL, O2OEcomAPIKey = @O2OEcomAPIKey"
                        InsCmd.Parameters.Add("@O2OEcomAPIURL", SqlDbType.NVarChar).Value = drServerData("O2OEcomAPIURL").ToString
                        InsCmd.Parameters.Add("@O2OEcomAPIKey", SqlDbType.NVarChar).Value = drServerData("O2OEcomAPIKey").ToString
                        Dim eRscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(InsCmd).Result
                        If eRscMasterRow.Count > 0 Then eRscMaster.Add(eRscMasterRow.Text)
                    End Using
                Next
            Else
                Using InsCmd = New SqlCommand
                    InsCmd.CommandType = CommandType.Text
                    InsCmd.CommandText = "UPDATE SysSetting SET O2OEcomAPIURL = @O2OEcomAPIURL, O2OEcomAPIKey = @O2OEcomAPIKey"
                    InsCmd.Parameters.Add("@O2OEcomAPIURL", SqlDbType.NVarChar).Value = String.Empty
                    InsCmd.Parameters.Add("@O2OEcomAPIKey", SqlDbType.NVarChar).Value = String.Empty
                    eRscMaster = SmartSQLClient.Instance().ExecuteNonQueryAsync(InsCmd).Result
                End Using
            End If
        End If

        ' The payment phase needs both versions at or above their thresholds. It has no Else
        ' branch, so an empty result leaves local payment rows untouched.
        If SmartUpdaterInfo.Instance().POSVersion >= "2021.3 Build 0003" And SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2021.3 Build 0000 Hotfix 0002" Then
            ' Unlike the other phases, this query takes no location or company parameters and
            ' reads every AcShoppe2GoPayment row.
            Dim PaymentCmd As New SmartCommand("SELECT * FROM AcShoppe2GoPayment")
            Dim dtPayment = PaymentCmd.ExecuteDataTable(eRscMaster)

            If eRscMaster.Count = 0 Then
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtPayment.Rows.Count)
                If dtPayment.Rows.Count > 0 Then
                    For Each drServerData As DataRow In dtPayment.Rows

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

                        Application.DoEvents()

                        ' The upsert is keyed on AcShoppe2GoPaymentID. A missing ID is inserted;
                        ' an existing one has all its other columns overwritten, including
                        ' CreateBy and CreateDate.
                        Dim sbUpsert As New StringBuilder
                        sbUpsert.AppendLine("IF NOT EXISTS (SELECT 1 FROM AcShoppe2GoPayment WHERE AcShoppe2GoPaymentID = @AcShoppe2GoPaymentID)")
                        sbUpsert.AppendLine("BEGIN")
                        sbUpsert.AppendLine("  INSERT INTO AcShoppe2GoPayment(AcShoppe2GoPaymentID, AcShoppe2GoPaymentDesc, Shoppe2GoPaymentCode, PaymentType, AcPaymentCode, CreateBy, CreateDate, EditBy, EditDate, Stamp)")
                        sbUpsert.AppendLine("  VALUES(@AcShoppe2GoPaymentID, @AcShoppe2GoPaymentDesc, @Shoppe2GoPaymentCode, @PaymentType, @AcPaymentCode, @CreateBy, @CreateDate, @EditBy, @EditDate, @Stamp)")
                        sbUpsert.AppendLine("END")
                        sbUpsert.AppendLine("ELSE")
                        sbUpsert.AppendLine("BEGIN")
                        sbUpsert.AppendLine("  UPDATE AcShoppe2GoPayment ")
                        sbUpsert.AppendLine("  SET AcShoppe2GoPaymentDesc = @AcShoppe2GoPaymentDesc, Shoppe2GoPaymentCode = @Shoppe2GoPaymentCode, PaymentType = @PaymentType, AcPaymentCode = @AcPaymentCode, CreateBy = @CreateBy, CreateDate = @CreateDate, EditBy = @EditBy, EditDate = @EditDate, Stamp = @Stamp ")
                        sbUpsert.AppendLine("  WHERE AcShoppe2GoPaymentID = @AcShoppe2GoPaymentID")
                        sbUpsert.AppendLine("END")

                        Dim InsCmd As New SqlCommand
                        InsCmd.CommandType = CommandType.Text
                        InsCmd.CommandText = sbUpsert.ToString
                        ' The command is created outside the Using, but the Using still disposes
                        ' it at the end of each row.
                        Using InsCmd
                            With InsCmd
                                .Parameters.Add("@AcShoppe2GoPaymentID", SqlDbType.NVarChar).Value = drServerData("AcShoppe2GoPaymentID").ToString
                                .Parameters.Add("@AcShoppe2GoPaymentDesc", SqlDbType.NVarChar).Value = drServerData("AcShoppe2GoPaymentDesc").ToString
                                .Parameters.Add("@Shoppe2GoPaymentCode", SqlDbType.NVarChar).Value = drServerData("Shoppe2GoPaymentCode").ToString
                                .Parameters.Add("@PaymentType", SqlDbType.NVarChar).Value = drServerData("PaymentType").ToString
                                .Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = drServerData("AcPaymentCode").ToString
                                .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drServerData("CreateBy").ToString
                                ' A null CreateDate, EditDate or Stamp is passed through as a
                                ' database null.
                                .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drServerData("CreateDate")
                                .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drServerData("EditBy").ToString
                                .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drServerData("EditDate")
                                .Parameters.Add("@Stamp", SqlDbType.Int).Value = drServerData("Stamp")
                                ' A failing row's error is collected and the next payment row is
                                ' still processed.
                                Dim eRscMasterRow As SmartAccErrMsgList = SmartSQLClient.Instance().ExecuteNonQueryAsync(InsCmd).Result
                                If eRscMasterRow.Count > 0 Then eRscMaster.Add(eRscMasterRow.Text)
                            End With
                        End Using

                    Next

                End If
            End If
        End If

        ' The End entry carries the accumulated error text, so one log line lists the failures
        ' from every phase.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Shoppe2Go Download", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance().WriteToLog("End", String.Format("{0} ({1})", "Shoppe2Go Download", SyncProcessBatchID), "", "")
        End If

    End Sub

End Class
