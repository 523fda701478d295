' Copies GrabFood orders that the order source still holds as Failed into the POS database, one
' order at a time, and marks each one Success at the source only after it is confirmed in the POS.
' SmartCommand calls read and update the order source, and SmartSQLClientCommand calls run on the
' POS database. SynchronizeData checks the POS and DynaMod versions, finds the store ID for the
' upload company and counter, and may stop if that store is tied to a terminal this POS lacks. For
' each order it builds one transactional script of header, items and modifiers, runs it, reads the
' POS row back, then promotes the status under a Stamp guard. DoPromoteStrandedSubmittingOrders is
' a separate call that sets orders stuck in Submitting back to Failed.
Imports RemObjects.SDK
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Store
Imports System.Data.SqlClient
Imports RemObjects.DataAbstract.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraWizard
Imports DevExpress.XtraLayout
Imports DevExpress.XtraGrid.Views.Grid
Imports SmartAccLibrary.SmartUtil
Imports System.Text
Imports DevExpress.XtraEditors.Repository

''' <summary>
''' Works through the inherited SmartSync state: SyncProcessBatchID tags every log line,
''' AcClientSocketSyncID goes to the database log, and dtServerData holds the selected orders.
''' </summary>
Public Class SyncGrabFoodOrder
    Inherits SmartSync

    Sub New(DownloadAll As Boolean)
        Me.IsFreshDownloadAll = DownloadAll
    End Sub

    ''' <summary>
    ''' Each problem is added to eRscMaster, and the list also acts as a per-order failure detector:
    ''' the loop compares eRscMaster.Count before and after the push, so an error added anywhere in
    ''' that window counts against the current order.
    ''' </summary>
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)

        ' Read only by the END and END WITH EXCEPTION log lines, to report elapsed milliseconds
        ' for the whole run.
        Dim SwOverall = System.Diagnostics.Stopwatch.StartNew()
        ' Each selected order raises exactly one of these three counters, so on a normal finish
        ' found equals ok plus failed plus skipped.
        Dim iOrderOk As Integer = 0
        Dim iOrderFailed As Integer = 0
        Dim iOrderSkipped As Integer = 0
        Dim sGrabFoodStoreID As String    ' GrabFood store ID mapped to the POS company and location
        Dim sAcTerminalID As String       ' terminal restriction from pfGetGrabFoodStoreID
        Dim bTerminalOnPOS As Boolean    ' this POS has the terminal the store is assigned to
        Try
            ''Use DynaMod 2026.2 Build 0000
            If SmartUpdaterInfo.Instance.POSVersion >= "2026.2 Build 0000" And SmartUpdaterInfo.Instance.DynaModVersion >= "2026.2 Build 0000" Then

            Else
                ' Either version below the minimum ends the run here, before any store lookup or
                ' order read; the Finally block still resets the status label.
                eRscMaster.AddFmt("Required version DynaMod (2026.2 Build 0000) and POS (2026.2 Build 0000) or above.{0}Current version:{0}DynaMod: {1}{0}POS: {2}",
                                      vbNewLine,
                                      SmartUpdaterInfo.Instance.DynaModVersion,
                                      SmartUpdaterInfo.Instance.POSVersion)
                ' Lets the UI handle pending messages before the early return.
                Application.DoEvents()
                Exit Sub
            End If

            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            Application.DoEvents()

            ' The counter ID is passed as the location and the counter company ID as the company
            ' to the store lookup.
            Dim sUpCounter As String = SmartSQLClient.Instance.GetPOSCounterUpload()
            Dim sUpCounterCompany As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload()
            ' Decides whether the store lookup can also return a terminal restriction. The check
            ' compares version text, for example "2026.2 Build 0000 Hotfix 0010" passes because
            ' its hotfix digits sort after 0006.
            Dim bCanGetTerminalRestriction As Boolean = SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2026.2 Build 0000 Hotfix 0006"
            Dim scmdGrabFoodStoreID As SmartCommand
            If bCanGetTerminalRestriction Then
                ' Hotfix 6 added @IsCheckTerminal to pfGetGrabFoodStoreID, so it is activated
                scmdGrabFoodStoreID = New SmartCommand("Exec dbo.pfGetGrabFoodStoreID @AcCompanyID#s, @AcLocationID#s, @IsCheckTerminal#s")
                ' Only this branch declares the IsCheckTerminal parameter in the SQL, so the value
                ' is set only here.
                scmdGrabFoodStoreID.SetParameter("IsCheckTerminal", "Y")
            Else
                scmdGrabFoodStoreID = New SmartCommand("Exec dbo.pfGetGrabFoodStoreID @AcCompanyID#s, @AcLocationID#s")
            End If
            scmdGrabFoodStoreID.SetParameter("AcCompanyID", sUpCounterCompany)
            scmdGrabFoodStoreID.SetParameter("AcLocationID", sUpCounter)
            ' A Nothing result is handled like an empty result: both store ID and terminal stay
            ' empty and the run goes on.
            Dim dtGrabFoodStoreID As System.Data.DataTable = scmdGrabFoodStoreID.ExecuteDataTable(eRscMaster)

            ' Empty defaults mean "no store" and "no terminal restriction"; later steps test for
            ' these empty values.
            sGrabFoodStoreID = ""
            sAcTerminalID = ""
            If dtGrabFoodStoreID IsNot Nothing AndAlso dtGrabFoodStoreID.Rows.Count > 0 Then
                If Not IsDBNull(dtGrabFoodStoreID.Rows(0)("GrabFoodStoreID")) Then
                    sGrabFoodStoreID = dtGrabFoodStoreID.Rows(0)("GrabFoodStoreID").ToString()
                    ' The column check lets a result without AcTerminalID through with no
                    ' restriction, as the older procedure call without IsCheckTerminal produces.
                    If dtGrabFoodStoreID.Columns.Contains("AcTerminalID") AndAlso
                       Not IsDBNull(dtGrabFoodStoreID.Rows(0)("AcTerminalID")) Then
                        ' Trimmed so trailing spaces from the database do not break the terminal
                        ' match below.
                        sAcTerminalID = dtGrabFoodStoreID.Rows(0)("AcTerminalID").ToString().Trim()
                    End If
                End If
            End If

            ' The terminal check runs only when the store names a terminal; an empty sAcTerminalID
            ' skips straight to the sync.
            If sAcTerminalID <> "" Then
                bTerminalOnPOS = False
                Dim sPOSTerminals As String = ""
                ' A separate error list keeps a failed terminal read out of eRscMaster, so it
                ' neither shows as a run error nor affects the per-order error counts.
                Dim erPOSTerminal As New SmartAccErrMsgList
                Dim dtPOSTerminal As System.Data.DataTable = Nothing
                Try
                    ' Lists every terminal configured on this POS.
                    Dim scmdPOSTerminal As New SmartSQLClientCommand("Select Terminal From SysTerminalSetting")
                    dtPOSTerminal = scmdPOSTerminal.ExecuteDataTable(erPOSTerminal)
                Catch ex As System.Exception
                    erPOSTerminal.Add(ex.Message)
                End Try
                ' If SysTerminalSetting cannot be read, bTerminalOnPOS stays False
                ' and the sync is skipped. A failed read is treated the same as no matching
                ' terminal.
                If dtPOSTerminal IsNot Nothing AndAlso erPOSTerminal.Count = 0 Then
                    ' The match is trimmed and case-insensitive, so a POS value "t01 " matches an
                    ' assigned terminal "T01"; the first match ends the search.
                    For Each drTerminal As System.Data.DataRow In dtPOSTerminal.Rows
                        If Not IsDBNull(drTerminal("Terminal")) AndAlso
                           String.Equals(drTerminal("Terminal").ToString().Trim(), sAcTerminalID, StringComparison.OrdinalIgnoreCase) Then
                            bTerminalOnPOS = True
                            Exit For
                        End If
                    Next
                    ' Builds the terminal list only for the SKIP log line.
                    sPOSTerminals = GrabSyncLogger.JoinColumn(dtPOSTerminal, "Terminal")
                Else
                    sPOSTerminals = "SysTerminalSetting read failed: " & GrabSyncLogger.OneLine(erPOSTerminal.Text)
                End If

                ' Returning here skips the START log and the order select, so no order is touched
                ' and all counters stay zero; Finally still resets the label.
                If bTerminalOnPOS = False Then
                    ' if the IsCheckTerminal filter is active and this terminal is not allowed to execute this GrabFoodStoreID, location will not be synced
                    GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                                       $"SKIP | ClientSocket={SmartClientEmbeddedDB.Instance().AcClientSocketID} | " &
                                       $"GrabFoodStoreID={sGrabFoodStoreID} is assigned to terminal {sAcTerminalID}; this POS has {If(sPOSTerminals = "", "(no terminal)", sPOSTerminals)} - not synced here")
                    Exit Sub
                End If
            End If

            ' Logged even when the store ID is empty; the run then continues and asks for orders
            ' with an empty store ID.
            GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                               $"START | ClientSocket={SmartClientEmbeddedDB.Instance().AcClientSocketID} UpCounter={sUpCounter} Company={sUpCounterCompany}" &
                               $" -> GrabFoodStoreID={If(String.IsNullOrEmpty(sGrabFoodStoreID), "(none)", sGrabFoodStoreID)} | POS DB={GrabSyncLogger.DescribePOSDatabase()}")
            ' Without the hotfix there is no terminal data, so the terminal check above never runs
            ' and any POS with this counter syncs the store.
            If bCanGetTerminalRestriction = False Then
                GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                                   $"WARNING | DynaMod {SmartUpdaterInfo.Instance().DynaModVersionWithHotfix} is older than 2026.2 Build 0000 Hotfix 0006 " &
                                   "(no @IsCheckTerminal on pfGetGrabFoodStoreID) - store terminal assignment ignored, any terminal syncs")
            End If
            ''The sProcSuffix here for the version behind 2026.2 are wrong.sProcSuffix name is AddNewUpdateExists at dynamod
            Dim sProcSuffix = If(SmartUpdaterInfo.Instance.POSVersion >= "2026.2 Build 0003", "AddNewUpdateExists", "AddNewUpdateExits")

            ' Only row 0 is used for the store ID and terminal, so extra mappings are reported
            ' here and otherwise ignored.
            If dtGrabFoodStoreID IsNot Nothing AndAlso dtGrabFoodStoreID.Rows.Count > 1 Then
                GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                                   $"WARNING | {dtGrabFoodStoreID.Rows.Count} GrabFoodStoreIDs mapped to this location " &
                                   $"({GrabSyncLogger.JoinColumn(dtGrabFoodStoreID, "GrabFoodStoreID")}) - only the first is synced")
            End If

            ' Selects the orders to push for this one store; the log below calls them Failed
            ' orders.
            Dim scmdData As New SmartCommand("Exec dbo.pfSyncAcGrabFoodOrderMSelect @GrabFoodStoreID#s ")
            scmdData.SetParameter("GrabFoodStoreID", sGrabFoodStoreID)
            ' Stored in the inherited dtServerData field rather than a local.
            dtServerData = scmdData.ExecuteDataTable(eRscMaster)
            ' Replacing a failed select with an empty table lets the loop run zero times and the
            ' END log and run logs still be written.
            If dtServerData Is Nothing Then
                GrabSyncLogger.Log("GrabFood", SyncProcessBatchID, "ORDER SELECT FAILED | " & GrabSyncLogger.OneLine(eRscMaster.Text))
                dtServerData = New System.Data.DataTable
            End If
            GrabSyncLogger.Log("GrabFood", SyncProcessBatchID, $"FOUND {dtServerData.Rows.Count} Failed order(s){If(dtServerData.Rows.Count > 0, ": " & GrabSyncLogger.JoinColumn(dtServerData, "OrderId"), "")}")
            Dim iTotalRecord As Integer = dtServerData.Rows.Count

            ' The bar goes from 0 to the order count and each loop pass advances it by one,
            ' skipped orders included.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, iTotalRecord)

            ' The same start message goes to the file log and to the database log, which also
            ' records the sync IDs.
            SmartFileLogger.Instance().WriteToLog(String.Format("Start GrabFood Order ({0}) records", dtServerData.Rows.Count.ToString()),
                                                    String.Format("{0} ({1})", "Grab Food Order Upload", SyncProcessBatchID), "", "")
            SmartDBLogger.Instance().WriteToLog(String.Format("Start GrabFood Order ({0}) records", dtServerData.Rows.Count.ToString()),
                                                  String.Format("{0} ({1})", "Grab Food Order Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            ' Each order is handled on its own, so one order's failure does not stop the rest;
            ' only an exception outside the inner Try ends the loop.
            For Each drData As System.Data.DataRow In dtServerData.Rows
                Dim iItemCount As Integer = 0
                Dim iModifierCount As Integer = 0
                ' Advanced at the top of the pass, before any skip, so the bar reaches its maximum
                ' even when orders are skipped.
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' One script per order; nothing in it runs until the whole script is executed
                ' after COMMIT is appended, so a skipped order leaves the POS untouched.
                Dim _sbScript = New StringBuilder
                _sbScript.AppendLine("SET NOCOUNT ON")                ''Must be added at first line
                _sbScript.AppendLine("SET XACT_ABORT ON")             ''Must be added at first line
                ' With XACT_ABORT ON, a run-time error in any statement rolls back the whole named
                ' transaction, so the header, items and modifiers of an order land together or not
                ' at all.
                _sbScript.AppendLine("BEGIN TRAN POS_GRAB_FOOD_ORDER")

                Dim _sbCmdOrder As New StringBuilder
                ' The procedure name is the table prefix plus sProcSuffix. Items and modifiers use
                ' the same suffix, so all three follow the POS version chosen for the header.
                _sbCmdOrder.Append("Exec dbo.pfSyncAcGrabFoodOrderM" & sProcSuffix & " @AcGrabFoodOrderMId#s, @OrderId#s, @ShortOrderNumber#s, @MerchantID#s, @PartnerMerchantID#s, @PaymentType#s, @OrderStatus#s, @GrabOrderState#s, @Cutlery#s, @OrderTime#t ")
                ' The parameter list must match the procedure's parameter order; the three item
                ' and modifier calls below follow the same pattern.
                _sbCmdOrder.Append(" ,@SubmitTime#t, @CompleteTime#t, @ScheduledTime#t, @CurrencyCode#s, @CurrencySymbol#s, @CurrencyExponent#n, @FeatureFlagOrderAcceptType#s, @FeatureFlagOrderType#s, @FeatureFlagIsMexEditOrder#s, @Subtotal#n ")
                _sbCmdOrder.Append(" ,@Tax#n, @MerchantChargeFee#n, @GrabFundPromo#n, @MerchantFundPromo#n, @BasketPromo#n, @DeliveryFee#n, @EaterPayment#n, @DineInTableId#s, @DineInEaterCount#n, @ReceiverName#s ")
                _sbCmdOrder.Append(" ,@ReceiverPhones#s, @ReceiverAddress#s, @ReceiverPostcode#s, @ReceiverLatitude#s, @ReceiverLongitude#s, @ReceiverUnitNumber#s, @ReceiverDeliveryInstruction#s, @ReceiverPoiSource#s, @ReceiverPoiID#s, @AllowChange#s ")
                _sbCmdOrder.Append(" ,@EstimatedOrderReadyTime#t, @MaxOrderReadyTime#t, @NewOrderReadyTime#t, @MembershipID#s, @Message#s, @JsonRequest#s, @PrintCount#n, @CreateDate#t, @CreateBy#s, @EditDate#t, @EditBy#s ")
                _sbCmdOrder.Append(" ,@Stamp#n ")
                ' This command is never executed directly; GenerateScript turns it, with its
                ' parameter values, into text for the order script.
                Dim cmdOrder As New SmartSQLClientCommand(_sbCmdOrder.ToString())
                ' One timestamp is shared by CreateDate, EditDate and the later SyncNow update, so
                ' all three hold the same moment.
                Dim dtNow As DateTime
                With cmdOrder
                    .SetParameter("AcGrabFoodOrderMId", drData("AcGrabFoodOrderMId").ToString())
                    .SetParameter("OrderId", drData("OrderId").ToString())
                    .SetParameter("ShortOrderNumber", drData("ShortOrderNumber").ToString())
                    .SetParameter("MerchantID", drData("MerchantID").ToString())
                    .SetParameter("PartnerMerchantID", drData("PartnerMerchantID").ToString())
                    .SetParameter("PaymentType", drData("PaymentType").ToString())
                    .SetParameter("OrderStatus", drData("OrderStatus").ToString())
                    .SetParameter("GrabOrderState", drData("GrabOrderState").ToString())
                    .SetParameter("Cutlery", drData("Cutlery").ToString())
                    ' A null date is sent as 1 January 1899 instead of null; the other date
                    ' columns below use the same fallback.
                    If Not IsDBNull(drData("OrderTime")) Then
                        .SetParameter("OrderTime", Convert.ToDateTime(drData("OrderTime")))
                    Else
                        .SetParameter("OrderTime", New DateTime(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("SubmitTime")) Then
                        .SetParameter("SubmitTime", Convert.ToDateTime(drData("SubmitTime")))
                    Else
                        .SetParameter("SubmitTime", New DateTime(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("CompleteTime")) Then
                        .SetParameter("CompleteTime", Convert.ToDateTime(drData("CompleteTime")))
                    Else
                        .SetParameter("CompleteTime", New DateTime(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("ScheduledTime")) Then
                        .SetParameter("ScheduledTime", Convert.ToDateTime(drData("ScheduledTime")))
                    Else
                        .SetParameter("ScheduledTime", New DateTime(1899, 1, 1))
                    End If
                    .SetParameter("CurrencyCode", drData("CurrencyCode").ToString())
                    .SetParameter("CurrencySymbol", drData("CurrencySymbol").ToString())
                    .SetParameter("CurrencyExponent", drData("CurrencyExponent").ToString())
                    .SetParameter("FeatureFlagOrderAcceptType", drData("FeatureFlagOrderAcceptType").ToString())
                    .SetParameter("FeatureFlagOrderType", drData("FeatureFlagOrderType").ToString())
                    .SetParameter("FeatureFlagIsMexEditOrder", drData("FeatureFlagIsMexEditOrder").ToString())
                    ' ------- decimal --------
                    If Not IsDBNull(drData("Subtotal")) Then
                        ' Money values go through Decimal to Double; a null is sent as 0. The
                        ' other amount columns follow the same rule.
                        .SetParameter("Subtotal", Convert.ToDouble(Convert.ToDecimal(drData("Subtotal"))))
                    Else
                        .SetParameter("Subtotal", 0)
                    End If
                    If Not IsDBNull(drData("Tax")) Then
                        .SetParameter("Tax", Convert.ToDouble(Convert.ToDecimal(drData("Tax"))))
                    Else
                        .SetParameter("Tax", 0)
                    End If
                    If Not IsDBNull(drData("MerchantChargeFee")) Then
                        .SetParameter("MerchantChargeFee", Convert.ToDouble(Convert.ToDecimal(drData("MerchantChargeFee"))))
                    Else
                        .SetParameter("MerchantChargeFee", 0)
                    End If
                    If Not IsDBNull(drData("GrabFundPromo")) Then
                        .SetParameter("GrabFundPromo", Convert.ToDouble(Convert.ToDecimal(drData("GrabFundPromo"))))
                    Else
                        .SetParameter("GrabFundPromo", 0)
                    End If
                    If Not IsDBNull(drData("MerchantFundPromo")) Then
                        .SetParameter("MerchantFundPromo", Convert.ToDouble(Convert.ToDecimal(drData("MerchantFundPromo"))))
                    Else
                        .SetParameter("MerchantFundPromo", 0)
                    End If
                    If Not IsDBNull(drData("BasketPromo")) Then
                        .SetParameter("BasketPromo", Convert.ToDouble(Convert.ToDecimal(drData("BasketPromo"))))
                    Else
                        .SetParameter("BasketPromo", 0)
                    End If
                    If Not IsDBNull(drData("DeliveryFee")) Then
                        .SetParameter("DeliveryFee", Convert.ToDouble(Convert.ToDecimal(drData("DeliveryFee"))))
                    Else
                        .SetParameter("DeliveryFee", 0)
                    End If
                    If Not IsDBNull(drData("EaterPayment")) Then
                        .SetParameter("EaterPayment", Convert.ToDouble(Convert.ToDecimal(drData("EaterPayment"))))
                    Else
                        .SetParameter("EaterPayment", 0)
                    End If
                    ' ------- decimal ---------
                    .SetParameter("DineInTableId", drData("DineInTableId").ToString())
                    ' For text parameters a DBNull column becomes an empty string through
                    ' ToString.
                    .SetParameter("DineInEaterCount", drData("DineInEaterCount").ToString())
                    .SetParameter("ReceiverName", drData("ReceiverName").ToString())
                    .SetParameter("ReceiverPhones", drData("ReceiverPhones").ToString())
                    .SetParameter("ReceiverAddress", drData("ReceiverAddress").ToString())
                    .SetParameter("ReceiverPostcode", drData("ReceiverPostcode").ToString())
                    .SetParameter("ReceiverLatitude", drData("ReceiverLatitude").ToString())
                    .SetParameter("ReceiverLongitude", drData("ReceiverLongitude").ToString())
                    .SetParameter("ReceiverUnitNumber", drData("ReceiverUnitNumber").ToString())
                    .SetParameter("ReceiverDeliveryInstruction", drData("ReceiverDeliveryInstruction").ToString())
                    .SetParameter("ReceiverPoiSource", drData("ReceiverPoiSource").ToString())
                    .SetParameter("ReceiverPoiID", drData("ReceiverPoiID").ToString())
                    .SetParameter("AllowChange", drData("AllowChange").ToString())
                    If Not IsDBNull(drData("EstimatedOrderReadyTime")) Then
                        .SetParameter("EstimatedOrderReadyTime", Convert.ToDateTime(drData("EstimatedOrderReadyTime")))
                    Else
                        .SetParameter("EstimatedOrderReadyTime", New DateTime(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("MaxOrderReadyTime")) Then
                        .SetParameter("MaxOrderReadyTime", Convert.ToDateTime(drData("MaxOrderReadyTime")))
                    Else
                        .SetParameter("MaxOrderReadyTime", New DateTime(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("NewOrderReadyTime")) Then
                        .SetParameter("NewOrderReadyTime", Convert.ToDateTime(drData("NewOrderReadyTime")))
                    Else
                        .SetParameter("NewOrderReadyTime", New DateTime(1899, 1, 1))
                    End If
                    .SetParameter("MembershipID", drData("MembershipID").ToString())
                    .SetParameter("Message", drData("Message").ToString())
                    .SetParameter("JsonRequest", drData("JsonRequest").ToString())
                    .SetParameter("PrintCount", drData("PrintCount").ToString())
                    ''since in EmbeddedDB pfSyncAcGrabFoodOrderMUpdate via sync upload have no pfAConfig, we manually stamp CreateDate and EditDate here so we can sort the order properly
                    ''Reset CreateDate to the current time so the record is treated as newly created
                    dtNow = DateTime.Now
                    ' CreateDate is set to now for the procedure call, but the follow-up update
                    ' restores the CreateDate already held on the POS when the order existed
                    ' before.
                    .SetParameter("CreateDate", dtNow)
                    .SetParameter("CreateBy", drData("CreateBy").ToString())
                    ''Set EditDate to the current time
                    .SetParameter("EditDate", dtNow)

                    .SetParameter("EditBy", drData("EditBy").ToString())
                    ' Stamp goes to the POS as read; the Success update later uses the same value
                    ' as its concurrency guard.
                    .SetParameter("Stamp", drData("Stamp").ToString())
                End With
                ''Check after sync in current iteration,is there any older order that we sync and the CreateDate changed?
                Dim cmdGrabPOSDates As New SmartSQLClientCommand("IF OBJECT_ID('tempdb..#GrabPOSDates') IS NOT NULL DROP TABLE #GrabPOSDates; " &
                                                                 "SELECT CreateDate INTO #GrabPOSDates FROM AcGrabFoodOrderM WHERE AcGrabFoodOrderMId = @AcGrabFoodOrderMId#s;")
                cmdGrabPOSDates.SetParameter("AcGrabFoodOrderMId", drData("AcGrabFoodOrderMId").ToString())
                ' Added before the order procedure so the temp table holds the POS CreateDate from
                ' before the procedure overwrites it. For an existing row with CreateDate 09:00
                ' the table keeps 09:00; for a new order it stays empty.
                _sbScript.AppendLine(cmdGrabPOSDates.GenerateScript(cmdGrabPOSDates.SQL))


                ' The header procedure comes after the CreateDate snapshot and before the update
                ' that reads it.
                _sbScript.AppendLine(cmdOrder.GenerateScript(cmdOrder.SQL))

                ''force EditDate on client acGrabFoodOrderM so internally the client can set a newer time
                Dim cmdUpdateEditDate As New SmartSQLClientCommand("UPDATE AcGrabFoodOrderM " &
                                                                   "SET EditDate = @SyncNow#t, " &
                                                                   "CreateDate = IsNull((SELECT TOP 1 CreateDate FROM #GrabPOSDates), CreateDate) " &
                                                                   "WHERE AcGrabFoodOrderMId = @AcGrabFoodOrderMId#s; " &
                                                                   "DROP TABLE #GrabPOSDates;")
                ' SyncNow reuses dtNow, so EditDate matches the CreateDate sent for a new order.
                cmdUpdateEditDate.SetParameter("SyncNow", dtNow)
                cmdUpdateEditDate.SetParameter("AcGrabFoodOrderMId", drData("AcGrabFoodOrderMId").ToString())
                ' Must follow the header procedure. With a snapshot of 09:00 the update puts
                ' CreateDate back to 09:00; with an empty snapshot IsNull keeps the new time. It
                ' also drops the temp table created at the start of the script.
                _sbScript.AppendLine(cmdUpdateEditDate.GenerateScript(cmdUpdateEditDate.SQL))

                ' Items are fetched per order after the header is already in the script.
                Dim scmdDataItem As New SmartCommand("Exec dbo.pfSyncAcGrabFoodOrderItemSelectByKey @AcGrabFoodOrderMId#s, @OrderId#s")
                scmdDataItem.SetParameter("AcGrabFoodOrderMId", drData("AcGrabFoodOrderMId").ToString())
                scmdDataItem.SetParameter("OrderId", drData("OrderId").ToString())
                ' A failed fetch returns Nothing and drops the whole order for this run, including
                ' the header text already built.
                Dim dtDataItem As System.Data.DataTable = scmdDataItem.ExecuteDataTable(eRscMaster)
                ''Per parent order, in case the fetch of the item data failed, we ignore this order if dtDataItem is Nothing (Not able to retrieve the item data)
                ''to let it pass through in the next iteration 
                If dtDataItem Is Nothing Then
                    ' The progress bar was already advanced for this order, so skipped orders
                    ' still count toward its maximum.
                    iOrderSkipped += 1
                    GrabSyncLogger.Log("GrabFood", SyncProcessBatchID, $"SKIP | {GrabSyncLogger.DescribeOrder(drData, "AcGrabFoodOrderMId")} | item fetch failed, stays 'Failed' for the next run")
                    Continue For
                End If
                ' Each item row adds one procedure call; an order with no items adds none and
                ' still gets a header.
                For Each drDataItem As System.Data.DataRow In dtDataItem.Rows
                    Dim _sbCmdOrderItem = New StringBuilder
                    _sbCmdOrderItem.Append("Exec dbo.pfSyncAcGrabFoodOrderItem" & sProcSuffix & " @AcGrabFoodOrderItemId#s,@AcGrabFoodOrderMId#s,@OrderId#s,@AcGrabFoodItemID#s,@GrabFoodItemID#s,@AcStockID#s,@AcStockUOMID#s,@ItemNo#n,@ItemStatus#s,@OriQuantity#n,@Quantity#n, ")
                    _sbCmdOrderItem.Append("@Price#n,@Tax#n,@Specifications#s ")
                    ' Built and scripted the same way as the header command: GenerateScript output
                    ' is appended, not executed here.
                    Dim cmdOrderItem As New SmartSQLClientCommand(_sbCmdOrderItem.ToString())
                    With cmdOrderItem
                        .SetParameter("AcGrabFoodOrderItemId", drDataItem("AcGrabFoodOrderItemId").ToString())
                        .SetParameter("AcGrabFoodOrderMId", drDataItem("AcGrabFoodOrderMId").ToString())
                        .SetParameter("OrderId", drDataItem("OrderId").ToString())
                        .SetParameter("AcGrabFoodItemID", drDataItem("AcGrabFoodItemID").ToString())
                        .SetParameter("GrabFoodItemID", drDataItem("GrabFoodItemID").ToString())
                        ' ------ nvarchar -------
                        .SetParameter("AcStockID", drDataItem("AcStockID").ToString())
                        .SetParameter("AcStockUOMID", drDataItem("AcStockUOMID").ToString())
                        .SetParameter("ItemNo", drDataItem("ItemNo").ToString())
                        .SetParameter("ItemStatus", drDataItem("ItemStatus").ToString())
                        ' ------ nvarchar -------
                        '' ----- int ------
                        .SetParameter("OriQuantity", drDataItem("OriQuantity").ToString())
                        .SetParameter("Quantity", drDataItem("Quantity").ToString())
                        '' ----- int ------
                        '' ----- decimal ------
                        If Not IsDBNull(drDataItem("Price")) Then
                            .SetParameter("Price", Convert.ToDouble(Convert.ToDecimal(drDataItem("Price"))))
                        Else
                            .SetParameter("Price", 0)
                        End If
                        If Not IsDBNull(drDataItem("Tax")) Then
                            .SetParameter("Tax", Convert.ToDouble(Convert.ToDecimal(drDataItem("Tax"))))
                        Else
                            .SetParameter("Tax", 0)
                        End If
                        '' ----- decimal ------
                        .SetParameter("Specifications", drDataItem("Specifications").ToString())
                    End With
                    _sbScript.AppendLine(cmdOrderItem.GenerateScript(cmdOrderItem.SQL))
                Next

                ' Modifiers are fetched for the whole order by the same keys as the items, not per
                ' item.
                Dim scmdDataItemModifier As New SmartCommand("Exec dbo.pfSyncAcGrabFoodOrderItemModifierSelectByKey @AcGrabFoodOrderMId#s, @OrderId#s")
                scmdDataItemModifier.SetParameter("AcGrabFoodOrderMId", drData("AcGrabFoodOrderMId").ToString())
                scmdDataItemModifier.SetParameter("OrderId", drData("OrderId").ToString())
                Dim dtDataItemModifier As System.Data.DataTable = scmdDataItemModifier.ExecuteDataTable(eRscMaster)
                ' At this point item calls may already be in the script, but the script is
                ' discarded with the order, so nothing reaches the POS.
                If dtDataItemModifier Is Nothing Then
                    iOrderSkipped += 1
                    GrabSyncLogger.Log("GrabFood", SyncProcessBatchID, $"SKIP | {GrabSyncLogger.DescribeOrder(drData, "AcGrabFoodOrderMId")} | modifier fetch failed, stays 'Failed' for the next run")
                    Continue For
                End If
                ' Set only after both fetches succeed; they feed the push log lines.
                iItemCount = dtDataItem.Rows.Count
                iModifierCount = dtDataItemModifier.Rows.Count

                For Each drDataItemModifier As System.Data.DataRow In dtDataItemModifier.Rows
                    Dim _sbCmdOrderItemModifier = New StringBuilder
                    ' The procedure name uses the same version suffix as the header and item
                    ' calls.
                    _sbCmdOrderItemModifier.Append("Exec dbo.pfSyncAcGrabFoodOrderItemModifier" & sProcSuffix & " @AcGrabFoodOrderItemModifierId#s, @AcGrabFoodOrderMId#s, @OrderId#s, @AcGrabFoodOrderItemId#s, @ItemNo#s, @AcGrabFoodModifierItemId#s, @AcStockID#s, @AcStockUOMID#s, @Quantity#s, @Price#n, @Tax#n ")
                    Dim cmdOrderItemModifier As New SmartSQLClientCommand(_sbCmdOrderItemModifier.ToString())
                    With cmdOrderItemModifier
                        .SetParameter("AcGrabFoodOrderItemModifierId", drDataItemModifier("AcGrabFoodOrderItemModifierId").ToString())
                        .SetParameter("AcGrabFoodOrderMId", drDataItemModifier("AcGrabFoodOrderMId").ToString())
                        .SetParameter("OrderId", drDataItemModifier("OrderId").ToString())
                        .SetParameter("AcGrabFoodOrderItemId", drDataItemModifier("AcGrabFoodOrderItemId").ToString())
                        .SetParameter("ItemNo", drDataItemModifier("ItemNo").ToString())
                        .SetParameter("AcGrabFoodModifierItemId", drDataItemModifier("AcGrabFoodModifierItemId").ToString())
                        .SetParameter("AcStockID", drDataItemModifier("AcStockID").ToString())
                        .SetParameter("AcStockUOMID", drDataItemModifier("AcStockUOMID").ToString())

                        .SetParameter("Quantity", drDataItemModifier("Quantity").ToString())
                        If Not IsDBNull(drDataItemModifier("Price")) Then
                            .SetParameter("Price", Convert.ToDouble(Convert.ToDecimal(drDataItemModifier("Price"))))
                        Else
                            .SetParameter("Price", 0)
                        End If
                        If Not IsDBNull(drDataItemModifier("Tax")) Then
                            .SetParameter("Tax", Convert.ToDouble(Convert.ToDecimal(drDataItemModifier("Tax"))))
                        Else
                            .SetParameter("Tax", 0)
                        End If
                    End With
                    ' Modifier calls follow all item calls in the script.
                    _sbScript.AppendLine(cmdOrderItemModifier.GenerateScript(cmdOrderItemModifier.SQL))
                Next

                ' Closes the transaction opened at the top; an error before this point rolls back
                ' through XACT_ABORT.
                _sbScript.AppendLine("COMMIT TRAN POS_GRAB_FOOD_ORDER")

                ''Before push to POS Server, note the local error count and POS state
                Dim iErrCountBefore As Integer = eRscMaster.Count
                ' Taken before the push so DescribePOSChange can show how the POS row differed
                ' before and after.
                Dim posBefore = GrabSyncLogger.ReadPOSOrder("AcGrabFoodOrderM", "AcGrabFoodOrderMId", drData("AcGrabFoodOrderMId").ToString())

                ''next, start execute to POS Server(Execute sql script of the parent order, items and modifiers one by one)
                Dim erSyncTrans As New SmartAccErrMsgList
                ' The whole order script runs as one command, so header, items and modifiers reach
                ' the POS in one call.
                Try
                    Dim cmdExecute = New SmartSQLClientCommand(_sbScript.ToString())
                    ' Errors reported by the call land in eRscMaster, and thrown exceptions are
                    ' caught and added there too, so either path raises the count checked below.
                    cmdExecute.ExecuteNonQueryCommand(eRscMaster)
                Catch ex As Exception
                    erSyncTrans.Add(ex.ToString)
                    eRscMaster.Add(erSyncTrans.Text)
                End Try
                ''LOCAL register: "a local error arises" (error count grew during ExecuteNonQueryCommand) means the local push failed regardless of what the POSServer says about it
                Dim bLocalOk As Boolean = (eRscMaster.Count = iErrCountBefore)

                ' AUTHORITATIVE check (POS SERVER): the push can report success while the order never lands in the POS DB, so the push is followed by a direct SELECT
                ' on the POS DB:
                '   appeared            -> the push worked      -> Success
                '   did not appear      -> "fake" success       -> stays Failed (never Success, so it is re-pushed every run until it shows up)
                Dim posAfter As GrabSyncLogger.POSOrderSnapshot = Nothing
                ' Stays False when the local push failed, so that case is reported as PUSH FAIL
                ' and not as a missing row.
                Dim bGhostPush As Boolean = False
                If bLocalOk Then
                    posAfter = GrabSyncLogger.ReadPOSOrder("AcGrabFoodOrderM", "AcGrabFoodOrderMId", drData("AcGrabFoodOrderMId").ToString())
                    ' A failed read (ReadOk False) is not treated as a missing row, so the order
                    ' can still be promoted to Success.
                    bGhostPush = posAfter.ReadOk AndAlso Not posAfter.Found
                End If

                ''Success is last write of Failed>Success; the AND-predicate update matches no row if this same order was already promoted or changed, so its status is never downgraded from Success
                Dim iRowsAffected As Integer = -1
                ' The status update runs only when the script added no error and the row was not
                ' confirmed missing.
                If bLocalOk AndAlso Not bGhostPush Then
                    ' Matching on Failed and on Stamp makes a changed row match nothing. For
                    ' example, an order read with Stamp 5 whose source Stamp became 6 during the
                    ' push updates 0 rows.
                    Dim cmdOrderSuccess As New SmartCommand("Update AcGrabFoodOrderM Set SubmitToPosStatus='Success' Where AcGrabFoodOrderMId=@AcGrabFoodOrderMId#s And OrderId=@OrderId#s And SubmitToPosStatus='Failed' And IsNull(Stamp, 0)=@Stamp#n ")
                    cmdOrderSuccess.SetParameter("AcGrabFoodOrderMId", drData("AcGrabFoodOrderMId").ToString())
                    cmdOrderSuccess.SetParameter("OrderId", drData("OrderId").ToString())
                    ' A null Stamp is sent as 0 to match IsNull(Stamp, 0) in the WHERE clause.
                    cmdOrderSuccess.SetParameter("Stamp", If(IsDBNull(drData("Stamp")), 0, Convert.ToInt32(drData("Stamp"))))
                    ' -1 marks "update not attempted", so only a real update can give 0 and reach
                    ' the ORDER CHANGED branch.
                    iRowsAffected = cmdOrderSuccess.ExecuteNonQueryCommand(eRscMaster)
                End If

                ''In current sql script execution, does it cause err or not?
                Dim sOrderChange As String = GrabSyncLogger.DescribePOSChange(posBefore, posAfter)
                ' The branch order matters: local failure, then missing row, then new errors (only
                ' the status update can add them here), then 0 rows, then full success. Each order
                ' lands in exactly one branch.
                If bLocalOk = False Then
                    iOrderFailed += 1
                    GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                                       $"PUSH FAIL | {GrabSyncLogger.DescribeOrder(drData, "AcGrabFoodOrderMId")} items={iItemCount} mods={iModifierCount} | {sOrderChange} | stays 'Failed' | {GrabSyncLogger.TextSince(eRscMaster, iErrCountBefore)}")
                ElseIf bGhostPush Then
                    iOrderFailed += 1
                    GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                                       $"PUSH REPORTED OK BUT NOT FOUND IN POS | {GrabSyncLogger.DescribeOrder(drData, "AcGrabFoodOrderMId")} items={iItemCount} mods={iModifierCount} | {sOrderChange} | stays 'Failed', re-pushed next run")
                ElseIf eRscMaster.Count > iErrCountBefore Then
                    iOrderFailed += 1
                    GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                                       $"PUSH OK, STATUS UPDATE FAILED | {GrabSyncLogger.DescribeOrder(drData, "AcGrabFoodOrderMId")} items={iItemCount} mods={iModifierCount} | {sOrderChange} | stays 'Failed', re-pushed next run | {GrabSyncLogger.TextSince(eRscMaster, iErrCountBefore)}")
                ElseIf iRowsAffected = 0 Then
                    ' the row changed after it was read, so never force Success blind, the next sync run decides from the newest snapshot
                    iOrderOk += 1
                    GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                                       $"PUSH OK, ORDER CHANGED DURING PUSH | {GrabSyncLogger.DescribeOrder(drData, "AcGrabFoodOrderMId")} items={iItemCount} mods={iModifierCount} | {sOrderChange} | status left to the WebAPI, re-pushed next run if still 'Failed'")
                Else
                    iOrderOk += 1
                    GrabSyncLogger.Log("GrabFood", SyncProcessBatchID,
                                       $"PUSH OK | {GrabSyncLogger.DescribeOrder(drData, "AcGrabFoodOrderMId")} items={iItemCount} mods={iModifierCount} | {sOrderChange} | SubmitToPosStatus=Success")
                End If
            Next

            ' found can exceed ok plus failed plus skipped only if an exception left the loop
            ' early, which ends in the Catch instead.
            GrabSyncLogger.Log("GrabFood", SyncProcessBatchID, $"END | found={dtServerData.Rows.Count} ok={iOrderOk} failed={iOrderFailed} skipped={iOrderSkipped} elapsedMs={SwOverall.ElapsedMilliseconds}")
            ' eRscMaster may also hold errors from before the loop, such as a failed store or
            ' order select, so they appear in the end log too.
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance().WriteToLog(String.Format("End GrabFood Order {0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Grab Food Order Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance().WriteToLog(String.Format("End GrabFood Order {0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Grab Food Order Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
            Else
                SmartFileLogger.Instance().WriteToLog("End GrabFood Order", String.Format("{0} ({1})", "Grab Food Order Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance().WriteToLog("End GrabFood Order", String.Format("{0} ({1})", "Grab Food Order Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
            End If
        Catch ex As Exception
            ' Any exception outside the per-order push Try ends the whole run here, leaving later
            ' orders for the next run.
            eRscMaster.Add(ex.Message)
            GrabSyncLogger.Log("GrabFood", SyncProcessBatchID, $"END WITH EXCEPTION | ok={iOrderOk} failed={iOrderFailed} skipped={iOrderSkipped} elapsedMs={SwOverall.ElapsedMilliseconds} | {GrabSyncLogger.OneLine(ex.ToString())}")
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Grab Food Order Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance().WriteToLog(String.Format("End{0}{1}", vbNewLine, eRscMaster.Text), String.Format("{0} ({1})", "Grab Food Order Upload", SyncProcessBatchID), AcClientSocketSyncID, SyncProcessBatchID, False)
            End If
            ' Fills the bar so the UI shows the run as finished even after an early failure.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        Finally
            ' Runs on every exit, including the version, terminal and exception paths.
            InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            Application.DoEvents()
        End Try

    End Sub


    ''' <summary>
    ''' Sets orders stuck in Submitting back to Failed when their EditDate is more than 30 minutes
    ''' older than the database clock. With GetDate at 10:31, an order edited at 10:00 is moved and
    ''' one edited at 10:05 is not.
    ''' </summary>
    Public Sub DoPromoteStrandedSubmittingOrders(ByRef eRscMaster As SmartAccErrMsgList)
        Try
            ' Runs through SmartCommand, so it changes the same order rows the Success update
            ' uses.
            Dim cmdPromote As New SmartCommand("Update AcGrabFoodOrderM Set SubmitToPosStatus='Failed' " &
                                               "Where SubmitToPosStatus='Submitting' " &
                                               "  And EditDate < DateAdd(Minute, -30, GetDate()) ")
            ' A separate error list keeps the copy into eRscMaster to one combined message and
            ' lets the error test ignore earlier errors already in eRscMaster.
            Dim erPromote As New SmartAccErrMsgList
            Dim iRowsAffected As Integer = cmdPromote.ExecuteNonQueryCommand(erPromote)
            ' On error nothing is logged about rows; a log entry is written only when at least one
            ' order was moved.
            If erPromote.Count > 0 Then
                eRscMaster.Add(erPromote.Text)
            ElseIf iRowsAffected > 0 Then
                SmartFileLogger.Instance().WriteToLog(String.Format("Promoted {0} stranded 'Submitting' order(s) to 'Failed'", iRowsAffected.ToString()),
                                                      String.Format("{0} ({1})", "Grab Food Order Download", SyncProcessBatchID), "", "")
            End If
        Catch ex As Exception
            ' Exceptions are added to the caller's list and not rethrown.
            eRscMaster.Add(ex.Message)
        End Try
    End Sub

End Class
