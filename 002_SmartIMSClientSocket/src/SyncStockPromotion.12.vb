' Removes local promotion rows that no longer appear in the schedule data the caller passes in,
' for MixMatch plans and for PWP plans. Each method runs a fixed sequence of passes. Every pass
' reads all IDs of one table and looks each ID up in the matching caller-supplied DataTable with
' DataTable.Select. It then issues a Delete for any ID it cannot find there. Child tables are
' pruned before their plan table, and a plan's location rows are deleted before the plan row
' itself. Errors are collected into the shared erscMaster list instead of stopping the run, and
' pbarMaster is reset and refilled once per pass.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports SmartAccLibrary
Imports DevExpress.XtraGrid
Imports DevExpress.XtraLayout
Imports System.Diagnostics
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.Utils.Frames
Imports System.Data.SqlClient

Partial Public Class SyncStockPromotion
    Inherits SmartSync

#Region "MixMatch"

    ''' <summary>
    ''' Prunes the MixMatch tables in this order: batch, day, promo M and plan, then range and
    ''' member group when the installed versions allow it. Each dtSch table is the keep-list for one
    ''' target table. It must contain a column named exactly like that table's ID column, because
    ''' the Select filter refers to it by that name. An empty keep-list means every row of the
    ''' matching table is deleted. Failures are appended to erscMaster, and processing continues
    ''' with the next row and the next pass.
    ''' </summary>
    Private Sub DeleteMixMatchPlan(ByRef erscMaster As SmartAccErrMsgList, ByVal pbarMaster As ProgressBarControl, ByVal dtSchPlan As DataTable, ByVal dtSchPromoM As DataTable, ByVal dtSchPromoDay As DataTable, ByVal dtSchPromoMBatch As DataTable, ByVal dtSchStock As DataTable, ByVal dtSchRange As DataTable, ByVal dtSchMemGrp As DataTable)

#Region "Delete SchPromoMBatch"
        ' The full ID list is read once up front, so the loop below walks a snapshot and the
        ' deletes it issues do not change what is being enumerated.
        Dim objBatch As New SmartSQLClientCommand("Select AcPromotionMixMatchPlanSchPromoMBatchID From AcPromotionMixMatchPlanSchPromoMBatch")
        Dim dtBatch As DataTable = objBatch.ExecuteDataTable(erscMaster)

        ' Each pass restarts the progress bar at zero with its maximum set to that pass's row
        ' count, so the bar fills once per table. For a table of 40 rows it climbs from 0 to 40
        ' and is then reset by the next pass.
        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtBatch.Rows.Count)

        Dim drBatch As DataRow
        For Each drBatch In dtBatch.Rows
            ' Advances by one for every row examined, whether or not that row ends up deleted.
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            ' Lets the UI process pending messages between rows so the window keeps repainting
            ' during a long pass. The loop itself still runs on the calling thread.
            Application.DoEvents()

            ' This SmartCommand is not sent to the database. Its generated text serves as a
            ' DataTable.Select filter that compares this table's ID column with the current row's
            ' ID, passed as a string parameter.
            Dim sCom As New SmartCommand("AcPromotionMixMatchPlanSchPromoMBatchID=@AcPromotionMixMatchPlanSchPromoMBatchID#s")
            sCom.SetParameter("AcPromotionMixMatchPlanSchPromoMBatchID", drBatch("AcPromotionMixMatchPlanSchPromoMBatchID").ToString)
            ' Zero matching rows means the ID is absent from the schedule data, so the row is
            ' deleted; one or more matches keeps it. Example: the database holds batch IDs A, B
            ' and C and dtSchPromoMBatch holds A and C, so only B is deleted.
            If dtSchPromoMBatch.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim CommandMain2 As New SmartSQLClientCommand("Delete From AcPromotionMixMatchPlanSchPromoMBatch Where AcPromotionMixMatchPlanSchPromoMBatchID=@AcPromotionMixMatchPlanSchPromoMBatchID#s")
                CommandMain2.SetParameter("AcPromotionMixMatchPlanSchPromoMBatchID", drBatch("AcPromotionMixMatchPlanSchPromoMBatchID").ToString)
                Dim erscOrd As New SmartAccErrMsgList
                ' Reading Result blocks until the delete has finished. Deletes therefore run one
                ' at a time in row order, and the returned error list is complete when it is
                ' checked below.
                erscOrd = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandMain2.GenerateScript(CommandMain2.SQL)).Result
                ' A failed delete does not stop the loop. Its message text is copied into
                ' erscMaster and the remaining rows are still processed.
                If erscOrd.Count > 0 Then
                    erscMaster.Add(erscOrd.Text)
                End If
            Else
