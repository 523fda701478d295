' Copies cash rebate promotion data for one location and date window from the source queried
' through SmartCommand into the database reached through SmartSQLClient. The work runs in four
' passes in a fixed order: plan headers, then schedule main records, then schedule day records,
' then schedule range records. The later passes carry the plan ID, and the day and range passes
' also carry the schedule main ID. Each pass selects rows with a stored procedure, then calls an
' add-or-update stored procedure once per row, resetting and advancing the shared progress bar.
' Every error goes into eRscMaster, and the four selected tables are kept for
' DeleteCashRebatePlan, which runs only if that list is still empty at the end.
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports SmartAccLibrary
Imports System.Data.OleDb
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class SyncStockPromotion
    Inherits SmartSync

    ''' <summary>
    ''' eRscMaster is ByRef and shared by all selects and upserts, so it collects every failure in
    ''' the run. The progress bar is reset at the start of each pass and shows only the current
    ''' pass. For example, with 40 plans and then 10 schedule rows, it runs from 0 to 40, and then
    ''' from 0 to 10.
    ''' </summary>
    Public Sub DoPromotionCashRebate(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, _
                              ByVal strLocationID As String, _
                              ByVal dtDateFrom As Date, ByVal dtDateTo As Date)

        ' These four tables each end up holding one pass's selected rows, because the initial
        ' empty table is replaced by the select result. They are kept so that the final delete
        ' step can see exactly what was synced.
        Dim dtCashRebatePlan As New DataTable
        Dim dtCashRebatePlanSchPromoM As New DataTable
        Dim dtCashRebatePlanSchPromoDay As New DataTable
        Dim dtCashRebatePlanSchPromoRange As New DataTable

        '---------------------------------------------------------------------------------
        ' Sync Cash Rebate Plan
        Dim com As New SmartCommand(String.Empty)

        ' One SmartCommand is reused for all four selects. Before each select, its SQL is replaced
        ' and the same three parameters are set again, so every pass filters on the same location
        ' and date window.
        com.SQL = "Exec pfSyncAcPromotionCashRebatePlanSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        com.SetParameter("AcLocationID", strLocationID)
        com.SetParameter("DateFrom", dtDateFrom)
        com.SetParameter("DateTo", dtDateTo)

        ' Passing eRscMaster here lets select failures count against the final delete check, just
        ' like upsert failures.
        Dim tb As DataTable = com.ExecuteDataTable(eRscMaster)
        dtCashRebatePlan = tb
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        ' The maximum equals the row count, so the bar fills exactly once per pass. With zero rows
        ' the loop body never runs and the bar stays at 0.
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tb.Rows.Count)

        For Each row As DataRow In tb.Rows
            ' The position is read back from the control and increased by one per row, so after
            ' the last row it equals Rows.Count.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Pending window messages are processed between rows so the progress bar repaints
            ' during a long pass.
            Application.DoEvents()

            Using cmd As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, _
                                                        .CommandText = "pfSyncAcPromotionCashRebatePlanAddNewUpdateExists"}
                ' Each column value is passed exactly as the select returned it. A DBNull column
                ' therefore reaches the procedure as SQL NULL, with no default substituted here.
                cmd.Parameters.Add("@AcPromotionCashRebatePlanID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanID")
                cmd.Parameters.Add("@AcPromotionCashRebatePlanRefNo", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanRefNo")
                cmd.Parameters.Add("@AcPromotionCashRebatePlanDesc", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanDesc")
                cmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = row("AcCompanyID")
                cmd.Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = row("PlanStartDate")
                cmd.Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = row("PlanEndDate")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row("Stamp")
                cmd.Parameters.Add("@IsMemberOnly", SqlDbType.NVarChar).Value = row("IsMemberOnly")

                Dim eRsc As New SmartAccErrMsgList
                ' Reading .Result blocks until the write finishes. Rows are therefore written
                ' strictly one after another, in the select's row order. The list created on the
                ' line above is replaced by the returned one.
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result

                ' A failed row does not stop the loop. Its message text is appended and the
                ' remaining rows are still written, so one bad row leaves the others synced.
                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using
        Next

        '---------------------------------------------------------------------------------
        ' Sync Cash Rebate Plan Schedule Promotion Main 
        com.SQL = "Exec pfSyncAcPromotionCashRebatePlanSchPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        com.SetParameter("AcLocationID", strLocationID)
        com.SetParameter("DateFrom", dtDateFrom)
        com.SetParameter("DateTo", dtDateTo)

        ' tb now points to a new table. The plan rows stay reachable through dtCashRebatePlan for
        ' the delete step.
        tb = com.ExecuteDataTable(eRscMaster)
        dtCashRebatePlanSchPromoM = tb
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tb.Rows.Count)

        For Each row As DataRow In tb.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using cmd As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, _
                                                        .CommandText = "pfSyncAcPromotionCashRebatePlanSchPromoMAddNewUpdateExists"}
                ' Schedule main rows reference plans by AcPromotionCashRebatePlanID, and the plans
                ' were written in the previous pass.
                cmd.Parameters.Add("@AcPromotionCashRebatePlanSchPromoMID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanSchPromoMID")
                cmd.Parameters.Add("@AcPromotionCashRebatePlanSchPromoMDesc", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanSchPromoMDesc")
                cmd.Parameters.Add("@AcPromotionCashRebatePlanID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanID")
                cmd.Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = row("SchPromoStartDate")
                cmd.Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = row("SchPromoEndDate")
                cmd.Parameters.Add("@SchPromoCashRebateType", SqlDbType.NVarChar).Value = row("SchPromoCashRebateType")
                cmd.Parameters.Add("@AcDiscountCode", SqlDbType.NVarChar).Value = row("AcDiscountCode")
                cmd.Parameters.Add("@AcPaymentcode", SqlDbType.NVarChar).Value = row("AcPaymentCode")
                cmd.Parameters.Add("@SchPromoDiscountType", SqlDbType.NVarChar).Value = row("SchPromoDiscountType")
                ' The discount value is sent as Decimal. The type and value columns are copied
                ' as-is, with no interpretation on this side.
                cmd.Parameters.Add("@SchPromoDiscountValue", SqlDbType.Decimal).Value = row("SchPromoDiscountValue")
                cmd.Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = row("SchPromoIsAllDayEvent")
                cmd.Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = row("SchIsConfirmed")
                cmd.Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = row("SchConfirmBy")
                cmd.Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = row("SchConfirmDate")
                cmd.Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = row("SchIsCanceled")
                cmd.Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = row("SchCancelBy")
                cmd.Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = row("SchCancelDate")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row("EditDate")
                ' Stamp is copied unchanged in every pass. How it is compared or used is left to
                ' the stored procedure.
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row("Stamp")

                Dim eRsc As New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result

                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using
        Next

        '---------------------------------------------------------------------------------
        ' Sync Cash Rebate Plan Schedule Promotion Day 
        com.SQL = "Exec pfSyncAcPromotionCashRebatePlanSchPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        com.SetParameter("AcLocationID", strLocationID)
        com.SetParameter("DateFrom", dtDateFrom)
        com.SetParameter("DateTo", dtDateTo)

        ' The same pattern repeats for day rows, and the progress bar is reset again for this
        ' pass.
        tb = com.ExecuteDataTable(eRscMaster)
        dtCashRebatePlanSchPromoDay = tb
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tb.Rows.Count)

        For Each row As DataRow In tb.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using cmd As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, _
                                                        .CommandText = "pfSyncAcPromotionCashRebatePlanSchPromoDayAddNewUpdateExists"}
                ' Day rows link to both the plan and the schedule main record, so they are synced
                ' after both parent passes.
                cmd.Parameters.Add("@AcPromotionCashRebatePlanSchPromoDayID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanSchPromoDayID")
                cmd.Parameters.Add("@AcPromotionCashRebatePlanID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanID")
                cmd.Parameters.Add("@AcPromotionCashRebatePlanSchPromoMID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanSchPromoMID")
                cmd.Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = row("IsPromoDay")
                cmd.Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = row("PromoDayCode")
                ' Start and end times are sent as full DateTime values, not as time-only types.
                cmd.Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = row("PromoStartTime")
                cmd.Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = row("PromoEndTime")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row("Stamp")

                Dim eRsc As New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result

                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using
        Next

        '---------------------------------------------------------------------------------
        ' Sync Cash Rebate Plan Schedule Promotion Range
        com.SQL = "Exec pfSyncAcPromotionCashRebatePlanSchPromoRangeSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        com.SetParameter("AcLocationID", strLocationID)
        com.SetParameter("DateFrom", dtDateFrom)
        com.SetParameter("DateTo", dtDateTo)

        ' This is the last pass. Its table becomes the fourth argument of the delete step.
        tb = com.ExecuteDataTable(eRscMaster)
        dtCashRebatePlanSchPromoRange = tb
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, tb.Rows.Count)

        For Each row As DataRow In tb.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Using cmd As New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure, _
                                                        .CommandText = "pfSyncAcPromotionCashRebatePlanSchPromoRangeAddNewUpdateExists"}
                ' Range rows, like day rows, carry both the plan ID and the schedule main ID.
                cmd.Parameters.Add("@AcPromotionCashRebatePlanSchPromoRangeID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanSchPromoRangeID")
                cmd.Parameters.Add("@AcPromotionCashRebatePlanID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanID")
                cmd.Parameters.Add("@AcPromotionCashRebatePlanSchPromoMID", SqlDbType.NVarChar).Value = row("AcPromotionCashRebatePlanSchPromoMID")
                ' The bill amount bounds and the discount value are sent as Decimal, and the
                ' procedure receives them unchanged.
                cmd.Parameters.Add("@BillAmountEffectiveFrom", SqlDbType.Decimal).Value = row("BillAmountEffectiveFrom")
                cmd.Parameters.Add("@BillAmountInvalidWhen", SqlDbType.Decimal).Value = row("BillAmountInvalidWhen")
                cmd.Parameters.Add("@DiscountType", SqlDbType.NVarChar).Value = row("DiscountType")
                cmd.Parameters.Add("@DiscountValue", SqlDbType.Decimal).Value = row("DiscountValue")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = row("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = row("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = row("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = row("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = row("Stamp")

                Dim eRsc As New SmartAccErrMsgList
                eRsc = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result

                If eRsc.Count > 0 Then
                    eRscMaster.Add(eRsc.Text)
                End If

            End Using
        Next

        ' The check covers every message in eRscMaster, including select failures, upsert failures
        ' and any entries it held before this call. For example, one failed range upsert leaves
        ' Count at 1 and skips the delete entirely, so a partial sync never reaches it.
        If eRscMaster.Count = 0 Then
            ' The four selected tables are passed in pass order, together with the shared error
            ' list and progress bar, so any further errors from the delete step land in the same
            ' list.
            Call DeleteCashRebatePlan(eRscMaster, pbarMaster, dtCashRebatePlan, _
                                 dtCashRebatePlanSchPromoM, dtCashRebatePlanSchPromoDay, _
                                 dtCashRebatePlanSchPromoRange)

        End If

    End Sub

End Class
