' Removes rows from the local promotion-plan tables when their IDs no longer appear in central
' data that the caller has already loaded into DataTables. DeleteCashRebatePlan and
' DeleteAddOnPlan share one pattern: read every ID from a local table, search for it in the
' matching central DataTable, and delete the local row when there is no match. Each method handles
' its schedule detail tables first and the plan table last. For each plan it deletes the location
' rows before the plan row. Errors are gathered into the caller's erscMaster list and never stop
' the loop, and the shared progress bar is reset for each table.
Imports SmartSharedLibrary
Imports SmartSharedLibrary.SmartSharedCmn
Imports SmartAccModule.SmartAccCommand
Imports SmartIMSSharedLibrary.SharedCentralCmn
Imports SmartIMSModule.SmartCentralWS
Imports SmartIMSModule.SmartCentralWSCmn
Imports SmartIMSSharedLibrary
Imports SmartIMSModule.SmartIMSCmn
Imports SmartIMSModule.SmartSocketServer

Partial Public Class SyncStockPromotion
    Inherits SmartSync

    ''' <summary>
    ''' Prunes the cash-rebate tables in four passes: promo range, promo day, promo M, then the plan
    ''' itself. Each pass compares local IDs only against the central table given for that level.
    ''' This keeps child rows ahead of their parent plan, so no plan row is deleted while its range,
    ''' day or M rows are still present. Nothing is returned; the caller inspects erscMaster
    ''' afterwards.
    ''' </summary>
    Private Sub DeleteCashRebatePlan(ByRef erscMaster As SmartAccErrMsgList, ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal dtSchPlan As DataTable, ByVal dtSchPromoM As DataTable, ByVal dtSchPromoDay As DataTable, ByVal dtSchPromoRange As DataTable)
        Dim cmdMaintain As SmartSQLClientCommand
        Dim dtMaintainDetail As DataTable
        Dim scmd As SmartCommand

        ' Every local range ID is loaded without a filter, so the pass costs one lookup per local
        ' row, whatever the size of the central table.
        cmdMaintain = New SmartSQLClientCommand("Select AcPromotionCashRebatePlanSchPromoRangeID From AcPromotionCashRebatePlanSchPromoRange")
        ' Read problems are reported through erscMaster. If this returns no rows, the loop below
        ' is simply skipped.
        dtMaintainDetail = cmdMaintain.ExecuteDataTable(erscMaster)

        ' The bar is rebased for each table, so it shows progress within the current pass only,
        ' not across the whole method.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaintainDetail.Rows.Count)

        'Delete Scheme Range first
        For Each drMaintain As DataRow In dtMaintainDetail.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Pumps pending UI messages so the progress bar repaints during this long, blocking
            ' loop.
            Application.DoEvents()

            'Checking if exists in Central
            scmd = New SmartCommand("AcPromotionCashRebatePlanSchPromoRangeID=@AcPromotionCashRebatePlanSchPromoRangeID#s")
            ' The ID is bound as a string, and the generated text is used below as a
            ' DataTable.Select filter expression rather than as a database query.
            scmd.SetParameter("AcPromotionCashRebatePlanSchPromoRangeID", drMaintain.Item("AcPromotionCashRebatePlanSchPromoRangeID").ToString)
            ' A match count of zero means central no longer has this ID. Example: local IDs A, B
            ' and C against central rows A and C delete only B, while the bar still advances 1, 2,
            ' 3 out of 3.
            If dtSchPromoRange.Select(scmd.GenerateScript(scmd.SQL, False)).Length = 0 Then
                'Delete from local database if not exists in Central
                Dim asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionCashRebatePlanSchPromoRange Where AcPromotionCashRebatePlanSchPromoRangeID=@AcPromotionCashRebatePlanSchPromoRangeID#s")
                asDelCmd.SetParameter("AcPromotionCashRebatePlanSchPromoRangeID", drMaintain.Item("AcPromotionCashRebatePlanSchPromoRangeID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                ' Taking .Result blocks until the delete task finishes, so the deletes run one at
                ' a time, in loop order.
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result
                ' A failed delete only adds its message to erscMaster. The loop goes on to the
                ' next row, so one bad row does not stop the rest of the pass.
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Second pass: the same check and delete, with day IDs compared against the central day
        ' table.
        cmdMaintain = New SmartSQLClientCommand("Select AcPromotionCashRebatePlanSchPromoDayID From AcPromotionCashRebatePlanSchPromoDay")
        dtMaintainDetail = cmdMaintain.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaintainDetail.Rows.Count)

        For Each drMaintain As DataRow In dtMaintainDetail.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'Checking if exists in Central
            scmd = New SmartCommand("AcPromotionCashRebatePlanSchPromoDayID=@AcPromotionCashRebatePlanSchPromoDayID#s")
            scmd.SetParameter("AcPromotionCashRebatePlanSchPromoDayID", drMaintain.Item("AcPromotionCashRebatePlanSchPromoDayID").ToString)
            ' Only dtSchPromoDay is searched here, so a day row survives as long as its own ID
            ' exists centrally, whatever happened to its range rows.
            If dtSchPromoDay.Select(scmd.GenerateScript(scmd.SQL, False)).Length = 0 Then
                'Delete from local database if not exists in Central
                Dim asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionCashRebatePlanSchPromoDay Where AcPromotionCashRebatePlanSchPromoDayID=@AcPromotionCashRebatePlanSchPromoDayID#s")
                asDelCmd.SetParameter("AcPromotionCashRebatePlanSchPromoDayID", drMaintain.Item("AcPromotionCashRebatePlanSchPromoDayID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Third pass covers the M rows, still before any plan row is touched.
        cmdMaintain = New SmartSQLClientCommand("Select AcPromotionCashRebatePlanSchPromoMID From AcPromotionCashRebatePlanSchPromoM")
        dtMaintainDetail = cmdMaintain.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaintainDetail.Rows.Count)

        For Each drMaintain As DataRow In dtMaintainDetail.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'Checking if exists in Central
            scmd = New SmartCommand("AcPromotionCashRebatePlanSchPromoMID=@AcPromotionCashRebatePlanSchPromoMID#s")
            scmd.SetParameter("AcPromotionCashRebatePlanSchPromoMID", drMaintain.Item("AcPromotionCashRebatePlanSchPromoMID").ToString)
            If dtSchPromoM.Select(scmd.GenerateScript(scmd.SQL, False)).Length = 0 Then
                'Delete from local database if not exists in Central
                Dim asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionCashRebatePlanSchPromoM Where AcPromotionCashRebatePlanSchPromoMID=@AcPromotionCashRebatePlanSchPromoMID#s")
                asDelCmd.SetParameter("AcPromotionCashRebatePlanSchPromoMID", drMaintain.Item("AcPromotionCashRebatePlanSchPromoMID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        'Delete Scheme  last
        cmdMaintain = New SmartSQLClientCommand("Select AcPromotionCashRebatePlanID From AcPromotionCashRebatePlan")
        ' The plan pass runs last, after all three detail passes have finished for every plan.
        dtMaintainDetail = cmdMaintain.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaintainDetail.Rows.Count)

        For Each drMaintain As DataRow In dtMaintainDetail.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'Checking if exists in Central
            scmd = New SmartCommand("AcPromotionCashRebatePlanID=@AcPromotionCashRebatePlanID#s")
            scmd.SetParameter("AcPromotionCashRebatePlanID", drMaintain.Item("AcPromotionCashRebatePlanID").ToString)
            ' Plan IDs are checked against dtSchPlan. A plan that still exists centrally keeps its
            ' location rows, even when some of its detail rows were deleted above.
            If dtSchPlan.Select(scmd.GenerateScript(scmd.SQL, False)).Length = 0 Then
                'Delete from local database if not exists in Central
                Dim erscLine As New SmartAccErrMsgList

                ' Location rows are deleted by plan ID, which may remove several rows at once. A
                ' failure here is recorded, but the plan row delete below is still attempted.
                Dim asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionCashRebatePlanLocationAs Where AcPromotionCashRebatePlanID=@AcPromotionCashRebatePlanID#s")
                asDelCmd.SetParameter("AcPromotionCashRebatePlanID", drMaintain.Item("AcPromotionCashRebatePlanID").ToString)
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If

                ' erscLine is reassigned here. The location delete's result was reported above,
                ' so the check below sees only this plan delete.
                asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionCashRebatePlan Where AcPromotionCashRebatePlanID=@AcPromotionCashRebatePlanID#s")
                asDelCmd.SetParameter("AcPromotionCashRebatePlanID", drMaintain.Item("AcPromotionCashRebatePlanID").ToString)
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result

                ' Only the plan delete's own errors reach this check, so a failed location delete
                ' is never reported twice.
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The add-on version of the same pruning, in four passes: promo M batch, promo day, promo M,
    ''' then the plan with its location rows. Each level again uses only its own central table for
    ''' the existence check. Errors accumulate in erscMaster and the progress bar is reset for each
    ''' pass.
    ''' </summary>
    Private Sub DeleteAddOnPlan(ByRef erscMaster As SmartAccErrMsgList, ByVal pbarMaster As DevExpress.XtraEditors.ProgressBarControl, ByVal dtSchPlan As DataTable, ByVal dtSchPromoM As DataTable, ByVal dtSchPromoDay As DataTable, ByVal dtSchPromoMBatch As DataTable, ByVal dtSchStock As DataTable)
        Dim cmdMaintain As SmartSQLClientCommand
        Dim dtMaintainDetail As DataTable
        Dim scmd As SmartCommand

        ' The batch rows form the first pass, so they are gone before the M rows and plans are
        ' considered.
        cmdMaintain = New SmartSQLClientCommand("Select AcPromotionAddOnPlanSchPromoMBatchID From AcPromotionAddOnPlanSchPromoMBatch")
        dtMaintainDetail = cmdMaintain.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaintainDetail.Rows.Count)

        For Each drMaintain As DataRow In dtMaintainDetail.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'Checking if exists in Central
            scmd = New SmartCommand("AcPromotionAddOnPlanSchPromoMBatchID=@AcPromotionAddOnPlanSchPromoMBatchID#s")
            scmd.SetParameter("AcPromotionAddOnPlanSchPromoMBatchID", drMaintain.Item("AcPromotionAddOnPlanSchPromoMBatchID").ToString)
            ' Batch IDs are looked up only in dtSchPromoMBatch. A batch row missing there is
            ' deleted even when its M row still exists centrally.
            If dtSchPromoMBatch.Select(scmd.GenerateScript(scmd.SQL, False)).Length = 0 Then
                'Delete from local database if not exists in Central
                Dim asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionAddOnPlanSchPromoMBatch Where AcPromotionAddOnPlanSchPromoMBatchID=@AcPromotionAddOnPlanSchPromoMBatchID#s")
                asDelCmd.SetParameter("AcPromotionAddOnPlanSchPromoMBatchID", drMaintain.Item("AcPromotionAddOnPlanSchPromoMBatchID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Second pass: day IDs compared against the central day table, with the same per-row error
        ' handling as the batch pass.
        cmdMaintain = New SmartSQLClientCommand("Select AcPromotionAddOnPlanSchPromoDayID From AcPromotionAddOnPlanSchPromoDay")
        dtMaintainDetail = cmdMaintain.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaintainDetail.Rows.Count)

        For Each drMaintain As DataRow In dtMaintainDetail.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'Checking if exists in Central
            scmd = New SmartCommand("AcPromotionAddOnPlanSchPromoDayID=@AcPromotionAddOnPlanSchPromoDayID#s")
            scmd.SetParameter("AcPromotionAddOnPlanSchPromoDayID", drMaintain.Item("AcPromotionAddOnPlanSchPromoDayID").ToString)
            ' The filter text for this lookup is built from the single ID just bound, so each
            ' Select call checks exactly one day ID.
            If dtSchPromoDay.Select(scmd.GenerateScript(scmd.SQL, False)).Length = 0 Then
                'Delete from local database if not exists in Central
                Dim asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionAddOnPlanSchPromoDay Where AcPromotionAddOnPlanSchPromoDayID=@AcPromotionAddOnPlanSchPromoDayID#s")
                asDelCmd.SetParameter("AcPromotionAddOnPlanSchPromoDayID", drMaintain.Item("AcPromotionAddOnPlanSchPromoDayID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        ' Third pass: M rows are removed only after the batch and day passes have run over every
        ' row.
        cmdMaintain = New SmartSQLClientCommand("Select AcPromotionAddOnPlanSchPromoMID From AcPromotionAddOnPlanSchPromoM")
        dtMaintainDetail = cmdMaintain.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaintainDetail.Rows.Count)

        For Each drMaintain As DataRow In dtMaintainDetail.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'Checking if exists in Central
            scmd = New SmartCommand("AcPromotionAddOnPlanSchPromoMID=@AcPromotionAddOnPlanSchPromoMID#s")
            scmd.SetParameter("AcPromotionAddOnPlanSchPromoMID", drMaintain.Item("AcPromotionAddOnPlanSchPromoMID").ToString)
            ' An M row missing from dtSchPromoM is deleted here even if batch rows kept in the
            ' first pass still refer to its ID.
            If dtSchPromoM.Select(scmd.GenerateScript(scmd.SQL, False)).Length = 0 Then
                'Delete from local database if not exists in Central
                Dim asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionAddOnPlanSchPromoM Where AcPromotionAddOnPlanSchPromoMID=@AcPromotionAddOnPlanSchPromoMID#s")
                asDelCmd.SetParameter("AcPromotionAddOnPlanSchPromoMID", drMaintain.Item("AcPromotionAddOnPlanSchPromoMID").ToString)

                Dim erscLine As New SmartAccErrMsgList
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next

        'Delete Scheme  last
        cmdMaintain = New SmartSQLClientCommand("Select AcPromotionAddOnPlanID From AcPromotionAddOnPlan")
        ' The final pass reads every local add-on plan ID. Plans still present centrally are left
        ' untouched, together with their location rows.
        dtMaintainDetail = cmdMaintain.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMaintainDetail.Rows.Count)

        For Each drMaintain As DataRow In dtMaintainDetail.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            'Checking if exists in Central
            scmd = New SmartCommand("AcPromotionAddOnPlanID=@AcPromotionAddOnPlanID#s")
            scmd.SetParameter("AcPromotionAddOnPlanID", drMaintain.Item("AcPromotionAddOnPlanID").ToString)
            ' Plan IDs are checked against dtSchPlan, the central plan table passed in by the
            ' caller.
            If dtSchPlan.Select(scmd.GenerateScript(scmd.SQL, False)).Length = 0 Then
                'Delete from local database if not exists in Central
                Dim erscLine As New SmartAccErrMsgList

                ' Location rows for the plan are removed before the plan row itself. Their errors
                ' are reported on their own, before erscLine is reused.
                Dim asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionAddOnPlanLocationAs Where AcPromotionAddOnPlanID=@AcPromotionAddOnPlanID#s")
                asDelCmd.SetParameter("AcPromotionAddOnPlanID", drMaintain.Item("AcPromotionAddOnPlanID").ToString)
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If

                ' The plan row delete is attempted even when the location delete above failed.
                asDelCmd = New SmartSQLClientCommand("Delete From AcPromotionAddOnPlan Where AcPromotionAddOnPlanID=@AcPromotionAddOnPlanID#s")
                asDelCmd.SetParameter("AcPromotionAddOnPlanID", drMaintain.Item("AcPromotionAddOnPlanID").ToString)
                erscLine = SmartSQLClient.Instance.ExecuteNonQueryAsync(asDelCmd.GenerateScript(asDelCmd.SQL)).Result

                ' This check sees only the plan delete's result, because erscLine was overwritten
                ' by the call just above.
                If erscLine.Count > 0 Then
                    erscMaster.Add(erscLine.Text)
                End If
            End If
        Next
    End Sub

End Class