#If DEBUG Then
                ' Debug builds trace every kept ID with the suffix Pass; in release builds this
                ' branch does nothing.
                MsgBoxTrace("AcPromotionMixMatchPlanSchPromoMBatchID: " & drBatch("AcPromotionMixMatchPlanSchPromoMBatchID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

#Region "Delete SchPromoDay"
        ' Same keep-or-delete pass as above, applied to the day table and checked against
        ' dtSchPromoDay.
        Dim objDay As New SmartSQLClientCommand("Select AcPromotionMixMatchPlanSchPromoDayID From AcPromotionMixMatchPlanSchPromoDay")
        Dim dtDay As DataTable = objDay.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtDay.Rows.Count)

        Dim drDay As DataRow
        For Each drDay In dtDay.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionMixMatchPlanSchPromoDayID=@AcPromotionMixMatchPlanSchPromoDayID#s")
            sCom.SetParameter("AcPromotionMixMatchPlanSchPromoDayID", drDay("AcPromotionMixMatchPlanSchPromoDayID").ToString)
            ' A day ID found in dtSchPromoDay is kept; one missing from it is deleted on its own,
            ' without touching other tables.
            If dtSchPromoDay.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim CommandMain2 As New SmartSQLClientCommand("Delete From AcPromotionMixMatchPlanSchPromoDay Where AcPromotionMixMatchPlanSchPromoDayID=@AcPromotionMixMatchPlanSchPromoDayID#s")
                CommandMain2.SetParameter("AcPromotionMixMatchPlanSchPromoDayID", drDay("AcPromotionMixMatchPlanSchPromoDayID").ToString)
                Dim erscOrd As New SmartAccErrMsgList
                erscOrd = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandMain2.GenerateScript(CommandMain2.SQL)).Result
                If erscOrd.Count > 0 Then
                    erscMaster.Add(erscOrd.Text)
                End If
            Else
#If DEBUG Then
                MsgBoxTrace("AcPromotionMixMatchPlanSchPromoDayID: " & drDay("AcPromotionMixMatchPlanSchPromoDayID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

#Region "Delete SchPromoM"
        ' Promo M rows are pruned after the batch and day passes and before the plan pass, keeping
        ' the child-before-parent order used throughout this method.
        Dim objSchM As New SmartSQLClientCommand("Select AcPromotionMixMatchPlanSchPromoMID From AcPromotionMixMatchPlanSchPromoM")
        Dim dtSchM As DataTable = objSchM.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchM.Rows.Count)

        Dim drSchM As DataRow
        For Each drSchM In dtSchM.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim sCom As New SmartCommand("AcPromotionMixMatchPlanSchPromoMID=@AcPromotionMixMatchPlanSchPromoMID#s")
            sCom.SetParameter("AcPromotionMixMatchPlanSchPromoMID", drSchM("AcPromotionMixMatchPlanSchPromoMID").ToString)
            ' Same zero-match rule, checked against dtSchPromoM.
            If dtSchPromoM.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim CommandMain2 As New SmartSQLClientCommand("Delete From AcPromotionMixMatchPlanSchPromoM Where AcPromotionMixMatchPlanSchPromoMID=@AcPromotionMixMatchPlanSchPromoMID#s")
                CommandMain2.SetParameter("AcPromotionMixMatchPlanSchPromoMID", drSchM("AcPromotionMixMatchPlanSchPromoMID").ToString)
                Dim erscOrd As New SmartAccErrMsgList
                erscOrd = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandMain2.GenerateScript(CommandMain2.SQL)).Result
                If erscOrd.Count > 0 Then
                    erscMaster.Add(erscOrd.Text)
                End If
            Else
