' Pulls member-group promotion data for one location and date range from the server and mirrors it
' into the local SQL Server database, one table at a time, while driving a progress bar. Each
' stage reuses one SmartCommand to select rows with the same three filters, then upserts every
' returned row locally. Parents are written before the rows that carry their IDs, first for the
' Sch set and then for the Adh set. The per-item stock tables take a different path: the server
' builds a zip of XML, which is bulk copied into a staging table and swapped into the live table
' in one transaction. Errors from every step collect in the caller's eRscMaster; they do not stop
' later row upserts, but they skip the stock swaps and the final DeleteMemberGroupPlan call.
Imports System.Data.SqlClient
Imports ComponentSoft.Compression
Imports DevExpress.XtraEditors
Imports RemObjects.SDK.Types

Imports System.IO
Imports System.Text
Imports Atp.FileSystem
Partial Public Class SyncStockPromotion
	Inherits SmartSync

	''' <summary>
	''' Runs the whole sync in a fixed order: plan, Sch header, Sch days, Sch batches, Sch member
	''' groups, Sch stock groups, Sch stock, then the same sequence for Adh, then
	''' DeleteMemberGroupPlan. eRscMaster is passed ByRef and is only appended to here, so any
	''' message already in it on entry also suppresses both stock swaps and the delete step.
	''' pbarMaster is shared by every stage and has its range reset at the start of each one.
	''' dtDateFrom and dtDateTo are forwarded unchanged to every server select.
	''' </summary>
	Public Sub DoPromotionMemberGroup(ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, ByVal strLocationID As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date)
		' These named tables keep each stage's result after the scratch variables are reassigned,
		' because DeleteMemberGroupPlan receives all of them together at the end.
		Dim dtPromoPlan As New DataTable
		Dim dtSchPromoM As New DataTable
		Dim dtSchPromoDay As New DataTable
		Dim dtSchPromoMBatch As New DataTable
		Dim dtSchMemGrp As New DataTable
		Dim dtSchStockGroup As New DataTable
		Dim dtSchStock As New DataTable

		' The Ad-suffixed tables and the dtAdh tables hold the Adh counterparts of the Sch tables
		' above and are filled the same way.
		Dim dtSchPromoMAd As New DataTable
		Dim dtSchPromoDayAd As New DataTable
		Dim dtSchPromoMBatchAd As New DataTable
		Dim dtAdhMemGrp As New DataTable
		Dim dtAdhStockGroup As New DataTable
		Dim dtAdhStock As New DataTable

		' Scratch references: each stage overwrites one of them with its select result and then
		' saves that same table into its named variable. The Adh stock-group stage reuses
		' dtSchPromoMainPlan rather than dtAdhPromoMainPlan.
		Dim dtSchPromoMainPlan As DataTable
		Dim dtAdhPromoMainPlan As DataTable

		' dcmd is built once and reused for every server select in the method; each stage replaces
		' its SQL and sets all three parameters again by name, so every select is filtered by the
		' same location and date range.
		Dim dcmd As New SmartCommand("Exec pfSyncAcPromotionMemberGroupPlanSelect @AcLocationID#s, @DateFrom#d, @DateTo#d ")
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		' The result is kept in the dtServerData member, and dtPromoPlan is assigned the same
		' DataTable reference rather than a copy.
		dtServerData = dcmd.ExecuteDataTable(eRscMaster)

		dtPromoPlan = dtServerData
		' Each stage starts the bar at 0 with a maximum equal to its row count, so with 40 plan
		' rows the bar fills on the 40th upsert; an empty result leaves it at 0 of 0.
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

		For Each drSchPromoM As DataRow In dtServerData.Rows
			' DoEvents pumps the window message queue so the bar repaints and the form stays
			' responsive while this loop blocks on each database call.
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			' Each row gets a fresh SqlCommand naming a stored procedure, and the Using block
			' disposes it after the call. Values go in straight from the DataRow, so a DBNull
			' column reaches the procedure as SQL NULL, and each value must convert to the
			' SqlDbType declared for its parameter.
			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanAddNewUpdateExists"

			Using cmd
				' Stored procedure parameters are bound by name, so each name here must match the
				' procedure's declaration exactly; their order does not matter.
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanID", SqlDbType.NVarChar).Value = drSchPromoM.Item("AcPromotionMemberGroupPlanID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanRefNo", SqlDbType.NVarChar).Value = drSchPromoM.Item("AcPromotionMemberGroupPlanRefNo")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanDesc", SqlDbType.NVarChar).Value = drSchPromoM.Item("AcPromotionMemberGroupPlanDesc")
				cmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = drSchPromoM.Item("AcCompanyID")
				cmd.Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = drSchPromoM.Item("PlanStartDate")
				cmd.Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = drSchPromoM.Item("PlanEndDate")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drSchPromoM.Item("CreateDate")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drSchPromoM.Item("CreateBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drSchPromoM.Item("EditDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drSchPromoM.Item("EditBy")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drSchPromoM.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				' Reading .Result blocks until the asynchronous call completes, so rows are
				' written strictly one after another in result order. A failing row adds its text
				' to eRscMaster and the loop moves on to the next row.
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next


		' Sch header rows carry AcPromotionMemberGroupPlanID, so they are written only after the
		' plan rows that own those IDs.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanSchPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtSchPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		' Saved before dtSchPromoMainPlan is reused by the next stage.
		dtSchPromoM = dtSchPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoMainPlan.Rows.Count)

		For Each drSchPromoM As DataRow In dtSchPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanSchPromoMAddNewUpdateExists"

			Using cmd
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanSchPromoMID", SqlDbType.NVarChar).Value = drSchPromoM.Item("AcPromotionMemberGroupPlanSchPromoMID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanSchPromoMDesc", SqlDbType.NVarChar).Value = drSchPromoM.Item("AcPromotionMemberGroupPlanSchPromoMDesc")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanID", SqlDbType.NVarChar).Value = drSchPromoM.Item("AcPromotionMemberGroupPlanID")
				' Start and end dates go as DateTime; the flag columns such as
				' SchPromoIsAllDayEvent are passed as text.
				cmd.Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = drSchPromoM.Item("SchPromoStartDate")
				cmd.Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = drSchPromoM.Item("SchPromoEndDate")
				cmd.Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = drSchPromoM.Item("SchPromoIsAllDayEvent")
				cmd.Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = drSchPromoM.Item("SchIsConfirmed")
				cmd.Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = drSchPromoM.Item("SchConfirmBy")
				cmd.Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = drSchPromoM.Item("SchConfirmDate")
				cmd.Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = drSchPromoM.Item("SchIsCanceled")
				cmd.Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = drSchPromoM.Item("SchCancelBy")
				cmd.Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = drSchPromoM.Item("SchCancelDate")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drSchPromoM.Item("CreateBy")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drSchPromoM.Item("CreateDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drSchPromoM.Item("EditBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drSchPromoM.Item("EditDate")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drSchPromoM.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next


		' Day rows carry both the plan ID and the Sch header ID, so this stage follows both of
		' those stages.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanSchPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtSchPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		dtSchPromoDay = dtSchPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoMainPlan.Rows.Count)

		For Each drSchPromoDay As DataRow In dtSchPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanSchPromoDayAddNewUpdateExists"

			Using cmd
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanSchPromoDayID", SqlDbType.NVarChar).Value = drSchPromoDay.Item("AcPromotionMemberGroupPlanSchPromoDayID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanID", SqlDbType.NVarChar).Value = drSchPromoDay.Item("AcPromotionMemberGroupPlanID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanSchPromoMID", SqlDbType.NVarChar).Value = drSchPromoDay.Item("AcPromotionMemberGroupPlanSchPromoMID")
				cmd.Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = drSchPromoDay.Item("IsPromoDay")
				cmd.Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = drSchPromoDay.Item("PromoDayCode")
				' PromoStartTime and PromoEndTime are passed as DateTime values, exactly as they
				' arrived from the server row.
				cmd.Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = drSchPromoDay.Item("PromoStartTime")
				cmd.Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = drSchPromoDay.Item("PromoEndTime")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drSchPromoDay.Item("CreateBy")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drSchPromoDay.Item("CreateDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drSchPromoDay.Item("EditBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drSchPromoDay.Item("EditDate")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drSchPromoDay.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next


		' Besides being upserted, this batch table later decides whether the Sch stock is
		' downloaded or the local Sch stock table is simply emptied.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanSchPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtSchPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		dtSchPromoMBatch = dtSchPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoMainPlan.Rows.Count)

		For Each drSchPromoMBatch As DataRow In dtSchPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			' Batch rows are not written through a stored procedure. This inline SQL inserts when
			' no row has the batch ID and otherwise updates every column of the row with that ID,
			' so running the sync twice with the same data still leaves one row per batch ID.
			' Parameters that appear in both branches are set once below.
			Dim cmd As New SmartSQLClientCommand("If Not Exists (Select 1 From AcPromotionMemberGroupPlanSchPromoMBatch Where AcPromotionMemberGroupPlanSchPromoMBatchID=@AcPromotionMemberGroupPlanSchPromoMBatchID#s) " +
											"Begin " +
											"Insert Into AcPromotionMemberGroupPlanSchPromoMBatch(AcPromotionMemberGroupPlanSchPromoMBatchID,AcPromotionMemberGroupPlanSchPromoMBatchRefNo,AcPromotionMemberGroupPlanSchPromoMBatchDesc, " +
											"AcPromotionMemberGroupPlanID,AcPromotionMemberGroupPlanSchPromoMID,IsApplyToAllMemberGroup,IsApplyToAllItem,MemberGroupDiscountType,MemberGroupDiscountValueLevel1,MemberGroupDiscountValueLevel2, " +
											"MemberGroupDiscountValueLevel3,MemberGroupDiscountValueLevel4,CreateBy,CreateDate,EditBy,EditDate,Stamp,BatchIsConfirmed,BatchConfirmDate,BatchConfirmBy,BatchIsCanceled," +
											"BatchCancelDate,BatchCancelBy,MemberGroupStockPromoType, MemberGroupLimitedQtyByMember,MemberGroupLimitedQtyByLocation,MemberGroupResetQtyByMember,MemberGroupResetQtyByLocation,MemberGroupIsEnableLimitedQty) " +
											"Select @AcPromotionMemberGroupPlanSchPromoMBatchID#s,@AcPromotionMemberGroupPlanSchPromoMBatchRefNo#s,@AcPromotionMemberGroupPlanSchPromoMBatchDesc#s,@AcPromotionMemberGroupPlanID#s,@AcPromotionMemberGroupPlanSchPromoMID#s, " +
											"@IsApplyToAllMemberGroup#s,@IsApplyToAllItem#s,@MemberGroupDiscountType#s,@MemberGroupDiscountValueLevel1#s,@MemberGroupDiscountValueLevel2#s,@MemberGroupDiscountValueLevel3#s,@MemberGroupDiscountValueLevel4#s,@CreateBy#s, " +
											"@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s,@BatchIsConfirmed#s,@BatchConfirmDate#t,@BatchConfirmBy#s,@BatchIsCanceled#s,@BatchCancelDate#t,@BatchCancelBy#s,@MemberGroupStockPromoType#s, @MemberGroupLimitedQtyByMember#n,@MemberGroupLimitedQtyByLocation#n,@MemberGroupResetQtyByMember#s,@MemberGroupResetQtyByLocation#s,@MemberGroupIsEnableLimitedQty#s " +
											"End " +
											"Else " +
											"Begin " +
											"Update AcPromotionMemberGroupPlanSchPromoMBatch Set AcPromotionMemberGroupPlanSchPromoMBatchRefNo=@AcPromotionMemberGroupPlanSchPromoMBatchRefNo#s,AcPromotionMemberGroupPlanSchPromoMBatchDesc=@AcPromotionMemberGroupPlanSchPromoMBatchDesc#s, " +
											"AcPromotionMemberGroupPlanID=@AcPromotionMemberGroupPlanID#s,AcPromotionMemberGroupPlanSchPromoMID=@AcPromotionMemberGroupPlanSchPromoMID#s,IsApplyToAllMemberGroup=@IsApplyToAllMemberGroup#s,IsApplyToAllItem=@IsApplyToAllItem#s, " +
											"MemberGroupDiscountType=@MemberGroupDiscountType#s,MemberGroupDiscountValueLevel1=@MemberGroupDiscountValueLevel1#s,MemberGroupDiscountValueLevel2=@MemberGroupDiscountValueLevel2#s,MemberGroupDiscountValueLevel3=@MemberGroupDiscountValueLevel3#s, " +
											"MemberGroupDiscountValueLevel4=@MemberGroupDiscountValueLevel4#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s,BatchIsConfirmed=@BatchIsConfirmed#s,BatchConfirmDate=@BatchConfirmDate#t, BatchConfirmBy=@BatchConfirmBy#s," +
											"BatchIsCanceled=@BatchIsCanceled#s,BatchCancelDate=@BatchCancelDate#t,BatchCancelBy=@BatchCancelBy#s,MemberGroupStockPromoType=@MemberGroupStockPromoType#s, MemberGroupLimitedQtyByMember=@MemberGroupLimitedQtyByMember#n,MemberGroupLimitedQtyByLocation=@MemberGroupLimitedQtyByLocation#n,MemberGroupResetQtyByMember=@MemberGroupResetQtyByMember#s,MemberGroupResetQtyByLocation=@MemberGroupResetQtyByLocation#s," +
											"MemberGroupIsEnableLimitedQty=@MemberGroupIsEnableLimitedQty#s Where AcPromotionMemberGroupPlanSchPromoMBatchID=@AcPromotionMemberGroupPlanSchPromoMBatchID#s " +
											"End")

			' Every value is turned into text with ToString before binding, so a DBNull column
			' becomes an empty string and dates and numbers take their current-culture text form.
			cmd.SetParameter("AcPromotionMemberGroupPlanSchPromoMBatchID", drSchPromoMBatch.Item("AcPromotionMemberGroupPlanSchPromoMBatchID").ToString)
			cmd.SetParameter("AcPromotionMemberGroupPlanSchPromoMBatchRefNo", drSchPromoMBatch.Item("AcPromotionMemberGroupPlanSchPromoMBatchRefNo").ToString)
			cmd.SetParameter("AcPromotionMemberGroupPlanSchPromoMBatchDesc", drSchPromoMBatch.Item("AcPromotionMemberGroupPlanSchPromoMBatchDesc").ToString)
			cmd.SetParameter("AcPromotionMemberGroupPlanID", drSchPromoMBatch.Item("AcPromotionMemberGroupPlanID").ToString)
			cmd.SetParameter("AcPromotionMemberGroupPlanSchPromoMID", drSchPromoMBatch.Item("AcPromotionMemberGroupPlanSchPromoMID").ToString)

			cmd.SetParameter("IsApplyToAllMemberGroup", drSchPromoMBatch.Item("IsApplyToAllMemberGroup").ToString)
			cmd.SetParameter("IsApplyToAllItem", drSchPromoMBatch.Item("IsApplyToAllItem").ToString)
			cmd.SetParameter("MemberGroupDiscountType", drSchPromoMBatch.Item("MemberGroupDiscountType").ToString)
			cmd.SetParameter("MemberGroupDiscountValueLevel1", drSchPromoMBatch.Item("MemberGroupDiscountValueLevel1").ToString)
			cmd.SetParameter("MemberGroupDiscountValueLevel2", drSchPromoMBatch.Item("MemberGroupDiscountValueLevel2").ToString)
			cmd.SetParameter("MemberGroupDiscountValueLevel3", drSchPromoMBatch.Item("MemberGroupDiscountValueLevel3").ToString)
			cmd.SetParameter("MemberGroupDiscountValueLevel4", drSchPromoMBatch.Item("MemberGroupDiscountValueLevel4").ToString)
			cmd.SetParameter("CreateBy", drSchPromoMBatch.Item("CreateBy").ToString)
			cmd.SetParameter("CreateDate", drSchPromoMBatch.Item("CreateDate").ToString)
			cmd.SetParameter("EditBy", drSchPromoMBatch.Item("EditBy").ToString)
			cmd.SetParameter("EditDate", drSchPromoMBatch.Item("EditDate").ToString)
			cmd.SetParameter("Stamp", drSchPromoMBatch.Item("Stamp").ToString)
			cmd.SetParameter("BatchIsConfirmed", drSchPromoMBatch.Item("BatchIsConfirmed").ToString)
			cmd.SetParameter("BatchConfirmDate", drSchPromoMBatch.Item("BatchConfirmDate").ToString)
			cmd.SetParameter("BatchConfirmBy", drSchPromoMBatch.Item("BatchConfirmBy").ToString)
			cmd.SetParameter("BatchIsCanceled", drSchPromoMBatch.Item("BatchIsCanceled").ToString)
			' An empty BatchCancelDate, which is what a DBNull cancel date turns into after
			' ToString, is replaced by the literal 1900-01-01 so the date parameter receives a
			' parseable value; a real cancel date is sent as its text.
			If drSchPromoMBatch.Item("BatchCancelDate").ToString = String.Empty Then
				cmd.SetParameter("BatchCancelDate", "1900-01-01")
			Else
				cmd.SetParameter("BatchCancelDate", drSchPromoMBatch.Item("BatchCancelDate").ToString)
			End If
			cmd.SetParameter("BatchCancelBy", drSchPromoMBatch.Item("BatchCancelBy").ToString)
			cmd.SetParameter("MemberGroupStockPromoType", drSchPromoMBatch.Item("MemberGroupStockPromoType").ToString)

			' The limit columns are copied from the row only when MemberGroupIsEnableLimitedQty is
			' the string "Y". Any other value sends 0, 0, "N", "N": a row with flag "N" and
			' MemberGroupLimitedQtyByMember 5 is stored with 0.
			If drSchPromoMBatch.Item("MemberGroupIsEnableLimitedQty").ToString = "Y" Then
				' CInt converts the raw item, so these columns must hold numeric values whenever
				' the flag is "Y"; a fractional value is rounded to the nearest integer, with
				' halves going to the even one, for example 2.5 becomes 2.
				cmd.SetParameter("MemberGroupLimitedQtyByMember", CInt(drSchPromoMBatch.Item("MemberGroupLimitedQtyByMember")))
				cmd.SetParameter("MemberGroupLimitedQtyByLocation", CInt(drSchPromoMBatch.Item("MemberGroupLimitedQtyByLocation")))
				cmd.SetParameter("MemberGroupResetQtyByMember", drSchPromoMBatch.Item("MemberGroupResetQtyByMember").ToString)
				cmd.SetParameter("MemberGroupResetQtyByLocation", drSchPromoMBatch.Item("MemberGroupResetQtyByLocation").ToString)
			Else
				cmd.SetParameter("MemberGroupLimitedQtyByMember", 0)
				cmd.SetParameter("MemberGroupLimitedQtyByLocation", 0)
				cmd.SetParameter("MemberGroupResetQtyByMember", "N")
				cmd.SetParameter("MemberGroupResetQtyByLocation", "N")
			End If
			' The flag itself is always stored as received, whatever branch was taken above.
			cmd.SetParameter("MemberGroupIsEnableLimitedQty", drSchPromoMBatch.Item("MemberGroupIsEnableLimitedQty").ToString)

			' Messages from this batch write are added straight to eRscMaster.
			cmd.ExecuteNonQueryCommandAsync(eRscMaster)
		Next

		' Sch member-group rows link an AcCusGroupID to a batch through the batch ID, so they come
		' after the batch stage.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanSchMemGrpSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtSchPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		dtSchMemGrp = dtSchPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoMainPlan.Rows.Count)

		For Each drSchMemGrp As DataRow In dtSchPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanSchMemGrpAddNewUpdateExists"

			Using cmd
				' Same row-by-row stored procedure pattern as the header and day stages, with
				' DBNull passed through as NULL.
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanSchMemGrpID", SqlDbType.NVarChar).Value = drSchMemGrp.Item("AcPromotionMemberGroupPlanSchMemGrpID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = drSchMemGrp.Item("AcPromotionMemberGroupPlanSchPromoMBatchID")
				cmd.Parameters.Add("@AcCusGroupID", SqlDbType.NVarChar).Value = drSchMemGrp.Item("AcCusGroupID")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drSchMemGrp.Item("CreateBy")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drSchMemGrp.Item("CreateDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drSchMemGrp.Item("EditBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drSchMemGrp.Item("EditDate")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drSchMemGrp.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next

		' Sch stock-group rows link an AcStockGroupID to both a plan and a batch, so they follow
		' both of those stages.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanSchStockGroupSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtSchPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		dtSchStockGroup = dtSchPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoMainPlan.Rows.Count)

		For Each drSchStockGroup As DataRow In dtSchPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanSchStockGroupAddNewUpdateExists"

			Using cmd
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanSchStockGroupID", SqlDbType.NVarChar).Value = drSchStockGroup.Item("AcPromotionMemberGroupPlanSchStockGroupID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanID", SqlDbType.NVarChar).Value = drSchStockGroup.Item("AcPromotionMemberGroupPlanID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = drSchStockGroup.Item("AcPromotionMemberGroupPlanSchPromoMBatchID")
				cmd.Parameters.Add("@AcStockGroupID", SqlDbType.NVarChar).Value = drSchStockGroup.Item("AcStockGroupID")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drSchStockGroup.Item("CreateBy")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drSchStockGroup.Item("CreateDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drSchStockGroup.Item("EditBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drSchStockGroup.Item("EditDate")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drSchStockGroup.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next

		' The Sch stock step runs only when nothing at all has been reported so far, including
		' messages present when the method was called.
		If eRscMaster.Count = 0 Then
			' With no Sch batches in range, the local Sch stock table is emptied with TRUNCATE
			' instead of downloading anything.
			If dtSchPromoMBatch.Rows.Count = 0 Then
				Dim cmd As New SmartSQLClientCommand("Truncate Table AcPromotionMemberGroupPlanSchStock")
				cmd.ExecuteNonQueryCommandAsync(eRscMaster)
			Else
				' dcmd is prepared here but not executed locally; its SQL is turned into a script
				' and run by the server when it builds the download file.
				dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanSchStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
				dcmd.SetParameter("AcLocationID", strLocationID)
				dcmd.SetParameter("DateFrom", dtDateFrom)
				dcmd.SetParameter("DateTo", dtDateTo)

				' A log entry marks the start of the Sch stock download.
				SmartFileLogger.Instance.WriteToLog("Start (Download)", "Promotion Member Download", "", "")
#Region "BulkCopy"
				InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
				' The maximum of 7 matches the seven increments that follow when the final swap
				' runs; the Finally block forces the bar to its maximum in every outcome,
				' including errors part way through.
				InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)

				' The bulk copy uses the SmartSQLClient connection. BulkCopyTimeout is in seconds,
				' so 18000 allows up to five hours. Rows land in the iCenter staging table, never
				' directly in the live stock table.
				Dim bulkCopy As New SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection) With {
					.BulkCopyTimeout = 18000,
			   .DestinationTableName = "iCenterAcPromotionMemberGroupPlanSchStock"}

				Try
					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' The GUID suffix gives each run its own file name, for example
					' "PromotionMember-" followed by a 36-character GUID. The same
					' FTargetDownloadFileID names the server zip, the local zip, the extracted XML
					' and every cleanup call, so it must not change before the Finally block runs.
					FTargetDownloadFileID = "PromotionMember-" & Guid.NewGuid.ToString()
					' The server compresses the script's result into a file named by the ID,
					' connecting with a rewritten connection string:
					' "MSSQL.NET?Server=A;Database=B;UserID=C" becomes "Data Source=A;Initial
					' Catalog=B;User ID=C", which are SqlClient keyword names.
					SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(dcmd.GenerateScript(dcmd.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

					' The local download folder is created on first use.
					If Not Directory.Exists(FTargetDownloadDirectory) Then
						Directory.CreateDirectory(FTargetDownloadDirectory)
					End If

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' The zip is fetched from the server by its ID plus ".zip"; when nothing comes
					' back, no local file is written.
					Dim bin As Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
					If bin IsNot Nothing Then
						' Paths are built by plain concatenation, so FTargetDownloadDirectory must
						' end with a path separator. FileMode.Create overwrites any existing file
						' with the same name.
						Using fs = New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
							bin.SaveToStream(fs)

							' Flush and Close are issued before the Using block disposes the
							' stream, so the zip is complete on disk before it is opened below.
							fs.Flush()
							fs.Close()
						End Using
					End If

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' The staging table is dropped and recreated right before loading, so it holds
					' only this run's rows.
					SmartSQLClient.Instance.DropAndCreateTableAcPromotionMemberGroupPlanSchStock()

					' Only entries matching *.xml are extracted into the download folder. The file
					' read next is expected to be named after the file ID with ".xml".
					Using z As New Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
						Dim options = New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
						z.ExtractAll(FTargetDownloadDirectory, options)
						z.Close()
					End Using

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' Create a new DataSet
					Using ds As New DataSet()
						' ReadXml builds the table from the XML itself. No ColumnMappings are set
						' on the bulk copy, so columns are matched by position, and the XML column
						' order must line up with the staging table.
						ds.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")

						' Bulk copy from memory into SQL Server
						Try
							bulkCopy.WriteToServer(ds.Tables(0))
						Catch ex As Exception
							' A bulk copy failure is recorded only when the table actually had
							' rows, so an empty download does not count as an error and still goes
							' on to the swap.
							If ds.Tables(0).Rows.Count <> 0 Then
								eRscMaster.Add(ex.ToString)
							End If
						End Try
					End Using

					' Two increments in a row keep the count at seven so the bar lines up with its
					' maximum.
					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' The live table is replaced only when no error has been recorded so far,
					' including a failed bulk copy.
					If eRscMaster.Count = 0 Then
						Dim Str As New StringBuilder

						' With XACT_ABORT ON inside BEGIN TRAN and COMMIT, a runtime error in the
						' insert rolls back the whole batch, TRUNCATE included, so the live table
						' keeps its previous rows instead of being left empty. NOCOUNT suppresses
						' row-count messages.
						Str.AppendLine("SET NOCOUNT ON")
						Str.AppendLine("SET XACT_ABORT ON")
						Str.AppendLine("BEGIN TRAN")

						Str.AppendLine("TRUNCATE Table AcPromotionMemberGroupPlanSchStock")

						' The insert and select column lists must stay in the same order; adding a
						' stock column means changing both lists and the staging table's layout.
						Str.AppendLine("Insert Into AcPromotionMemberGroupPlanSchStock")
						Str.AppendLine("(AcPromotionMemberGroupPlanSchStockID,AcPromotionMemberGroupPlanID,AcPromotionMemberGroupPlanSchPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValueLevel1,DiscountValueLevel2,DiscountValueLevel3,DiscountValueLevel4,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp,LimitedQtyByLocation, LimitedQtyByMember, ResetQtyByLocation, ResetQtyByMember)")
						Str.AppendLine("Select AcPromotionMemberGroupPlanSchStockID,AcPromotionMemberGroupPlanID,AcPromotionMemberGroupPlanSchPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValueLevel1,DiscountValueLevel2,DiscountValueLevel3,DiscountValueLevel4,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp,LimitedQtyByLocation, LimitedQtyByMember, ResetQtyByLocation, ResetQtyByMember")
						Str.AppendLine("From iCenterAcPromotionMemberGroupPlanSchStock")

						Str.AppendLine("COMMIT")

						Dim cmd As New SmartSQLClientCommand(Str.ToString)
						Dim eMsg As New SmartAccErrMsgList
						' The swap's messages are gathered in a local list and then added to
						' eRscMaster as a single text entry.
						cmd.ExecuteNonQueryCommandAsync(eMsg)

						InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
						Application.DoEvents()

						If eMsg.Count > 0 Then
							eRscMaster.Add(eMsg.Text)
						End If
					End If

				Catch ex As Exception
					' Any exception during download, extraction, reading or the swap is recorded
					' as its full text, and the method carries on with the Adh stages.
					eRscMaster.Add(ex.ToString)
				Finally
					' Cleanup runs whether the load succeeded or not: the bulk copy is closed, the
					' local zip and XML are deleted if present, and the server is asked to remove
					' its copy of the zip.
					bulkCopy.Close()
					bulkCopy = Nothing

					If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
						System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
					End If
					If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
						System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
					End If
					SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")

					' The bar is set to its maximum even when an exception cut the steps short.
					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
				End Try
#End Region
			End If
		End If
		' The Adh stages repeat the Sch pattern with Adh IDs and tables. They run even when the
		' Sch stages reported errors, because only the stock steps and the delete step check
		' eRscMaster.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanAdhPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtAdhPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		' Saved under its own name before dtAdhPromoMainPlan is reassigned by the next stage.
		dtSchPromoMAd = dtAdhPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhPromoMainPlan.Rows.Count)

		For Each drSchPromoMAd As DataRow In dtAdhPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanAdhPromoMAddNewUpdateExists"

			Using cmd
				' Same columns as the Sch header stage, except that the row ID is the Adh header
				' ID; SchPromo-named dates and flags are reused for Adh rows.
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanAdhPromoMID", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("AcPromotionMemberGroupPlanAdhPromoMID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanAdhPromoMDesc", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("AcPromotionMemberGroupPlanAdhPromoMDesc")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanID", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("AcPromotionMemberGroupPlanID")
				cmd.Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = drSchPromoMAd.Item("SchPromoStartDate")
				cmd.Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = drSchPromoMAd.Item("SchPromoEndDate")
				cmd.Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("SchPromoIsAllDayEvent")
				cmd.Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("SchIsConfirmed")
				cmd.Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("SchConfirmBy")
				cmd.Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = drSchPromoMAd.Item("SchConfirmDate")
				cmd.Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("SchIsCanceled")
				cmd.Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("SchCancelBy")
				cmd.Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = drSchPromoMAd.Item("SchCancelDate")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("CreateBy")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drSchPromoMAd.Item("CreateDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drSchPromoMAd.Item("EditBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drSchPromoMAd.Item("EditDate")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drSchPromoMAd.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next

		' Adh day rows reference both the plan ID and the Adh header ID, so they follow the Adh
		' header stage.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanAdhPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtAdhPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		dtSchPromoDayAd = dtAdhPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhPromoMainPlan.Rows.Count)

		For Each drSchPromoDayAd As DataRow In dtAdhPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanAdhPromoDayAddNewUpdateExists"

			Using cmd
				' Values go to the procedure unconverted, so DBNull times become NULL.
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanAdhPromoDayID", SqlDbType.NVarChar).Value = drSchPromoDayAd.Item("AcPromotionMemberGroupPlanAdhPromoDayID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanID", SqlDbType.NVarChar).Value = drSchPromoDayAd.Item("AcPromotionMemberGroupPlanID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanAdhPromoMID", SqlDbType.NVarChar).Value = drSchPromoDayAd.Item("AcPromotionMemberGroupPlanAdhPromoMID")
				cmd.Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = drSchPromoDayAd.Item("IsPromoDay")
				cmd.Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = drSchPromoDayAd.Item("PromoDayCode")
				cmd.Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = drSchPromoDayAd.Item("PromoStartTime")
				cmd.Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = drSchPromoDayAd.Item("PromoEndTime")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drSchPromoDayAd.Item("CreateBy")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drSchPromoDayAd.Item("CreateDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drSchPromoDayAd.Item("EditBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drSchPromoDayAd.Item("EditDate")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drSchPromoDayAd.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next


		' The Adh batch table also decides whether the Adh stock is downloaded or the local Adh
		' stock table is truncated.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanAdhPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtAdhPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		dtSchPromoMBatchAd = dtAdhPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhPromoMainPlan.Rows.Count)

		For Each drSchPromoMBatchAd As DataRow In dtAdhPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			' Same insert-or-update SQL as the Sch batch stage, keyed on the Adh batch ID, so each
			' Adh batch ID ends up with exactly one local row.
			Dim cmd As New SmartSQLClientCommand("If Not Exists (Select 1 From AcPromotionMemberGroupPlanAdhPromoMBatch Where AcPromotionMemberGroupPlanAdhPromoMBatchID=@AcPromotionMemberGroupPlanAdhPromoMBatchID#s) " +
											"Begin " +
											"Insert Into AcPromotionMemberGroupPlanAdhPromoMBatch(AcPromotionMemberGroupPlanAdhPromoMBatchID,AcPromotionMemberGroupPlanAdhPromoMBatchRefNo,AcPromotionMemberGroupPlanAdhPromoMBatchDesc," +
											"AcPromotionMemberGroupPlanID,AcPromotionMemberGroupPlanAdhPromoMID,IsApplyToAllMemberGroup,IsApplyToAllItem,MemberGroupDiscountType,MemberGroupDiscountValueLevel1,MemberGroupDiscountValueLevel2,MemberGroupDiscountValueLevel3,MemberGroupDiscountValueLevel4,CreateBy,CreateDate,EditBy,EditDate,Stamp,BatchIsConfirmed,BatchConfirmDate,BatchConfirmBy,BatchIsCanceled,BatchCancelDate,BatchCancelBy,MemberGroupStockPromoType, MemberGroupLimitedQtyByMember,MemberGroupLimitedQtyByLocation,MemberGroupResetQtyByMember,MemberGroupResetQtyByLocation,MemberGroupIsEnableLimitedQty) " +
											"Select @AcPromotionMemberGroupPlanAdhPromoMBatchID#s,@AcPromotionMemberGroupPlanAdhPromoMBatchRefNo#s,@AcPromotionMemberGroupPlanAdhPromoMBatchDesc#s," +
											"@AcPromotionMemberGroupPlanID#s,@AcPromotionMemberGroupPlanAdhPromoMID#s,@IsApplyToAllMemberGroup#s,@IsApplyToAllItem#s,@MemberGroupDiscountType#s,@MemberGroupDiscountValueLevel1#s,@MemberGroupDiscountValueLevel2#s,@MemberGroupDiscountValueLevel3#s,@MemberGroupDiscountValueLevel4#s,@CreateBy#s," +
											"@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s,@BatchIsConfirmed#s,@BatchConfirmDate#t,@BatchConfirmBy#s,@BatchIsCanceled#s,@BatchCancelDate#t,@BatchCancelBy#s,@MemberGroupStockPromoType#s, @MemberGroupLimitedQtyByMember#n,@MemberGroupLimitedQtyByLocation#n,@MemberGroupResetQtyByMember#s,@MemberGroupResetQtyByLocation#s,@MemberGroupIsEnableLimitedQty#s " +
											"End " +
											"Else " +
											"Begin Update AcPromotionMemberGroupPlanAdhPromoMBatch Set AcPromotionMemberGroupPlanAdhPromoMBatchRefNo=@AcPromotionMemberGroupPlanAdhPromoMBatchRefNo#s,AcPromotionMemberGroupPlanAdhPromoMBatchDesc=@AcPromotionMemberGroupPlanAdhPromoMBatchDesc#s,AcPromotionMemberGroupPlanID=@AcPromotionMemberGroupPlanID#s,AcPromotionMemberGroupPlanAdhPromoMID=@AcPromotionMemberGroupPlanAdhPromoMID#s," +
											"IsApplyToAllMemberGroup=@IsApplyToAllMemberGroup#s,IsApplyToAllItem=@IsApplyToAllItem#s,MemberGroupDiscountType=@MemberGroupDiscountType#s,MemberGroupDiscountValueLevel1=@MemberGroupDiscountValueLevel1#s,MemberGroupDiscountValueLevel2=@MemberGroupDiscountValueLevel2#s,MemberGroupDiscountValueLevel3=@MemberGroupDiscountValueLevel3#s,MemberGroupDiscountValueLevel4=@MemberGroupDiscountValueLevel4#s,CreateBy=@CreateBy#s,CreateDate=@CreateDate#t,EditBy=@EditBy#s,EditDate=@EditDate#t," +
											"Stamp=@Stamp#s,BatchIsConfirmed=@BatchIsConfirmed#s,BatchConfirmDate=@BatchConfirmDate#t,BatchConfirmBy=@BatchConfirmBy#s,BatchIsCanceled=@BatchIsCanceled#s,BatchCancelDate=@BatchCancelDate#t,BatchCancelBy=@BatchCancelBy#s,MemberGroupStockPromoType=@MemberGroupStockPromoType#s, MemberGroupLimitedQtyByMember=@MemberGroupLimitedQtyByMember#n,MemberGroupLimitedQtyByLocation=@MemberGroupLimitedQtyByLocation#n,MemberGroupResetQtyByMember=@MemberGroupResetQtyByMember#s,MemberGroupResetQtyByLocation=@MemberGroupResetQtyByLocation#s,MemberGroupIsEnableLimitedQty=@MemberGroupIsEnableLimitedQty#s " +
											"Where AcPromotionMemberGroupPlanAdhPromoMBatchID=@AcPromotionMemberGroupPlanAdhPromoMBatchID#s " +
											"End")

			' All values are converted with ToString as in the Sch batch stage, so DBNull becomes
			' an empty string.
			cmd.SetParameter("AcPromotionMemberGroupPlanAdhPromoMBatchID", drSchPromoMBatchAd.Item("AcPromotionMemberGroupPlanAdhPromoMBatchID").ToString)
			cmd.SetParameter("AcPromotionMemberGroupPlanAdhPromoMBatchRefNo", drSchPromoMBatchAd.Item("AcPromotionMemberGroupPlanAdhPromoMBatchRefNo").ToString)
			cmd.SetParameter("AcPromotionMemberGroupPlanAdhPromoMBatchDesc", drSchPromoMBatchAd.Item("AcPromotionMemberGroupPlanAdhPromoMBatchDesc").ToString)
			cmd.SetParameter("AcPromotionMemberGroupPlanID", drSchPromoMBatchAd.Item("AcPromotionMemberGroupPlanID").ToString)
			cmd.SetParameter("AcPromotionMemberGroupPlanAdhPromoMID", drSchPromoMBatchAd.Item("AcPromotionMemberGroupPlanAdhPromoMID").ToString)

			cmd.SetParameter("IsApplyToAllMemberGroup", drSchPromoMBatchAd.Item("IsApplyToAllMemberGroup").ToString)
			cmd.SetParameter("IsApplyToAllItem", drSchPromoMBatchAd.Item("IsApplyToAllItem").ToString)
			cmd.SetParameter("MemberGroupDiscountType", drSchPromoMBatchAd.Item("MemberGroupDiscountType").ToString)
			cmd.SetParameter("MemberGroupDiscountValueLevel1", drSchPromoMBatchAd.Item("MemberGroupDiscountValueLevel1").ToString)
			cmd.SetParameter("MemberGroupDiscountValueLevel2", drSchPromoMBatchAd.Item("MemberGroupDiscountValueLevel2").ToString)
			cmd.SetParameter("MemberGroupDiscountValueLevel3", drSchPromoMBatchAd.Item("MemberGroupDiscountValueLevel3").ToString)
			cmd.SetParameter("MemberGroupDiscountValueLevel4", drSchPromoMBatchAd.Item("MemberGroupDiscountValueLevel4").ToString)
			cmd.SetParameter("CreateBy", drSchPromoMBatchAd.Item("CreateBy").ToString)
			cmd.SetParameter("CreateDate", drSchPromoMBatchAd.Item("CreateDate").ToString)
			cmd.SetParameter("EditBy", drSchPromoMBatchAd.Item("EditBy").ToString)
			cmd.SetParameter("EditDate", drSchPromoMBatchAd.Item("EditDate").ToString)
			cmd.SetParameter("Stamp", drSchPromoMBatchAd.Item("Stamp").ToString)
			cmd.SetParameter("BatchIsConfirmed", drSchPromoMBatchAd.Item("BatchIsConfirmed").ToString)
			cmd.SetParameter("BatchConfirmDate", drSchPromoMBatchAd.Item("BatchConfirmDate").ToString)
			cmd.SetParameter("BatchConfirmBy", drSchPromoMBatchAd.Item("BatchConfirmBy").ToString)
			cmd.SetParameter("BatchIsCanceled", drSchPromoMBatchAd.Item("BatchIsCanceled").ToString)
			' An empty cancel date becomes 1900-01-01, matching the Sch batch rule.
			If drSchPromoMBatchAd.Item("BatchCancelDate").ToString = String.Empty Then
				cmd.SetParameter("BatchCancelDate", "1900-01-01")
			Else
				cmd.SetParameter("BatchCancelDate", drSchPromoMBatchAd.Item("BatchCancelDate").ToString)
			End If
			cmd.SetParameter("BatchCancelBy", drSchPromoMBatchAd.Item("BatchCancelBy").ToString)
			cmd.SetParameter("MemberGroupStockPromoType", drSchPromoMBatchAd.Item("MemberGroupStockPromoType").ToString)

			' Limit values are taken from the row only when the flag is exactly "Y"; otherwise 0,
			' 0, "N", "N" are stored.
			If drSchPromoMBatchAd.Item("MemberGroupIsEnableLimitedQty").ToString = "Y" Then
				cmd.SetParameter("MemberGroupLimitedQtyByMember", CInt(drSchPromoMBatchAd.Item("MemberGroupLimitedQtyByMember")))
				cmd.SetParameter("MemberGroupLimitedQtyByLocation", CInt(drSchPromoMBatchAd.Item("MemberGroupLimitedQtyByLocation")))
				cmd.SetParameter("MemberGroupResetQtyByMember", drSchPromoMBatchAd.Item("MemberGroupResetQtyByMember").ToString)
				cmd.SetParameter("MemberGroupResetQtyByLocation", drSchPromoMBatchAd.Item("MemberGroupResetQtyByLocation").ToString)
			Else
				cmd.SetParameter("MemberGroupLimitedQtyByMember", 0)
				cmd.SetParameter("MemberGroupLimitedQtyByLocation", 0)
				cmd.SetParameter("MemberGroupResetQtyByMember", "N")
				cmd.SetParameter("MemberGroupResetQtyByLocation", "N")
			End If
			cmd.SetParameter("MemberGroupIsEnableLimitedQty", drSchPromoMBatchAd.Item("MemberGroupIsEnableLimitedQty").ToString)

			' Messages from this write are added directly to eRscMaster.
			cmd.ExecuteNonQueryCommandAsync(eRscMaster)
		Next

		' Adh member-group rows point at Adh batch IDs, so they follow the Adh batch stage.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanAdhMemGrpSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtAdhPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		dtAdhMemGrp = dtAdhPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtAdhPromoMainPlan.Rows.Count)

		For Each drAdhMemGrp As DataRow In dtAdhPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanAdhMemGrpAddNewUpdateExists"

			Using cmd
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanAdhMemGrpID", SqlDbType.NVarChar).Value = drAdhMemGrp.Item("AcPromotionMemberGroupPlanAdhMemGrpID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanAdhPromoMBatchID", SqlDbType.NVarChar).Value = drAdhMemGrp.Item("AcPromotionMemberGroupPlanAdhPromoMBatchID")
				cmd.Parameters.Add("@AcCusGroupID", SqlDbType.NVarChar).Value = drAdhMemGrp.Item("AcCusGroupID")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drAdhMemGrp.Item("CreateBy")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drAdhMemGrp.Item("CreateDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drAdhMemGrp.Item("EditBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drAdhMemGrp.Item("EditDate")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drAdhMemGrp.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next

		' The select result goes into dtSchPromoMainPlan, the Sch scratch reference, before being
		' saved as dtAdhStockGroup.
		dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanAdhStockGroupSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
		dcmd.SetParameter("AcLocationID", strLocationID)
		dcmd.SetParameter("DateFrom", dtDateFrom)
		dcmd.SetParameter("DateTo", dtDateTo)
		dtSchPromoMainPlan = dcmd.ExecuteDataTable(eRscMaster)

		dtAdhStockGroup = dtSchPromoMainPlan
		InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
		InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchPromoMainPlan.Rows.Count)

		For Each drAdhStockGroup As DataRow In dtSchPromoMainPlan.Rows
			InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
			Application.DoEvents()

			Dim cmd As New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "pfSyncAcPromotionMemberGroupPlanAdhStockGroupAddNewUpdateExists"

			Using cmd
				' Adh stock-group rows carry both the plan ID and the Adh batch ID.
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanAdhStockGroupID", SqlDbType.NVarChar).Value = drAdhStockGroup.Item("AcPromotionMemberGroupPlanAdhStockGroupID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanID", SqlDbType.NVarChar).Value = drAdhStockGroup.Item("AcPromotionMemberGroupPlanID")
				cmd.Parameters.Add("@AcPromotionMemberGroupPlanAdhPromoMBatchID", SqlDbType.NVarChar).Value = drAdhStockGroup.Item("AcPromotionMemberGroupPlanAdhPromoMBatchID")
				cmd.Parameters.Add("@AcStockGroupID", SqlDbType.NVarChar).Value = drAdhStockGroup.Item("AcStockGroupID")
				cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = drAdhStockGroup.Item("CreateBy")
				cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = drAdhStockGroup.Item("CreateDate")
				cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = drAdhStockGroup.Item("EditBy")
				cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = drAdhStockGroup.Item("EditDate")
				cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = drAdhStockGroup.Item("Stamp")
				Dim eMsg As New SmartAccErrMsgList
				eMsg = SmartSQLClient.Instance.ExecuteNonQueryAsync(cmd).Result
				If eMsg.Count > 0 Then
					eRscMaster.Add(eMsg.Text)
				End If
			End Using
		Next


		' The Adh stock step is skipped whenever any error has been recorded anywhere in the
		' method so far, Sch stages included.
		If eRscMaster.Count = 0 Then
			' With no Adh batches in range, the local Adh stock table is emptied instead of
			' downloaded.
			If dtSchPromoMBatchAd.Rows.Count = 0 Then
				Dim cmd As New SmartSQLClientCommand("Truncate Table AcPromotionMemberGroupPlanAdhStock")
				cmd.ExecuteNonQueryCommandAsync(eRscMaster)
			Else
				dcmd.SQL = "Exec pfSyncAcPromotionMemberGroupPlanAdhStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
				dcmd.SetParameter("AcLocationID", strLocationID)
				dcmd.SetParameter("DateFrom", dtDateFrom)
				dcmd.SetParameter("DateTo", dtDateTo)

				' This log entry is labelled "Promotion Member Adhoc Download", which tells it
				' apart from the Sch entry.
				SmartFileLogger.Instance.WriteToLog("Start (Download)", "Promotion Member Adhoc Download", "", "")
#Region "BulkCopy"
				InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
				' Seven steps again; the Finally block forces the bar to its maximum.
				InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)

				' Same five-hour timeout; the rows go into the Adh staging table.
				Dim bulkCopy As New SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection) With {
					.BulkCopyTimeout = 18000,
			   .DestinationTableName = "iCenterAcPromotionMemberGroupPlanAdhStock"}

				Try
					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' A distinct "PromotionMemberAdhoc-" prefix and a new GUID keep this run's
					' files apart from the Sch ones, although FTargetDownloadFileID is overwritten
					' on the instance.
					FTargetDownloadFileID = "PromotionMemberAdhoc-" & Guid.NewGuid.ToString()
					' Same connection-string keyword rewrite as the Sch download.
					SmartConnectionLib.Instance.SmartDynamicSQL.CompressDataToFile(dcmd.GenerateScript(dcmd.SQL, False), FTargetDownloadFileID, SmartConnectionLib.Instance.SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance.LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

					If Not Directory.Exists(FTargetDownloadDirectory) Then
						Directory.CreateDirectory(FTargetDownloadDirectory)
					End If

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' Fetched by the same ID plus ".zip"; a Nothing result means no local file is
					' written.
					Dim bin As Binary = SmartConnectionLib.Instance.SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")
					If bin IsNot Nothing Then
						Using fs = New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
							bin.SaveToStream(fs)

							fs.Flush()
							fs.Close()
						End Using
					End If

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' The Adh staging table is recreated empty before this run's rows are loaded
					' into it.
					SmartSQLClient.Instance.DropAndCreateTableAcPromotionMemberGroupPlanAdhStock()

					' Extracts only the *.xml entries next to the zip.
					Using z As New Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
						Dim options = New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", CType(2, ComponentSoft.IO.FileExistsResolveAction), CType(1, ComponentSoft.IO.SymlinksResolveAction), True)
						z.ExtractAll(FTargetDownloadDirectory, options)
						z.Close()
					End Using

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' Create a new DataSet
					Using ds As New DataSet()
						' The first table of the XML is bulk copied by column position into the
						' Adh staging table.
						ds.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")

						' Bulk copy from memory into SQL Server
						Try
							bulkCopy.WriteToServer(ds.Tables(0))
						Catch ex As Exception
							' As in the Sch stage, a failure is recorded only when there were rows
							' to copy.
							If ds.Tables(0).Rows.Count <> 0 Then
								eRscMaster.Add(ex.ToString)
							End If
						End Try
					End Using

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
					Application.DoEvents()

					' The live Adh table is replaced only if no error is recorded, including
					' errors from the Sch stages.
					If eRscMaster.Count = 0 Then
						Dim Str As New StringBuilder

						' Same single-transaction swap with XACT_ABORT as the Sch stock, so a
						' failed insert leaves the old Adh rows in place.
						Str.AppendLine("SET NOCOUNT ON")
						Str.AppendLine("SET XACT_ABORT ON")
						Str.AppendLine("BEGIN TRAN")

						Str.AppendLine("TRUNCATE Table AcPromotionMemberGroupPlanAdhStock")

						' Both column lists must stay aligned with each other and with the staging
						' table.
						Str.AppendLine("Insert Into AcPromotionMemberGroupPlanAdhStock")
						Str.AppendLine("(AcPromotionMemberGroupPlanAdhStockID,AcPromotionMemberGroupPlanID,AcPromotionMemberGroupPlanAdhPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValueLevel1,DiscountValueLevel2,DiscountValueLevel3,DiscountValueLevel4,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp,LimitedQtyByLocation, LimitedQtyByMember, ResetQtyByLocation, ResetQtyByMember)")
						Str.AppendLine("Select AcPromotionMemberGroupPlanAdhStockID,AcPromotionMemberGroupPlanID,AcPromotionMemberGroupPlanAdhPromoMBatchID,AcCompanyID,StockBarcode,POSPrice,DiscountType,DiscountValueLevel1,DiscountValueLevel2,DiscountValueLevel3,DiscountValueLevel4,DiscountAmount,DiscountRoundingMethod,POSPromoPrice,CreateBy,CreateDate,EditBy,EditDate,Stamp,LimitedQtyByLocation, LimitedQtyByMember, ResetQtyByLocation, ResetQtyByMember")
						Str.AppendLine("From iCenterAcPromotionMemberGroupPlanAdhStock")

						Str.AppendLine("COMMIT")

						Dim cmd As New SmartSQLClientCommand(Str.ToString)
						Dim eMsg As New SmartAccErrMsgList
						' Swap messages are collected locally and then copied into eRscMaster.
						cmd.ExecuteNonQueryCommandAsync(eMsg)

						InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
						Application.DoEvents()

						If eMsg.Count > 0 Then
							eRscMaster.Add(eMsg.Text)
						End If
					End If
				Catch ex As Exception
					' Exceptions are recorded and the method continues to the final error check,
					' which they will then fail.
					eRscMaster.Add(ex.ToString)
				Finally
					' Same cleanup as the Sch block, run in every outcome: close the bulk copy,
					' delete local files, and remove the server zip.
					bulkCopy.Close()
					bulkCopy = Nothing

					If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then
						System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
					End If
					If System.IO.File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then
						System.IO.File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
					End If
					SmartConnectionLib.Instance.SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")

					InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
				End Try
#End Region
			End If
		End If

		' The delete step runs only if the entire sync, every stage of both sets, finished with no
		' recorded message.
		If eRscMaster.Count = 0 Then
			' Receives the eleven plan, header, day, batch, member-group and stock-group tables
			' downloaded in this run, along with the shared error list and progress bar; the stock
			' tables are not passed.
			DeleteMemberGroupPlan(dtPromoPlan, dtSchPromoM, dtSchPromoDay, dtSchPromoMBatch, dtSchMemGrp, dtSchStockGroup, dtSchPromoMAd, dtSchPromoDayAd, dtSchPromoMBatchAd, dtAdhMemGrp, dtAdhStockGroup, eRscMaster, pbarMaster)
		End If

	End Sub

End Class
