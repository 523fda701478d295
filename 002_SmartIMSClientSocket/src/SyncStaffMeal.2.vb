' Uploads staff meal receipts one receipt at a time. For each header row from the select
' procedure, it fetches that receipt's detail lines and scripts the header and detail insert calls
' into a single text batch, which runs through SmartCommand. Only when that batch adds no error
' does it call the update-sync procedure for the DocumentNo. All errors accumulate in eRscMaster,
' and the run is bracketed by Start and End log entries under the sync batch ID.
Imports SmartAccLibrary
Imports SmartAccLibrary.SmartFileLogger
Imports SmartAccLibrary.SmartSQL
Imports System.Text
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient

''' <summary>
''' Only the DownloadAll flag is stored, in the inherited IsFreshDownloadAll member; the upload
''' below never reads it.
''' </summary>
Public Class SyncStaffMeal : Inherits SmartSync
    Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

#Region "Synchronize Data Upload"
    ''' <summary>
    ''' Errors from one receipt do not stop later receipts; each receipt is sent and marked on its
    ''' own.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList)

        SmartFileLogger.Instance.WriteToLog("Start", String.Format("{0} ({1})", "Staff Meal Upload", SyncProcessBatchID), "", "")

        ' Read once before the loop, so every header gets the same location and company, and every
        ' detail line gets the same company.
        Dim counter As String = SmartSQLClient.Instance().GetPOSCounterUpload()
        Dim company As String = SmartSQLClient.Instance().GetPOSCounterCompanyUpload()

        Dim SmartSQLClientCommand As New SmartSQLClientCommand("Exec pfSyncAcCSMStaffMealSelect")
        ' Unlike the download classes, the rows are processed without first checking eRscMaster
        ' for a select error.
        dtServerData = SmartSQLClientCommand.ExecuteDataTable(eRscMaster)
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)


        For Each drServerData As DataRow In dtServerData.Rows


            ' The bar advances before the receipt is sent, so failed receipts also count as
            ' progress.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)

            Application.DoEvents()


            ' The new StringBuilder per receipt keeps each batch to a single header and its own
            ' lines.
            Dim SQL As New StringBuilder
            Dim SmartCommand As SmartCommand


            ' Each placeholder carries a type suffix; SetParameter takes the bare name.
            SmartCommand =
            New SmartCommand("Exec pfSyncAcCSMStaffMealInsert @DocumentNo#s, @AcCompanyID#s, @AcLocationID#s, @AcTerminalID#s, " &
                  "@AcCustomerID#s, @AcSalesmanID#s, @DocumentDate#d, @DocumentTime#t, @DocumentStatus#s, @AcPersonalID#s, " &
                  "@DocumentRemark#s, @TableNo#s, @PaxCount#n, @AmountCash#n, @AmountCard#n, @AmountOther#n, @AmountChange#n, " &
                  "@AmountGross#n, @AmountDiscount#n,@AmountGovernmentTax#n,@AmountServiceCharge#n,@AmountCentBalance#n,@AmountNet#n,@AcDiscountCode#s,@DiscountReason#s,@RefundReceiptNo#s, " &
                  "@UserID#s, @UserCardNo#s, @CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n")
            ' Every column is converted with ToString, so a DBNull becomes an empty string. Dates
            ' and times become text in the current culture's format.
            SmartCommand.SetParameter("DocumentNo", drServerData("DocumentNo").ToString)
            SmartCommand.SetParameter("AcCompanyID", company)
            SmartCommand.SetParameter("AcLocationID", counter)

            SmartCommand.SetParameter("AcTerminalID", drServerData("AcTerminalID").ToString)
            SmartCommand.SetParameter("AcCustomerID", drServerData("AcCustomerID").ToString)
            SmartCommand.SetParameter("AcSalesmanID", drServerData("AcSalesmanID").ToString)
            SmartCommand.SetParameter("DocumentDate", drServerData("DocumentDate").ToString)
            SmartCommand.SetParameter("DocumentTime", drServerData("DocumentTime").ToString)
            SmartCommand.SetParameter("DocumentStatus", drServerData("DocumentStatus").ToString)
            SmartCommand.SetParameter("AcPersonalID", drServerData("AcPersonalID").ToString)
            SmartCommand.SetParameter("DocumentRemark", drServerData("DocumentRemark").ToString)
            SmartCommand.SetParameter("TableNo", drServerData("TableNo").ToString)
            SmartCommand.SetParameter("PaxCount", drServerData("PaxCount").ToString)
            SmartCommand.SetParameter("AmountCash", drServerData("AmountCash").ToString)
            SmartCommand.SetParameter("AmountCard", drServerData("AmountCard").ToString)
            SmartCommand.SetParameter("AmountOther", drServerData("AmountOther").ToString)
            SmartCommand.SetParameter("AmountChange", drServerData("AmountChange").ToString)
            SmartCommand.SetParameter("AmountGross", drServerData("AmountGross").ToString)
            SmartCommand.SetParameter("AmountDiscount", drServerData("AmountDiscount").ToString)
            SmartCommand.SetParameter("AmountGovernmentTax", drServerData("AmountGovernmentTax").ToString)
            SmartCommand.SetParameter("AmountServiceCharge", drServerData("AmountServiceCharge").ToString)
            SmartCommand.SetParameter("AmountCentBalance", drServerData("AmountCentBalance").ToString)
            SmartCommand.SetParameter("AmountNet", drServerData("AmountNet").ToString)
            SmartCommand.SetParameter("AcDiscountCode", drServerData("AcDiscountCode").ToString)
            SmartCommand.SetParameter("DiscountReason", drServerData("DiscountReason").ToString)
            SmartCommand.SetParameter("RefundReceiptNo", drServerData("RefundReceiptNo").ToString)
            SmartCommand.SetParameter("UserID", drServerData("UserID").ToString)
            SmartCommand.SetParameter("UserCardNo", drServerData("UserCardNo").ToString)
            SmartCommand.SetParameter("CreateBy", drServerData("CreateBy").ToString)
            SmartCommand.SetParameter("CreateDate", drServerData("CreateDate").ToString)
            SmartCommand.SetParameter("EditBy", drServerData("EditBy").ToString)
            SmartCommand.SetParameter("EditDate", drServerData("EditDate").ToString)
            ' Stamp is always sent as 0, not taken from the row.
            SmartCommand.SetParameter("Stamp", 0)

            ' GenerateScript turns the parameterised command into script text, which becomes the
            ' first line of the batch.
            SQL.AppendLine(SmartCommand.GenerateScript(SmartCommand.SQL, False))


            'Detail
            Dim LcmdDet As New SmartSQLClientCommand("Exec pfSyncAcCSDStaffMealSelectByKey @DocumentNo#s")
            ' Detail lines are selected by the header's DocumentNo. An error here goes into
            ' eRscMaster, but before errCountBefore is taken.
            LcmdDet.SetParameter("DocumentNo", drServerData("DocumentNo").ToString)
            Dim dt As DataTable = LcmdDet.ExecuteDataTable(eRscMaster)

            ' A receipt with no detail rows sends a batch holding only the header insert.
            For Each drDetail As DataRow In dt.Rows
                Dim SmartCommand1 As SmartCommand


                SmartCommand1 =
                New SmartCommand("Exec pfSyncAcCSDStaffMealInsert @DocumentNo#s, @ItemNo#n, @RecNo#s, @AcCompanyID#s, @AcStockID#s, @AcStockUOMID#s, @StockBarcode#s, " &
                                 "@ItemNotes#s, @ItemCost#n, @ItemQuantity#n, @ItemPrice#n, @ItemAmount#n, @ItemDiscount1Amount#n, @ItemTotal#n, @ItemPromotionPrice#n, @AcSalesmanID#s, " &
                                 "@AcDiscountCode#s, @DiscountReason#s, @VoidReason#s, " &
                                 "@CreateBy#s, @CreateDate#t, @EditBy#s, @EditDate#t, @Stamp#n ")

                SmartCommand1.SetParameter("DocumentNo", drDetail("DocumentNo").ToString)
                SmartCommand1.SetParameter("ItemNo", drDetail("ItemNo").ToString)
                SmartCommand1.SetParameter("RecNo", drDetail("RecNo").ToString)
                SmartCommand1.SetParameter("AcCompanyID", company)
                SmartCommand1.SetParameter("AcStockID", drDetail("AcStockID").ToString)
                SmartCommand1.SetParameter("AcStockUOMID", drDetail("AcStockUOMID").ToString)
                SmartCommand1.SetParameter("StockBarcode", drDetail("StockBarcode").ToString)

                SmartCommand1.SetParameter("ItemNotes", drDetail("ItemNotes").ToString)
                SmartCommand1.SetParameter("ItemCost", drDetail("ItemCost").ToString)
                SmartCommand1.SetParameter("ItemQuantity", drDetail("ItemQuantity").ToString)
                SmartCommand1.SetParameter("ItemPrice", drDetail("ItemPrice").ToString)
                SmartCommand1.SetParameter("ItemAmount", drDetail("ItemAmount").ToString)
                SmartCommand1.SetParameter("ItemDiscount1Amount", drDetail("ItemDiscount1Amount").ToString)
                SmartCommand1.SetParameter("ItemTotal", drDetail("ItemTotal").ToString)
                SmartCommand1.SetParameter("ItemPromotionPrice", drDetail("ItemPromotionPrice").ToString)
                SmartCommand1.SetParameter("AcSalesmanID", drDetail("AcSalesmanID").ToString)
                SmartCommand1.SetParameter("AcDiscountCode", drDetail("AcDiscountCode").ToString)
                SmartCommand1.SetParameter("DiscountReason", drDetail("DiscountReason").ToString)

                SmartCommand1.SetParameter("VoidReason", drDetail("VoidReason").ToString)
                SmartCommand1.SetParameter("CreateBy", drDetail("CreateBy").ToString)
                SmartCommand1.SetParameter("CreateDate", drDetail("CreateDate").ToString)
                SmartCommand1.SetParameter("EditBy", drDetail("EditBy").ToString)
                SmartCommand1.SetParameter("EditDate", drDetail("EditDate").ToString)
                SmartCommand1.SetParameter("Stamp", 0)

                ' Each detail line adds one more line to the same batch, so the header and its
                ' lines run in one command.
                SQL.AppendLine(SmartCommand1.GenerateScript(SmartCommand1.SQL, False))

            Next

            ' A fresh list per receipt keeps one receipt's errors from appearing under another.
            Dim eRscDetail As New SmartAccErrMsgList

            Try
                ' The whole receipt runs as one ExecuteNonQueryCommand call.
                Dim sCmd As New SmartCommand(SQL.ToString)
                ' Compares counts rather than checking for zero, because earlier receipts may
                ' already have left errors in eRscMaster.
                Dim errCountBefore As Integer = eRscMaster.Count
                sCmd.ExecuteNonQueryCommand(eRscMaster)
                ' A receipt is marked synchronised only when its batch added no error to
                ' eRscMaster. If the batch fails, the receipt stays unmarked.
                If eRscMaster.Count = errCountBefore Then
                    Using InsCmd As New SqlCommand
                        InsCmd.CommandType = CommandType.StoredProcedure
                        InsCmd.CommandText = "pfSyncAcCSMStaffMealUpdateSync"
                        InsCmd.Parameters.Add("@DocumentNo", SqlDbType.NVarChar).Value = drServerData("DocumentNo")

                        ' The marking call's result replaces eRscDetail, and its text is forwarded
                        ' to eRscMaster only when it holds errors.
                        eRscDetail = SmartSQLClient.Instance().ExecuteNonQueryAsync(InsCmd).Result
                        If eRscDetail.Count > 0 Then
                            eRscMaster.Add(eRscDetail.Text)
                        End If
                    End Using
                End If

            Catch ex As Exception
                ' An exception from building, running or marking the batch is logged with its full
                ' ToString text, and the loop continues with the next receipt.
                eRscDetail.Add(ex.ToString)
                eRscMaster.Add(eRscDetail.Text)

                Continue For
            End Try

        Next

        ' Any receipt's failure makes the End entry include the combined error text.
        If eRscMaster.Count > 0 Then
            SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Staff Meal Upload", SyncProcessBatchID), "", "")
        Else
            SmartFileLogger.Instance.WriteToLog("End", String.Format("{0} ({1})", "Staff Meal Upload", SyncProcessBatchID), "", "")
        End If

    End Sub
#End Region

End Class