#If DEBUG Then
                MsgBoxTrace("AcPromotionMixMatchPlanSchPromoMID: " & drSchM("AcPromotionMixMatchPlanSchPromoMID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

#Region "Delete Plan"

        ' Plans come last among the unconditional passes, after the schedule rows above have
        ' already been pruned.
        Dim objPlan As New SmartSQLClientCommand("Select AcPromotionMixMatchPlanID From AcPromotionMixMatchPlan")
        Dim dtPlan As DataTable = objPlan.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtPlan.Rows.Count)

        Dim drPlan As DataRow
        For Each drPlan In dtPlan.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim sCom As New SmartCommand("AcPromotionMixMatchPlanID=@AcPromotionMixMatchPlanID#s")
            sCom.SetParameter("AcPromotionMixMatchPlanID", drPlan("AcPromotionMixMatchPlanID").ToString)
            ' A plan absent from dtSchPlan is removed in two dependent steps that share the error
            ' list er.
            If dtSchPlan.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim er As New SmartAccErrMsgList

                'Location
                Dim CommandLoc As New SmartSQLClientCommand("Delete From AcPromotionMixMatchPlanLocationAs Where AcPromotionMixMatchPlanID=@AcPromotionMixMatchPlanID#s")
                CommandLoc.SetParameter("AcPromotionMixMatchPlanID", drPlan("AcPromotionMixMatchPlanID").ToString)
                ' Location rows for the plan are deleted first. The plan row is attempted only if
                ' this step reports no errors.
                er = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandLoc.GenerateScript(CommandLoc.SQL)).Result

                ' If the location delete fails, the plan row stays in place and only the location
                ' error is reported. Example: the location delete returns one error, so er.Count
                ' is 1, the plan delete is skipped, and that error goes to erscMaster.
                If er.Count = 0 Then
                    'Plan
                    Dim CommandPlan As New SmartSQLClientCommand("Delete From AcPromotionMixMatchPlan Where AcPromotionMixMatchPlanID=@AcPromotionMixMatchPlanID#s")
                    CommandPlan.SetParameter("AcPromotionMixMatchPlanID", drPlan("AcPromotionMixMatchPlanID").ToString)
                    er = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandPlan.GenerateScript(CommandPlan.SQL)).Result
                End If

                ' Because er is reassigned, it holds either the location result or the plan result
                ' at this point. That gives at most one Add to erscMaster per plan.
                If er.Count > 0 Then
                    erscMaster.Add(er.Text)
                End If
            Else
#If DEBUG Then
                MsgBoxTrace("AcPromotionMixMatchPlanID: " & drPlan("AcPromotionMixMatchPlanID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

#Region "Delete SchRange"
        ' The range pass runs only when both POSVersion and DynaModVersion compare greater than or
        ' equal to the threshold string. The comparison is made between strings, not parsed
        ' version numbers. When the check fails, dtSchRange is never consulted and range rows are
        ' left untouched.
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.2 Build 0000" AndAlso SmartUpdaterInfo.Instance.DynaModVersion >= "2023.2 Build 0000" Then
            Dim objRange As New SmartSQLClientCommand("Select AcPromotionMixMatchPlanSchRangeID From AcPromotionMixMatchPlanSchRange")
            ' As in the other passes, the query is handed erscMaster, and the loop below runs over
            ' whatever rows the returned table holds.
            Dim dtRange As DataTable = objRange.ExecuteDataTable(erscMaster)

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtRange.Rows.Count)

            For Each drRange As DataRow In dtRange.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim sCom As New SmartCommand("AcPromotionMixMatchPlanSchRangeID=@AcPromotionMixMatchPlanSchRangeID#s")
                sCom.SetParameter("AcPromotionMixMatchPlanSchRangeID", drRange("AcPromotionMixMatchPlanSchRangeID").ToString)
                ' A range ID not found in dtSchRange is deleted, and any error from that delete
                ' goes to erscMaster.
                If dtSchRange.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                    Dim CommandRange As New SmartSQLClientCommand("Delete From AcPromotionMixMatchPlanSchRange Where AcPromotionMixMatchPlanSchRangeID=@AcPromotionMixMatchPlanSchRangeID#s")
                    CommandRange.SetParameter("AcPromotionMixMatchPlanSchRangeID", drRange("AcPromotionMixMatchPlanSchRangeID").ToString)
                    Dim erscRange As New SmartAccErrMsgList
                    erscRange = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandRange.GenerateScript(CommandRange.SQL)).Result
                    If erscRange.Count > 0 Then
                        erscMaster.Add(erscRange.Text)
                    End If
                Else
#If DEBUG Then
                    MsgBoxTrace("AcPromotionMixMatchPlanSchRangeID: " & drRange("AcPromotionMixMatchPlanSchRangeID").ToString & "  Pass")
#End If
                End If
            Next
        End If
#End Region

