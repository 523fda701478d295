' Uploads pending records one row at a time for three kinds of data: new members, Shoppe2Go online
' orders and payment settlements. Each sync method reads its pending rows through
' SmartSQLClientCommand. It then builds a per-row script and runs it through SmartCommand. Only
' when that run added nothing to the shared error list erscMaster does it mark the row as synced
' through SmartSQLClient. Failures and exceptions are appended to erscMaster and the loop moves
' on, so one bad row does not stop the rest. SyncNewMember and SyncAcCSMPaymentSettle both store
' their rows in the class-level dtServerData, so the later call replaces the earlier call's table.
Imports System.Data.SqlClient
Imports RemObjects.SDK
Imports RemObjects.DataAbstract
Imports SmartAccLibrary
Imports System.Text
Imports DevExpress.XtraEditors


Partial Public Class SyncCashSales
    Inherits SmartSync

#Region "Sync New Member"

    ''' <summary>
    ''' Sends every pending member row as pfSyncAcCustomerAddNewOnly or its _v02 form, preceded by
    ''' an IN card insert when the row asks for one. It then calls pfSyncAcCardUpdateSync for that
    ''' member code. erscMaster is passed ByRef and collects every failure. The same list is read
    ''' again at the end to choose between the plain and the error-bearing end log entry.
    ''' </summary>
    Private Sub SyncNewMember(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim vTotalRows As Integer = 0
        Dim vCurrentRows As Integer = 0

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Prepare new members upload..."))

        ' The rows land in the class-level dtServerData, which SyncAcCSMPaymentSettle also
        ' overwrites, so the loop below reads only this query's result.
        With New SmartSQLClientCommand("Exec pfSyncAcCardSelect")
            dtServerData = .ExecuteDataTable(erscMaster)
        End With

        ' vTotalRows is the denominator of the status text; the third of 40 rows shows as "Sync
        ' member [code]..3/40".
        vTotalRows = dtServerData.Rows.Count
        vCurrentRows = 0
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, vTotalRows)
        ' Start and end entries go to both the file log and the database log under the category
        ' "Cash Sales Upload (batch id)"; only the database entry also carries
        ' AcClientSocketSyncID.
        SmartFileLogger.Instance().WriteToLog(String.Format("Start New Member ({0}) records", vTotalRows.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance().WriteToLog(String.Format("Start New Member ({0}) records", vTotalRows.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        'Begin Loop For New Member
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each dataRB As DataRow In dtServerData.Rows
            vCurrentRows = vCurrentRows + 1
            ' Position starts at zero and grows by one per row, so after the last row it equals
            ' the maximum set above.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync member [{0}]..{1}/{2}", dataRB("Code").ToString, vCurrentRows.ToString, vTotalRows.ToString))
            ' Lets pending window messages, such as repainting the progress bar and label, run
            ' between rows of this long loop.
            Application.DoEvents()

            ' A new builder per row means each member is sent as its own command and judged by its
            ' own error count.
            Dim sbProductScript As New StringBuilder
            ' for version 2024.1 Build 0005 Hotfix 0006
            Dim vCommandText = "Exec pfSyncAcCustomerAddNewOnly @AcCustomerID#s,@AcCustomerName#s,@AcTermID#s,@AcAreaID#s,@AcCusGroupID#s,@AcCusUDGroupID#s,@BillingAddress1#s,@BillingAddress2#s,@BillingAddress3#s,@BillingAddress4#s,@BillingTel1#s,@BillingTel2#s,@BillingFax1#s,@BillingFax2#s,@BillingPostalCode#s,@BillingContact1#s,@BillingContact2#s,@BillingEmail#s,@BillingHomePage#s,@IsActive#s,@Notes#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@AcCustomerNickName#s,@DateOfBirth#t,@IsMember#s,@Gender#s,@MemberNo#s,@MobileNo#s,@IdentityNo#s,@MemberJoinDate#t,@MemberExpireDate#t,@MemberMarriageDate#t,@AcMemberEthnicID#s,@AcMemberIncomeID#s,@AcMemberOccupationID#s,@MemberPointBalance#n,@MemberPointAccumulated#n,@PriceCode#s,@AcSalesmanID#s,@IsGSTRegister#s,@GSTRegisterNumber#s,@IsAllowCreditSalesForPOS#s, @BusinessRegisterNumber#s, @MemberNotes#s, @AcINCardPackageID#s"
            ' The versions are compared as strings, character by character, so zero-padded parts
            ' sort by their first differing digit, e.g. "Build 0010" is above "Build 0005". When
            ' both tests pass, the _v02 procedure with four extra e-receipt and WhatsApp
            ' placeholders is used. The same test at the parameter block below must stay
            ' identical, so that the command text and the parameters set always match.
            If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
                vCommandText = "Exec pfSyncAcCustomerAddNewOnly_v02 @AcCustomerID#s,@AcCustomerName#s,@AcTermID#s,@AcAreaID#s,@AcCusGroupID#s,@AcCusUDGroupID#s,@BillingAddress1#s,@BillingAddress2#s,@BillingAddress3#s,@BillingAddress4#s,@BillingTel1#s,@BillingTel2#s,@BillingFax1#s,@BillingFax2#s,@BillingPostalCode#s,@BillingContact1#s,@BillingContact2#s,@BillingEmail#s,@BillingHomePage#s,@IsActive#s,@Notes#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#n,@AcCustomerNickName#s,@DateOfBirth#t,@IsMember#s,@Gender#s,@MemberNo#s,@MobileNo#s,@IdentityNo#s,@MemberJoinDate#t,@MemberExpireDate#t,@MemberMarriageDate#t,@AcMemberEthnicID#s,@AcMemberIncomeID#s,@AcMemberOccupationID#s,@MemberPointBalance#n,@MemberPointAccumulated#n,@PriceCode#s,@AcSalesmanID#s,@IsGSTRegister#s,@GSTRegisterNumber#s,@IsAllowCreditSalesForPOS#s, @BusinessRegisterNumber#s, @MemberNotes#s, @AcINCardPackageID#s, @IsOptInEReceipt#s, @IsOptInPOSEReceiptByEmail#s, @IsOptInPOSEReceiptByWhatsApp#s, @WhatsAppID#s"
            End If
            Dim cmdToServer As New SmartCommand(vCommandText)
            With cmdToServer
                .SetParameter("AcCustomerID", dataRB("Code").ToString)
                .SetParameter("AcCustomerName", dataRB("Name").ToString)
                ' DBNull.ToString gives an empty string, so a null term and a blank term both fall
                ' back to CASH; every empty check below treats null the same way.
                If dataRB("CustomerTermID").ToString = "" Then
                    .SetParameter("AcTermID", "CASH")
                Else
                    .SetParameter("AcTermID", dataRB("CustomerTermID").ToString)
                End If
                .SetParameter("AcAreaID", dataRB("Area").ToString)
                .SetParameter("AcCusGroupID", dataRB("CardGroup").ToString)
                ' From here on, several values are fixed for every member regardless of the row:
                ' user group NA, empty second fax, postal code, home page and notes, IsActive Y
                ' and Stamp 0.
                .SetParameter("AcCusUDGroupID", "NA")
                .SetParameter("BillingAddress1", dataRB("Address1").ToString)
                .SetParameter("BillingAddress2", dataRB("Address2").ToString)
                .SetParameter("BillingAddress3", dataRB("Address3").ToString)
                .SetParameter("BillingAddress4", dataRB("Address4").ToString)
                .SetParameter("BillingTel1", dataRB("Tel1").ToString)
                .SetParameter("BillingTel2", dataRB("Tel2").ToString)
                .SetParameter("BillingFax1", dataRB("Fax").ToString)
                .SetParameter("BillingFax2", String.Empty)
                .SetParameter("BillingPostalCode", String.Empty)
                .SetParameter("BillingContact1", dataRB("Contact1").ToString)
                .SetParameter("BillingContact2", dataRB("Contact2").ToString)
                .SetParameter("BillingEmail", dataRB("Email").ToString)
                .SetParameter("BillingHomePage", String.Empty)
                .SetParameter("IsActive", "Y")
                .SetParameter("Notes", String.Empty)
                .SetParameter("CreateBy", dataRB("CreateBy").ToString)
                ' Dates are passed as the text from ToString; if the column holds DateTime values,
                ' that text follows the current culture of the machine running the upload.
                .SetParameter("CreateDate", dataRB("CreateDate").ToString)
                .SetParameter("EditBy", dataRB("EditBy").ToString)
                .SetParameter("EditDate", dataRB("EditDate").ToString)
                .SetParameter("Stamp", 0)
                .SetParameter("AcCustomerNickName", dataRB("Name1").ToString)
                ' An empty birth date is sent as 1899-01-01 rather than as empty text;
                ' MarriageDate below uses the same date, while JoinDate and ExpireDate are passed
                ' as they are even when empty.
                If dataRB("DOB").ToString = String.Empty Then
                    .SetParameter("DateOfBirth", "1899-01-01")
                Else
                    .SetParameter("DateOfBirth", dataRB("DOB").ToString)
                End If

                .SetParameter("IsMember", "Y")
                .SetParameter("Gender", dataRB("Gender").ToString)
                .SetParameter("MemberNo", dataRB("MemberNo").ToString)
                .SetParameter("MobileNo", dataRB("HandPhone").ToString)
                .SetParameter("IdentityNo", dataRB("IcNo").ToString)
                .SetParameter("MemberJoinDate", dataRB("JoinDate").ToString)
                .SetParameter("MemberExpireDate", dataRB("ExpireDate").ToString)
                If dataRB("MarriageDate").ToString = String.Empty Then
                    .SetParameter("MemberMarriageDate", "1899-01-01")
                Else
                    .SetParameter("MemberMarriageDate", dataRB("MarriageDate").ToString)
                End If

                .SetParameter("AcMemberEthnicID", dataRB("Race").ToString)
                ' Empty income and occupation codes become NA, empty point balances 0 and an empty
                ' price code 1; non-empty point and price values are sent as the row's text.
                If dataRB("IncomeCode").ToString = String.Empty Then
                    .SetParameter("AcMemberIncomeID", "NA")
                Else
                    .SetParameter("AcMemberIncomeID", dataRB("IncomeCode").ToString)
                End If
                If dataRB("Occupation").ToString = String.Empty Then
                    .SetParameter("AcMemberOccupationID", "NA")
                Else
                    .SetParameter("AcMemberOccupationID", dataRB("Occupation").ToString)
                End If
                If dataRB("PointBal1").ToString = String.Empty Then
                    .SetParameter("MemberPointBalance", 0)
                Else
                    .SetParameter("MemberPointBalance", dataRB("PointBal1").ToString)
                End If
                If dataRB("PointBal2").ToString = String.Empty Then
                    .SetParameter("MemberPointAccumulated", 0)
                Else
                    .SetParameter("MemberPointAccumulated", dataRB("PointBal2").ToString)
                End If
                If dataRB("PriceCode").ToString = String.Empty Then
                    .SetParameter("PriceCode", 1)
                Else
                    .SetParameter("PriceCode", dataRB("PriceCode").ToString)
                End If

                .SetParameter("AcSalesmanID", dataRB("SalesPerson").ToString)
                ' The GST flag is derived only from whether a GST code exists: GSTCode "" gives
                ' IsGSTRegister N with an empty number, while GSTCode "A123" gives Y with number
                ' "A123".
                If dataRB("GSTCode").ToString = String.Empty Then
                    .SetParameter("IsGSTRegister", "N")
                Else
                    .SetParameter("IsGSTRegister", "Y")
                End If
                .SetParameter("GSTRegisterNumber", dataRB("GSTCode").ToString)
                .SetParameter("IsAllowCreditSalesForPOS", dataRB("IsAllowCreditSalesForPOS").ToString)
                .SetParameter("BusinessRegisterNumber", dataRB("BusinessRegisterNumber").ToString)
                .SetParameter("MemberNotes", dataRB("Notes").ToString)
                .SetParameter("AcINCardPackageID", dataRB("AcINCardPackageID").ToString)

                ' Must match the version test that chose the _v02 command text, since only that
                ' text has these four placeholders.
                If SmartUpdaterInfo.Instance.POSVersion >= "2024.1 Build 0005" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2024.1 Build 0000 Hotfix 0006" Then
                    .SetParameter("IsOptInEReceipt", dataRB("IsOptInEReceipt").ToString)
                    .SetParameter("IsOptInPOSEReceiptByEmail", dataRB("IsOptInPOSEReceiptByEmail").ToString)
                    .SetParameter("IsOptInPOSEReceiptByWhatsApp", dataRB("IsOptInPOSEReceiptByWhatsApp").ToString)
                    .SetParameter("WhatsAppID", dataRB("WhatsAppID").ToString)
                End If
            End With


            ' The IN card insert is added to the builder before the customer call, so in the
            ' combined script it runs first.
            If dataRB("IsINCard").ToString() = "Y" Then
                ' The NOT EXISTS guard makes a repeat upload of the same card number insert
                ' nothing, so a retried member does not create a duplicate card row; new cards
                ' start with IsRequestSync N and LastSyncDate 1800-01-01.
                Dim cmdINCard As New SmartCommand("INSERT INTO AcINCardCustomer (CardNumber,IsRequestSync,LastSyncDate) SELECT @CardNumber#s,'N','1800-01-01' WHERE NOT EXISTS (SELECT 1 FROM AcINCardCustomer WHERE CardNumber=@CardNumber#s)")

                cmdINCard.SetParameter("CardNumber", dataRB("Code").ToString)
                sbProductScript.AppendLine(cmdINCard.GenerateScript(cmdINCard.SQL, True))
            End If
            ' With GenerateScript the customer call joins the same script, so the card insert and
            ' the customer insert go out together in one command.
            sbProductScript.AppendLine(cmdToServer.GenerateScript(cmdToServer.SQL, True))
            Dim erscTemp As New SmartAccErrMsgList

            Try
                ' Errors from running the combined script go straight into erscMaster; the count
                ' taken just before lets the next check isolate this row's errors.
                Dim _cmdToServer As New SmartCommand(sbProductScript.ToString)
                Dim vErrCountBefore As Integer = erscMaster.Count
                _cmdToServer.ExecuteNonQueryCommand(erscMaster)

                ' A member is marked synced only when its own upload added no errors to
                ' erscMaster. Errors recorded before this method was called or on earlier rows
                ' do not stop later rows from being marked.
                If erscMaster.Count = vErrCountBefore Then
                    ' Marking goes through SmartSQLClient rather than SmartCommand, and .Result
                    ' blocks until it finishes. Any errors it returns are folded into erscMaster
                    ' as one text entry, so the end log shows them.
                    Dim lcmd As New SmartCommand("Exec pfSyncAcCardUpdateSync @Code#s")
                    With lcmd
                        .SetParameter("Code", dataRB("Code").ToString)
                        erscTemp = SmartSQLClient.Instance.ExecuteNonQueryAsync(.GenerateScript(.SQL, False)).Result
                        If erscTemp.Count > 0 Then
                            erscMaster.Add(erscTemp.Text)
                        End If
                    End With


                End If
            Catch ex As Exception
                ' Any exception from building, running or marking this row is recorded and the
                ' loop continues; if the second of three rows throws, the third is still sent.
                erscTemp.Add(ex.ToString)
                erscMaster.Add(erscTemp.Text)
            End Try
        Next

        ' The count includes errors recorded before this method was called. If an earlier step
        ' left two errors and this run adds none, the end entries still carry those two messages.
        If erscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End New Memebr {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance().WriteToLog(String.Format("End New Member {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance().WriteToLog("End New Member", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance().WriteToLog("End New Member", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub

#End Region

#Region "Sync New Shoppe2Go Online Order"
    ''' <summary>
    ''' Does nothing unless both version strings reach the 2022.1 thresholds. Otherwise it follows
    ''' the same per-row pattern as SyncNewMember, without status text or start and end logging.
    ''' Each pending order goes out through pfSyncAcShoppe2GoOnlineOrderInsert. If that added no
    ''' errors, the order's IsSync column is set to Y by a direct UPDATE.
    ''' </summary>
    Private Sub SyncShoppe2GoOnlineOrder(ByRef pbarMaster As ProgressBarControl, ByRef erscMaster As SmartAccErrMsgList)

        If SmartUpdaterInfo.Instance.POSVersion >= "2022.1 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2022.1 Build 0000 Hotfix 0000" Then

            Dim cmd As New SmartSQLClientCommand("Exec dbo.pfSyncAcShoppe2GoOnlineOrderSelect ")
            ' This select takes no error list, and its rows go into a local table, so dtServerData
            ' is left as the previous sync set it.
            Dim _dtServerData As DataTable = cmd.ExecuteDataTable
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, _dtServerData.Rows.Count)

            For Each dataRB As DataRow In _dtServerData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim strBldScript As New StringBuilder

                Dim cmdToServer As New SmartCommand("Exec dbo.pfSyncAcShoppe2GoOnlineOrderInsert @AcShoppe2GoOnlineOrderID#s, @PaymentMethod#s, @DeliveryType#s, @DriverType#s, @VerificationCode#s, @OrderStatus#s, @DeliveryOrderNo#s, @PreferredSlot#s, @NextDayDelivery#n, @MemberCardNumber#s, @ShippingAddress1#s, @ShippingAddress2#s, @City#s, @PostCode#s, @State#s, @SubTotal#n, @ShippingFee#n, @Coupon#n, @InCardPoint#n, @InCardCredit#n, @TaxAmount#n, @Total#n, @Rounding#n, @JsonRequestBody#s, @IsConvertFromExpressDelivery#s, @ShippingDiscount#n")

                cmdToServer.SetParameter("AcShoppe2GoOnlineOrderID", dataRB("AcShoppe2GoOnlineOrderID").ToString)
                cmdToServer.SetParameter("PaymentMethod", dataRB("PaymentMethod").ToString)
                cmdToServer.SetParameter("DeliveryType", dataRB("DeliveryType").ToString)
                cmdToServer.SetParameter("DriverType", dataRB("DriverType").ToString)
                cmdToServer.SetParameter("VerificationCode", dataRB("VerificationCode").ToString)
                cmdToServer.SetParameter("OrderStatus", dataRB("OrderStatus").ToString)
                cmdToServer.SetParameter("DeliveryOrderNo", dataRB("DeliveryOrderNo").ToString)
                cmdToServer.SetParameter("PreferredSlot", dataRB("PreferredSlot").ToString)
                ' Convert.ToInt32 turns a Boolean True into 1 and False into 0, and numeric text
                ' such as "1" into the number.
                cmdToServer.SetParameter("NextDayDelivery", Convert.ToInt32(dataRB("NextDayDelivery")))
                cmdToServer.SetParameter("MemberCardNumber", dataRB("MemberCardNumber").ToString)
                cmdToServer.SetParameter("ShippingAddress1", dataRB("ShippingAddress1").ToString)
                cmdToServer.SetParameter("ShippingAddress2", dataRB("ShippingAddress2").ToString)
                cmdToServer.SetParameter("City", dataRB("City").ToString)
                cmdToServer.SetParameter("PostCode", dataRB("PostCode").ToString)
                cmdToServer.SetParameter("State", dataRB("State").ToString)
                ' Each amount passes through Decimal and then Double, so numeric text such as
                ' "12.50" is sent as 12.5; the same conversion applies to every money column
                ' below.
                cmdToServer.SetParameter("SubTotal", Convert.ToDouble(Convert.ToDecimal(dataRB("SubTotal"))))
                cmdToServer.SetParameter("ShippingFee", Convert.ToDouble(Convert.ToDecimal(dataRB("ShippingFee"))))
                cmdToServer.SetParameter("Coupon", Convert.ToDouble(Convert.ToDecimal(dataRB("Coupon"))))
                cmdToServer.SetParameter("InCardPoint", Convert.ToDouble(Convert.ToDecimal(dataRB("InCardPoint"))))
                cmdToServer.SetParameter("InCardCredit", Convert.ToDouble(Convert.ToDecimal(dataRB("InCardCredit"))))
                cmdToServer.SetParameter("TaxAmount", Convert.ToDouble(Convert.ToDecimal(dataRB("TaxAmount"))))
                cmdToServer.SetParameter("Total", Convert.ToDouble(Convert.ToDecimal(dataRB("Total"))))
                cmdToServer.SetParameter("Rounding", Convert.ToDouble(Convert.ToDecimal(dataRB("Rounding"))))
                cmdToServer.SetParameter("JsonRequestBody", dataRB("JsonRequestBody").ToString)
                cmdToServer.SetParameter("IsConvertFromExpressDelivery", dataRB("IsConvertFromExpressDelivery").ToString)
                cmdToServer.SetParameter("ShippingDiscount", Convert.ToDouble(Convert.ToDecimal(dataRB("ShippingDiscount"))))

                ' The script holds only this order's insert, since nothing else is sent alongside
                ' an online order.
                strBldScript.AppendLine(cmdToServer.GenerateScript(cmdToServer.SQL, True))

                Dim erscTemp As New SmartAccErrMsgList
                Try
                    Dim _cmdToServer As New SmartCommand(strBldScript.ToString)
                    Dim vErrCountBefore As Integer = erscMaster.Count
                    _cmdToServer.ExecuteNonQueryCommand(erscMaster)


                    ' An order's IsSync is set to Y only when its own upload added no errors to
                    ' erscMaster, which follows the same rule as new members.
                    If erscMaster.Count = vErrCountBefore Then

                        ' Marking uses a plain UPDATE keyed on the order id instead of a
                        ' procedure, and runs only after the insert added no errors.
                        Dim scmd As New SmartCommand("UPDATE AcShoppe2GoOnlineOrder SET IsSync = 'Y' WHERE AcShoppe2GoOnlineOrderID = @AcShoppe2GoOnlineOrderID#s")

                        scmd.SetParameter("AcShoppe2GoOnlineOrderID", dataRB("AcShoppe2GoOnlineOrderID").ToString)
                        ' .Result waits for the update, and any errors it returns are added to
                        ' erscMaster as one entry.
                        erscTemp = SmartSQLClient.Instance.ExecuteNonQueryAsync(scmd.GenerateScript(scmd.SQL, False)).Result
                        If erscTemp.Count > 0 Then
                            erscMaster.Add(erscTemp.Text)
                        End If
                    End If

                Catch ex As Exception
                    ' An exception is recorded and the loop continues with the next order; the
                    ' progress bar has already advanced for this row.
                    erscTemp.Add(ex.ToString)
                    erscMaster.Add(erscTemp.Text)
                End Try

            Next

        End If

    End Sub
#End Region

#Region "Sync New Acc CSM Payment Settle"

    ''' <summary>
    ''' Sends every pending payment settlement through pfSyncAcCSMPaymentSettleAddNewOnly. It then
    ''' calls pfSyncAcCSMPaymentSettleUpdateSync for that DocumentNo, using the same error-count
    ''' check, progress reporting and start and end logging as SyncNewMember.
    ''' </summary>
    Private Sub SyncAcCSMPaymentSettle(ByVal pbarMaster As ProgressBarControl, ByVal lblProgressStatus As LabelControl, ByRef erscMaster As SmartAccErrMsgList)
        Dim vTotalRows As Integer = 0
        Dim vCurrentRows As Integer = 0

        InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Prepare payment settle upload..."))

        ' The rows replace whatever SyncNewMember left in dtServerData.
        With New SmartSQLClientCommand("Exec pfAcCSMPaymentSettleSelect")
            dtServerData = .ExecuteDataTable(erscMaster)
        End With

        vTotalRows = dtServerData.Rows.Count
        vCurrentRows = 0
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, vTotalRows)
        SmartFileLogger.Instance().WriteToLog(String.Format("Start synchronize payment settle ({0}) records", vTotalRows.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
        SmartDBLogger.Instance().WriteToLog(String.Format("Start synchronize payment settle ({0}) records", vTotalRows.ToString), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        'Begin Loop For Payment Settle
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        For Each dataRB As DataRow In dtServerData.Rows
            vCurrentRows = vCurrentRows + 1
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' The status line shows the document number with the position, e.g. "Sync payment
            ' settle [doc]..5/12".
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Sync payment settle [{0}]..{1}/{2}", dataRB("DocumentNo").ToString, vCurrentRows.ToString, vTotalRows.ToString))
            Application.DoEvents()

            Dim sbProductScript As New StringBuilder

            Dim cmdToServer As New SmartCommand("Exec pfSyncAcCSMPaymentSettleAddNewOnly @DocumentNo#s,@AcPaymentCode#s,@CardNo#s,@PaymentVendor#s,@PaymentVendorType#s,@Amount#n,@CardName#s,@InternalReferenceNo#s,@ApprovalCode#s,@VendorReferenceNo#s,@TransactionDate#t,@Status#s,@CreateBy#s,@MerchantID#s,@TransactionNumber#s,@CardType#s,@TID#s,@TransactionOrderNumber#s,@TransactionType#s,@ApplAID#s,@ApplName#s,@MID#s,@SignatureRequired#s,@TRACENO#s,@IsPrintCustomerCopy#s,@QRTransactionID#s,@QRHostRetrievalRefNo#s,@TC#s,@IsSync#s")
            With cmdToServer
                .SetParameter("DocumentNo", dataRB("DocumentNo").ToString)
                .SetParameter("AcPaymentCode", dataRB("AcPaymentCode").ToString)
                .SetParameter("CardNo", dataRB("CardNo").ToString)
                .SetParameter("PaymentVendor", dataRB("PaymentVendor").ToString)
                .SetParameter("PaymentVendorType", dataRB("PaymentVendorType").ToString)
                ' Amount goes through Decimal to Double, so numeric text is accepted and the value
                ' is sent as a number.
                .SetParameter("Amount", Convert.ToDouble(Convert.ToDecimal(dataRB("Amount"))))
                .SetParameter("CardName", dataRB("CardName").ToString)
                .SetParameter("InternalReferenceNo", dataRB("InternalReferenceNo").ToString)
                .SetParameter("ApprovalCode", dataRB("ApprovalCode").ToString)
                .SetParameter("VendorReferenceNo", dataRB("VendorReferenceNo").ToString)
                .SetParameter("TransactionDate", dataRB("TransactionDate").ToString)
                .SetParameter("Status", dataRB("Status").ToString)
                .SetParameter("CreateBy", dataRB("CreateBy").ToString)
                .SetParameter("MerchantID", dataRB("MerchantID").ToString)
                .SetParameter("TransactionNumber", dataRB("TransactionNumber").ToString)
                .SetParameter("CardType", dataRB("CardType").ToString)
                .SetParameter("TID", dataRB("TID").ToString)
                .SetParameter("TransactionOrderNumber", dataRB("TransactionOrderNumber").ToString)
                .SetParameter("TransactionType", dataRB("TransactionType").ToString)
                .SetParameter("ApplAID", dataRB("ApplAID").ToString)
                .SetParameter("ApplName", dataRB("ApplName").ToString)
                .SetParameter("MID", dataRB("MID").ToString)
                .SetParameter("SignatureRequired", dataRB("SignatureRequired").ToString)
                .SetParameter("TRACENO", dataRB("TRACENO").ToString)
                .SetParameter("IsPrintCustomerCopy", dataRB("IsPrintCustomerCopy").ToString)
                .SetParameter("QRTransactionID", dataRB("QRTransactionID").ToString)
                .SetParameter("QRHostRetrievalRefNo", dataRB("QRHostRetrievalRefNo").ToString)
                .SetParameter("TC", dataRB("TC").ToString)
                ' The row is sent with IsSync already set to Y, independent of the row's own flag;
                ' marking the source row is the separate step after the upload.
                .SetParameter("IsSync", "Y")
            End With

            sbProductScript.AppendLine(cmdToServer.GenerateScript(cmdToServer.SQL, True))

            Dim erscTemp As New SmartAccErrMsgList

            Try
                Dim _cmdToServer As New SmartCommand(sbProductScript.ToString)
                Dim vErrCountBefore As Integer = erscMaster.Count
                ' Errors from the upload go into erscMaster; the count taken just before isolates
                ' this document's errors.
                _cmdToServer.ExecuteNonQueryCommand(erscMaster)

                ' The local flag is set only when this document's upload added no errors to
                ' erscMaster, so earlier errors do not leave later documents unmarked.
                If erscMaster.Count = vErrCountBefore Then
                    Dim lcmd As New SmartCommand("Exec pfSyncAcCSMPaymentSettleUpdateSync @DocumentNo#s")
                    With lcmd
                        .SetParameter("DocumentNo", dataRB("DocumentNo").ToString)
                        ' .Result blocks until the mark finishes, and any returned errors go into
                        ' erscMaster so the end log reports them.
                        erscTemp = SmartSQLClient.Instance.ExecuteNonQueryAsync(.GenerateScript(.SQL, False)).Result
                        If erscTemp.Count > 0 Then
                            erscMaster.Add(erscTemp.Text)
                        End If
                    End With


                End If
            Catch ex As Exception
                ' The exception is recorded and the next document is still sent.
                erscTemp.Add(ex.ToString)
                erscMaster.Add(erscTemp.Text)
            End Try
        Next

        ' As with members, errors from before this method was called also make the end entries
        ' carry the full error text.
        If erscMaster.Count > 0 Then
            SmartFileLogger.Instance().WriteToLog(String.Format("End synchronize payment settle {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance().WriteToLog(String.Format("End synchronize payment settle {0}{1}", vbCrLf, erscMaster.Text), String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        Else
            SmartFileLogger.Instance().WriteToLog("End synchronize payment settle", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance().WriteToLog("End synchronize payment settle", String.Format("{0} ({1})", "Cash Sales Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
        End If
    End Sub
    

#End Region

    ''' <summary>
    ''' Ignores paramAcTaxID and returns String.Empty for every input.
    ''' </summary>
    Private Function DoGetAccountNoByAcTaxID(ByVal paramAcTaxID As String) As String
        Return String.Empty
    End Function






    ''' <summary>
    ''' Touches the AcClientSocketLog entry for TaskID and BatchID only when ProcessedDate is more
    ''' than fifteen minutes old. The caller's ProcessedDate is not changed, so the caller decides
    ''' when to pass a newer value.
    ''' </summary>
    Private Sub RefreshProcessedDate(ByVal ProcessedDate As Date, ByVal TaskID As String, ByVal BatchID As String)
        Dim _currentDate As Date
        _currentDate = Now
        ' A strict comparison on local time: ProcessedDate 10:00 and Now 10:16 gives 16 minutes
        ' and an update, while exactly 10:15 gives 15 and none.
        If (_currentDate - ProcessedDate).TotalMinutes > 15 Then
            Using cmd As New SqlCommand
                cmd.CommandType = CommandType.Text
                ' The new LogDateTime comes from GETDATE on the database server, while the age
                ' test above uses this machine's clock.
                cmd.CommandText = "Update AcClientSocketLog Set LogDateTime = GETDATE() WHERE LogTaskID = @LogTaskID AND LogBatchID = @LogBatchID"
                cmd.Parameters.AddWithValue("@LogTaskID", TaskID)
                cmd.Parameters.AddWithValue("@LogBatchID", BatchID)
                Dim erscTemp As New SmartAccErrMsgList

                ' .Result waits for the update to finish before Using disposes the command.
                Dim _erscMaster = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
            End Using
        End If

    End Sub
End Class
