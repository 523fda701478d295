' Copies the Grab Mart orders that the server selects for this location's store into the POS
' database, then marks each one Success on the server once the POS is seen to hold it.
' SynchronizeData checks versions, resolves the store and its terminal, builds one transaction
' script per order (header, date capture and restore, items, modifiers), runs it on the POS, and
' reads the POS back before the status update. Orders new to the POS and still open are collected
' and passed to NotifyPOSForNewGrabMartOrders after the loop. DoPromoteStrandedSubmittingOrders is
' a separate call that returns old 'Submitting' rows to 'Failed' so a later push picks them up.
Imports System.Text

Imports SmartAccLibrary

''' <summary>
''' Builds on SmartSync, from which it uses SyncProcessBatchID, AcClientSocketSyncID,
''' IsFreshDownloadAll, dtServerData and the InvokeIfRequired_ helpers that drive the progress bar
''' and status label.
''' </summary>
Public Class SyncGrabMartOrder
    Inherits SmartSync

    'POS watches this .mo file (file.mo = signal to fetch); the folder comes from
    'SysTerminalSetting.ProgramFilePath.
    Private Const GrabMartNotifyRelativePath As String = "OnlineOrderNotification\GrabMartOrder.mo"

    'Gap between the POS nudges, so each .mo write is a separate trigger.
    Private Const GrabMartNotifyGapMs As Integer = 3000

    'Plays the new-order chime from SysSetting (GrabMartOrderIsEnableSoundNotification / GrabMartOrderSoundNotificationFilePath).
    'The reference must stay live while the sound plays.
    Private Shared _grabSoundPlayer As System.Media.SoundPlayer

    ''' <summary>
    ''' Stores the caller's download-all choice in the inherited IsFreshDownloadAll flag;
    ''' SynchronizeData takes no such parameter itself.
    ''' </summary>
    Public Sub New(ByVal DownloadAll As Boolean)
        IsFreshDownloadAll = DownloadAll
    End Sub

    'Pushes Grab Mart orders from the server to the POS with the version-appropriate
    'AddNewUpdateExists/Exits proc and sets SubmitToPosStatus=Success once the order
    'is found in the POS.
    Public Sub SynchronizeData(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal lblProgressStatus As DevExpress.XtraEditors.LabelControl, ByRef eRscMaster As SmartAccErrMsgList)
        ' Times the whole run; the elapsed milliseconds go into the END or END WITH EXCEPTION log
        ' line.
        Dim swOverall As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew()
        ' Per-run counters for the END line: ok counts pushes that ran, including those whose
        ' server row changed meanwhile; failed counts push errors, status-update errors and orders
        ' missing on the POS; skipped counts orders whose item or modifier fetch returned no
        ' table.
        Dim intCntOK As Integer = 0
        Dim intCntFailed As Integer = 0
        Dim intCntSkipped As Integer = 0
        'MIds of the new orders whose POS update actually landed this run.
        Dim lstNudgeOrderMIds As New System.Collections.Generic.List(Of String)

        Try
            ' Version text is compared as strings, so ordering follows character order; '2026.2
            ' Build 0003' passes the 'Build 0000' check because '3' sorts after '0'. Both POS and
            ' DynaMod must pass, otherwise the run reports the current versions and leaves without
            ' reading any order.
            If Not (SmartUpdaterInfo.Instance.POSVersion >= "2026.2 Build 0000" And
                    SmartUpdaterInfo.Instance.DynaModVersion >= "2026.2 Build 0000") Then
                eRscMaster.AddFmt("Required version DynaMod (2026.2 Build 0000) and POS (2026.2 Build 0000) or above.{0}Current version:{0}DynaMod: {1}{0}POS: {2}", vbCrLf, SmartUpdaterInfo.Instance.DynaModVersion, SmartUpdaterInfo.Instance.POSVersion)
                Application.DoEvents()
                Exit Sub
            End If

            ' Sets the label before any work; the Finally block puts the same text back on every
            ' exit.
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            Application.DoEvents()

            'Resolve the GrabMartStoreID for this client socket's upload company and location.
            Dim strCounter As String = SmartSQLClient.Instance.GetPOSCounterUpload()
            ' The counter location and company used for uploads decide which Grab Mart store this
            ' socket serves.
            Dim strCounterCompany As String = SmartSQLClient.Instance.GetPOSCounterCompanyUpload()
            'pfGetGrabMartStoreID takes IsCheckTerminal from DynaMod 2026.2 Build 0000
            'Hotfix 0006 on; older DynaMod gets the 2-arg call with no terminal scoping.
            Dim blnHasTerminalStore As Boolean = (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2026.2 Build 0000 Hotfix 0006")
            Dim scmdGrabMartStoreID As SmartCommand
            If blnHasTerminalStore Then
                scmdGrabMartStoreID = New SmartCommand("Exec dbo.pfGetGrabMartStoreID @AcCompanyID#s, @AcLocationID#s, @IsCheckTerminal#s")
                scmdGrabMartStoreID.SetParameter("IsCheckTerminal", "Y")
            Else
                scmdGrabMartStoreID = New SmartCommand("Exec dbo.pfGetGrabMartStoreID @AcCompanyID#s, @AcLocationID#s")
            End If
            scmdGrabMartStoreID.SetParameter("AcCompanyID", strCounterCompany)
            scmdGrabMartStoreID.SetParameter("AcLocationID", strCounter)
            ' Only the first row is read; extra rows are reported as a warning further down. If
            ' the proc fails or returns nothing, the store ID stays empty and is still passed to
            ' the order select.
            Dim dtGrabMartStoreID As DataTable = scmdGrabMartStoreID.ExecuteDataTable(eRscMaster)
            Dim strGrabMartStoreID As String = ""
            Dim strStoreTerminal As String = ""
            If dtGrabMartStoreID IsNot Nothing AndAlso dtGrabMartStoreID.Rows.Count > 0 AndAlso Not IsDBNull(dtGrabMartStoreID.Rows(0)("GrabMartStoreID")) Then
                strGrabMartStoreID = dtGrabMartStoreID.Rows(0)("GrabMartStoreID").ToString()
                ' The 2-arg call may return no AcTerminalID column, so the column is checked
                ' before reading; without it the store counts as unassigned and syncs on any
                ' socket of the location.
                If dtGrabMartStoreID.Columns.Contains("AcTerminalID") AndAlso Not IsDBNull(dtGrabMartStoreID.Rows(0)("AcTerminalID")) Then
                    strStoreTerminal = dtGrabMartStoreID.Rows(0)("AcTerminalID").ToString().Trim()
                End If
            End If

            'A store assigned to a terminal only syncs on the client socket whose POS has
            'that terminal in SysTerminalSetting. A store with no terminal (AcTerminalID
            'empty) syncs on every client socket of the location.
            If strStoreTerminal <> "" Then
                ' A POS row whose Terminal matches the store's terminal, trimmed and ignoring
                ' case, lets the sync go on. A failed read leaves the flag False, so the store is
                ' skipped on a socket that cannot show it has the terminal.
                Dim blnTerminalOnPOS As Boolean = False
                Dim strPOSTerminals As String = ""
                Dim eRscTerminals As New SmartAccErrMsgList
                Dim dtTerminals As System.Data.DataTable = Nothing
                Try
                    Dim scmdTerminals As New SmartSQLClientCommand("Select Terminal From SysTerminalSetting")
                    dtTerminals = scmdTerminals.ExecuteDataTable(eRscTerminals)
                Catch ex As Exception
                    eRscTerminals.Add(ex.Message)
                End Try
                ' Errors from the terminal read are kept in a local list, so they show only in the
                ' skip message and never reach eRscMaster.
                If dtTerminals IsNot Nothing AndAlso eRscTerminals.Count = 0 Then
                    For Each dr As DataRow In dtTerminals.Rows
                        If Not IsDBNull(dr("Terminal")) AndAlso String.Equals(dr("Terminal").ToString().Trim(), strStoreTerminal, StringComparison.OrdinalIgnoreCase) Then
                            blnTerminalOnPOS = True
                            Exit For
                        End If
                    Next
                    ' The joined list of this POS's terminals is only used in the skip message.
                    strPOSTerminals = GrabSyncLogger.JoinColumn(dtTerminals, "Terminal")
                Else
                    ' On a failed read the reason replaces the terminal list in the skip message.
                    strPOSTerminals = "SysTerminalSetting read failed: " & GrabSyncLogger.OneLine(eRscTerminals.Text)
                End If
                If Not blnTerminalOnPOS Then
                    GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("SKIP | ClientSocket={0} | GrabMartStoreID={1} is assigned to terminal {2}; this POS has {3} - not synced here", SmartClientEmbeddedDB.Instance.AcClientSocketID, strGrabMartStoreID, strStoreTerminal, If(strPOSTerminals = "", "(no terminal)", strPOSTerminals)))
                    ' Leaves before the START line, so no order is read or pushed and no END line
                    ' is written for this socket.
                    Exit Sub
                End If
            End If

            ' START records socket, counter, company, the resolved store (or '(none)') and the
            ' target POS database, so each run's log lines can be matched to one store.
            GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("START | ClientSocket={0} UpCounter={1} Company={2} -> GrabMartStoreID={3} | POS DB={4}", SmartClientEmbeddedDB.Instance.AcClientSocketID, strCounter, strCounterCompany, If(String.IsNullOrEmpty(strGrabMartStoreID), "(none)", strGrabMartStoreID), GrabSyncLogger.DescribePOSDatabase()))
            If Not blnHasTerminalStore Then
                GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("WARNING | DynaMod {0} is older than 2026.2 Build 0000 Hotfix 0006 (no @IsCheckTerminal on pfGetGrabMartStoreID) - store terminal assignment ignored, any terminal syncs", SmartUpdaterInfo.Instance.DynaModVersionWithHotfix))
            End If

            'Proc suffix: Exits is the legacy spelling, Exists the newer one
            Dim strAddNewUpdateProcSuffix As String
            ' The same suffix names the header, item and modifier procs, so all three must exist
            ' on the POS under one spelling.
            If SmartUpdaterInfo.Instance.POSVersion >= "2026.2 Build 0003" Then
                strAddNewUpdateProcSuffix = "AddNewUpdateExists"
            Else
                strAddNewUpdateProcSuffix = "AddNewUpdateExits"
            End If

            'AcGrabMartOrderM.POSResponseMessage holds the push history from DynaMod 2026.2 Build 0000 Hotfix 0006 on
            Dim blnHasPOSResponseMessage As Boolean = (SmartUpdaterInfo.Instance.DynaModVersionWithHotfix >= "2026.2 Build 0000 Hotfix 0006")
            If Not blnHasPOSResponseMessage Then
                GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("WARNING | DynaMod {0} is older than 2026.2 Build 0000 Hotfix 0006 (no AcGrabMartOrderM.POSResponseMessage) - push history not written", SmartUpdaterInfo.Instance.DynaModVersionWithHotfix))
            End If

            ' Only Rows(0) fed the store ID above, so orders of the other mapped stores are not
            ' read in this run.
            If dtGrabMartStoreID IsNot Nothing AndAlso dtGrabMartStoreID.Rows.Count > 1 Then
                GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("WARNING | {0} GrabMartStoreIDs mapped to this location ({1}) - only the first is synced", dtGrabMartStoreID.Rows.Count, GrabSyncLogger.JoinColumn(dtGrabMartStoreID, "GrabMartStoreID")))
            End If

            Dim scmdSelect As New SmartCommand("Exec dbo.pfSyncAcGrabMartOrderMSelect @GrabMartStoreID#s ")
            scmdSelect.SetParameter("GrabMartStoreID", strGrabMartStoreID)

            ' dtServerData is the inherited table; a failed select is logged and replaced with an
            ' empty table, so the run still reaches END with zero orders.
            dtServerData = scmdSelect.ExecuteDataTable(eRscMaster)
            If (dtServerData Is Nothing) Then
                GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, "ORDER SELECT FAILED | " & GrabSyncLogger.OneLine(eRscMaster.Text))
                dtServerData = New DataTable
            End If
            GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("FOUND {0} Failed order(s){1}", dtServerData.Rows.Count, If(dtServerData.Rows.Count > 0, ": " & GrabSyncLogger.JoinColumn(dtServerData, "OrderId"), "")))
            ' The bar maximum is the order count; it advances one step per order at the top of the
            ' loop, also for orders skipped later.
            Dim intMaxProcessCount As Integer = dtServerData.Rows.Count
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            Me.InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, intMaxProcessCount)

            SmartFileLogger.Instance.WriteToLog(String.Format("Start GrabMart Order ({0}) records", dtServerData.Rows.Count.ToString()), String.Format("{0} ({1})", "Grab Mart Order Upload", SyncProcessBatchID), "", "")
            ' The start line goes to both the file log and the DB log under the same batch title.
            SmartDBLogger.Instance.WriteToLog(String.Format("Start GrabMart Order ({0}) records", dtServerData.Rows.Count.ToString()), String.Format("{0} ({1})", "Grab Mart Order Upload", SyncProcessBatchID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)

            ' One pass per server order: build the whole POS script in memory, run it as one
            ' batch, read the POS back, then update the server status. A failure on one order is
            ' counted and logged and the loop moves on.
            For Each drData As DataRow In dtServerData.Rows
                Dim intCntItems As Integer = 0
                Dim intCntModifiers As Integer = 0
                Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                'Push the order and its items/modifiers from server to POS, atomically
                Dim sbScript As New StringBuilder
                ' NOCOUNT keeps row-count messages out of the batch; XACT_ABORT makes any runtime
                ' error roll back the whole named transaction, so header, items and modifiers land
                ' together or not at all.
                sbScript.AppendLine("SET NOCOUNT ON")
                sbScript.AppendLine("SET XACT_ABORT ON")
                sbScript.AppendLine("BEGIN TRAN POS_GRAB_MART_ORDER")

                Dim sbParam As New StringBuilder
                ' The parameter list order must match the proc signature; the #s, #t and #n
                ' suffixes line up with the string, DateTime and numeric values set below.
                sbParam.Append("Exec dbo.pfSyncAcGrabMartOrderM" & strAddNewUpdateProcSuffix & " @AcGrabMartOrderMId#s, @OrderId#s, @ShortOrderNumber#s, @MerchantID#s, @PartnerMerchantID#s, @PaymentType#s, @OrderStatus#s ,@OrderTime#t ,@SubmitTime#t, @CompleteTime#t ")
                sbParam.Append(" ,@ScheduledTime#t,@CurrencyCode#s,@CurrencySymbol#s,@CurrencyExponent#n,@FeatureFlagOrderAcceptType#s,@FeatureFlagOrderType#s,@FeatureFlagIsMexEditOrder#s,@Subtotal#n,@Tax#n,@MerchantChargeFee#n ")
                sbParam.Append(" ,@GrabFundPromo#n ,@MerchantFundPromo#n,@BasketPromo#n,@DeliveryFee#n,@EaterPayment#n,@ReceiverName#s,@ReceiverPhones#s,@ReceiverUnitNumber#s,@ReceiverDeliveryInstruction#s,@ReceiverPoiSource#s ")
                sbParam.Append(" ,@ReceiverPoiID#s,@ReceiverAddress#s,@ReceiverPostcode#s,@ReceiverLatitude#s,@ReceiverLongitude#s,@AllowChange#s,@EstimatedOrderReadyTime#t,@MaxOrderReadyTime#t,@NewOrderReadyTime#t,@MembershipID#s ")
                sbParam.Append(" ,@Message#s,@GrabOrderState#s,@PrintCount#n,@CreateDate#t,@CreateBy#s,@EditDate#t,@EditBy#s,@Stamp#n,@JsonRequest#s ")

                Dim scmdSync As New SmartSQLClientCommand(sbParam.ToString())
                With scmdSync
                    ' ToString on a DBNull value gives empty text, so a null string column is sent
                    ' as an empty string.
                    .SetParameter("AcGrabMartOrderMId", drData("AcGrabMartOrderMId").ToString())
                    .SetParameter("OrderId", drData("OrderId").ToString())
                    .SetParameter("ShortOrderNumber", drData("ShortOrderNumber").ToString())
                    .SetParameter("MerchantID", drData("MerchantID").ToString())
                    .SetParameter("PartnerMerchantID", drData("PartnerMerchantID").ToString())
                    .SetParameter("PaymentType", drData("PaymentType").ToString())
                    .SetParameter("OrderStatus", drData("OrderStatus").ToString())
                    ' Missing date values are sent as 1899-01-01 rather than NULL; the same
                    ' default is used for SubmitTime, CompleteTime, ScheduledTime,
                    ' MaxOrderReadyTime and NewOrderReadyTime.
                    If Not IsDBNull(drData("OrderTime")) Then
                        .SetParameter("OrderTime", Convert.ToDateTime(drData("OrderTime")))
                    Else
                        .SetParameter("OrderTime", New Date(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("SubmitTime")) Then
                        .SetParameter("SubmitTime", Convert.ToDateTime(drData("SubmitTime")))
                    Else
                        .SetParameter("SubmitTime", New Date(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("CompleteTime")) Then
                        .SetParameter("CompleteTime", Convert.ToDateTime(drData("CompleteTime")))
                    Else
                        .SetParameter("CompleteTime", New Date(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("ScheduledTime")) Then
                        .SetParameter("ScheduledTime", Convert.ToDateTime(drData("ScheduledTime")))
                    Else
                        .SetParameter("ScheduledTime", New Date(1899, 1, 1))
                    End If
                    .SetParameter("CurrencyCode", drData("CurrencyCode").ToString())
                    .SetParameter("CurrencySymbol", drData("CurrencySymbol").ToString())
                    .SetParameter("CurrencyExponent", drData("CurrencyExponent").ToString())
                    .SetParameter("FeatureFlagOrderAcceptType", drData("FeatureFlagOrderAcceptType").ToString())
                    .SetParameter("FeatureFlagOrderType", drData("FeatureFlagOrderType").ToString())
                    .SetParameter("FeatureFlagIsMexEditOrder", drData("FeatureFlagIsMexEditOrder").ToString())
                    ' Missing money values go as 0; present values pass through Convert.ToDecimal,
                    ' and an exception there ends the whole run in the outer Catch.
                    If Not IsDBNull(drData("Subtotal")) Then
                        .SetParameter("Subtotal", Convert.ToDecimal(drData("Subtotal")))
                    Else
                        .SetParameter("Subtotal", 0)
                    End If
                    If Not IsDBNull(drData("Tax")) Then
                        .SetParameter("Tax", Convert.ToDecimal(drData("Tax")))
                    Else
                        .SetParameter("Tax", 0)
                    End If
                    If Not IsDBNull(drData("MerchantChargeFee")) Then
                        .SetParameter("MerchantChargeFee", Convert.ToDecimal(drData("MerchantChargeFee")))
                    Else
                        .SetParameter("MerchantChargeFee", 0)
                    End If
                    If Not IsDBNull(drData("GrabFundPromo")) Then
                        .SetParameter("GrabFundPromo", Convert.ToDecimal(drData("GrabFundPromo")))
                    Else
                        .SetParameter("GrabFundPromo", 0)
                    End If

                    If Not IsDBNull(drData("MerchantFundPromo")) Then
                        .SetParameter("MerchantFundPromo", Convert.ToDecimal(drData("MerchantFundPromo")))
                    Else
                        .SetParameter("MerchantFundPromo", 0)
                    End If

                    If Not IsDBNull(drData("BasketPromo")) Then
                        .SetParameter("BasketPromo", Convert.ToDecimal(drData("BasketPromo")))
                    Else
                        .SetParameter("BasketPromo", 0)
                    End If

                    If Not IsDBNull(drData("DeliveryFee")) Then
                        .SetParameter("DeliveryFee", Convert.ToDecimal(drData("DeliveryFee")))
                    Else
                        .SetParameter("DeliveryFee", 0)
                    End If

                    If Not IsDBNull(drData("EaterPayment")) Then
                        .SetParameter("EaterPayment", Convert.ToDecimal(drData("EaterPayment")))
                    Else
                        .SetParameter("EaterPayment", 0)
                    End If

                    .SetParameter("ReceiverName", drData("ReceiverName").ToString())
                    .SetParameter("ReceiverPhones", drData("ReceiverPhones").ToString())
                    .SetParameter("ReceiverUnitNumber", drData("ReceiverUnitNumber").ToString())
                    .SetParameter("ReceiverDeliveryInstruction", drData("ReceiverDeliveryInstruction").ToString())
                    .SetParameter("ReceiverPoiSource", drData("ReceiverPoiSource").ToString())
                    .SetParameter("ReceiverPoiID", drData("ReceiverPoiID").ToString())
                    .SetParameter("ReceiverAddress", drData("ReceiverAddress").ToString())
                    .SetParameter("ReceiverPostcode", drData("ReceiverPostcode").ToString())
                    .SetParameter("ReceiverLatitude", drData("ReceiverLatitude").ToString())
                    .SetParameter("ReceiverLongitude", drData("ReceiverLongitude").ToString())
                    .SetParameter("AllowChange", drData("AllowChange").ToString())
                    If Not IsDBNull(drData("EstimatedOrderReadyTime")) Then
                        .SetParameter("EstimatedOrderReadyTime", Convert.ToDateTime(drData("EstimatedOrderReadyTime")))
                    Else
                        .SetParameter("EstimatedOrderReadyTime", drData("EstimatedOrderReadyTime"))
                    End If
                    If Not IsDBNull(drData("MaxOrderReadyTime")) Then
                        .SetParameter("MaxOrderReadyTime", Convert.ToDateTime(drData("MaxOrderReadyTime")))
                    Else
                        .SetParameter("MaxOrderReadyTime", New Date(1899, 1, 1))
                    End If
                    If Not IsDBNull(drData("NewOrderReadyTime")) Then
                        .SetParameter("NewOrderReadyTime", Convert.ToDateTime(drData("NewOrderReadyTime")))
                    Else
                        .SetParameter("NewOrderReadyTime", New Date(1899, 1, 1))
                    End If
                    .SetParameter("MembershipID", drData("MembershipID").ToString())
                    .SetParameter("Message", drData("Message").ToString())
                    .SetParameter("GrabOrderState", drData("GrabOrderState").ToString())
                    .SetParameter("PrintCount", drData("PrintCount").ToString())
                    ' One local time serves CreateDate, EditDate and the restore step below, so
                    ' all three agree for this order.
                    Dim POSDateTimeNow As DateTime = DateTime.Now
                    .SetParameter("CreateDate", POSDateTimeNow)
                    .SetParameter("CreateBy", drData("CreateBy").ToString())
                    .SetParameter("EditDate", POSDateTimeNow)
                    .SetParameter("EditBy", drData("EditBy").ToString())
                    .SetParameter("Stamp", drData("Stamp").ToString())
                    .SetParameter("JsonRequest", drData("JsonRequest").ToString())

                    'Capture the POS header CreateDate into a temp table before the upsert
                    'so it can be restored after it.
                    Dim scmdCaptureDates As New SmartSQLClientCommand("IF OBJECT_ID('tempdb..#GrabPOSDates') IS NOT NULL DROP TABLE #GrabPOSDates; SELECT CreateDate INTO #GrabPOSDates FROM AcGrabMartOrderM WHERE AcGrabMartOrderMId = @AcGrabMartOrderMId#s;")
                    scmdCaptureDates.SetParameter("AcGrabMartOrderMId", drData("AcGrabMartOrderMId").ToString())
                    sbScript.AppendLine(scmdCaptureDates.GenerateScript(scmdCaptureDates.SQL))

                    ' The order of the three appended commands matters: the capture must run
                    ' before the upsert writes CreateDate, the restore after it.
                    sbScript.AppendLine(scmdSync.GenerateScript(scmdSync.SQL))

                    'Restore the POS header CreateDate and stamp EditDate with the sync time.
                    Dim scmdRestoreDates As New SmartSQLClientCommand("UPDATE AcGrabMartOrderM SET EditDate = @SyncNow#t, CreateDate = IsNull((SELECT TOP 1 CreateDate FROM #GrabPOSDates), CreateDate) WHERE AcGrabMartOrderMId = @AcGrabMartOrderMId#s; DROP TABLE #GrabPOSDates;")
                    scmdRestoreDates.SetParameter("SyncNow", POSDateTimeNow)
                    scmdRestoreDates.SetParameter("AcGrabMartOrderMId", drData("AcGrabMartOrderMId").ToString())
                    sbScript.AppendLine(scmdRestoreDates.GenerateScript(scmdRestoreDates.SQL))

                    Dim scmdSelectItem As New SmartCommand("Exec dbo.pfSyncAcGrabMartOrderItemSelectByKey @AcGrabMartOrderMId#s, @OrderId#s")
                    scmdSelectItem.SetParameter("AcGrabMartOrderMId", drData("AcGrabMartOrderMId").ToString())
                    scmdSelectItem.SetParameter("OrderId", drData("OrderId").ToString())
                    ' Items and modifiers are read with SmartCommand, like the order select, while
                    ' the script is still unsent; a failed fetch drops this order's script, so
                    ' nothing reaches the POS and the server status is untouched.
                    Dim dtSyncItem As DataTable = scmdSelectItem.ExecuteDataTable(eRscMaster)
                    If (dtSyncItem Is Nothing) Then
                        ' Continue For leaves the With block and moves to the next order; besides
                        ' the log line, only this counter records the skip.
                        intCntSkipped += 1
                        GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("SKIP | {0} | item fetch failed, stays 'Failed' for the next run", GrabSyncLogger.DescribeOrder(drData, "AcGrabMartOrderMId")))
                        Continue For
                    End If
                    ' Each item adds one more Exec line to the same transaction; an order with no
                    ' items still pushes its header and modifiers.
                    For Each drSyncItem As DataRow In dtSyncItem.Rows
                        Dim sbScriptItem As New StringBuilder

                        sbScriptItem.Append("Exec dbo.pfSyncAcGrabMartOrderItem" & strAddNewUpdateProcSuffix & " @AcGrabMartOrderItemId#s,@AcGrabMartOrderMId#s,@OrderId#s,@AcGrabMartItemID#s,@GrabMartItemID#s,@AcStockID#s,@AcStockUOMID#s,@ItemNo#n,@ItemStatus#s,@OriQuantity#n,@Quantity#n, ")
                        sbScriptItem.Append("@Price#n,@Tax#n,@Specifications#s ")

                        Dim scmdSyncItem As New SmartSQLClientCommand(sbScriptItem.ToString())
                        With scmdSyncItem
                            .SetParameter("AcGrabMartOrderItemId", drSyncItem("AcGrabMartOrderItemId").ToString())
                            .SetParameter("AcGrabMartOrderMId", drSyncItem("AcGrabMartOrderMId").ToString())
                            .SetParameter("OrderId", drSyncItem("OrderId").ToString())
                            .SetParameter("AcGrabMartItemID", drSyncItem("AcGrabMartItemID").ToString())
                            .SetParameter("GrabMartItemID", drSyncItem("GrabMartItemID").ToString())
                            .SetParameter("AcStockID", drSyncItem("AcStockID").ToString())
                            .SetParameter("AcStockUOMID", drSyncItem("AcStockUOMID").ToString())
                            .SetParameter("ItemNo", drSyncItem("ItemNo").ToString())
                            .SetParameter("ItemStatus", drSyncItem("ItemStatus").ToString())
                            .SetParameter("OriQuantity", drSyncItem("OriQuantity").ToString())
                            .SetParameter("Quantity", drSyncItem("Quantity").ToString())
                            If Not IsDBNull(drSyncItem("Price")) Then
                                .SetParameter("Price", Convert.ToDecimal(drSyncItem("Price")))
                            Else
                                .SetParameter("Price", 0)
                            End If
                            If Not IsDBNull(drSyncItem("Tax")) Then
                                .SetParameter("Tax", Convert.ToDecimal(drSyncItem("Tax")))
                            Else
                                .SetParameter("Tax", 0)
                            End If
                            .SetParameter("Specifications", drSyncItem("Specifications").ToString())
                        End With
                        sbScript.AppendLine(scmdSyncItem.GenerateScript(scmdSyncItem.SQL))
                    Next

                    Dim scmdSelectItemModifier As New SmartCommand("Exec dbo.pfSyncAcGrabMartOrderItemModifierSelectByKey @AcGrabMartOrderMId#s, @OrderId#s")
                    scmdSelectItemModifier.SetParameter("AcGrabMartOrderMId", drData("AcGrabMartOrderMId").ToString())
                    scmdSelectItemModifier.SetParameter("OrderId", drData("OrderId").ToString())
                    Dim dtSyncOrderModifier As DataTable = scmdSelectItemModifier.ExecuteDataTable(eRscMaster)
                    If (dtSyncOrderModifier Is Nothing) Then
                        intCntSkipped += 1
                        GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("SKIP | {0} | modifier fetch failed, stays 'Failed' for the next run", GrabSyncLogger.DescribeOrder(drData, "AcGrabMartOrderMId")))
                        Continue For
                    End If
                    ' Counts are set only after both fetches succeed; they appear in the PUSH log
                    ' lines for this order.
                    intCntItems = dtSyncItem.Rows.Count
                    intCntModifiers = dtSyncOrderModifier.Rows.Count
                    For Each drSyncModifier As DataRow In dtSyncOrderModifier.Rows
                        ' Modifiers are fetched for the whole order rather than per item; each row
                        ' carries its own AcGrabMartOrderItemId and is appended after all items.
                        Dim scmdSyncOrderItemModifier As New SmartSQLClientCommand("Exec dbo.pfSyncAcGrabMartOrderItemModifier" & strAddNewUpdateProcSuffix & " @AcGrabMartOrderItemModifierId#s, @AcGrabMartOrderMId#s, @OrderId#s, @AcGrabMartOrderItemId#s, @ItemNo#s, @AcGrabMartModifierItemId#s, @AcStockID#s, @AcStockUOMID#s, @Quantity#s, @Price#n, @Tax#n ")
                        With scmdSyncOrderItemModifier
                            .SetParameter("AcGrabMartOrderItemModifierId", drSyncModifier("AcGrabMartOrderItemModifierId").ToString())
                            .SetParameter("AcGrabMartOrderMId", drSyncModifier("AcGrabMartOrderMId").ToString())
                            .SetParameter("OrderId", drSyncModifier("OrderId").ToString())
                            .SetParameter("AcGrabMartOrderItemId", drSyncModifier("AcGrabMartOrderItemId").ToString())
                            .SetParameter("ItemNo", drSyncModifier("ItemNo").ToString())
                            .SetParameter("AcGrabMartModifierItemId", drSyncModifier("AcGrabMartModifierItemId").ToString())
                            .SetParameter("AcStockID", drSyncModifier("AcStockID").ToString())
                            .SetParameter("AcStockUOMID", drSyncModifier("AcStockUOMID").ToString())
                            .SetParameter("Quantity", drSyncModifier("Quantity").ToString())
                            If Not IsDBNull(drSyncModifier("Price")) Then
                                .SetParameter("Price", Convert.ToDecimal(drSyncModifier("Price")))
                            Else
                                .SetParameter("Price", 0)
                            End If
                            If Not IsDBNull(drSyncModifier("Tax")) Then
                                .SetParameter("Tax", Convert.ToDecimal(drSyncModifier("Tax")))
                            Else
                                .SetParameter("Tax", 0)
                            End If
                        End With
                        sbScript.AppendLine(scmdSyncOrderItemModifier.GenerateScript(scmdSyncOrderItemModifier.SQL))
                    Next
                End With

                ' Closes the named transaction opened at the top; with XACT_ABORT on, an error
                ' before this line rolls everything back.
                sbScript.AppendLine("COMMIT TRAN POS_GRAB_MART_ORDER")

                'POS state before the push, captured for the log so a review can tell an
                'insert, a change, or a duplicate apart.
                Dim posBeforeGrabMart As GrabSyncLogger.POSOrderSnapshot = GrabSyncLogger.ReadPOSOrder("AcGrabMartOrderM", "AcGrabMartOrderMId", drData("AcGrabMartOrderMId").ToString())
                Dim eScriptError As New SmartAccErrMsgList
                Try
                    Dim scmdSyncExec As New SmartSQLClientCommand(sbScript.ToString())
                    ' The whole script runs as one batch; any error text or exception goes into
                    ' eScriptError, which later also collects status-update errors.
                    scmdSyncExec.ExecuteNonQueryCommand(eScriptError)
                Catch ex As Exception
                    eScriptError.Add(ex.ToString())
                End Try

                'Promote the status to Success only when the push ran and the order is
                'found in the POS. The update only matches a row still 'Failed' with the
                'same Stamp, so 0 affected rows means the order changed during the push.
                Dim blnPushOk As Boolean = (eScriptError.Count <= 0)
                Dim intAffectedRows As Integer = -1
                Dim posAfterGrabMart As GrabSyncLogger.POSOrderSnapshot = Nothing
                Dim blnPOSOrderMIdMissing As Boolean = False
                If blnPushOk Then
                    posAfterGrabMart = GrabSyncLogger.ReadPOSOrder("AcGrabMartOrderM", "AcGrabMartOrderMId", drData("AcGrabMartOrderMId").ToString())
                    ' Missing means the read worked and found no row. A failed read-back (ReadOk
                    ' False) does not count as missing, so the status update still runs.
                    blnPOSOrderMIdMissing = posAfterGrabMart.ReadOk AndAlso Not posAfterGrabMart.Found
                End If
                If blnPushOk AndAlso Not blnPOSOrderMIdMissing Then
                    ' The row must still be 'Failed' with the Stamp seen at select time. Example:
                    ' selected with Stamp 7; if it becomes 8 during the push, the update matches 0
                    ' rows and the status is left alone. A NULL Stamp is sent as 0 to match
                    ' IsNull(Stamp, 0).
                    Dim strWhereStillFailed As String = "Where AcGrabMartOrderMId=@AcGrabMartOrderMId#s And OrderId=@OrderId#s And SubmitToPosStatus='Failed' And IsNull(Stamp, 0)=@Stamp#n "
                    Dim scmdUpdate As SmartCommand
                    If blnHasPOSResponseMessage Then
                        ' Appends one history line: IsNull(NullIf(old, '') + CRLF, '') yields ''
                        ' for a NULL or empty history, so the first line has no leading break;
                        ' with old text 'A' the result is 'A', CRLF, then the new line.
                        scmdUpdate = New SmartCommand("Update AcGrabMartOrderM Set SubmitToPosStatus='Success', POSResponseMessage = IsNull(NullIf(POSResponseMessage, N'') + Char(13) + Char(10), N'') + @POSResponseLine#s " & strWhereStillFailed)
                    Else
                        scmdUpdate = New SmartCommand("Update AcGrabMartOrderM Set SubmitToPosStatus='Success' " & strWhereStillFailed)
                    End If
                    scmdUpdate.SetParameter("AcGrabMartOrderMId", drData("AcGrabMartOrderMId").ToString())
                    scmdUpdate.SetParameter("OrderId", drData("OrderId").ToString())
                    scmdUpdate.SetParameter("Stamp", If(IsDBNull(drData("Stamp")), 0, Convert.ToInt32(drData("Stamp"))))
                    If blnHasPOSResponseMessage Then
                        ' The history line holds the local time, the POS time and contents read
                        ' back, the POS database and the socket and run IDs, so each success can
                        ' be traced to one push.
                        scmdUpdate.SetParameter("POSResponseLine", String.Format("{0:yyyy-MM-dd HH:mm:ss} | ClientSocket | POSTED | POS time {1} | POS DB={2} | ClientSocket={3} run={4} | POS has {5}", DateTime.Now, If(posAfterGrabMart IsNot Nothing AndAlso posAfterGrabMart.POSTime.HasValue, posAfterGrabMart.POSTime.Value.ToString("yyyy-MM-dd HH:mm:ss"), "-"), GrabSyncLogger.DescribePOSDatabase(), SmartClientEmbeddedDB.Instance.AcClientSocketID, Me.SyncProcessBatchID, If(posAfterGrabMart IsNot Nothing, posAfterGrabMart.Text, "(not read)")))
                    End If
                    ' Errors from this update go into eScriptError too; since the push itself had
                    ' none, any entry now means the status update failed.
                    intAffectedRows = scmdUpdate.ExecuteNonQueryCommand(eScriptError)
                End If

                ' posAfterGrabMart is still Nothing when the push failed, so that case is
                ' described from the before snapshot alone.
                Dim strPOSChangeGrabMart As String = GrabSyncLogger.DescribePOSChange(posBeforeGrabMart, posAfterGrabMart)
                ' Branches are tested in this order and each order lands in exactly one: push
                ' error, missing on POS, status-update error, 0 rows matched, Success. Only the
                ' last two count as ok.
                If Not blnPushOk Then
                    intCntFailed += 1
                    GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("PUSH FAIL | {0} items={1} mods={2} | {3} | stays 'Failed' | {4}", GrabSyncLogger.DescribeOrder(drData, "AcGrabMartOrderMId"), intCntItems, intCntModifiers, strPOSChangeGrabMart, GrabSyncLogger.OneLine(eScriptError.Text)))
                ElseIf blnPOSOrderMIdMissing Then
                    intCntFailed += 1
                    GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("PUSH REPORTED OK BUT NOT FOUND IN POS | {0} items={1} mods={2} | {3} | stays 'Failed', re-pushed next run", GrabSyncLogger.DescribeOrder(drData, "AcGrabMartOrderMId"), intCntItems, intCntModifiers, strPOSChangeGrabMart))
                ElseIf eScriptError.Count > 0 Then
                    intCntFailed += 1
                    GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("PUSH OK, STATUS UPDATE FAILED | {0} items={1} mods={2} | {3} | stays 'Failed', re-pushed next run | {4}", GrabSyncLogger.DescribeOrder(drData, "AcGrabMartOrderMId"), intCntItems, intCntModifiers, strPOSChangeGrabMart, GrabSyncLogger.OneLine(eScriptError.Text)))
                ElseIf intAffectedRows = 0 Then
                    intCntOK += 1
                    GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("PUSH OK, ORDER CHANGED DURING PUSH | {0} items={1} mods={2} | {3} | status left to the WebAPI, re-pushed next run if still 'Failed'", GrabSyncLogger.DescribeOrder(drData, "AcGrabMartOrderMId"), intCntItems, intCntModifiers, strPOSChangeGrabMart))
                Else
                    intCntOK += 1
                    GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("PUSH OK | {0} items={1} mods={2} | {3} | SubmitToPosStatus=Success", GrabSyncLogger.DescribeOrder(drData, "AcGrabMartOrderMId"), intCntItems, intCntModifiers, strPOSChangeGrabMart))
                End If

                'A new, unfinished order that landed on the POS gets a TouchPOS nudge.
                If blnPushOk AndAlso posBeforeGrabMart.ReadOk AndAlso Not posBeforeGrabMart.Found AndAlso posAfterGrabMart IsNot Nothing AndAlso posAfterGrabMart.Found AndAlso Not IsGrabOrderFinished(drData("GrabOrderState").ToString()) Then
                    lstNudgeOrderMIds.Add(drData("AcGrabMartOrderMId").ToString())
                End If

                ' Push and status errors are copied to eRscMaster so the end log lists them; the
                ' loop continues with the next order.
                If eScriptError.Count > 0 Then
                    eRscMaster.Add(eScriptError.Text)
                End If
            Next

            'Nudge TouchPOS and play the new-order sound once for the new orders.
            If lstNudgeOrderMIds.Count > 0 Then
                ' Runs after the loop, so the notification writes and their pauses never delay a
                ' push.
                NotifyPOSForNewGrabMartOrders(lstNudgeOrderMIds)
            End If

            ' found counts every selected order; when the loop completes, ok + failed + skipped
            ' equals found.
            GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("END | found={0} ok={1} failed={2} skipped={3} elapsedMs={4}", dtServerData.Rows.Count, intCntOK, intCntFailed, intCntSkipped, swOverall.ElapsedMilliseconds))
            ' With errors, the collected error text goes into both the file log and the DB log;
            ' otherwise a plain end line is written.
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog(String.Format("End Grab Mart Order {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Grab Mart Order Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog(String.Format("End Grab Mart Order {0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Grab Mart Order Upload", SyncProcessBatchID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
            Else
                SmartFileLogger.Instance.WriteToLog("End Grab Mart Order", String.Format("{0} ({1})", "Grab Mart Order Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog("End Grab Mart Order", String.Format("{0} ({1})", "Grab Mart Order Upload", SyncProcessBatchID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
            End If

        Catch ex As Exception
            ' An exception ends the remaining loop; orders already handled keep their status, and
            ' the counters in the log line show how far the run got.
            eRscMaster.Add(ex.Message)
            GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("END WITH EXCEPTION | ok={0} failed={1} skipped={2} elapsedMs={3} | {4}", intCntOK, intCntFailed, intCntSkipped, swOverall.ElapsedMilliseconds, GrabSyncLogger.OneLine(ex.ToString())))
            If eRscMaster.Count > 0 Then
                SmartFileLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Grab Mart Order Upload", SyncProcessBatchID), "", "")
                SmartDBLogger.Instance.WriteToLog(String.Format("End{0}{1}", vbCrLf, eRscMaster.Text), String.Format("{0} ({1})", "Grab Mart Order Upload", SyncProcessBatchID), Me.AcClientSocketSyncID, Me.SyncProcessBatchID, False)
            End If
            ' Moves the bar to its maximum so the run shows as ended.
            Me.InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
        Finally
            ' Runs on every exit, including the version-gate and terminal-skip Exit Sub paths.
            Me.InvokeIfRequired_lblProgressStatus(lblProgressStatus, String.Format("Status:"))
            Application.DoEvents()
        End Try

    End Sub

    '============================================================================================================================
    'DoPromoteStrandedSubmittingOrders
    '============================================================================================================================
    'Orders left in 'Submitting' for more than 30 minutes (by EditDate) are set back
    'to 'Failed', so the next push re-sends them.
    Public Sub DoPromoteStrandedSubmittingOrders(ByRef eRscMaster As SmartAccErrMsgList)
        Try
            Dim scmdPromote As New SmartCommand("Update AcGrabMartOrderM Set SubmitToPosStatus='Failed' " &
                                                "Where SubmitToPosStatus='Submitting' " &
                                                "  And EditDate < DateAdd(Minute, -30, GetDate()) ")
            Dim eRscPromote As New SmartAccErrMsgList
            ' Errors stay in a local list first; only errors reach eRscMaster, and a run with zero
            ' matching rows logs nothing.
            Dim intAffectedRows As Integer = scmdPromote.ExecuteNonQueryCommand(eRscPromote)
            If eRscPromote.Count > 0 Then
                eRscMaster.Add(eRscPromote.Text)
            ElseIf intAffectedRows > 0 Then
                SmartFileLogger.Instance.WriteToLog(String.Format("Promoted {0} stranded 'Submitting' order(s) to 'Failed'", intAffectedRows.ToString()), String.Format("{0} ({1})", "Grab Mart Order Download", SyncProcessBatchID), "", "")
            End If
        Catch ex As Exception
            eRscMaster.Add(ex.Message)
        End Try
    End Sub

    'The order has left the delivery flow (DELIVERED, CANCELLED or FAILED), so it
    'needs no new-order notice.
    Private Shared Function IsGrabOrderFinished(ByVal grabOrderState As String) As Boolean
        ' Null becomes empty text, then trimmed and upper-cased, so ' delivered ' counts as
        ' finished and an empty state does not.
        Dim strState As String = If(grabOrderState, "").Trim().ToUpperInvariant()
        Return (strState = "DELIVERED" OrElse strState = "CANCELLED" OrElse strState = "FAILED")
    End Function

    'Folder of the TouchPOS for this terminal, from SysTerminalSetting.ProgramFilePath,
    'with the trailing "\". Returns Nothing (strSource says why) when the row or path
    'is missing or unreadable.
    Private Function ResolveTouchPOSDirectory(ByRef strSource As String) As String
        ' A null TerminalID is looked up as empty text.
        Dim strTerminal As String = If(SmartClientEmbeddedDB.Instance.TerminalID, "")
        Try
            Dim scmdTerminalSetting As New SmartSQLClientCommand("Select Top 1 * From SysTerminalSetting Where Terminal = @Terminal#s")
            scmdTerminalSetting.SetParameter("Terminal", strTerminal)
            Dim eRscTerminalSetting As New SmartAccErrMsgList
            Dim dtTerminalSetting As DataTable = scmdTerminalSetting.ExecuteDataTable(eRscTerminalSetting)
            ' Each failure path fills strSource and returns Nothing; the caller logs strSource and
            ' skips every nudge of the run.
            If dtTerminalSetting Is Nothing OrElse eRscTerminalSetting.Count > 0 Then
                strSource = "SysTerminalSetting read failed: " & GrabSyncLogger.OneLine(eRscTerminalSetting.Text)
                Return Nothing
            End If
            If dtTerminalSetting.Rows.Count = 0 Then
                strSource = "no SysTerminalSetting row for Terminal=" & strTerminal
                Return Nothing
            End If
            If Not dtTerminalSetting.Columns.Contains("ProgramFilePath") OrElse IsDBNull(dtTerminalSetting.Rows(0)("ProgramFilePath")) OrElse String.IsNullOrWhiteSpace(dtTerminalSetting.Rows(0)("ProgramFilePath").ToString()) Then
                strSource = "SysTerminalSetting.ProgramFilePath empty for Terminal=" & strTerminal
                Return Nothing
            End If
            Dim strProgramFilePath As String = dtTerminalSetting.Rows(0)("ProgramFilePath").ToString().Trim()
            ' ProgramFilePath names a program file, and its folder is used. Example:
            ' 'C:\Pos\App.exe' gives 'C:\Pos', then 'C:\Pos\'; for 'C:\App.exe' the folder is
            ' 'C:\', and TrimEnd keeps the result 'C:\' instead of a doubled backslash.
            Dim strFolder As String = IO.Path.GetDirectoryName(strProgramFilePath).TrimEnd("\"c) & "\"
            strSource = String.Format("SysTerminalSetting Terminal={0} ProgramFilePath={1}", strTerminal, strProgramFilePath)
            ' A different machine name only adds a warning to strSource; the folder is still
            ' returned and used as seen from this machine.
            If dtTerminalSetting.Columns.Contains("ProgramMachineName") AndAlso Not IsDBNull(dtTerminalSetting.Rows(0)("ProgramMachineName")) Then
                Dim strProgramMachineName As String = dtTerminalSetting.Rows(0)("ProgramMachineName").ToString().Trim()
                If strProgramMachineName <> "" AndAlso Not String.Equals(strProgramMachineName, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
                    strSource = strSource & String.Format(" - WARNING: TouchPOS runs on {0}, this client socket on {1}", strProgramMachineName, Environment.MachineName)
                End If
            End If
            Return strFolder
        Catch ex As Exception
            strSource = "SysTerminalSetting read failed: " & GrabSyncLogger.OneLine(ex.Message)
            Return Nothing
        End Try
    End Function

    'Writes the .mo notification file once per new order, with a gap between writes,
    'then plays the new-order sound once. Best-effort, the sync already succeeded.
    Private Sub NotifyPOSForNewGrabMartOrders(ByVal lstOrderMIds As System.Collections.Generic.List(Of String))
        Try
            Dim strPOSDirectorySource As String = ""
            ' The folder is resolved once for all orders of this round.
            Dim strPOSDirectory As String = ResolveTouchPOSDirectory(strPOSDirectorySource)
            If strPOSDirectory Is Nothing Then
                GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("NOTIFY SKIPPED | {0} new order(s) | TouchPOS folder unknown: {1}", lstOrderMIds.Count, strPOSDirectorySource))
                Exit Sub
            End If
            GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("NOTIFY | POSDirectory={0} ({1})", strPOSDirectory, strPOSDirectorySource))
            ' Example: folder 'C:\Pos\' gives 'C:\Pos\OnlineOrderNotification\GrabMartOrder.mo'.
            Dim strTargetFile As String = IO.Path.Combine(strPOSDirectory, GrabMartNotifyRelativePath)
            For intOrderIndex As Integer = 0 To lstOrderMIds.Count - 1
                Dim strOrderMId As String = lstOrderMIds(intOrderIndex)
                Dim strMOLog As String
                Try
                    ' The file is only overwritten, never created; when it is absent, that order
                    ' gets no nudge and the loop goes on.
                    If IO.File.Exists(strTargetFile) Then
                        'A gap between writes so each .mo write is its own trigger.
                        If intOrderIndex > 0 Then System.Threading.Thread.Sleep(GrabMartNotifyGapMs)
                        ' Each write replaces the content, so after the loop the file holds only
                        ' the last order's MId and time.
                        IO.File.WriteAllText(strTargetFile, String.Format("Order Number: {0}. Date: {1}", strOrderMId, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")))
                        strMOLog = ".mo written"
                    Else
                        strMOLog = ".mo skipped (file not found: " & strTargetFile & ")"
                    End If
                Catch ex As Exception
                    ' A failed write is logged for that order, and the next order is still tried.
                    strMOLog = ".mo failed: " & GrabSyncLogger.OneLine(ex.Message)
                End Try
                'One line per trigger file, so each nudge is traceable to its order.
                GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("NOTIFY | OrderMId={0} | {1}", strOrderMId, strMOLog))
            Next
            'The notification sound plays once for all new orders of this round.
            Dim strSound As String
            Try
                ' Sound needs the flag to be exactly 'Y' after trimming and the file to exist;
                ' each miss is logged with its reason.
                Dim scmdSysSetting As New SmartSQLClientCommand("Select Top 1 GrabMartOrderIsEnableSoundNotification, GrabMartOrderSoundNotificationFilePath From SysSetting")
                Dim eRscSysSetting As New SmartAccErrMsgList
                Dim dtSysSetting As DataTable = scmdSysSetting.ExecuteDataTable(eRscSysSetting)
                If dtSysSetting Is Nothing OrElse eRscSysSetting.Count > 0 OrElse dtSysSetting.Rows.Count = 0 Then
                    ' An empty SysSetting table is reported with the same 'read failed' wording,
                    ' with empty error text.
                    strSound = "sound skipped (SysSetting read failed: " & GrabSyncLogger.OneLine(eRscSysSetting.Text) & ")"
                ElseIf dtSysSetting.Rows(0)("GrabMartOrderIsEnableSoundNotification").ToString().Trim() <> "Y" Then
                    strSound = "sound disabled in SysSetting"
                Else
                    Dim strSoundFilePath As String = dtSysSetting.Rows(0)("GrabMartOrderSoundNotificationFilePath").ToString().Trim()
                    If Not IO.File.Exists(strSoundFilePath) Then
                        strSound = "sound skipped (file not found: " & strSoundFilePath & ")"
                    Else
                        _grabSoundPlayer = New System.Media.SoundPlayer(strSoundFilePath)
                        ' Play returns without waiting for the sound to end; each round replaces
                        ' the previous player in the shared field.
                        _grabSoundPlayer.Play()
                        strSound = "sound played: " & strSoundFilePath
                    End If
                End If
            Catch ex As Exception
                strSound = "sound failed: " & GrabSyncLogger.OneLine(ex.Message)
            End Try
            GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, String.Format("NOTIFY | {0} new order(s) | {1}", lstOrderMIds.Count, strSound))
        Catch ex As Exception
            ' This Catch keeps notification errors from reaching SynchronizeData's own Catch,
            ' which would log the run as END WITH EXCEPTION after the orders were already pushed.
            GrabSyncLogger.Log("GrabMart", SyncProcessBatchID, "NOTIFY FAILED | " & GrabSyncLogger.OneLine(ex.ToString()))
        End Try
    End Sub

End Class