#Region "Delete SchMemGrp"
        ' Member group rows are pruned only under a higher threshold string than the range pass,
        ' again requiring both version values to pass. A setup that passes the range check but not
        ' this one prunes ranges and leaves member groups alone.
        If SmartUpdaterInfo.Instance.POSVersion >= "2023.3 Build 0000" AndAlso SmartUpdaterInfo.Instance.DynaModVersion >= "2023.3 Build 0000" Then
            Dim objSchMemGrp As New SmartSQLClientCommand("Select AcPromotionMixMatchPlanSchMemGrpID From AcPromotionMixMatchPlanSchMemGrp")
            Dim dtMemGrp As DataTable = objSchMemGrp.ExecuteDataTable(erscMaster)

            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
            InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtMemGrp.Rows.Count)

            For Each drMemGrp As DataRow In dtMemGrp.Rows
                InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
                Application.DoEvents()

                Dim sCom As New SmartCommand("AcPromotionMixMatchPlanSchMemGrpID=@AcPromotionMixMatchPlanSchMemGrpID#s")
                sCom.SetParameter("AcPromotionMixMatchPlanSchMemGrpID", drMemGrp("AcPromotionMixMatchPlanSchMemGrpID").ToString)
                ' A member group ID missing from dtSchMemGrp is deleted; one present in it is kept
                ' and, in debug builds, traced as Pass.
                If dtSchMemGrp.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                    Dim CommandMemGrp As New SmartSQLClientCommand("Delete From AcPromotionMixMatchPlanSchMemGrp Where AcPromotionMixMatchPlanSchMemGrpID=@AcPromotionMixMatchPlanSchMemGrpID#s")
                    CommandMemGrp.SetParameter("AcPromotionMixMatchPlanSchMemGrpID", drMemGrp("AcPromotionMixMatchPlanSchMemGrpID").ToString)
                    Dim erscMemGrp As New SmartAccErrMsgList
                    erscMemGrp = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandMemGrp.GenerateScript(CommandMemGrp.SQL)).Result
                    If erscMemGrp.Count > 0 Then
                        erscMaster.Add(erscMemGrp.Text)
                    End If
                Else
#If DEBUG Then
                    MsgBoxTrace("AcPromotionMixMatchPlanSchMemGrpID: " & drMemGrp("AcPromotionMixMatchPlanSchMemGrpID").ToString & "  Pass")
#End If
                End If
            Next
        End If
#End Region


    End Sub
#End Region

#Region "PWP"

    ''' <summary>
    ''' Runs the same scheme as the MixMatch method for the PWP tables, in this order: batch,
    ''' exclude-calc, day, promo M, then plan. There are no version-gated passes here. Each
    ''' keep-list must carry the ID column of its target table, and errors are gathered in
    ''' erscMaster without stopping the run.
    ''' </summary>
    Private Sub DeletePWPPlan(ByRef erscMaster As SmartAccErrMsgList, ByVal pbarMaster As ProgressBarControl, ByVal dtSchPlan As DataTable, ByVal dtSchPromoM As DataTable, ByVal dtSchPromoDay As DataTable, ByVal dtSchExStock As DataTable, ByVal dtSchPromoMBatch As DataTable, ByVal dtSchStock As DataTable)

#Region "Delete SchPromoMBatch"
        ' Reads every batch ID first so the loop iterates a fixed list while rows are being
        ' deleted.
        Dim objBatch As New SmartSQLClientCommand("Select AcPromotionPwpPlanSchPromoMBatchID From AcPromotionPwpPlanSchPromoMBatch")
        Dim dtBatch As DataTable = objBatch.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtBatch.Rows.Count)

        Dim drBatch As DataRow
        For Each drBatch In dtBatch.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPwpPlanSchPromoMBatchID=@AcPromotionPwpPlanSchPromoMBatchID#s")
            sCom.SetParameter("AcPromotionPwpPlanSchPromoMBatchID", drBatch("AcPromotionPwpPlanSchPromoMBatchID").ToString)
            ' Zero matches in dtSchPromoMBatch marks the batch row for deletion; any match keeps
            ' it.
            If dtSchPromoMBatch.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim CommandMain2 As New SmartSQLClientCommand("Delete From AcPromotionPwpPlanSchPromoMBatch Where AcPromotionPwpPlanSchPromoMBatchID=@AcPromotionPwpPlanSchPromoMBatchID#s")
                CommandMain2.SetParameter("AcPromotionPwpPlanSchPromoMBatchID", drBatch("AcPromotionPwpPlanSchPromoMBatchID").ToString)
                Dim erscOrd As New SmartAccErrMsgList
                erscOrd = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandMain2.GenerateScript(CommandMain2.SQL)).Result
                If erscOrd.Count > 0 Then
                    erscMaster.Add(erscOrd.Text)
                End If
            Else
