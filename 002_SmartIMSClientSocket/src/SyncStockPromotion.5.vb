' Downloads the mix-and-match promotion data for one location and date range from the server and
' writes it into the local database. Plans, scheme M rows, promo days and batches always sync, and
' member groups and ranges sync only when a version gate passes; each of these stages runs a
' select and then makes one upsert call per returned row. Stock rows take a different path: the
' server compresses the query result into a zip, and the client downloads it, extracts the XML,
' bulk-copies it into a staging table and swaps it into the main table in one transaction. Errors
' from every stage collect in the shared eRscMaster list, and the stock swap and the final
' DeleteMixMatchPlan pass run only while that list is still empty.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Partial Public Class SyncStockPromotion
    Inherits SmartSync

    ''' <summary>
    ''' Runs synchronously on the calling thread and keeps the UI alive with Application.DoEvents.
    ''' The same location and date range are passed to every select. eRscMaster is the single error
    ''' sink, and no step throws to the caller for a database failure.
    ''' </summary>
    Public Sub DoPromotionMixAndMatch(pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByRef eRscMaster As SmartAccErrMsgList, strLocationID As String, dtDateFrom As Date, dtDateTo As Date)
        'Promotion Mix And Match
        Dim dtPromotionMixMatchPlan As New DataTable
        ' Each of these tables keeps the server rows of one stage so they can be handed together
        ' to DeleteMixMatchPlan at the end. The member group and range tables stay empty when
        ' their version gate is false, and dtMixMatchPlanIDs is passed on without being filled
        ' here.
        Dim dtPromotionMixMatchPlanSchPromoM As New DataTable
        Dim dtPromotionMixMatchPlanSchPromoDay As New DataTable
        Dim dtPromotionMixMatchPlanSchPromoMBatch As New DataTable
        Dim dtPromotionMixMatchPlanSchMemGrp As New DataTable
        Dim dtPromotionMixMatchPlanSchRange As New DataTable
        Dim dtMixMatchPlanIDs As New DataTable

        'Mix And Match Plan
        Dim sscmdPromotionMixMatchPlan As New SmartCommand("Exec pfSyncAcPromotionMixMatchPlanSelect @AcLocationID#s, @DateFrom#d, @DateTo#d ")
        ' This one SmartCommand is reused for every later select: only its SQL changes, and the
        ' same three parameters are set again after each change.
        sscmdPromotionMixMatchPlan.SetParameter("AcLocationID", strLocationID)
        sscmdPromotionMixMatchPlan.SetParameter("DateFrom", dtDateFrom)
        sscmdPromotionMixMatchPlan.SetParameter("DateTo", dtDateTo)

        ' dtServerData is not a local, so this call replaces whatever the class member held
        ' before. The plan rows are also kept in dtPromotionMixMatchPlan for the delete pass.
        dtServerData = sscmdPromotionMixMatchPlan.ExecuteDataTable(eRscMaster)
        dtPromotionMixMatchPlan = dtServerData

        ' Every stage resets the bar to 0 and sets its maximum to that stage's row count, so each
        ' row moves it by one. With 40 plan rows, for example, the bar ends at 40 of 40.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtServerData.Rows.Count)

        Dim dtQueryResult As DataTable

        For Each dr As DataRow In dtServerData.Rows
            ' Position is read straight from the control while the write goes through the invoke
            ' helper. The new value is the current value plus one.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' The loop blocks until all rows are written, so pumping messages here is what lets
            ' the progress bar repaint.
            Application.DoEvents()

            ' A fresh command is built for every row, and the Using block disposes it once the
            ' call returns.
            Dim cmd As New SqlCommand()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcPromotionMixMatchPlanAddNewUpdateExists"

            Using cmd
                ' Column values are passed as stored in the row, so a DBNull column reaches the
                ' procedure as SQL NULL.
                cmd.Parameters.Add("@AcPromotionMixMatchPlanID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanID")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanRefNo", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanRefNo")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanDesc", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanDesc")
                cmd.Parameters.Add("@AcCompanyID", SqlDbType.NVarChar).Value = dr.Item("AcCompanyID")
                cmd.Parameters.Add("@PlanStartDate", SqlDbType.DateTime).Value = dr.Item("PlanStartDate")
                cmd.Parameters.Add("@PlanEndDate", SqlDbType.DateTime).Value = dr.Item("PlanEndDate")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr.Item("Stamp")
                cmd.Parameters.Add("@IsMemberOnly", SqlDbType.NVarChar).Value = dr.Item("IsMemberOnly")

                Dim eRscLocal As New SmartAccErrMsgList
                ' Result blocks until the call finishes, so rows are written one after another in
                ' server order. A failed row adds its text to eRscMaster and the loop moves on to
                ' the next row.
                eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If eRscLocal.Count > 0 Then
                    eRscMaster.Add(eRscLocal.Text)
                End If
            End Using
        Next


        'Mix and match Plan - Scheme M
        sscmdPromotionMixMatchPlan.SQL = "Exec pfSyncAcPromotionMixMatchPlanSchPromoMSelect @AcLocationID#s, @DateFrom#d, @DateTo#d"
        ' This stage runs after the plan loop, and each scheme M row carries the
        ' AcPromotionMixMatchPlanID of the plan written above.
        sscmdPromotionMixMatchPlan.SetParameter("AcLocationID", strLocationID)
        sscmdPromotionMixMatchPlan.SetParameter("DateFrom", dtDateFrom)
        sscmdPromotionMixMatchPlan.SetParameter("DateTo", dtDateTo)


        ' dtQueryResult is reassigned by each stage, so the result is copied into its own variable
        ' before the next select replaces it.
        dtQueryResult = sscmdPromotionMixMatchPlan.ExecuteDataTable(eRscMaster)
        dtPromotionMixMatchPlanSchPromoM = dtQueryResult

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtQueryResult.Rows.Count)

        For Each dr As DataRow In dtQueryResult.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cmd As New SqlCommand()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcPromotionMixMatchPlanSchPromoMAddNewUpdateExists"

            Using cmd
                ' The same per-row upsert pattern is used here, with the scheme's start, end,
                ' confirm and cancel dates passed as DateTime.
                cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoMID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoMID")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoMDesc", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoMDesc")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanID")
                cmd.Parameters.Add("@SchPromoStartDate", SqlDbType.DateTime).Value = dr.Item("SchPromoStartDate")
                cmd.Parameters.Add("@SchPromoEndDate", SqlDbType.DateTime).Value = dr.Item("SchPromoEndDate")
                cmd.Parameters.Add("@SchPromoIsAllDayEvent", SqlDbType.NVarChar).Value = dr.Item("SchPromoIsAllDayEvent")
                cmd.Parameters.Add("@SchIsConfirmed", SqlDbType.NVarChar).Value = dr.Item("SchIsConfirmed")
                cmd.Parameters.Add("@SchConfirmBy", SqlDbType.NVarChar).Value = dr.Item("SchConfirmBy")
                cmd.Parameters.Add("@SchConfirmDate", SqlDbType.DateTime).Value = dr.Item("SchConfirmDate")
                cmd.Parameters.Add("@SchIsCanceled", SqlDbType.NVarChar).Value = dr.Item("SchIsCanceled")
                cmd.Parameters.Add("@SchCancelBy", SqlDbType.NVarChar).Value = dr.Item("SchCancelBy")
                cmd.Parameters.Add("@SchCancelDate", SqlDbType.DateTime).Value = dr.Item("SchCancelDate")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr.Item("Stamp")

                Dim eRscLocal As New SmartAccErrMsgList
                eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If eRscLocal.Count > 0 Then
                    eRscMaster.Add(eRscLocal.Text)
                End If
            End Using
        Next


        'Mix and Match Plan Scheme Promo Day
        sscmdPromotionMixMatchPlan.SQL = "Exec pfSyncAcPromotionMixMatchPlanSchPromoDaySelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        ' Promo day rows refer to both a plan and a scheme M row, so they are synced after both of
        ' those stages.
        sscmdPromotionMixMatchPlan.SetParameter("AcLocationID", strLocationID)
        sscmdPromotionMixMatchPlan.SetParameter("DateFrom", dtDateFrom)
        sscmdPromotionMixMatchPlan.SetParameter("DateTo", dtDateTo)


        dtQueryResult = sscmdPromotionMixMatchPlan.ExecuteDataTable(eRscMaster)
        dtPromotionMixMatchPlanSchPromoDay = dtQueryResult

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtQueryResult.Rows.Count)

        For Each dr As DataRow In dtQueryResult.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cmd As New SqlCommand()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcPromotionMixMatchPlanSchPromoDayAddNewUpdateExists"

            Using cmd
                cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoDayID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoDayID")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanID")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoMID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoMID")
                cmd.Parameters.Add("@IsPromoDay", SqlDbType.NVarChar).Value = dr.Item("IsPromoDay")
                cmd.Parameters.Add("@PromoDayCode", SqlDbType.NVarChar).Value = dr.Item("PromoDayCode")
                ' The start and end times travel as DateTime parameters even though only the time
                ' part is named.
                cmd.Parameters.Add("@PromoStartTime", SqlDbType.DateTime).Value = dr.Item("PromoStartTime")
                cmd.Parameters.Add("@PromoEndTime", SqlDbType.DateTime).Value = dr.Item("PromoEndTime")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr.Item("Stamp")

                Dim eRscLocal As New SmartAccErrMsgList
                eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If eRscLocal.Count > 0 Then
                    eRscMaster.Add(eRscLocal.Text)
                End If
            End Using
        Next

        'Mix and Match Plan Scheme Batch (M)
        sscmdPromotionMixMatchPlan.SQL = "Exec pfSyncAcPromotionMixMatchPlanSchPromoMBatchSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
        ' Batch rows refer to a plan and a scheme M row. Member group and range rows fetched later
        ' refer back to a batch ID.
        sscmdPromotionMixMatchPlan.SetParameter("AcLocationID", strLocationID)
        sscmdPromotionMixMatchPlan.SetParameter("DateFrom", dtDateFrom)
        sscmdPromotionMixMatchPlan.SetParameter("DateTo", dtDateTo)


        dtQueryResult = sscmdPromotionMixMatchPlan.ExecuteDataTable(eRscMaster)
        dtPromotionMixMatchPlanSchPromoMBatch = dtQueryResult

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtQueryResult.Rows.Count)

        For Each dr As DataRow In dtQueryResult.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim cmd As New SqlCommand()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "pfSyncAcPromotionMixMatchPlanSchPromoMBatchAddNewUpdateExists"

            Using cmd
                cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoMBatchID")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoMBatchRefNo", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoMBatchRefNo")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoMBatchDesc", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoMBatchDesc")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanID")
                cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoMID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoMID")
                ' The quantity goes as Int and the discount value as Decimal. A value that cannot
                ' be converted fails when the command runs, and the error is recorded like any
                ' other.
                cmd.Parameters.Add("@MixMatchQty", SqlDbType.Int).Value = dr.Item("MixMatchQty")
                cmd.Parameters.Add("@MixMatchDiscountType", SqlDbType.NVarChar).Value = dr.Item("MixMatchDiscountType")
                cmd.Parameters.Add("@MixMatchDiscountValue", SqlDbType.Decimal).Value = dr.Item("MixMatchDiscountValue")
                cmd.Parameters.Add("@MixMatchDiscountMethod", SqlDbType.NVarChar).Value = dr.Item("MixMatchDiscountMethod")
                cmd.Parameters.Add("@BatchIsConfirmed", SqlDbType.NVarChar).Value = dr.Item("BatchIsConfirmed")
                cmd.Parameters.Add("@BatchConfirmBy", SqlDbType.NVarChar).Value = dr.Item("BatchConfirmBy")
                cmd.Parameters.Add("@BatchConfirmDate", SqlDbType.DateTime).Value = dr.Item("BatchConfirmDate")
                cmd.Parameters.Add("@BatchIsCanceled", SqlDbType.NVarChar).Value = dr.Item("BatchIsCanceled")
                cmd.Parameters.Add("@BatchCancelBy", SqlDbType.NVarChar).Value = dr.Item("BatchCancelBy")
                cmd.Parameters.Add("@BatchCancelDate", SqlDbType.DateTime).Value = dr.Item("BatchCancelDate")
                cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")
                cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr.Item("Stamp")


                ' Versions are compared as strings, character by character, so "2025.3 Build 0002"
                ' is at least "2025.3 Build 0001". The extra parameter is added only when both
                ' versions meet their minimum, and ToString sends a DBNull column as an empty
                ' string.
                If SmartUpdaterInfo.Instance().POSVersion >= "2025.3 Build 0001" AndAlso SmartUpdaterInfo.Instance().DynaModVersionWithHotfix >= "2025.3 Build 0000 Hotfix 0002" Then
                    cmd.Parameters.Add("@MixMatchDiscountOptionForFixedAmountMethod", SqlDbType.NVarChar).Value = dr.Item("MixMatchDiscountOptionForFixedAmountMethod").ToString
                End If

                ' This gate pairs a different POS minimum with DynaModVersion rather than
                ' DynaModVersionWithHotfix. The three flags are sent as text through ToString.
                If SmartUpdaterInfo.Instance().POSVersion >= "2025.2 Build 0010" AndAlso SmartUpdaterInfo.Instance().DynaModVersion >= "2025.3 Build 0000" Then
                    cmd.Parameters.Add("@MixMatchIsEnableLimitedQty", SqlDbType.NVarChar).Value = dr.Item("MixMatchIsEnableLimitedQty").ToString
                    cmd.Parameters.Add("@MixMatchLimitedQtyForMemberOnly", SqlDbType.NVarChar).Value = dr.Item("MixMatchLimitedQtyForMemberOnly").ToString
                    cmd.Parameters.Add("@MixMatchLimitedQtyForPromotionPeriodOnly", SqlDbType.NVarChar).Value = dr.Item("MixMatchLimitedQtyForPromotionPeriodOnly").ToString
                    ' A DBNull quantity is passed as SQL NULL, unlike the ToString reads above.
                    cmd.Parameters.Add("@MixMatchLimitedQty", SqlDbType.Int).Value = If(IsDBNull(dr.Item("MixMatchLimitedQty")), CObj(DBNull.Value), CObj(Convert.ToInt32(dr.Item("MixMatchLimitedQty"))))
                End If

                'This is for Member Monthly Bring Free
                If SmartUpdaterInfo.Instance().POSVersion >= "2023.3 Build 0000" AndAlso SmartUpdaterInfo.Instance().DynaModVersion >= "2023.3 Build 0000" Then

                    ' The member-group flag is passed as stored, so DBNull becomes SQL NULL. The
                    ' parameter exists only under the same gate that enables the member group
                    ' stage below.
                    cmd.Parameters.Add("@IsApplyToAllMemberGroup", SqlDbType.NVarChar).Value = dr.Item("IsApplyToAllMemberGroup")
                End If

                ' A failure on one batch row is recorded and the remaining batches are still
                ' written.
                Dim eRscLocal As New SmartAccErrMsgList
                eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                If eRscLocal.Count > 0 Then
                    eRscMaster.Add(eRscLocal.Text)
                End If
            End Using
        Next

        'Mix and Match Plan Scheme Member Group
        'This is for Member Monthly Bring Free
        If SmartUpdaterInfo.Instance().POSVersion >= "2023.3 Build 0000" AndAlso SmartUpdaterInfo.Instance().DynaModVersion >= "2023.3 Build 0000" Then
            ' When this gate fails, no member group rows are fetched and
            ' dtPromotionMixMatchPlanSchMemGrp stays empty for the delete pass.
            sscmdPromotionMixMatchPlan.SQL = "Exec pfSyncAcPromotionMixMatchPlanSchMemGrpSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
            sscmdPromotionMixMatchPlan.SetParameter("AcLocationID", strLocationID)
            sscmdPromotionMixMatchPlan.SetParameter("DateFrom", dtDateFrom)
            sscmdPromotionMixMatchPlan.SetParameter("DateTo", dtDateTo)

            dtQueryResult = sscmdPromotionMixMatchPlan.ExecuteDataTable(eRscMaster)
            dtPromotionMixMatchPlanSchMemGrp = dtQueryResult

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtQueryResult.Rows.Count)

            For Each dr As DataRow In dtQueryResult.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim cmd As New SqlCommand()
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "pfSyncAcPromotionMixMatchPlanSchMemGrpAddNewUpdateExists"

                Using cmd
                    ' Each member group row ties a batch ID to a customer group ID.
                    cmd.Parameters.Add("@AcPromotionMixMatchPlanSchMemGrpID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchMemGrpID")
                    cmd.Parameters.Add("@AcPromotionMixMatchPlanSchPromoMBatchID", SqlDbType.NVarChar).Value = dr.Item("AcPromotionMixMatchPlanSchPromoMBatchID")
                    cmd.Parameters.Add("@AcCusGroupID", SqlDbType.NVarChar).Value = dr.Item("AcCusGroupID")
                    cmd.Parameters.Add("@CreateBy", SqlDbType.NVarChar).Value = dr.Item("CreateBy")
                    cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = dr.Item("CreateDate")
                    cmd.Parameters.Add("@EditBy", SqlDbType.NVarChar).Value = dr.Item("EditBy")
                    cmd.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = dr.Item("EditDate")
                    cmd.Parameters.Add("@Stamp", SqlDbType.Int).Value = dr.Item("Stamp")

                    Dim eRscLocal As New SmartAccErrMsgList
                    eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                    If eRscLocal.Count > 0 Then
                        eRscMaster.Add(eRscLocal.Text)
                    End If
                End Using
            Next
        End If

        'Mix and Match Plan Scheme Range
        ' This is for Get X and Get Y
        If SmartUpdaterInfo.Instance().POSVersion >= "2023.2 Build 0000" AndAlso SmartUpdaterInfo.Instance().DynaModVersion >= "2023.2 Build 0000" Then
            ' Ranges have a lower version minimum than member groups, so on 2023.2 the range stage
            ' runs while the member group stage does not.
            sscmdPromotionMixMatchPlan.SQL = "Exec pfSyncAcPromotionMixMatchPlanSchRangeSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
            sscmdPromotionMixMatchPlan.SetParameter("AcLocationID", strLocationID)
            sscmdPromotionMixMatchPlan.SetParameter("DateFrom", dtDateFrom)
            sscmdPromotionMixMatchPlan.SetParameter("DateTo", dtDateTo)

            dtQueryResult = sscmdPromotionMixMatchPlan.ExecuteDataTable(eRscMaster)
            dtPromotionMixMatchPlanSchRange = dtQueryResult

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtQueryResult.Rows.Count)

            For Each dr As DataRow In dtQueryResult.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                ' Ranges are written by inline SQL rather than a stored procedure. The Update
                ' changes an existing row, and the Insert adds one only when no row has that ID.
                ' For an existing ID, one row is updated and none inserted; for a new ID, nothing
                ' is updated and one row is inserted.
                Dim sscmdPromotionMixMatchPlanSchRange As New SmartSQLClientCommand("Update AcPromotionMixMatchPlanSchRange Set MixMatchQty=@MixMatchQty#s,MixMatchDiscountType=@MixMatchDiscountType#s,MixMatchDiscountValue=@MixMatchDiscountValue#s,MixMatchDiscountMethod=@MixMatchDiscountMethod#s,EditBy=@EditBy#s,EditDate=@EditDate#t,Stamp=@Stamp#s Where AcPromotionMixMatchPlanSchRangeID=@AcPromotionMixMatchPlanSchRangeID#s; Insert Into AcPromotionMixMatchPlanSchRange(AcPromotionMixMatchPlanSchRangeID,AcPromotionMixMatchPlanID,AcPromotionMixMatchPlanSchPromoMBatchID,MixMatchQty,MixMatchDiscountType,MixMatchDiscountValue,MixMatchDiscountMethod,CreateBy,CreateDate,EditBy,EditDate,Stamp) Select @AcPromotionMixMatchPlanSchRangeID#s,@AcPromotionMixMatchPlanID#s,@AcPromotionMixMatchPlanSchPromoMBatchID#s,@MixMatchQty#s,@MixMatchDiscountType#s,@MixMatchDiscountValue#s,@MixMatchDiscountMethod#s,@CreateBy#s,@CreateDate#t,@EditBy#s,@EditDate#t,@Stamp#s Where Not Exists (Select 1 From AcPromotionMixMatchPlanSchRange Where AcPromotionMixMatchPlanSchRangeID = @AcPromotionMixMatchPlanSchRangeID#s)")
                sscmdPromotionMixMatchPlanSchRange.SetParameter("AcPromotionMixMatchPlanSchRangeID", dr.Item("AcPromotionMixMatchPlanSchRangeID").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("AcPromotionMixMatchPlanID", dr.Item("AcPromotionMixMatchPlanID").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("AcPromotionMixMatchPlanSchPromoMBatchID", dr.Item("AcPromotionMixMatchPlanSchPromoMBatchID").ToString)
                ' Every value, including quantities and the discount value, is passed as text
                ' through ToString.
                sscmdPromotionMixMatchPlanSchRange.SetParameter("MixMatchQty", dr.Item("MixMatchQty").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("MixMatchDiscountType", dr.Item("MixMatchDiscountType").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("MixMatchDiscountValue", dr.Item("MixMatchDiscountValue").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("MixMatchDiscountMethod", dr.Item("MixMatchDiscountMethod").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("CreateBy", dr.Item("CreateBy").ToString)
                ' Dates are turned into text by ToString, which follows the current culture's
                ' format.
                sscmdPromotionMixMatchPlanSchRange.SetParameter("CreateDate", dr.Item("CreateDate").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("EditBy", dr.Item("EditBy").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("EditDate", dr.Item("EditDate").ToString)
                sscmdPromotionMixMatchPlanSchRange.SetParameter("Stamp", dr.Item("Stamp").ToString)


                Dim cmd As New SqlCommand()
                cmd.CommandType = CommandType.Text
                ' GenerateScript builds the final SQL from the command's SQL and parameters, and
                ' that text is run as a plain text command.
                cmd.CommandText = sscmdPromotionMixMatchPlanSchRange.GenerateScript(sscmdPromotionMixMatchPlanSchRange.SQL)

                Using cmd
                    Dim eRscLocal As New SmartAccErrMsgList
                    eRscLocal = SmartSQLClient.Instance().ExecuteNonQueryAsync(cmd).Result
                    If eRscLocal.Count > 0 Then
                        eRscMaster.Add(eRscLocal.Text)
                    End If
                End Using
            Next
        End If


        'Mix and Match Plan Scheme Stock
        If eRscMaster.Count = 0 Then
            ' The stock stage runs only if every earlier stage finished without errors. With no
            ' batch rows in range, the local stock table is emptied instead of being downloaded.
            If dtPromotionMixMatchPlanSchPromoMBatch.Rows.Count = 0 Then
                Dim sscmdTruncate As New SmartSQLClientCommand("Truncate Table AcPromotionMixMatchPlanSchStock ")
                sscmdTruncate.ExecuteNonQueryCommandAsync(eRscMaster)
            Else
                ' The stock select is never run directly here. Its script is sent to the server,
                ' which compresses the result into a file.
                sscmdPromotionMixMatchPlan.SQL = "Exec pfSyncAcPromotionMixMatchPlanSchStockSelect @AcLocationID#s, @DateFrom#d, @DateTo#d "
                sscmdPromotionMixMatchPlan.SetParameter("AcLocationID", strLocationID)
                sscmdPromotionMixMatchPlan.SetParameter("DateFrom", dtDateFrom)
                sscmdPromotionMixMatchPlan.SetParameter("DateTo", dtDateTo)

                SmartFileLogger.Instance().WriteToLog("Start (Download)", "Promotion Mix Match Download", "", "")

                'This is additional with bulk insert
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)

                ' Seven steps advance the bar one each, at the steps numbered 2, 3, 4, 5, the
                ' unnamed step, 6.3 and after the swap. The Finally block then forces it to its
                ' maximum.
                InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, 7)

                ' The bulk copy uses the shared client connection and targets the staging table,
                ' not the main stock table.
                Dim bulkCopy = New SqlBulkCopy(SmartSQLClient.Instance.SmartSQLClientConnection)
                'Changing existing commandtimeout due to timeout error
                bulkCopy.BulkCopyTimeout = 18000

                bulkCopy.DestinationTableName = "iCenterAcPromotionMixMatchPlanSchStock"

                Try
                    ''Step 2 : Export the Data from Temporary Table
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' A new GUID gives each run its own file name. Because FTargetDownloadFileID
                    ' is a member, the Finally block can use it to remove the zip and XML.
                    FTargetDownloadFileID = "PromotionMixMatch-" & System.Guid.NewGuid.ToString

                    ' The connection string is rewritten into ADO.NET keywords, with Server
                    ' becoming Data Source, Database becoming Initial Catalog and UserID becoming
                    ' User ID.
                    SmartConnectionLib.Instance().SmartDynamicSQL.CompressDataToFile(sscmdPromotionMixMatchPlan.GenerateScript(sscmdPromotionMixMatchPlan.SQL, False), FTargetDownloadFileID,
                                                SmartConnectionLib.Instance().SmartLoginService.GetConnectionString(SmartClientEmbeddedDB.Instance().LastDatabaseName).Replace("MSSQL.NET?Server=", "Data Source=").Replace("Database=", "Initial Catalog=").Replace("UserID=", "User ID="))

                    'Step 3 : Download the Compress File from Server
                    If Not Directory.Exists(FTargetDownloadDirectory) Then
                        ' The download directory is created on first use. Its value is joined
                        ' directly to the file name, so it has to end with a path separator.
                        Directory.CreateDirectory(FTargetDownloadDirectory)
                    End If

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' If nothing is returned, no zip is written and opening it below fails. That
                    ' failure is caught by the outer Catch and recorded.
                    Dim bn As RemObjects.SDK.Types.Binary = SmartConnectionLib.Instance().SmartDynamicSQL.DownloadFile(FTargetDownloadFileID & ".zip")

                    If bn IsNot Nothing Then
                        Using fs As New FileStream(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip", FileMode.Create, FileAccess.Write)
                            bn.SaveToStream(fs)
                            fs.Flush()
                            fs.Close()
                        End Using
                    End If

                    'Step 4 : Decompress the Compress File
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The schema is recreated before extraction and bulk copy, so both steps work
                    ' against a fresh table definition.
                    SmartSQLClient.Instance().DropAndCreateTableAcPromotionMixMatchPlanSchStock()  'to re-create schema

                    ''--- Extract the File
                    Using pZipper As New ComponentSoft.Compression.Zip(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                        ' Only .xml entries are extracted, and an existing file with the same name
                        ' is overwritten.
                        Dim pTransferOpts As New ComponentSoft.IO.TransferOptions(False, True, True, "*.xml", ComponentSoft.IO.FileExistsResolveAction.Overwrite, ComponentSoft.IO.SymlinksResolveAction.ShallowCopy, True)
                        pZipper.ExtractAll(FTargetDownloadDirectory, pTransferOpts)
                        pZipper.Close()
                    End Using

                    'Step 5 : Import the Data from XML File to Temporary Table
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    Using ds As New DataSet()
                        ' The extracted XML must carry the same base name as the zip, because it
                        ' is read from that exact path.
                        ds.ReadXml(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")
                        Try
                            ' The first table read from the XML is copied straight into the
                            ' staging table.
                            bulkCopy.WriteToServer(ds.Tables(0))
                        Catch ex As Exception
                            ' A failed copy is recorded only when the table has rows, so a failure
                            ' on an empty result does not block the swap.
                            If ds.Tables(0).Rows.Count <> 0 Then
                                eRscMaster.Add(ex.ToString)
                            End If
                        End Try
                    End Using

                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    'Step 6.3 : Insert New Data From Temp Table to the Main Table
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                    Application.DoEvents()

                    ' The swap from staging to the main table runs only when the download,
                    ' extraction and bulk copy added no errors.
                    If eRscMaster.Count = 0 Then
                        Dim sb As New StringBuilder
                        sb.AppendLine("SET NOCOUNT ON")
                        ' With XACT_ABORT ON, any runtime error rolls back the whole transaction.
                        ' The truncate and the insert therefore take effect together or not at
                        ' all.
                        sb.AppendLine("SET XACT_ABORT ON")
                        sb.AppendLine("BEGIN TRAN")

                        ' Truncating inside the transaction replaces the full content of the main
                        ' table with the staging rows.
                        sb.AppendLine("TRUNCATE Table AcPromotionMixMatchPlanSchStock")

                        sb.AppendLine("Insert Into AcPromotionMixMatchPlanSchStock")
                        sb.AppendLine("(AcPromotionMixMatchPlanSchStockID,AcPromotionMixMatchPlanID,AcPromotionMixMatchPlanSchPromoMBatchID,AcCompanyID,StockBarcode,CreateBy,CreateDate,EditBy,EditDate,Stamp)")
                        sb.AppendLine("Select AcPromotionMixMatchPlanSchStockID,AcPromotionMixMatchPlanID,AcPromotionMixMatchPlanSchPromoMBatchID,AcCompanyID,StockBarcode,CreateBy,CreateDate,EditBy,EditDate,Stamp")
                        sb.AppendLine("From iCenterAcPromotionMixMatchPlanSchStock")

                        sb.AppendLine("COMMIT")

                        Dim sscmd As New SmartSQLClientCommand(sb.ToString)
                        Dim eRscLocal As New SmartAccErrMsgList
                        ' The swap reports into its own list, which is merged into eRscMaster only
                        ' if it holds errors.
                        sscmd.ExecuteNonQueryCommandAsync(eRscLocal)

                        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                        Application.DoEvents()

                        If eRscLocal.Count > 0 Then
                            eRscMaster.Add(eRscLocal.Text)
                        End If
                    End If

                Catch ex As Exception
                    eRscMaster.Add(ex.ToString)
                Finally
                    ' The Finally block runs on success and on failure. It closes the bulk copy,
                    ' deletes the local zip and XML if they exist, and asks the server to remove
                    ' its copy of the zip.
                    bulkCopy.Close()
                    bulkCopy = Nothing

                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip") Then File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".zip")
                    If File.Exists(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml") Then File.Delete(FTargetDownloadDirectory & FTargetDownloadFileID & ".xml")

                    SmartConnectionLib.Instance().SmartDynamicSQL.RemoveFile(FTargetDownloadFileID & ".zip")

                    ' The bar is forced to its maximum even when the stock steps stop early.
                    InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Properties.Maximum)
                End Try

            End If
        End If

        ' The delete pass runs only when no stage recorded an error. It receives every stage's
        ' server rows, including the tables left empty by a version gate.
        If eRscMaster.Count = 0 Then

            DeleteMixMatchPlan(eRscMaster, pbarMaster, dtPromotionMixMatchPlan, dtPromotionMixMatchPlanSchPromoM, dtPromotionMixMatchPlanSchPromoDay, dtPromotionMixMatchPlanSchPromoMBatch, dtMixMatchPlanIDs, dtPromotionMixMatchPlanSchRange, dtPromotionMixMatchPlanSchMemGrp)

        End If

    End Sub


End Class
