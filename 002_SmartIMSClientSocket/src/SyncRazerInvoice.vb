''' <summary>
''' Downloads the active Razer invoice store settings for the current download location and mirrors
''' them into the table behind SmartSQLClient, removing rows the source no longer lists.
''' SynchronizeData runs in three steps: one source read via SmartCommand, then one blocking
''' stored-procedure upsert per row while the progress bar advances, then a batched delete of
''' orphaned IDs. Every step reports into the shared eRscMaster list rather than throwing out of the
''' loop. Any entry in that list suppresses the delete step. Start and end entries go to the file
''' log under the inherited SyncProcessBatchID.
''' </summary>
Public Class SyncRazerInvoice : Inherits SmartSync
  Public Sub New(DownloadAll As Boolean)
    IsFreshDownloadAll = DownloadAll
  End Sub

  Public Sub SynchronizeData(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)
    SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Razer Invoice Download", SyncProcessBatchID))
    ' The location filter and IsActive 'Y' mean inactive or other-location stores are absent from
    ' dtSource, so the delete pass below removes them from the client table.
    Dim SQLCommand As New SmartCommand("SELECT * FROM AcRazerInvoiceStore WHERE AcLocationID = @AcLocationID#s AND IsActive = 'Y'")
    SQLCommand.SetParameter("AcLocationID", SmartSQLClient.Instance.GetPOSCounterDownload)
    Dim dtSource As DataTable
    dtSource = SQLCommand.ExecuteDataTable(eRscMaster)

    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
    ' Setting the maximum to the row count keeps the per-row +1 step in range; an empty result
    ' leaves the bar at 0.
    InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSource.Rows.Count)
    For Each drSource As DataRow In dtSource.Rows
      InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
      ' Keeps the UI responsive between rows, since each procedure call is awaited synchronously
      ' through .Result.
      Application.DoEvents()
      Dim cmd As New SqlClient.SqlCommand
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "pfSyncAcRazerInvoiceStoreAddNewUpdateExists"
      cmd.CommandTimeout = 2 * 60 'If > 2 Min (Slow Network) ; which may cause Timeout Expired
      Using cmd
      With cmd
        ' Text columns use ToString, so a DBNull becomes an empty string;
        ' PaymentLinkExpiredInDays, the two dates and Stamp use Convert, which throws on DBNull
        ' and expects a number or date.
        .Parameters.Add("@AcRazerInvoiceStoreID", SqlDbType.NVarChar).Value = drSource("AcRazerInvoiceStoreID").ToString
        .Parameters.Add("@AcRazerInvoiceStoreDesc", SqlDbType.NVarChar).Value = drSource("AcRazerInvoiceStoreDesc").ToString
        .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drSource("AcCompanyID").ToString
        .Parameters.Add("@AcLocationID", SqlDbType.NVarChar).Value = drSource("AcLocationID").ToString
        .Parameters.Add("@AcTerminalID", SqlDbType.NVarChar).Value = drSource("AcTerminalID").ToString
        .Parameters.Add("@IsActive", SqlDbType.NVarChar).Value = drSource("IsActive").ToString
        .Parameters.Add("@MerchantID", SqlDbType.NVarChar).Value = drSource("MerchantID").ToString
        .Parameters.Add("@MerchantKey", SqlDbType.NVarChar).Value = drSource("MerchantKey").ToString
        .Parameters.Add("@MerchantSecretKey", SqlDbType.NVarChar).Value = drSource("MerchantSecretKey").ToString
        .Parameters.Add("@IsSandBox", SqlDbType.NVarChar).Value = drSource("IsSandBox").ToString
        .Parameters.Add("@ServiceUrlSandbox", SqlDbType.NVarChar).Value = drSource("ServiceUrlSandbox").ToString
        .Parameters.Add("@ServiceUrlProduction", SqlDbType.NVarChar).Value = drSource("ServiceUrlProduction").ToString
        .Parameters.Add("@IsPaymentLinkNeverExpired", SqlDbType.NVarChar).Value = drSource("IsPaymentLinkNeverExpired").ToString
        .Parameters.Add("@PaymentLinkExpiredInDays", SqlDbType.Int).Value = Convert.ToInt32(drSource("PaymentLinkExpiredInDays"))
        .Parameters.Add("@PaymentLinkEmailSubject", SqlDbType.NVarChar).Value = drSource("PaymentLinkEmailSubject").ToString
        .Parameters.Add("@AcPaymentCode", SqlDbType.NVarChar).Value = drSource("AcPaymentCode").ToString
        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drSource("CreateBy").ToString
        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drSource("CreateDate"))
        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drSource("EditBy").ToString
        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = Convert.ToDateTime(drSource("EditDate"))
        .Parameters.Add("@Stamp", SqlDbType.Int).Value = Convert.ToInt32(drSource("Stamp"))

        Dim ra As New SmartAccErrMsgList
        ' The call completes before the next row; its errors are appended to eRscMaster and the
        ' remaining rows are still processed.
        ra = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
        If ra.Count > 0 Then eRscMaster.Add(ra.Text)
      End With
      End Using
    Next

    'Delete if no more Master Exists
    Dim sb As New Text.StringBuilder
    Dim sc As New SmartSQLClientCommand("SELECT AcRazerInvoiceStoreID FROM AcRazerInvoiceStore")
    Dim dtClient = sc.ExecuteDataTable(eRscMaster)
    ' An error from the caller, the source read, any upsert or the client ID read leaves this
    ' false, so no deletes are built from a source table that may be incomplete.
    If eRscMaster.Count = 0 Then
      For Each drClient As DataRow In dtClient.Rows
        Dim TempCmd As New SmartCommand("AcRazerInvoiceStoreID = @AcRazerInvoiceStoreID#s")
        TempCmd.SetParameter("AcRazerInvoiceStoreID", drClient("AcRazerInvoiceStoreID").ToString)
        ' Looks up the client ID in the in-memory source rows; with source IDs X and Y and client
        ' IDs X, Y and Z, only Z has no match and gets a DELETE.
        Dim foundRows() As DataRow = dtSource.Select(TempCmd.GenerateScript(False))
        If foundRows.Length = 0 Then
          Dim TempCmd2 As New SmartCommand("DELETE FROM AcRazerInvoiceStore WHERE AcRazerInvoiceStoreID = @AcRazerInvoiceStoreID#s")
          TempCmd2.SetParameter("AcRazerInvoiceStoreID", drClient("AcRazerInvoiceStoreID").ToString)
          sb.AppendLine(TempCmd2.GenerateScript(TempCmd2.SQL, False))
        End If
      Next
      ' The DELETE statements are joined line by line and run in a single call, which is skipped
      ' when nothing was queued.
      If sb.ToString <> String.Empty Then
        Dim ra As New SmartAccErrMsgList
        ra = SmartSQLClient.Instance.ExecuteNonQueryAsync(sb.ToString).Result
        If ra.Count > 0 Then eRscMaster.Add(ra.Text)
      End If
    End If

    ' The closing log entry includes all error text collected during the run, plus any already
    ' present on entry.
    If eRscMaster.Count > 0 Then
      SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Razer Invoice Download", SyncProcessBatchID))
    Else
      SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Razer Invoice Download", SyncProcessBatchID))
    End If
  End Sub

End Class