#If DEBUG Then
                MsgBoxTrace("AcPromotionPwpPlanSchPromoMBatchID: " & drBatch("AcPromotionPwpPlanSchPromoMBatchID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

#Region "Delete SchExStock"
        ' The exclude-calc table is checked against dtSchExStock. That parameter must therefore
        ' provide an AcPromotionPwpPlanSchExcludeCalcID column for the filter to work.
        Dim objExStock As New SmartSQLClientCommand("Select AcPromotionPwpPlanSchExcludeCalcID From AcPromotionPwpPlanSchExcludeCalc")
        Dim dtExStock As DataTable = objExStock.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtExStock.Rows.Count)

        Dim drExStock As DataRow
        For Each drExStock In dtExStock.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPwpPlanSchExcludeCalcID=@AcPromotionPwpPlanSchExcludeCalcID#s")
            sCom.SetParameter("AcPromotionPwpPlanSchExcludeCalcID", drExStock("AcPromotionPwpPlanSchExcludeCalcID").ToString)
            ' Example: three exclude-calc IDs in the database with only one of them in
            ' dtSchExStock gives two deletes, while the progress bar for this pass runs from 0 to
            ' 3.
            If dtSchExStock.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim CommandMain2 As New SmartSQLClientCommand("Delete From AcPromotionPwpPlanSchExcludeCalc Where AcPromotionPwpPlanSchExcludeCalcID=@AcPromotionPwpPlanSchExcludeCalcID#s")
                CommandMain2.SetParameter("AcPromotionPwpPlanSchExcludeCalcID", drExStock("AcPromotionPwpPlanSchExcludeCalcID").ToString)
                Dim erscOrd As New SmartAccErrMsgList
                erscOrd = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandMain2.GenerateScript(CommandMain2.SQL)).Result
                If erscOrd.Count > 0 Then
                    erscMaster.Add(erscOrd.Text)
                End If
            Else
#If DEBUG Then
                MsgBoxTrace("AcPromotionPwpPlanSchExcludeCalcID: " & drExStock("AcPromotionPwpPlanSchExcludeCalcID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

#Region "Delete SchPromoDay"
        ' Day rows are pruned after batch and exclude-calc rows and before promo M and plan rows.
        Dim objDay As New SmartSQLClientCommand("Select AcPromotionPwpPlanSchPromoDayID From AcPromotionPwpPlanSchPromoDay")
        Dim dtDay As DataTable = objDay.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtDay.Rows.Count)

        Dim drDay As DataRow
        For Each drDay In dtDay.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()

            Dim sCom As New SmartCommand("AcPromotionPwpPlanSchPromoDayID=@AcPromotionPwpPlanSchPromoDayID#s")
            sCom.SetParameter("AcPromotionPwpPlanSchPromoDayID", drDay("AcPromotionPwpPlanSchPromoDayID").ToString)
            ' A day ID not found in dtSchPromoDay is deleted on its own; other tables are not
            ' touched by this pass.
            If dtSchPromoDay.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim CommandMain2 As New SmartSQLClientCommand("Delete From AcPromotionPwpPlanSchPromoDay Where AcPromotionPwpPlanSchPromoDayID=@AcPromotionPwpPlanSchPromoDayID#s")
                CommandMain2.SetParameter("AcPromotionPwpPlanSchPromoDayID", drDay("AcPromotionPwpPlanSchPromoDayID").ToString)
                Dim erscOrd As New SmartAccErrMsgList
                erscOrd = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandMain2.GenerateScript(CommandMain2.SQL)).Result
                If erscOrd.Count > 0 Then
                    erscMaster.Add(erscOrd.Text)
                End If
            Else
