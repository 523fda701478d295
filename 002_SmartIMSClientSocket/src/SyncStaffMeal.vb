' Uploads staff meal receipts: one stored procedure reads the header rows, and for each header a
' second reads its detail lines by document number. Header and details are turned into one script
' of insert procedure calls, which is run as a single command. When that run adds no new error, a
' separate procedure flags the receipt by its document number. Errors from every step collect in
' the caller's eRscMaster list, which is written to the file log at the end, tagged with the sync
' name and batch ID.
Imports RemObjects.SDK
Imports SmartAccLibrary
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Store
Imports Atp.FileSystem
Imports DevExpress.XtraEditors

Public Class SyncStaffMeal
    Inherits SmartSync

    ''' <summary>
    ''' Only stores the flag in the inherited IsFreshDownloadAll field.
    ''' </summary>
    Sub New(DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' eRscMaster is shared by every step and is only ever appended to. An error in one receipt is
    ''' recorded and the loop moves on to the next receipt rather than stopping.
    ''' </summary>
    Public Sub SynchronizeData(pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        Dim sSyncName As String = "Staff Meal Upload"
        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", sSyncName, Me.SyncProcessBatchID), "", "")


        ' Site code and company ID are read once per run. They replace whatever the rows hold:
        ' AcLocationID and AcCompanyID in each header call, and AcCompanyID in each detail call.
        Dim sSiteCode As String = SmartSQLClient.Instance.GetPOSCounterUpload
        Dim sCompanyID As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload

        Dim oSQLCmd As New SmartSQLClientCommand("Exec pfSyncAcCSMStaffMealSelect")

        Me.dtServerData = oSQLCmd.ExecuteDataTable(eRscMaster)
        Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the header count, and each pass adds one, so the bar ends full. With
        ' zero rows the loop is skipped and only the Start and End log entries are written.
        Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each Row As DataRow In Me.dtServerData.Rows
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets queued window messages run between receipts, so the bar can repaint during a
            ' long upload.
            Application.DoEvents()
            Dim sbSQL As New Text.StringBuilder
            ' Every column value is passed through ToString, so a DBNull field becomes an empty
            ' string. Stamp is always sent as 0 instead of being copied from the row.
            Dim SQLIns As New SmartCommand("Exec pfSyncAcCSMStaffMealInsert @DocumentNo#s, @AcCompanyID#s, @AcLocationID#s, @AcTerminalID#s, @AcCustomerID#s, @AcSalesmanID#s, @DocumentDate#d, @DocumentTime#t, @DocumentStatus#s, @AcPersonalID#s, @DocumentRemark#s, @TableNo#s, @PaxCount#n, @AmountCash#n, @AmountCard#n, @AmountOther#n, @AmountChange#n, @AmountGross#n, @AmountDiscount#n,@AmountGovernmentTax#n,@AmountServiceCharge#n,@AmountCentBalance#n,@AmountNet#n,@AcDiscountCode#s,@DiscountReason#s,@RefundReceiptNo#s, @UserID#s, @UserCardNo#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
            With SQLIns
                .SetParameter("DocumentNo", Row("DocumentNo").ToString)
                .SetParameter("AcCompanyID", sCompanyID)
                .SetParameter("AcLocationID", sSiteCode)
                .SetParameter("AcTerminalID", Row("AcTerminalID").ToString)
                .SetParameter("AcCustomerID", Row("AcCustomerID").ToString)
                .SetParameter("AcSalesmanID", Row("AcSalesmanID").ToString)
                .SetParameter("DocumentDate", Row("DocumentDate").ToString)
                .SetParameter("DocumentTime", Row("DocumentTime").ToString)
                .SetParameter("DocumentStatus", Row("DocumentStatus").ToString)
                .SetParameter("AcPersonalID", Row("AcPersonalID").ToString)
                .SetParameter("DocumentRemark", Row("DocumentRemark").ToString)
                .SetParameter("TableNo", Row("TableNo").ToString)
                .SetParameter("PaxCount", Row("PaxCount").ToString)
                .SetParameter("AmountCash", Row("AmountCash").ToString)
                .SetParameter("AmountCard", Row("AmountCard").ToString)
                .SetParameter("AmountOther", Row("AmountOther").ToString)
                .SetParameter("AmountChange", Row("AmountChange").ToString)
                .SetParameter("AmountGross", Row("AmountGross").ToString)
                .SetParameter("AmountDiscount", Row("AmountDiscount").ToString)
                .SetParameter("AmountGovernmentTax", Row("AmountGovernmentTax").ToString)
                .SetParameter("AmountServiceCharge", Row("AmountServiceCharge").ToString)
                .SetParameter("AmountCentBalance", Row("AmountCentBalance").ToString)
                .SetParameter("AmountNet", Row("AmountNet").ToString)
                .SetParameter("AcDiscountCode", Row("AcDiscountCode").ToString)
                .SetParameter("DiscountReason", Row("DiscountReason").ToString)
                .SetParameter("RefundReceiptNo", Row("RefundReceiptNo").ToString)
                .SetParameter("UserID", Row("UserID").ToString)
                .SetParameter("UserCardNo", Row("UserCardNo").ToString)
                .SetParameter("CreateBy", Row("CreateBy").ToString)
                .SetParameter("CreateDate", Row("CreateDate").ToString)
                .SetParameter("EditBy", Row("EditBy").ToString)
                .SetParameter("EditDate", Row("EditDate").ToString)
                .SetParameter("Stamp", 0)
            End With

            ' GenerateScript is used here instead of executing the command. The resulting text is
            ' collected in sbSQL so the header and all its details go out in one batch.
            sbSQL.AppendLine(SQLIns.GenerateScript(SQLIns.SQL, False))


            ' Details are fetched per header, keyed on the same DocumentNo. If none come back, the
            ' batch holds only the header call.
            Dim poSQLCmd As New SmartSQLClientCommand("Exec pfSyncAcCSDStaffMealSelectByKey @DocumentNo#s")
            poSQLCmd.SetParameter("DocumentNo", Row("DocumentNo").ToString)
            Dim dtDtl As DataTable = poSQLCmd.ExecuteDataTable(eRscMaster)

            For Each drDtl As DataRow In dtDtl.Rows
                Dim sSQLDtl As New SmartCommand("Exec pfSyncAcCSDStaffMealInsert @DocumentNo#s, @ItemNo#n, @RecNo#s, @AcCompanyID#s, @AcStockID#s, @AcStockUOMID#s, @StockBarcode#s, @ItemNotes#s, @ItemCost#n, @ItemQuantity#n, @ItemPrice#n, @ItemAmount#n, @ItemDiscount1Amount#n, @ItemTotal#n, @ItemPromotionPrice#n, @AcSalesmanID#s, @AcDiscountCode#s, @DiscountReason#s, @VoidReason#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n ")
                With sSQLDtl
                    .SetParameter("DocumentNo", drDtl("DocumentNo").ToString)
                    .SetParameter("ItemNo", drDtl("ItemNo").ToString)
                    .SetParameter("RecNo", drDtl("RecNo").ToString)
                    .SetParameter("AcCompanyID", sCompanyID)
                    .SetParameter("AcStockID", drDtl("AcStockID").ToString)
                    .SetParameter("AcStockUOMID", drDtl("AcStockUOMID").ToString)
                    .SetParameter("StockBarcode", drDtl("StockBarcode").ToString)
                    .SetParameter("ItemNotes", drDtl("ItemNotes").ToString)
                    .SetParameter("ItemCost", drDtl("ItemCost").ToString)
                    .SetParameter("ItemQuantity", drDtl("ItemQuantity").ToString)
                    .SetParameter("ItemPrice", drDtl("ItemPrice").ToString)
                    .SetParameter("ItemAmount", drDtl("ItemAmount").ToString)
                    .SetParameter("ItemDiscount1Amount", drDtl("ItemDiscount1Amount").ToString)
                    .SetParameter("ItemTotal", drDtl("ItemTotal").ToString)
                    .SetParameter("ItemPromotionPrice", drDtl("ItemPromotionPrice").ToString)
                    .SetParameter("AcSalesmanID", drDtl("AcSalesmanID").ToString)
                    .SetParameter("AcDiscountCode", drDtl("AcDiscountCode").ToString)
                    .SetParameter("DiscountReason", drDtl("DiscountReason").ToString)
                    .SetParameter("VoidReason", drDtl("VoidReason").ToString)
                    .SetParameter("CreateBy", drDtl("CreateBy").ToString)
                    .SetParameter("CreateDate", drDtl("CreateDate").ToString)
                    .SetParameter("EditBy", drDtl("EditBy").ToString)
                    .SetParameter("EditDate", drDtl("EditDate").ToString)
                    .SetParameter("Stamp", 0)
                End With

                sbSQL.AppendLine(sSQLDtl.GenerateScript(sSQLDtl.SQL, False))
            Next

            Dim RscLocal As New SmartAccErrMsgList
            Try
                ' For a receipt with 3 detail rows, the script holds 4 procedure calls: the header
                ' followed by the 3 details.
                Dim oRawDataQry As New SmartCommand(sbSQL.ToString)
                Dim errCountBefore As Integer = eRscMaster.Count
                oRawDataQry.ExecuteNonQueryCommand(eRscMaster)

                ' The receipt is marked as synchronized only when its own insert added no error
                ' to eRscMaster. Errors from earlier receipts in this run do not block it.
                If eRscMaster.Count = errCountBefore Then
                    Dim sqlCmdUpl As New SqlClient.SqlCommand()
                    sqlCmdUpl.CommandType = CommandType.StoredProcedure
                    sqlCmdUpl.CommandText = "pfSyncAcCSMStaffMealUpdateSync"

                    Using sqlCmdUpl
                        ' The raw field value is passed here, unlike the ToString conversions used
                        ' for the insert parameters.
                        sqlCmdUpl.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = Row("DocumentNo")
                        ' Result blocks until the call finishes. If the task fails, the exception
                        ' surfaces wrapped and is handled by the Catch below.
                        RscLocal = SmartSQLClient.Instance.ExecuteNonQueryAsync(sqlCmdUpl).Result
                        ' Only the flagging step's own messages are copied into the master list.
                        If RscLocal.Count > 0 Then eRscMaster.Add(RscLocal.Text)
                    End Using
                End If

            Catch ex As Exception
                ' The exception text is appended to whatever RscLocal already holds, and that
                ' combined text becomes one master entry. The receipt is left unflagged.
                RscLocal.Add(ex.ToString)
                eRscMaster.Add(RscLocal.Text)
            End Try
        Next

        ' The list may also contain entries the caller added before this method ran. In that case
        ' the End entry is still written with the full error text even if every receipt here
        ' succeeded.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", sSyncName, Me.SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", sSyncName, Me.SyncProcessBatchID), "", "")
        End If
    End Sub

End Class
