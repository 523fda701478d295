' Copies range-quantity discount promotions for one location and date window from the server into
' the local database. Each of up to six server result sets is fetched with the shared
' SmartCommand, and each row is written locally through its own AddNewUpdateExists stored
' procedure, with the progress bar reset for every table. If nothing has failed so far, the local
' stock list for these promotions is rebuilt: it is either truncated or replaced from a zipped XML
' file loaded through a staging table. Every error is appended to eRscMaster rather than thrown,
' and each later phase runs only while that list is still empty.
Imports System.IO
Imports System.Data.SqlClient
Imports ComponentSoft.IO
Imports ComponentSoft.Compression
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports SmartAccLibrary.SmartAccErrMsg
Imports SmartAccLibrary.SmartAccFunction
Imports RemObjects.SDK
Imports RemObjects.SDK.Server
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Linq
Imports RemObjects.DataAbstract.Enums
Imports RemObjects.DataAbstract.Attributes
Imports ComponentSoft
Imports SmartCommonObject
Imports MDIMain
Imports SmartSQLEngine


Partial Public Class SyncStockPromotion
    Inherits SmartSync

#Region "New Structure Promotion Range Disc Plan"
    ''' <summary>
    ''' Tables go up in the order plans, schedules, schedule days, batches, member groups (only on
    ''' new enough versions), then ranges, and each later table carries IDs from an earlier one.
    ''' Errors are collected in eRscMaster, which is passed ByRef, so the caller's list grows. A
    ''' failed row does not stop the loop. A non-empty list skips the stock download and the final
    ''' DeleteRangeDiscPlan call.
    ''' </summary>
    Public Sub DoPromotionRangeQuantityDiscount(ByVal pbarMaster As ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal strLocationID As String, ByVal dtDateFrom As DateTime, ByVal dtDateTo As DateTime)

        ' dt is never filled here and reaches DeleteRangeDiscPlan as an empty table.
        Dim dt As New DataTable
        Dim dtPromotionRangeDiscPlan As New DataTable
        ' These tables keep each phase's server rows after dtSyncData is reassigned, so
        ' DeleteRangeDiscPlan can see every phase at the end.
        Dim dtPromotionRangeDiscPlanSchPromoM As New DataTable
        Dim dtPromotionRangeDiscPlanSchPromoDay As New DataTable
        Dim dtPromotionRangeDiscPlanSchPromoMBatch As New DataTable
        Dim dtPromotionRangeDiscPlanSchMemGrp As New DataTable

        Dim dtPromotionRangeDiscPlanSchRange As New DataTable

        ' SmartCommand's placeholders carry a type suffix after '#' (s for the location string, d
        ' for the dates). The same command object is reused for every later select by swapping its
        ' SQL and setting the same three values again.
        Dim cmdScript As New SmartCommand("Exec pfSyncAcPromotionRangeDiscPlanSelect @AcLocationID#s, @DateFrom#d, @DateTo#d ")
        cmdScript.SetParameter("AcLocationID", strLocationID)
        cmdScript.SetParameter("DateFrom", dtDateFrom)
        cmdScript.SetParameter("DateTo", dtDateTo)
        ' The result is stored in dtServerData, which is not declared in this method, so the plan
        ' rows remain visible to the rest of the class after the method returns.
        dtServerData = cmdScript.ExecuteDataTable(eRscMaster)


        '*Upload PromotionRangeDiscPlan 
        dtPromotionRangeDiscPlan = dtServerData
        ' Each phase restarts the bar at zero and sets its maximum to that phase's row count, so
        ' the bar shows progress per table, not for the whole sync. For example, 40 plan rows move
        ' it from 0 to 40.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtPromotionRangeDiscPlan.Rows.Count)

        Dim dtSyncData As DataTable
        For Each drPromotionRangeDiscPlan As DataRow In dtPromotionRangeDiscPlan.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets pending window messages run between rows, so the bar repaints during long
            ' uploads.
            Application.DoEvents()
            Using cmSQL As New SqlCommand
                cmSQL.CommandType = CommandType.StoredProcedure
                cmSQL.CommandText = "pfSyncAcPromotionRangeDiscPlanAddNewUpdateExists"
                With cmSQL
                    ' Values are passed straight from the DataRow, so a DBNull in the server row
                    ' reaches the procedure as SQL NULL. A column missing from the select result
                    ' throws here.
                    .Parameters.Add("@AcPromotionRangeDiscPlanID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlan.Item("AcPromotionRangeDiscPlanID")
                    .Parameters.Add("@AcPromotionRangeDiscPlanRefNo", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlan.Item("AcPromotionRangeDiscPlanRefNo")
                    .Parameters.Add("@AcPromotionRangeDiscPlanDesc", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlan.Item("AcPromotionRangeDiscPlanDesc")
                    .Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlan.Item("AcCompanyID")
                    .Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlan.Item("PlanStartDate")
                    .Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlan.Item("PlanEndDate")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlan.Item("CreateDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlan.Item("CreateBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlan.Item("EditDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlan.Item("EditBy")
                    ' Stamp is sent as an int alongside the audit columns, so the local row
                    ' receives the server's stamp as is.
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drPromotionRangeDiscPlan.Item("Stamp")
                    .Parameters.Add("@IsMemberOnly", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlan.Item("IsMemberOnly")
                End With
                Dim eRscUpdate As New SmartAccErrMsgList
                ' .Result blocks until the asynchronous call completes. The returned list replaces
                ' the empty one created on the line above.
                eRscUpdate = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmSQL).Result

                ' Only the combined text of this row's errors is added, as a single entry, so
                ' eRscMaster gains at most one entry per failed row.
                If eRscUpdate.Count > 0 Then
                    eRscMaster.Add(eRscUpdate.Text)
                End If
            End Using
        Next


        '*Upload PromotionRangeDiscPlanSchPromoM
        cmdScript.SQL = "Exec pfSyncAcPromotionRangeDiscPlanSchPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
        ' The SQL text was swapped just above. The parameter values are set again so this select
        ' uses the same location and date window as the plan select.
        cmdScript.SetParameter("AcLocationID", strLocationID)
        cmdScript.SetParameter("DateFrom", dtDateFrom)
        cmdScript.SetParameter("DateTo", dtDateTo)
        dtSyncData = cmdScript.ExecuteDataTable(eRscMaster)

        ' This table is kept for the final delete step. dtSyncData is overwritten by the next
        ' phase.
        dtPromotionRangeDiscPlanSchPromoM = dtSyncData
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSyncData.Rows.Count)
        For Each drPromotionRangeDiscPlanSchPromoM As DataRow In dtSyncData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Using cmSQL As New SqlCommand
                cmSQL.CommandType = CommandType.StoredProcedure
                cmSQL.CommandText = "pfSyncAcPromotionRangeDiscPlanSchPromoMAddNewUpdateExists"
                With cmSQL
                    ' Schedule rows link back to their plan through AcPromotionRangeDiscPlanID,
                    ' which is why plans are uploaded first.
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("AcPromotionRangeDiscPlanSchPromoMID")
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMDesc", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("AcPromotionRangeDiscPlanSchPromoMDesc")
                    .Parameters.Add("@AcPromotionRangeDiscPlanID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("AcPromotionRangeDiscPlanID")
                    .Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchPromoStartDate")
                    .Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchPromoEndDate")
                    .Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchPromoIsAllDayEvent")
                    .Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchIsConfirmed")
                    .Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchConfirmBy")
                    .Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchConfirmDate")
                    .Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchIsCanceled")
                    .Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchCancelBy")
                    .Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoM.Item("SchCancelDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoM.Item("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoM.Item("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoM.Item("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drPromotionRangeDiscPlanSchPromoM.Item("Stamp")
                End With
                Dim eRscUpdate As New SmartAccErrMsgList
                ' Same pattern as the plan loop: wait for the call, then fold any errors into
                ' eRscMaster and carry on with the next row.
                eRscUpdate = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmSQL).Result

                If eRscUpdate.Count > 0 Then
                    eRscMaster.Add(eRscUpdate.Text)
                End If
            End Using
        Next

        '*Upload PromotionRangeDiscPlanSchPromoDay
        cmdScript.SQL = "Exec pfSyncAcPromotionRangeDiscPlanSchPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        cmdScript.SetParameter("AcLocationID", strLocationID)
        cmdScript.SetParameter("DateFrom", dtDateFrom)
        cmdScript.SetParameter("DateTo", dtDateTo)
        dtSyncData = cmdScript.ExecuteDataTable(eRscMaster)

        dtPromotionRangeDiscPlanSchPromoDay = dtSyncData
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSyncData.Rows.Count)
        For Each drPromotionRangeDiscPlanSchPromoDay As DataRow In dtSyncData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Using cmSQL As New SqlCommand
                cmSQL.CommandType = CommandType.StoredProcedure
                cmSQL.CommandText = "pfSyncAcPromotionRangeDiscPlanSchPromoDayAddNewUpdateExists"
                With cmSQL
                    ' Day rows reference both the plan and the schedule, so both earlier phases
                    ' must have run.
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoDayID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoDay.Item("AcPromotionRangeDiscPlanSchPromoDayID")
                    .Parameters.Add("@AcPromotionRangeDiscPlanID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoDay.Item("AcPromotionRangeDiscPlanID")
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoDay.Item("AcPromotionRangeDiscPlanSchPromoMID")
                    .Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoDay.Item("IsPromoDay")
                    .Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoDay.Item("PromoDayCode")
                    .Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoDay.Item("PromoStartTime")
                    .Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoDay.Item("PromoEndTime")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoDay.Item("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoDay.Item("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoDay.Item("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoDay.Item("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drPromotionRangeDiscPlanSchPromoDay.Item("Stamp")
                End With
                Dim eRscUpdate As New SmartAccErrMsgList
                ' A failure here does not end the phase. Later rows and later phases still run,
                ' but the stock download and the deletion will be skipped.
                eRscUpdate = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmSQL).Result

                If eRscUpdate.Count > 0 Then
                    eRscMaster.Add(eRscUpdate.Text)
                End If
            End Using
        Next

        '*Upload PromotionRangeDiscPlanSchPromoMBatch
        cmdScript.SQL = "Exec pfSyncAcPromotionRangeDiscPlanSchPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        cmdScript.SetParameter("AcLocationID", strLocationID)
        cmdScript.SetParameter("DateFrom", dtDateFrom)
        cmdScript.SetParameter("DateTo", dtDateTo)
        dtSyncData = cmdScript.ExecuteDataTable(eRscMaster)

        dtPromotionRangeDiscPlanSchPromoMBatch = dtSyncData
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSyncData.Rows.Count)
        For Each drPromotionRangeDiscPlanSchPromoMBatch As DataRow In dtSyncData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Using cmSQL As New SqlCommand
                cmSQL.CommandType = CommandType.StoredProcedure
                cmSQL.CommandText = "pfSyncAcPromotionRangeDiscPlanSchPromoMBatchAddNewUpdateExists"
                With cmSQL
                    ' Batch rows reference the plan and schedule. Their row count later decides
                    ' whether the stock table is truncated or downloaded.
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("AcPromotionRangeDiscPlanSchPromoMBatchID")
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMBatchRefNo", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("AcPromotionRangeDiscPlanSchPromoMBatchRefNo")
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMBatchDesc", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("AcPromotionRangeDiscPlanSchPromoMBatchDesc")
                    .Parameters.Add("@AcPromotionRangeDiscPlanID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("AcPromotionRangeDiscPlanID")
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("AcPromotionRangeDiscPlanSchPromoMID")
                    .Parameters.Add("@BatchIsConfirmed", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("BatchIsConfirmed")
                    .Parameters.Add("@BatchConfirmBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("BatchConfirmBy")
                    .Parameters.Add("@BatchConfirmDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("BatchConfirmDate")
                    .Parameters.Add("@BatchIsCanceled", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("BatchIsCanceled")
                    .Parameters.Add("@BatchCancelBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("BatchCancelBy")
                    .Parameters.Add("@BatchCancelDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("BatchCancelDate")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("Stamp")

                    ' The versions are compared as text, character by character. For example,
                    ' "2024.1 Build 0005" passes, because '4' is greater than '3' at the fourth
                    ' character. Both the POS and DynaMod versions must pass before the extra
                    ' parameter is added.
                    If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0000" AndAlso
                       SmartUpdaterInfo.Instance.DynaModVersion >= "2023.3 Build 0000" Then
                        .Parameters.Add("@IsApplyToAllMemberGroup", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchPromoMBatch.Item("IsApplyToAllMemberGroup")
                    End If
                End With
                Dim eRscUpdate As New SmartAccErrMsgList
                eRscUpdate = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmSQL).Result

                If eRscUpdate.Count > 0 Then
                    eRscMaster.Add(eRscUpdate.Text)
                End If
            End Using
        Next

        ' This uses the same two-version test as the batch parameter above, so member-group rows
        ' are only uploaded when batches also carry IsApplyToAllMemberGroup. Otherwise
        ' dtPromotionRangeDiscPlanSchMemGrp stays an empty table.
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0000" AndAlso
           SmartUpdaterInfo.Instance.DynaModVersion >= "2023.3 Build 0000" Then
            '*Upload PromotionRangeDiscPlanSchMemGrp
            cmdScript.SQL = "Exec pfSyncAcPromotionRangeDiscPlanSchMemGrpSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
            cmdScript.SetParameter("AcLocationID", strLocationID)
            cmdScript.SetParameter("DateFrom", dtDateFrom)
            cmdScript.SetParameter("DateTo", dtDateTo)
            dtSyncData = cmdScript.ExecuteDataTable(eRscMaster)

            ' Member-group rows tie an AcCusGroupID to a batch through
            ' AcPromotionRangeDiscPlanSchPromoMBatchID, so they are sent after the batch phase.
            dtPromotionRangeDiscPlanSchMemGrp = dtSyncData
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSyncData.Rows.Count)
            For Each drPromotionRangeDiscPlanSchMemGrp As DataRow In dtSyncData.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()
                Using cmSQL As New SqlCommand
                    cmSQL.CommandType = CommandType.StoredProcedure
                    cmSQL.CommandText = "pfSyncAcPromotionRangeDiscPlanSchMemGrpAddNewUpdateExists"
                    With cmSQL
                        ' The upsert procedure receives both the member-group row's ID and its
                        ' batch ID.
                        .Parameters.Add("@AcPromotionRangeDiscPlanSchMemGrpID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchMemGrp.Item("AcPromotionRangeDiscPlanSchMemGrpID")
                        .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchMemGrp.Item("AcPromotionRangeDiscPlanSchPromoMBatchID")
                        .Parameters.Add("@AcCusGroupID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchMemGrp.Item("AcCusGroupID")
                        .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchMemGrp.Item("CreateBy")
                        .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchMemGrp.Item("CreateDate")
                        .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchMemGrp.Item("EditBy")
                        .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchMemGrp.Item("EditDate")
                        .Parameters.Add("@Stamp", SqlDbType.Int).Value = drPromotionRangeDiscPlanSchMemGrp.Item("Stamp")

                    End With
                    Dim eRscUpdate As New SmartAccErrMsgList
                    eRscUpdate = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmSQL).Result

                    If eRscUpdate.Count > 0 Then
                        eRscMaster.Add(eRscUpdate.Text)
                    End If
                End Using
            Next
        End If

        '*Upload PromotionRangeDiscPlanSchRange
        cmdScript.SQL = "Exec pfSyncAcPromotionRangeDiscPlanSchRangeSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        ' Ranges are uploaded whether or not the member-group phase ran.
        cmdScript.SetParameter("AcLocationID", strLocationID)
        cmdScript.SetParameter("DateFrom", dtDateFrom)
        cmdScript.SetParameter("DateTo", dtDateTo)
        dtSyncData = cmdScript.ExecuteDataTable(eRscMaster)

        dtPromotionRangeDiscPlanSchRange = dtSyncData
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSyncData.Rows.Count)
        For Each drPromotionRangeDiscPlanSchRange As DataRow In dtSyncData.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Using cmSQL As New SqlCommand
                cmSQL.CommandType = CommandType.StoredProcedure
                cmSQL.CommandText = "pfSyncAcPromotionRangeDiscPlanSchRangeAddNewUpdateExists"
                With cmSQL
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchRangeID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchRange.Item("AcPromotionRangeDiscPlanSchRangeID")
                    .Parameters.Add("@AcPromotionRangeDiscPlanID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchRange.Item("AcPromotionRangeDiscPlanID")
                    .Parameters.Add("@AcPromotionRangeDiscPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchRange.Item("AcPromotionRangeDiscPlanSchPromoMBatchID")
                    ' The range bounds and the discount value are sent as Decimal.
                    ' RangeDiscountType is a string that tells how RangeDiscountValue is applied.
                    .Parameters.Add("@RangeEffectiveFrom", SqlDbType.Decimal).Value = drPromotionRangeDiscPlanSchRange.Item("RangeEffectiveFrom")
                    .Parameters.Add("@RangeInvalidWhen", SqlDbType.Decimal).Value = drPromotionRangeDiscPlanSchRange.Item("RangeInvalidWhen")
                    .Parameters.Add("@RangeDiscountType", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchRange.Item("RangeDiscountType")
                    .Parameters.Add("@RangeDiscountValue", SqlDbType.Decimal).Value = drPromotionRangeDiscPlanSchRange.Item("RangeDiscountValue")
                    .Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchRange.Item("CreateBy")
                    .Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchRange.Item("CreateDate")
                    .Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drPromotionRangeDiscPlanSchRange.Item("EditBy")
                    .Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drPromotionRangeDiscPlanSchRange.Item("EditDate")
                    .Parameters.Add("@Stamp", SqlDbType.Int).Value = drPromotionRangeDiscPlanSchRange.Item("Stamp")
                End With
                Dim eRscUpdate As New SmartAccErrMsgList
                eRscUpdate = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmSQL).Result

                If eRscUpdate.Count > 0 Then
                    eRscMaster.Add(eRscUpdate.Text)
                End If
            End Using
        Next

        ' The stock list is only touched if every earlier select and upsert succeeded, so a
        ' partial upload never triggers a stock rebuild.
        If eRscMaster.Count = 0 Then
            ' With no batch rows in the window, nothing is downloaded and the local stock table is
            ' emptied instead.
            If dtPromotionRangeDiscPlanSchPromoMBatch.Rows.Count = 0 Then
                ' Truncate removes every row of AcPromotionRangeDiscPlanSchStock, not only those
                ' for this location.
                Dim cmdDeleteTable As New SmartSQLClientCommand("Truncate Table AcPromotionRangeDiscPlanSchStock")
                cmdDeleteTable.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                '*Download PromotionRangeDisc Stock
                cmdScript.SQL = "Exec pfSyncAcPromotionRangeDiscPlanSchStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
                ' The stock select is not run here. GenerateScript later turns this command into
                ' SQL text that the server runs when it builds the download file.
                cmdScript.SetParameter("AcLocationID", strLocationID)
                cmdScript.SetParameter("DateFrom", dtDateFrom)
                cmdScript.SetParameter("DateTo", dtDateTo)
                ' The start of the download is logged under the "Promotion Range Disc Download"
                ' heading.
                SmartFileLogger.Instance.WriteToLog("Start (Download)", "Promotion Range Disc Download", "", "")

                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
                ' The maximum is 7 because the try block below advances the bar exactly seven
                ' times when the download succeeds. The Finally block then jumps to the maximum
                ' anyway, so a shortened run still ends full.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)

                ' The bulk copy uses the existing local connection. Its timeout of 18000 seconds
                ' (five hours) allows very large stock lists.
                Dim sbcMaster As New SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
                sbcMaster.BulkCopyTimeout = 18000

                ' Rows first go into the staging table, not the live table, so the live stock list
                ' stays intact until the final transaction below.
                sbcMaster.DestinationTableName = "iCenterAcPromotionRangeDiscPlanSchStock"
                Try
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' A new GUID in the name keeps each run's zip and xml files separate on both
                    ' server and client, for example "PromotionRangeDisc-" followed by 36 GUID
                    ' characters.
                    FTargetDownloadFileID = "PromotionRangeDisc-" & Guid.NewGuid.ToString
                    ' The connection string is rewritten into SqlClient keywords before it is
                    ' passed. For example, "MSSQL.NET?Server=X;Database=Y;UserID=Z" becomes "Data
                    ' Source=X;Initial Catalog=Y;User ID=Z". The False argument goes to
                    ' GenerateScript together with the stock select.
                    SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(cmdScript.GenerateScript(cmdScript.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                    ' File paths are built by plain concatenation, so FTargetDownloadDirectory
                    ' must end with a path separator.
                    If Not Directory.Exists(FTargetDownloadDirectory) Then Directory.CreateDirectory(FTargetDownloadDirectory)
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' The server-side zip is fetched by the same ID plus ".zip". If nothing comes
                    ' back, no local zip is written, and the Zip constructor below is given a path
                    ' that does not exist.
                    Dim FStream As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
                    ' The stream is written to disk so the zip library can open it from a path.
                    If FStream IsNot Nothing Then
                        Using fileStream As New System.IO.FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                            FStream.SaveToStream(fileStream)
                            fileStream.Flush()
                            fileStream.Close()
                        End Using
                    End If
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    ' This runs before extraction and the bulk copy, which then write into
                    ' iCenterAcPromotionRangeDiscPlanSchStock.
                    SmartSQLClient.Instance.DropAndCreateTableAcPromotionRangeDiscPlanSchStock()

                    ' Only files matching *.xml are extracted, and existing files are overwritten,
                    ' so a leftover xml with the same name is replaced.
                    Using zipSource As New Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        Dim FOptions As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.Follow, True)
                        zipSource.ExtractAll(FTargetDownloadDirectory, FOptions)
                        zipSource.Close()
                    End Using
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()
                    Using ds As New DataSet
                        ' The extracted xml must have the same name as the download ID. Only its
                        ' first table is loaded into the staging table.
                        ds.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                        Try
                            ' A failed bulk copy is reported only if the loaded table has rows. An
                            ' error on an empty table is ignored, so an empty download still
                            ' counts as success.
                            sbcMaster.WriteToServer(ds.Tables(0))
                        Catch ex As Exception
                            If ds.Tables(0).Rows.Count <> 0 Then eRscMaster.Add(ex.ToString)
                        End Try
                    End Using
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()


                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The live table is replaced only if the bulk copy, and every earlier step,
                    ' added no error.
                    If eRscMaster.Count = 0 Then
                        Dim strSQL As New Text.StringBuilder
                        strSQL.AppendLine("SET NOCOUNT ON")
                        ' XACT_ABORT ON rolls back the whole transaction on any runtime error, so
                        ' the truncate is undone if the insert fails and the old stock rows
                        ' remain.
                        strSQL.AppendLine("SET XACT_ABORT ON")
                        strSQL.AppendLine("BEGIN TRAN")
                        ' The live table is emptied and refilled from staging inside one
                        ' transaction. The column list must match the staging table's columns by
                        ' name.
                        strSQL.AppendLine("TRUNCATE Table AcPromotionRangeDiscPlanSchStock")
                        strSQL.AppendLine("Insert Into AcPromotionRangeDiscPlanSchStock")
                        strSQL.AppendLine("(AcPromotionRangeDiscPlanSchStockID,AcPromotionRangeDiscPlanID,AcPromotionRangeDiscPlanSchPromoMBatchID,AcCompanyID,StockBarcode,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                        strSQL.AppendLine("Select AcPromotionRangeDiscPlanSchStockID,AcPromotionRangeDiscPlanID,AcPromotionRangeDiscPlanSchPromoMBatchID,AcCompanyID,StockBarcode,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                        strSQL.AppendLine("From iCenterAcPromotionRangeDiscPlanSchStock")
                        strSQL.AppendLine("COMMIT")

                        ' The whole batch is sent as a single command text, so the truncate and
                        ' insert succeed or fail together.
                        Dim cmd As New SmartSQLClientCommand(strSQL.ToString)
                        Dim eRscTrunInsert As New SmartAccErrMsgList
                        ' Errors from this step go into their own list first and are then merged
                        ' into eRscMaster as one entry.
                        cmd.ExecuteNonQueryCommandAsync(eRscTrunInsert)
                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()
                        If eRscTrunInsert.Count > 0 Then
                            eRscMaster.Add(eRscTrunInsert.Text)
                        End If
                    End If

                Catch ex As Exception
                    ' Any exception in the download steps becomes one entry in eRscMaster. This
                    ' also blocks the DeleteRangeDiscPlan call below.
                    eRscMaster.Add(ex.ToString())
                Finally
                    ' The bulk copy is closed on every path, including after an exception.
                    sbcMaster.Close()
                    sbcMaster = Nothing
                    ' Both local temporary files are removed whether or not the steps succeeded.
                    ' The existence checks allow for failures that happened before either file was
                    ' written.
                    If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")

                    ' The server copy of the zip is also asked to be removed, by the same ID.
                    SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")

                    ' Moving straight to the maximum shows the phase as finished, even when an
                    ' error cut the seven steps short.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try
            End If
        End If

        ' Deletion runs only if every upload and stock step succeeded. It receives every phase's
        ' server rows, so the local data can be compared with what the server sent.
        If eRscMaster.Count = 0 Then
            'Delete Promotion Range Plan
            Call DeleteRangeDiscPlan(eRscMaster, pbarMaster, dtPromotionRangeDiscPlan, dtPromotionRangeDiscPlanSchPromoM, dtPromotionRangeDiscPlanSchPromoDay, dtPromotionRangeDiscPlanSchPromoMBatch _
                       , dtPromotionRangeDiscPlanSchRange, dt, dtPromotionRangeDiscPlanSchMemGrp)

        End If

    End Sub
#End Region

End Class