#If DEBUG Then
                MsgBoxTrace("AcPromotionPwpPlanSchPromoDayID: " & drDay("AcPromotionPwpPlanSchPromoDayID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

#Region "Delete SchPromoM"
        ' The PWP promo M table and column names here differ in case from the other PWP names. The
        ' filter and the delete both use this spelling, so the keep-list column must match it.
        Dim objSchM As New SmartSQLClientCommand("Select AcPromotionPWPPlanSchPromoMID From AcPromotionPWPPlanSchPromoM")
        Dim dtSchM As DataTable = objSchM.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtSchM.Rows.Count)

        Dim drSchM As DataRow
        For Each drSchM In dtSchM.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim sCom As New SmartCommand("AcPromotionPWPPlanSchPromoMID=@AcPromotionPWPPlanSchPromoMID#s")
            sCom.SetParameter("AcPromotionPWPPlanSchPromoMID", drSchM("AcPromotionPWPPlanSchPromoMID").ToString)
            ' Same zero-match rule, checked against dtSchPromoM.
            If dtSchPromoM.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim CommandMain2 As New SmartSQLClientCommand("Delete From AcPromotionPWPPlanSchPromoM Where AcPromotionPWPPlanSchPromoMID=@AcPromotionPWPPlanSchPromoMID#s")
                CommandMain2.SetParameter("AcPromotionPWPPlanSchPromoMID", drSchM("AcPromotionPWPPlanSchPromoMID").ToString)
                Dim erscOrd As New SmartAccErrMsgList
                erscOrd = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandMain2.GenerateScript(CommandMain2.SQL)).Result
                If erscOrd.Count > 0 Then
                    erscMaster.Add(erscOrd.Text)
                End If
            Else
#If DEBUG Then
                MsgBoxTrace("AcPromotionPWPPlanSchPromoMID: " & drSchM("AcPromotionPWPPlanSchPromoMID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

#Region "Delete Plan"

        ' As in the MixMatch method, plans are handled last so their schedule rows have already
        ' been pruned.
        Dim objPlan As New SmartSQLClientCommand("Select AcPromotionPWPPlanID From AcPromotionPWPPlan")
        Dim dtPlan As DataTable = objPlan.ExecuteDataTable(erscMaster)

        InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, 0)
        InvokeIfRequired_pbarMaster_SetMaximum(pbarMaster, dtPlan.Rows.Count)

        Dim drPlan As DataRow
        For Each drPlan In dtPlan.Rows
            InvokeIfRequired_pbarMaster_SetPosition(pbarMaster, pbarMaster.Position + 1)
            Application.DoEvents()
            Dim sCom As New SmartCommand("AcPromotionPWPPlanID=@AcPromotionPWPPlanID#s")
            sCom.SetParameter("AcPromotionPWPPlanID", drPlan("AcPromotionPWPPlanID").ToString)
            ' A plan not found in dtSchPlan is removed in two dependent steps that share the error
            ' list er.
            If dtSchPlan.Select(sCom.GenerateScript(sCom.SQL, False)).Length = 0 Then
                Dim er As New SmartAccErrMsgList

                'Location
                Dim CommandLoc As New SmartSQLClientCommand("Delete From AcPromotionPWPPlanLocationAs Where AcPromotionPWPPlanID=@AcPromotionPWPPlanID#s")
                CommandLoc.SetParameter("AcPromotionPWPPlanID", drPlan("AcPromotionPWPPlanID").ToString)
                ' Location rows for the plan go first, and the blocking Result makes sure they are
                ' gone before the plan delete is issued.
                er = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandLoc.GenerateScript(CommandLoc.SQL)).Result

                ' The plan delete is skipped whenever the location delete reported an error, so a
                ' plan is never removed while its location delete has failed.
                If er.Count = 0 Then
                    'Plan
                    Dim CommandPlan As New SmartSQLClientCommand("Delete From AcPromotionPWPPlan Where AcPromotionPWPPlanID=@AcPromotionPWPPlanID#s")
                    CommandPlan.SetParameter("AcPromotionPWPPlanID", drPlan("AcPromotionPWPPlanID").ToString)
                    er = SmartSQLClient.Instance.ExecuteNonQueryAsync(CommandPlan.GenerateScript(CommandPlan.SQL)).Result
                End If

                ' er holds only the result of the last step that ran, so each failing plan adds
                ' exactly one message to erscMaster.
                If er.Count > 0 Then
                    erscMaster.Add(er.Text)
                End If
            Else
#If DEBUG Then
                MsgBoxTrace("AcPromotionPWPPlanID: " & drPlan("AcPromotionPWPPlanID").ToString & "  Pass")
#End If
            End If
        Next
#End Region

    End Sub
#End Region

End Class
